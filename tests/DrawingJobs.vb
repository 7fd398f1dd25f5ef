Imports System.IO

''' <summary>Jobs that draw and edit plain drawing objects: mtogrid, xtxt, dbd, layouts, side drawings.</summary>
Public Class DrawingJobs
    ''' <summary>
    ''' Interval 50 inside the triangle 0,0 120,0 120,80, closed by Esc. The first polyline is the
    ''' closed boundary. The line y=50 meets the slope at x=75 and runs to 120. Labels go to
    ''' MT-G-GRID-T at multiples of 50 only.
    ''' </summary>
    <Fact>
    Public Sub MtogridDrawsClippedGridAndLabels()
        Cad.Open()
        Cad.Run("mtogrid", "50", "0,0", "120,0", "120,80", "esc")
        Dim lines = Cad.Saved("POLYLINE")
        Assert.Equal("1", lines(0)("closed"))
        Assert.Equal("MT-G-GRID", lines(0)("layer"))
        Assert.Contains(lines, Function(l) l("pts") = "75,50,0 120,50,0")
        Dim labels = Cad.Saved("MTEXT").Where(Function(t) t("layer") = "MT-G-GRID-T").Select(Function(t) t("text")).ToList()
        Assert.Contains("N 50", labels)
        Assert.Contains("E 100", labels)
        Assert.DoesNotContain("N 25", labels)
    End Sub

    ''' <summary>
    ''' The line y=50 crosses the U-shaped boundary twice and skips the notch from 40 to 80, so it
    ''' becomes two 2-point polylines rather than one across the gap.
    ''' </summary>
    <Fact>
    Public Sub MtogridDrawsOneLinePerStretchInsideAConcaveBoundary()
        Cad.Open()
        Cad.Run("mtogrid", "50", "0,0", "120,0", "120,100", "80,100", "80,30", "40,30", "40,100", "0,100", "esc")
        Dim grid = Cad.Saved("POLYLINE").Where(Function(l) l("closed") = "0").Select(Function(l) l("pts")).ToList()
        Assert.Contains("0,50,0 40,50,0", grid)
        Assert.Contains("80,50,0 120,50,0", grid)
        Assert.All(grid, Sub(pts) Assert.Equal(2, pts.Split(" "c).Length))
    End Sub

    ''' <summary>
    ''' 2.5 is refused and Esc at that prompt asks again, so 10 becomes the interval. Esc after the
    ''' single point 0,0 ends the boundary, leaving a one-vertex polyline.
    ''' </summary>
    <Fact>
    Public Sub MtogridAsksAgainForAWholeInterval()
        Cad.Open()
        Cad.Run("mtogrid", "2.5", "esc", "10", "0,0", "esc")
        ' Esc at the interval prompt asks again; Esc after the first point ends the boundary.
        Dim pl = Cad.Saved("POLYLINE")
        Assert.Equal("0,0,0", pl(0)("pts"))
    End Sub

    ''' <summary>
    ''' Only point 1 gives text: the second colon field of its description, FENCE, placed at its X
    ''' and Y with Z 0. "TX" alone and a CP code give none. Style TEXT20 and layer SP-G-TEXT are
    ''' used because the drawing has them.
    ''' </summary>
    <Fact>
    Public Sub XtxtTurnsTxPointsIntoText()
        Cad.Open("LAYER|name=SP-G-TEXT", "TEXTSTYLE|name=TEXT20",
                 "POINT|number=1|at=10,20,5|desc=TX:FENCE:OLD", "POINT|number=2|at=30,40,5|desc=TX", "POINT|number=3|at=50,60,5|desc=CP:X")
        Cad.Run("xtxt")
        Dim t = Assert.Single(Cad.Saved("MTEXT"))
        Assert.Equal("FENCE", t("text"))
        Assert.Equal("10,20,0", t("at"))
        Assert.Equal("TEXT20", t("style"))
        Assert.Equal("SP-G-TEXT", t("layer"))
    End Sub

    <Fact>
    Public Sub XtxtFallsBackToStandardStyleAndLayer()
        Cad.Open("POINT|number=1|at=10,20,5|desc=TX:A")
        Cad.Run("xtxt")
        Dim t = Assert.Single(Cad.Saved("MTEXT"))
        Assert.Equal("Standard", t("style"))
        Assert.Equal("0", t("layer"))
    End Sub

    ''' <summary>
    ''' A bearing of N 30 E is 60 degrees from east, and 100 feet under the imperial option is 30.48
    ''' m. So the end lies at 10 + 30.48 cos 60 and 20 + 30.48 sin 60.
    ''' </summary>
    <Fact>
    Public Sub DbdDrawsBearingLine()
        Cad.Open()
        Cad.Run("dbd")
        Dim f = Cad.Form(Of C3D_CL.DBD)()
        f.txtD.Text = "30" : f.txtM.Text = "0" : f.txtS.Text = "0" : f.txtDist.Text = "100"
        f.optionNE.Checked = True : f.optionImperial.Checked = True
        Host.Queue("10,20")
        Cad.Click(f.buttonStart)
        Dim l = Assert.Single(Cad.Saved("LINE"))
        Assert.Equal("10,20,0", l("start"))
        Dim p = l("end").Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Assert.Equal(10 + 30.48 * Math.Cos(Math.PI / 3), p(0), 6)
        Assert.Equal(20 + 30.48 * Math.Sin(Math.PI / 3), p(1), 6)
    End Sub

    ''' <summary>
    ''' The UCS has origin 100,200 and a quarter turn, so start 10,20 maps to 100 - 20, 200 + 10 =
    ''' 80,210. North 10 m is +Y in the UCS and -X in the world, so the line ends at 70,210.
    ''' </summary>
    <Fact>
    Public Sub DbdTakesTheStartAndBearingInTheUserCoordinateSystem()
        Cad.Open("DRAWING|cs=UTM83-15|ucs=100,200," & (Math.PI / 2).ToString("R", Globalization.CultureInfo.InvariantCulture))
        Cad.Run("dbd")
        Dim f = Cad.Form(Of C3D_CL.DBD)()
        f.txtD.Text = "0" : f.txtM.Text = "0" : f.txtS.Text = "0" : f.txtDist.Text = "10"
        f.optionNE.Checked = True : f.optionMetric.Checked = True
        Host.Queue("10,20")
        Cad.Click(f.buttonStart)
        ' North in a user coordinate system turned a quarter turn is west in the world.
        Dim l = Assert.Single(Cad.Saved("LINE"))
        Dim s = l("start").Split(","c).Select(AddressOf DrawingFile.Num).ToArray(), e = l("end").Split(","c).Select(AddressOf DrawingFile.Num).ToArray()
        Assert.Equal({80.0, 210.0}, {Math.Round(s(0), 6), Math.Round(s(1), 6)})
        Assert.Equal({70.0, 210.0}, {Math.Round(e(0), 6), Math.Round(e(1), 6)})
    End Sub

    ''' <summary>
    ''' Empty boxes, 91 degrees and a negative distance each give their own message, and no line is
    ''' drawn.
    ''' </summary>
    <Fact>
    Public Sub DbdRefusesBadInput()
        Cad.Open()
        Cad.Run("dbd")
        Dim f = Cad.Form(Of C3D_CL.DBD)()
        Cad.Click(f.buttonStart)
        f.txtD.Text = "91" : f.txtM.Text = "0" : f.txtS.Text = "0" : f.txtDist.Text = "5"
        Cad.Click(f.buttonStart)
        f.txtD.Text = "90" : f.txtDist.Text = "-1"
        Cad.Click(f.buttonStart)
        Assert.Equal({"Enter numeric values", "Enter valid Degrees", "Enter valid Distance"}, Cad.Messages)
        Assert.Empty(Cad.Saved("LINE"))
    End Sub

    ''' <summary>
    ''' Console output is captured so that listlayout's indented names can be read. Fixlayout then
    ''' removes the PDF layout and keeps the others.
    ''' </summary>
    <Fact>
    Public Sub ListAndFixLayouts()
        Cad.Open("LAYOUT|name=PDF", "LAYOUT|name=Sheet")
        Dim out As New StringWriter
        Console.SetOut(out)
        Cad.Run("listlayout")
        Cad.Run("fixlayout")
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Assert.Contains("  PDF", out.ToString())
        Assert.Equal({"Model", "Sheet"}, Cad.Saved("LAYOUT").Select(Function(l) l("name")))
    End Sub

    ''' <summary>
    ''' With no PDF layout, the host's last error is set and the layouts stay as they were.
    ''' </summary>
    <Fact>
    Public Sub FixLayoutWithoutPdfThrowsAndChangesNothing()
        Cad.Open("LAYOUT|name=Sheet")
        Cad.Run("fixlayout")
        Assert.NotNull(AcHost.Host.LastError)
        Assert.Equal({"Model", "Sheet"}, Cad.Saved("LAYOUT").Select(Function(l) l("name")))
    End Sub

    ''' <summary>
    ''' Writes a small drawing at the fixed Desktop path that impDraw and sidedb read, with
    ''' backslashes turned to slashes for the file system. It holds a line on layer SIDE and a
    ''' circle without a handle.
    ''' </summary>
    Private Shared Function SideDrawing() As String
        Dim side = "C:\Users\jsmith\Desktop\BC13295841.dwg".Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(side))
        File.WriteAllLines(side, {"DRAWING|cs=UTM83-15", "LAYER|name=0", "LAYER|name=SIDE", "LINE|handle=7|start=0,0,0|end=5,5,0|layer=SIDE", "CIRCLE|center=1,1,0|radius=2"})
        Return side
    End Function

    ''' <summary>
    ''' The side drawing's line and circle are copied in and reported as a count of 2, along with
    ''' its SIDE layer. The copied line comes after the drawing's own.
    ''' </summary>
    <Fact>
    Public Sub ImpDrawCopiesTheSideDrawing()
        SideDrawing()
        Cad.Open("LINE|start=9,9,0|end=10,10,0")
        Cad.Run("impDraw")
        Assert.Equal({"Count: 2"}, Cad.Messages)
        Assert.Equal(2, Cad.Saved("LINE").Count)
        Assert.Equal("SIDE", Cad.Saved("LINE")(1)("layer"))
        Assert.Contains(Cad.Saved("LAYER"), Function(l) l("name") = "SIDE")
        Assert.Single(Cad.Saved("CIRCLE"))
    End Sub

    ''' <summary>
    ''' Once written back, the side drawing's circle carries a handle, and the host records no
    ''' error.
    ''' </summary>
    <Fact>
    Public Sub SidedbWritesTheSideDrawingBack()
        Dim side = SideDrawing()
        Cad.Open()
        Cad.Run("sidedb")
        Assert.Null(AcHost.Host.LastError)
        Assert.Contains(File.ReadAllLines(side), Function(l) l.StartsWith("CIRCLE|handle="))
    End Sub
End Class
