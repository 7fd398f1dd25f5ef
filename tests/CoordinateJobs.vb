Imports System.IO

''' <summary>Coordinate-system jobs and the outside services: topcon, fri, impmos.</summary>
Public Class CoordinateJobs
    Implements IClassFixture(Of ImageServerFixture)
    ''' <summary>
    ''' Gives the Port of the local image server that the fri jobs aim their tile URL at.
    ''' </summary>
    Private ReadOnly server As ImageServerFixture

    Public Sub New(server As ImageServerFixture)
        Me.server = server
    End Sub

    ''' <summary>
    ''' Both points lie on longitude -93, the central meridian of UTM zone 15, so point 1 lands at
    ''' easting 500000. Point 2 is 30 seconds north and west of it: about 926 m north and, at 48
    ''' degrees, about 620 m west. "VRTK Topo,1,2" gives one leader from point 2 to point 1 with an
    ''' arrow.
    ''' </summary>
    <Fact>
    Public Sub TopconImportsProjectedPointsAndLeaders()
        Cad.Open()
        Dim file = Path.Combine(Cad.Folder, "survey.txt")
        IO.File.WriteAllText(file, String.Join(Environment.NewLine, {"P,1,48 0 0,-93 0 0", "P,2,48 0 30,-93 0 30", "VRTK Topo,1,2", "X,1"}))
        Cad.Answers.Enqueue(file)
        Cad.Run("topcon")
        Dim pts = Cad.Saved("POINT")
        Assert.Equal({"1", "2"}, pts.Select(Function(p) p("desc")))
        Dim p1 = pts(0)("at").Split(","c).Select(AddressOf DrawingFile.Num).ToArray()
        Dim p2 = pts(1)("at").Split(","c).Select(AddressOf DrawingFile.Num).ToArray()
        Assert.Equal(500000, p1(0), 3)
        Assert.InRange(p1(1), 5316000, 5317000)
        Assert.InRange(p1(0) - p2(0), 600, 640)
        Assert.InRange(p2(1) - p1(1), 920, 935)
        Dim leader = Assert.Single(Cad.Saved("LEADER"))
        Assert.Equal(pts(1)("at") & " " & pts(0)("at"), leader("pts"))
        Assert.Equal("1", leader("arrow"))
    End Sub

    ''' <summary>
    ''' 48 30 36 is 48 + 30/60 + 36/3600 = 48.51. A leading minus applies to the whole value, giving
    ''' -93.51 and not -92.49.
    ''' </summary>
    <Fact>
    Public Sub DmsToDecimalDegreesKeepsTheSign()
        Assert.Equal(48.51, C3D_CL.C3D.Commands.dmstodd("48 30 36"), 9)
        Assert.Equal(-93.51, C3D_CL.C3D.Commands.dmstodd("-93 30 36"), 9)
        Assert.Equal(0.5, C3D_CL.C3D.Commands.dmstodd("0 30 00"), 9)
    End Sub

    ''' <summary>
    ''' Button3 asks for the tile URL, and Cad answers the input box with the template aimed at the
    ''' local server.
    ''' </summary>
    Private Function OpenImagery(cs As String) As C3D_CL.ImageryForm
        Cad.Open("DRAWING|cs=" & cs, "LINE|handle=1|start=0,0,0|end=1,1,0")
        Cad.Run("fri")
        Dim f = Cad.Form(Of C3D_CL.ImageryForm)()
        Cad.Answers.Enqueue("http://127.0.0.1:" & server.Port & "/arcgis/tile/{z}/{y}/{x}")
        Cad.Click(f.Button3)
        Return f
    End Function

    <Fact>
    Public Sub FriPlacesOneImagePerTileBelowTheDrawing()
        ' The 200 m square window spans two or three zoom-18 tiles each way, so there are 4 to 9
        ' images, each with its own definition.
        Dim f = OpenImagery("UTM83-15")
        Assert.Equal("UTM83-15", f.textCS.Text)
        Host.Queue("500000,5316500", "500200,5316700")
        Cad.Click(f.Button1)
        Dim defs = Cad.Saved("IMAGEDEF")
        Dim images = Cad.Saved("IMAGE")
        Assert.InRange(images.Count, 4, 9)
        Assert.Equal(images.Count, defs.Count)
        ' A 152.87 m zoom-18 tile is about 102.2 m of UTM ground at 48 degrees north.
        For Each img In images
            Dim u = img("u").Split(","c).Select(AddressOf DrawingFile.Num).ToArray(), v = img("v").Split(","c).Select(AddressOf DrawingFile.Num).ToArray()
            Assert.InRange(u(0), 101.5, 103)
            Assert.InRange(v(1), 101.5, 103)
            Assert.Equal({0.0, 0.0}, {u(1), v(0)})
        Next
        Assert.All(defs, Sub(d) Assert.Matches("^http://127.0.0.1:\d+/arcgis/tile/18/\d+/\d+$", d("source")))
        Assert.Equal(images.Count, defs.Select(Function(d) d("source")).Distinct().Count())
        ' The first IMAGE record comes before the LINE in the saved file, so the images sit below
        ' the existing drawing.
        Assert.Equal("IMAGE", File.ReadAllLines(Path.Combine(Cad.Folder, "saved.dwg")).First(Function(l) l.StartsWith("IMAGE|") OrElse l.StartsWith("LINE|")).Split("|"c)(0))
        ' Button2 removes the images and their definitions but leaves the line.
        Cad.Click(f.Button2)
        Assert.Empty(Cad.Saved("IMAGE"))
        Assert.Empty(Cad.Saved("IMAGEDEF"))
        Assert.Single(Cad.Saved("LINE"))
    End Sub

    <Fact>
    Public Sub FriSavesTilesBesideTheDrawing()
        Dim f = OpenImagery("UTM83-15")
        ' With CheckBox1 on, tiles are written to the fri folder and each definition names a
        ' relative path.
        Directory.CreateDirectory(Path.Combine(Cad.Folder, "fri"))
        f.CheckBox1.Checked = True
        Host.Queue("500000,5316500", "500010,5316510")
        Cad.Click(f.Button1)
        Dim def = Cad.Saved("IMAGEDEF")(0)
        Assert.Matches("^fri\\\d+_\d+\.png$", def("source"))
        Assert.True(IO.File.Exists(Path.Combine(Cad.Folder, def("source").Replace("\", "/"))))
    End Sub

    ''' <summary>
    ''' At zoom 18 there are 2^18 tiles each way, so 0,0 in pseudo-Mercator is the corner between
    ''' tiles 131071 and 131072. A coordinate exactly on a tile edge counts for the lower-numbered
    ''' tile. So X=0 adds column 131071 beside 131072, while Y=0 stays in row 131071 and adds no row
    ''' 131072.
    ''' </summary>
    <Fact>
    Public Sub FriGivesATileEdgeToTheTileBeforeIt()
        Dim f = OpenImagery("WGS84.PseudoMercator")
        Host.Queue("0,0", "1,1")
        Cad.Click(f.Button1)
        Assert.Equal({"/tile/18/131071/131071", "/tile/18/131071/131072"}, Cad.Saved("IMAGEDEF").Select(Function(d) d("source").Substring(d("source").IndexOf("/tile"))).OrderBy(Function(x) x))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub FriGivesEachTileOfAColumnItsOwnImage(local As Boolean)
        ' Y from -1 to 1 covers rows 131071 and 131072, and X from 0 to 1 covers the same two
        ' columns as above. That makes four tiles, each needing its own definition whether fetched
        ' or saved locally.
        Dim f = OpenImagery("WGS84.PseudoMercator")
        Directory.CreateDirectory(Path.Combine(Cad.Folder, "fri"))
        f.CheckBox1.Checked = local
        Host.Queue("0,-1", "1,1")
        Cad.Click(f.Button1)
        Assert.Equal(4, Cad.Saved("IMAGE").Select(Function(i) i("def")).Distinct().Count())
        Assert.Equal(4, Cad.Saved("IMAGEDEF").Select(Function(d) d("source")).Distinct().Count())
    End Sub

    ''' <summary>
    ''' LL84 gives the coordinate system message, and the click with an empty zoom gives a second
    ''' one. The form stays open and nothing is inserted.
    ''' </summary>
    <Fact>
    Public Sub FriReportsACoordinateSystemThatCannotTransform()
        Dim f = OpenImagery("LL84")
        Host.Queue("500000,5316500", "500010,5316510")
        Cad.Click(f.Button1)
        Cad.Find(f, "comboZoom").Text = ""
        Cad.Click(f.Button1)
        Assert.Equal(2, Cad.Messages.Count)
        Assert.Equal("Coordinate System Error.", Cad.Messages(0))
        Assert.True(f.Visible)
        Assert.Empty(Cad.Saved("IMAGE"))
    End Sub

    ''' <summary>
    ''' The command writes to a fixed Desktop folder, so the folder is made and any old image
    ''' removed first. The picked corner 1000,2000 gives a 500 square bbox, and the request's path
    ''' and query come back as the one message.
    ''' </summary>
    <Fact>
    Public Sub ImpmosDownloadsTheExportImage()
        Directory.CreateDirectory("C:/Users/jsmith/Desktop/testmos")
        File.Delete("C:/Users/jsmith/Desktop/testmos/img.jpg")
        Cad.Open()
        Cad.Run("impmos", "1000,2000")
        Assert.Equal("/export?bbox=1000,2000,1500,2500&bboxSR=32194&layers=&layerDefs=&size=2000,2000&imageSR=32194&format=jpg&f=image", Cad.Messages.Single())
        Using img = Drawing.Image.FromFile("C:/Users/jsmith/Desktop/testmos/img.jpg")
            Assert.Equal(2000, img.Width)
        End Using
    End Sub
End Class
