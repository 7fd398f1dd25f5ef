Imports System.IO

''' <summary>The GPS tracking window, fed by the GPS receiver stand-in on COM3.</summary>
Public Class GpsJobs
    ''' <summary>
    ''' Feed starts the gps script through bash in its "feed" mode, passing the working directory
    ''' and one "lat,lng" argument per position. It then blocks until COM3.feed exists, so the port
    ''' is ready before Connect opens it.
    ''' </summary>
    Private Shared Function Feed(ParamArray positions As String()) As Process
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Each pass climbs one folder. TrimEnd is needed because BaseDirectory ends in a slash,
        ' and GetDirectoryName of "a/b/" gives "a/b" back unchanged, so the loop would not climb.
        While Not File.Exists(Path.Combine(root, "stubs/gps/gps.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim p = Process.Start(New ProcessStartInfo("bash", root & "/stubs/gps/gps.sh feed " & Environment.CurrentDirectory & " " & String.Join(" ", positions)) With {.UseShellExecute = False})
        Cad.WaitFor(Function() File.Exists("COM3.feed"))
        Return p
    End Function

    ''' <summary>
    ''' Sends SIGTERM through the kill command, then also waits on the feeder's own process, so the
    ''' feeder has exited before the test goes on.
    ''' </summary>
    Private Shared Sub [Stop](feeder As Process)
        Process.Start("kill", "-TERM " & feeder.Id).WaitForExit()
        feeder.WaitForExit()
    End Sub

    ''' <summary>
    ''' The drawing holds one alignment, CL, running due east along northing 5300000 from easting
    ''' 400000 (station 0) to 600000. Entering the port and clicking button1 connects, and cs
    ''' becomes the drawing's coordinate system.
    ''' </summary>
    Private Shared Function Connect(port As String, Optional cs As String = "UTM83-15") As C3D_CL.GPSForm
        Cad.Open("DRAWING|cs=" & cs, "ALIGNMENT|handle=10|name=CL|start=0|pts=400000,5300000 600000,5300000")
        Cad.Run("gps")
        Dim f = Cad.Form(Of C3D_CL.GPSForm)()
        Cad.Find(f, "comboBox1").Text = port
        Cad.Click(CType(Cad.Find(f, "button1"), Button))
        Return f
    End Function

    <Fact>
    Public Sub GpsTracksRecordsLabelsZoomsAndMeasures()
        Dim feeder = Feed("48.5,-93.25", "48.5001,-93.2501")
        Dim f = Connect("COM3")
        Try
            Assert.Equal("UTM83-15", f.txtProj.Text)
            ' Once connected, button1 is disabled so the port cannot be opened twice.
            Assert.False(Cad.Find(f, "button1").Enabled)
            Cad.WaitFor(Function() Cad.Find(f, "textEasting").Text <> "")
            ' The marker follows the receiver before any button is clicked.
            Cad.WaitFor(Function() Cad.Saved("CIRCLE")(0)("center") <> "0,0,0")
            Assert.StartsWith("48.5", Cad.Find(f, "textLat").Text)
            Assert.StartsWith("-93.25", Cad.Find(f, "textLng").Text)
            CType(Cad.Find(f, "cbRecord"), CheckBox).Checked = True
            Dim first = Cad.Find(f, "textEasting").Text
            ' Waiting for a second, different reading gives the recording at least two points,
            ' which the polyline check below relies on.
            Cad.WaitFor(Function() Cad.Find(f, "textEasting").Text <> first)
            ' Queued as the reply to the label prompt raised by button2; it is checked later as
            ' the saved TEXT.
            Cad.Answers.Enqueue("HERE")
            Cad.Click(CType(Cad.Find(f, "button2"), Button))
            Cad.Click(f.Button4)
            f.ComboBox2.Text = "CL"
            Cad.Click(f.Button5)
        Finally
            [Stop](feeder)
        End Try
        ' The boxes are read after the feeder has stopped, so the values no longer change. For
        ' example, with an easting of 481500 the station is 81500 m past the alignment start, so
        ' textStation begins "81+". The offset is the negated northing difference, so a point
        ' north of CL has a negative offset.
        Dim e = DrawingFile.Num(Cad.Find(f, "textEasting").Text), n = DrawingFile.Num(Cad.Find(f, "textNorthing").Text)
        Assert.InRange(e, 481000, 482000)
        Assert.Equal(n - 5300000, -DrawingFile.Num(f.textOffset.Text), 6)
        Assert.Equal(Math.Floor((e - 400000) / 1000) & "+", f.textStation.Text.Substring(0, 3))
        Dim circle = Assert.Single(Cad.Saved("CIRCLE"))
        Assert.NotEqual("0,0,0", circle("center"))
        Assert.True(Assert.Single(Cad.Saved("POLYLINE"))("pts").Split(" "c).Length >= 2)
        Assert.Equal("HERE", Assert.Single(Cad.Saved("TEXT"))("text"))
        ' The zoom width of the saved view comes from the trackBar setting.
        Assert.Equal(CStr(CType(Cad.Find(f, "trackBar1"), TrackBar).Value), Cad.Saved("VIEW")(0)("width"))
        f.Close()
        ' Closing the window removes the COM3 file.
        Assert.False(File.Exists("COM3"))
    End Sub

    <Fact>
    Public Sub GpsTakesTheHemispheresFromTheSentence()
        Dim feeder = Feed("-33.5,151.25")
        ' A southern, eastern fix (-33.5, 151.25) projected in pseudo-Mercator must give a
        ' positive easting and a negative northing.
        Dim f = Connect("COM3", "WGS84.PseudoMercator")
        Try
            Cad.WaitFor(Function() Cad.Find(f, "textEasting").Text <> "")
            Dim value = Function(box As String) DrawingFile.Num(Cad.Find(f, box).Text)
            Assert.Equal({-33.5, 151.25}, {Math.Round(value("textLat"), 6), Math.Round(value("textLng"), 6)})
            Assert.True(value("textEasting") > 0 AndAlso value("textNorthing") < 0)
        Finally
            [Stop](feeder)
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GpsTestModeFakesPositionsNear48North93West()
        Dim feeder = Feed("40.5,-80.5")
        ' Without a coordinate system the positions cannot be projected; the window goes on.
        Dim f = Connect("COM3", "")
        Try
            ' Test mode ignores the feed at 40.5,-80.5 and produces positions with latitude in
            ' 48..48.001 and longitude starting -92.99.
            f.cbTest.Checked = True
            Cad.WaitFor(Function() Cad.Find(f, "textLng").Text.StartsWith("-92.99"))
            Dim first = Cad.Find(f, "textLng").Text
            ' Waits for a new longitude, so the test shows fake positions keep coming rather than
            ' a single one.
            Cad.WaitFor(Function() Cad.Find(f, "textLng").Text <> first AndAlso Cad.Find(f, "textLng").Text.StartsWith("-92.99"))
            Assert.InRange(DrawingFile.Num(Cad.Find(f, "textLat").Text), 48, 48.001)
            ' With no coordinate system the easting box stays empty.
            Assert.Equal("", Cad.Find(f, "textEasting").Text)
        Finally
            [Stop](feeder)
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GpsShowsWhyAPortCannotOpen()
        ' No feeder writes to COM7, so opening fails: textBox1 gives a reason and button1 stays
        ' enabled for another try.
        Dim f = Connect("COM7")
        Assert.NotEqual("", Cad.Find(f, "textBox1").Text)
        Assert.True(Cad.Find(f, "button1").Enabled)
        f.Close()
    End Sub
End Class
