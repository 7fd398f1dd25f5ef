Imports System.IO

''' <summary>Alignment and point jobs: rpts, rallpts, stapts, checkcl, consp, staoff, test.</summary>
Public Class AlignmentJobs
    ' Tangents at 45 degrees, then east. Point 1 lies 7.071 right, point 2 3.536 left, point 3
    ' exactly 5 left on the second tangent; point 4 lies before the start.
    Private Shared ReadOnly Drawing As String() = {
        "UDP|name=Station", "UDP|name=Offset", "POINTGROUP|name=All|numbers=*",
        "ALIGNMENT|handle=10|name=CL|start=1000|pts=0,0 100,100 200,100",
        "POINT|handle=1|number=1|at=50,40,1|desc=A", "POINT|handle=2|number=2|at=40,45,2|desc=B",
        "POINT|handle=3|number=3|at=150,105,3|desc=C", "POINT|handle=4|number=4|at=-10,-20,4|desc=D"}

    ''' <summary>
    ''' Each call saves the drawing again through Cad.Saved, so it sees what the last command
    ''' changed; it fails if no saved point has that number.
    ''' </summary>
    Private Shared Function Point(n As Integer) As Dictionary(Of String, String)
        Return Cad.Saved("POINT").First(Function(p) p("number") = n.ToString())
    End Function

    <Fact>
    Public Sub RptsTurnsPickedObjectsAlongTheAlignment()
        Cad.Open(Drawing.Concat({"MTEXT|handle=5|at=150,90|text=M", "TEXT|handle=6|at=50,60|text=T", "MLEADER|handle=7|at=60,50|text=L", "LINE|handle=8|start=0,0|end=1,1"}).ToArray())
        Cad.ChooseAlignment("CL")
        Cad.Run("rpts", "1", "8", "5", "6", "7", "esc")
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Point(1)("label")), 9)
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Point(1)("marker")), 9)
        Assert.Equal(0.0, DrawingFile.Num(Point(2)("label")))
        Assert.Equal(0.0, DrawingFile.Num(Cad.Saved("MTEXT")(0)("rotation")), 9)
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Cad.Saved("TEXT")(0)("rotation")), 9)
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Cad.Saved("MLEADER")(0)("rotation")), 9)
    End Sub

    ''' <summary>
    ''' With the alignment dialog cancelled the command stops before point 1 is turned, so its label
    ''' keeps "0".
    ''' </summary>
    <Fact>
    Public Sub RptsEndsWhenTheAlignmentDialogIsCancelled()
        Cad.Open(Drawing)
        Cad.OnForm(Of C3D_CL.alignmentForm)(Sub(f) f.buttonCancel.PerformClick())
        Cad.Run("rpts", "1", "esc")
        Assert.Equal("0", Point(1)("label"))
    End Sub

    ''' <summary>
    ''' Offsets are 7.071 for point 1, -3.536 for point 2 and -5 for point 3, and point 4 lies off
    ''' the alignment. With 5, only point 2 falls inside. Point 3 at exactly 5 is left alone, so the
    ''' limit is strict.
    ''' </summary>
    <Fact>
    Public Sub RallptsTurnsOnlyPointsStrictlyWithinTheOffset()
        Cad.Open(Drawing)
        Cad.ChooseAlignment("CL")
        Cad.Run("rallpts", "5")
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Point(2)("label")), 9)
        Assert.Equal(Math.PI / 4, DrawingFile.Num(Point(2)("marker")), 9)
        Assert.Equal("0", Point(1)("label"))
        Assert.Equal("0", Point(3)("label"))
        Assert.Equal("0", Point(4)("label"))
    End Sub

    ''' <summary>
    ''' Point 1 projects 90/sqrt 2 = 63.64 along the first tangent, so 1000 + 63.64 is written
    ''' 1+063.64. Point 3 lies 50 past the bend at 1141.42, giving 1+191.42. Point 4 lies before the
    ''' start and gets no properties.
    ''' </summary>
    <Fact>
    Public Sub StaptsWritesStationAndOffsetProperties()
        Cad.Open(Drawing)
        Cad.ChooseAlignment("CL")
        Cad.Run("stapts")
        Assert.Equal("1+063.64", Point(1)("udp.Station"))
        Assert.Equal("7.071", Point(1)("udp.Offset"))
        Assert.Equal("1+191.42", Point(3)("udp.Station"))
        Assert.Equal("-5", Point(3)("udp.Offset"))
        Assert.False(Point(4).ContainsKey("udp.Station"))
    End Sub

    ''' <summary>
    ''' Tolerance 4 passes point 2 (3.536) and lists points 1 and 3. Each gets a circle of radius 4
    ''' at its plan position and a text of its offset. Selecting the second row zooms to point 3.
    ''' </summary>
    <Fact>
    Public Sub CheckclListsMarksAndZoomsToPointsBeyondTolerance()
        Cad.Open(Drawing)
        Cad.Run("checkcl")
        Dim f = Cad.Form(Of C3D_CL.CheckCLForm)()
        f.ComboBox1.Text = "CL" : f.comboPG.Text = "All" : f.txtTolerance.Text = "4"
        Cad.Click(f.Button1)
        Dim rows = f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text & ":" & i.SubItems(1).Text).ToList()
        Assert.Equal({"1:7.071", "3:-5"}, rows)
        Assert.Equal({"50,40,0", "150,105,0"}, Cad.Saved("CIRCLE").Select(Function(c) c("center")))
        Assert.All(Cad.Saved("CIRCLE"), Sub(c) Assert.Equal("4", c("radius")))
        Assert.Equal({"7.071", "-5"}, Cad.Saved("TEXT").Select(Function(t) t("text")))
        f.ListView1.Items(1).Focused = True
        f.ListView1.Items(1).Selected = True
        Cad.Pump()
        Dim v = Assert.Single(Cad.Saved("VIEW"))
        Assert.Equal("150,105", v("center"))
        Assert.Equal("15", v("width"))
    End Sub

    ''' <summary>
    ''' The first click has no alignment and the second a group name that matches none, and both
    ''' give the same message; "5.." is refused as a number. Tolerance 5 then lists only point 1,
    ''' because point 3 lies at exactly 5. The key handler refuses letters and the minus sign but
    ''' lets digits and the dot through.
    ''' </summary>
    <Fact>
    Public Sub CheckclToleranceIsStrictAndTakesOnlyDigits()
        Cad.Open(Drawing)
        Cad.Run("checkcl")
        Dim f = Cad.Form(Of C3D_CL.CheckCLForm)()
        f.comboPG.Text = "All" : f.txtTolerance.Text = "5"
        Cad.Click(f.Button1)
        f.ComboBox1.Text = "CL" : f.comboPG.Text = "Al"
        Cad.Click(f.Button1)
        f.comboPG.Text = "All" : f.txtTolerance.Text = "5.."
        Cad.Click(f.Button1)
        Assert.Equal({"Please select an Alignment and a Point Group.", "Please select an Alignment and a Point Group.", "Input invalid."}, Cad.Messages)
        f.txtTolerance.Text = "5"
        Cad.Click(f.Button1)
        Assert.Equal({"1"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
        Dim handler = GetType(C3D_CL.CheckCLForm).GetMethod("txtTolerance_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim refused = "a-7.".Select(Function(c)
                                        Dim e As New KeyPressEventArgs(c)
                                        handler.Invoke(f, {f.txtTolerance, e})
                                        Return e.Handled
                                    End Function)
        Assert.Equal({True, True, False, False}, refused)
    End Sub

    <Fact>
    Public Sub ConspWritesSpacingSortedByStation()
        Dim drawing = Cad.Open(AlignmentJobs.Drawing)
        Cad.Run("consp")
        Dim f = Cad.Form(Of C3D_CL.distForm)()
        Cad.Click(f.buttonCreate)
        f.comboAlign.Text = "XX" : f.comboPG.Text = "All"
        Cad.Click(f.buttonCreate)
        Assert.Equal({"Please select an Alignment and a Point Group.", "Please select an Alignment and a Point Group."}, Cad.Messages)
        Assert.True(f.Visible)
        Assert.EndsWith("drawing.csv", f.txtFN.Text)
        f.comboAlign.Text = "CL" : f.comboPG.Text = "All" : f.txtFN.Text = Path.Combine(Cad.Folder, "spacing.csv")
        Cad.Click(f.buttonCreate)
        Dim lines = File.ReadAllLines(Path.Combine(Cad.Folder, "spacing.csv"))
        Assert.Equal(drawing, lines(0))
        Assert.Equal({"2,B,", "1,A,3.536", "3,C,127.782"}, lines.Skip(1).Select(Function(l) String.Join(",", l.Split(","c).Skip(1))))
        Assert.StartsWith("1060.104", lines(1))
    End Sub

    ''' <summary>
    ''' Same station order as consp, written with Northing (Y) before Easting (X), stations in
    ''' 1+000.00 form and an empty ID column.
    ''' </summary>
    <Fact>
    Public Sub StaoffWritesHVRecordsSortedByStation()
        Cad.Open(Drawing)
        Cad.Run("staoff")
        Dim f = Cad.Form(Of C3D_CL.staoffsetForm)()
        Cad.Click(f.buttonCreate)
        Assert.Equal("Please select an Alignment and a Point Group.", Cad.Messages(0))
        f.comboAlign.Text = "CL" : f.comboPG.Text = "All" : f.txtFN.Text = Path.Combine(Cad.Folder, "so.csv")
        Cad.Click(f.buttonCreate)
        Dim lines = File.ReadAllLines(Path.Combine(Cad.Folder, "so.csv"))
        Assert.Equal("Point,ID,Station,Northing,Easting,Elevation,Offset,Description,Parameter1,Parameter2,Parameter3", lines(0))
        Assert.Equal({"2,,1+060.10,45,40,2,-3.536,B,,,", "1,,1+063.64,40,50,1,7.071,A,,,", "3,,1+191.42,105,150,3,-5,C,,,"}, lines.Skip(1))
        Assert.Equal("Created file: " & f.txtFN.Text, Cad.Messages(1))
    End Sub

    ''' <summary>
    ''' Start station 1000 plus the first tangent's 100 sqrt 2 = 141.42 gives the PI station
    ''' 1141.42135623731; the file goes to the Desktop.
    ''' </summary>
    <Fact>
    Public Sub TestWritesTheStationSets()
        Cad.Open(Drawing)
        Cad.Run("test", "1", "10")
        Dim text = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "StationOffset.txt"))
        Assert.StartsWith("------GeometryPoint1000 GeometryPoint AlignmentBeginning" & vbCrLf, text)
        Assert.Contains("------PIPoint1141.42135623731 PIPoint PI" & vbCrLf & "------Equation", text)
        Assert.EndsWith("Line" & vbCrLf & "Line" & vbCrLf, text)
    End Sub
End Class
