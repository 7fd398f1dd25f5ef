Imports System.IO

''' <summary>Surface and survey-figure jobs: qa, segment QA, pqa, testqa, surf, pqazaz.</summary>
Public Class SurfaceJobs
    ' The surface is the plane z = 100 + x / 100. EP1's first segment is exactly 25 long, EP2's
    ' is 30; EP3 is a section across CL at x = 50, crossed by EP4 at y = 5.
    Private Shared ReadOnly Drawing As String() = {
        "POINTGROUP|name=All|numbers=*",
        "ALIGNMENT|handle=10|name=CL|start=0|pts=0,0 200,0",
        "SURFACE|handle=11|name=EG|pts=0,-50,100 200,-50,102 200,200,102 0,200,100",
        "FIGURE|handle=12|name=EP1|layer=EP|pts=0,10,100.2 20,25,100.3 40,25,100.5",
        "FIGURE|handle=13|name=EP2|layer=EP2|pts=0,60,100 30,60,100.3",
        "LINE|handle=14|start=0,0,0|end=1,1,0",
        "FIGURE|handle=15|name=EP3|layer=SEC|pts=50,-20,100.4 50,20,100.6",
        "FIGURE|handle=16|name=EP4|layer=EP|pts=40,5,100 60,5,100",
        "POINT|handle=1|number=1|at=50,50,101|desc=A", "POINT|handle=2|number=2|at=30,25.5,100.8|desc=B",
        "POINT|handle=3|number=3|at=300,300,100|desc=C"}

    ''' <summary>
    ''' The file path is queued as the reply to the save prompt and returned so the test can read
    ''' the written CSV.
    ''' </summary>
    Private Shared Function Report(name As String) As String
        Dim file = Path.Combine(Cad.Folder, name)
        Cad.Answers.Enqueue(file)
        Return file
    End Function

    <Fact>
    Public Sub QaReportsDeltasAgainstTheSurface()
        Cad.Open(Drawing)
        Cad.Run("qa")
        Dim f = Cad.Form(Of C3D_CL.QAForm)()
        ' One click with nothing chosen and one with "Al", which matches no group, each give the
        ' same message. The group name must match exactly.
        Cad.Click(f.Button1)
        f.comboSurfaces.Text = "EG" : f.comboPG.Text = "Al"
        Cad.Click(f.Button1)
        Assert.Equal({"Please select a Surface and a Point Group.", "Please select a Surface and a Point Group."}, Cad.Messages)
        f.comboPG.Text = "All"
        Dim file = Report("qa.csv")
        Cad.Click(f.Button1)
        ' On the plane z = 100 + x/100, point 1 at x 50 has surface 100.5, so 101 gives delta 0.5.
        ' Point 2 at x 30 has surface 100.3, so 100.8 gives 0.5. Point 3 at 300,300 lies outside
        ' the surface's 0..200 extent.
        Assert.Equal({"AU Point,Code,Delta", "1,A,0.5", "2,B,0.5", "Point 3 is not on the DTM."}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub SegmentQaLabelsSegmentsLongerThan25()
        Cad.Open(Drawing)
        Cad.Run("qa")
        Dim file = Report("seg.csv")
        ' EP1's segments are exactly 25 long and 20 long, so neither is over 25. EP2's 30-unit
        ' segment is labelled at its midpoint (15,60). The line, handle 14, is reported with its
        ' layer, "0", because it names none.
        Host.Queue("12 13 14")
        Cad.Click(Cad.Form(Of C3D_CL.QAForm)().Button2)
        Dim label = Assert.Single(Cad.Saved("MTEXT"))
        Assert.Equal("30", label("text"))
        Assert.Equal("15,60,0", label("at"))
        Assert.Equal("QASegments", label("layer"))
        Assert.Equal({"Layer,Length,Northing,Easting", "EP2,30,60,15", "Object is not a Survey Figure: 0"}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub PqaFlagsPointsAgainstSurfaceAndNearestFigure()
        Cad.Open(Drawing)
        Cad.Run("pqa")
        Dim f = Cad.Form(Of C3D_CL.PQAForm)()
        f.comboSurfaces.Text = "EG" : f.comboPG.Text = "All"
        Dim file = Report("pqa.csv")
        Cad.Click(f.Button1)
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal("Flags:,> 0.09 *, > 0.15 **, > 0.22 ***, > 0.5 ****", lines(3))
        ' The nearest figure to point 1 (50,50) is EP2's end at (30,60): sqrt(400+100) = 22.361. A
        ' delta of 0.5 is not above 0.5, so it gets three stars.
        Assert.Equal("1,A,50,50,101,100.5,0.5***,EP2,22.361,0,0", lines(6))
        ' Point 2 is 0.5 from EP1's y = 25 segment. The figure elevation interpolates 100.3 and
        ' 100.5 at x 30 to 100.4, giving a delta of 0.4.
        Assert.Equal("2,B,30,25.5,100.8,100.3,0.5***,EP1,0.5,100.4,0.4***", lines(7))
        Assert.StartsWith("3,C,300,300,100,0,0(Off DTM),EP2,", lines(8))
        ' The two points on the surface get colour 2 circles, and the point off the surface gets
        ' colour 8.
        Assert.Equal({"2", "2", "8"}, Cad.Saved("CIRCLE").Select(Function(c) c("color")))
    End Sub

    <Fact>
    Public Sub PqaFlagBandsAndInputCheck()
        Cad.Open(Drawing)
        Cad.Run("pqa")
        Dim f = Cad.Form(Of C3D_CL.PQAForm)()
        ' Each band needs a value strictly above its limit. So 0.09 gives 0, 0.12 gives 1, 0.2
        ' gives 2, 0.5 gives 3, and 0.6 gives 4.
        Assert.Equal({0, 0, 1, 2, 3, 4}, {0, 0.09, 0.12, 0.2, 0.5, 0.6}.Select(Function(d) f.GetFlag(d)))
        ' A tolerance that is no number is refused before the surface is checked. The unknown
        ' surface XX is then refused on the second click.
        f.txtTol2.Text = "x"
        Cad.Click(f.Button1)
        f.txtTol2.Text = "0.15" : f.comboSurfaces.Text = "XX" : f.comboPG.Text = "All"
        Cad.Click(f.Button1)
        Assert.Equal({"Input invalid.", "Please select a Surface and a Point Group."}, Cad.Messages)
    End Sub

    <Fact>
    Public Sub PqaLeavesTheFeatureColumnsEmptyWithoutFigures()
        Cad.Open(Drawing.Where(Function(r) Not r.StartsWith("FIGURE")).ToArray())
        Cad.Run("pqa")
        Dim f = Cad.Form(Of C3D_CL.PQAForm)()
        f.comboSurfaces.Text = "EG" : f.comboPG.Text = "All"
        Dim file = Report("pqa.csv")
        Cad.Click(f.Button1)
        ' With no figures, the feature name is empty and the distance, elevation and delta columns
        ' are 0.
        Assert.Equal("1,A,50,50,101,100.5,0.5***,,0,0,0", IO.File.ReadAllLines(file)(6))
    End Sub

    <Fact>
    Public Sub TestqaWritesSectionAuditSortedByOffset()
        Cad.Open(Drawing)
        Cad.ChooseAlignment("CL")
        Cad.OnForm(Of C3D_CL.surfaceForm)(Sub(s)
                                              s.listSurfaces.SelectedItem = "EG"
                                              s.Button1.PerformClick()
                                          End Sub)
        Dim file = Report("audit.csv")
        ' "15" chooses the section EP3, and "16 14" chooses the crossing objects. The offset is
        ' the negated y, so EP4 at y 5 gives -5 and EP3's end at y -20 gives 20. EP3's end at
        ' 100.4 against surface 100.5 gives 0.1. Rows are ascending by offset, and the line gives
        ' no row.
        Cad.Run("testqa", "15", "16 14")
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal("JALROTOR DTM Section Audit Report", lines(0))
        Assert.Equal({"Offset,Code,Elevation,Delta", "-5,EP4,100.5,0", "20,EP3,100.4,0.1"}, lines.Skip(2))
    End Sub

    <Fact>
    Public Sub SurfCreatesSurfaceWithBreaklinePerFigure()
        Cad.Open(Drawing)
        Cad.Answers.Enqueue("FG")
        ' The three selected objects include the line, but only the two figures add breaklines,
        ' named by layer. The 5 points are EP1's 3 vertices plus EP2's 2.
        Cad.Run("surf", "12 13 14")
        Assert.Equal({"Selected:3"}, Cad.Messages)
        Dim s = Cad.Saved("SURFACE").Last()
        Assert.Equal("FG", s("name"))
        Assert.Equal("EP;EP2", s("breaklines"))
        Assert.Equal(5, s("pts").Split(" "c).Length)
    End Sub

    <Fact>
    Public Sub SurfRefusesEmptyAndUsedNames()
        Cad.Open(Drawing)
        ' An empty name and the existing name EG are each refused, so only EG remains saved.
        Cad.Answers.Enqueue("")
        Cad.Run("surf")
        Cad.Answers.Enqueue("EG")
        Cad.Run("surf")
        Assert.Equal({"Could not create surface", "Could not create surface"}, Cad.Messages)
        Assert.Single(Cad.Saved("SURFACE"))
    End Sub

    <Fact>
    Public Sub PqazazDrawsToTheNearestSpotOnTheFirstFigure()
        Cad.Open(Drawing)
        Cad.Run("pqazaz")
        ' EP1 is the first of the four figures. The spot on EP1 nearest point 1 (50,50) is the end
        ' of its 20,25 to 40,25 segment, so the polyline runs there.
        Assert.Equal({"SFs in dwg: 4"}, Cad.Messages)
        Assert.Equal("50,50,101 40,25,100.5", Assert.Single(Cad.Saved("POLYLINE3D"))("pts"))
    End Sub
End Class
