Imports System.IO

''' <summary>The mto tool window and the help window.</summary>
Public Class ToolWindowJobs
    <Fact>
    Public Sub MtoButtonsOpenTheirTools()
        Cad.Open("FIGURE|handle=12|name=EP|pts=0,0,1 30,0,1")
        Cad.Run("mto")
        Dim f = Cad.Form(Of C3D_CL.IESCADForm)()
        ' Clicks the button, then looks for a visible open form whose type is exactly t. Is
        ' compares type identity, so a derived form would not count.
        Dim opens = Function(b As Button, t As Type)
                        Cad.Click(b)
                        Return Application.OpenForms.Cast(Of Form).Any(Function(o) o.GetType() Is t AndAlso o.Visible)
                    End Function
        Assert.True(opens(f.buttonCheckCL, GetType(C3D_CL.CheckCLForm)))
        Assert.True(opens(f.buttonStaOff, GetType(C3D_CL.staoffsetForm)))
        Assert.True(opens(f.buttonDBD, GetType(C3D_CL.DBD)))
        Assert.True(opens(f.buttonGPS, GetType(C3D_CL.GPSForm)))
        Assert.True(opens(f.buttonFRI, GetType(C3D_CL.ImageryForm)))
        Assert.True(opens(f.buttonQA, GetType(C3D_CL.QAForm)))
        Assert.True(opens(f.buttonPQA, GetType(C3D_CL.PQAForm)))
        Assert.True(opens(f.buttonConSp, GetType(C3D_CL.distForm)))
        Assert.True(opens(f.buttonPipes, GetType(C3D_CL.Pipes)))
        Assert.True(opens(f.buttonHelp, GetType(C3D_CL.helpForm)))
        ' The help window lists the commands, including checkcl.
        Assert.Contains("checkcl - ", Cad.Form(Of C3D_CL.helpForm)().txtHelp.Text)
    End Sub

    <Fact>
    Public Sub MtoSegmentQaLabelsSegmentsLongerThanTheEnteredLength()
        Cad.Open("FIGURE|handle=12|name=EP|layer=EP|pts=0,0,1 30,0,5 40,0,1", "CIRCLE|handle=13|center=0,0,0|radius=1|layer=X")
        Cad.Run("mto")
        Dim report = Path.Combine(Cad.Folder, "segments.csv")
        Cad.Answers.Enqueue(report)
        ' The first reply sets the length limit to 20, and the second selects the figure and the
        ' circle.
        Host.Queue("20", "12 13")
        Cad.Click(Cad.Form(Of C3D_CL.IESCADForm)().buttonSegmentQA)
        ' Segment 0 to 30 is 30 long and over 20, so it is labelled at its midpoint 15,0. Segment
        ' 30 to 40 is only 10 and is skipped.
        Dim label = Assert.Single(Cad.Saved("MTEXT"))
        Assert.Equal("30", label("text"))
        Assert.Equal("15,0,0", label("at"))
        Assert.Equal("QASegments", label("layer"))
        ' The circle is no survey figure, so the report names it by its layer, X.
        Assert.Equal({"Layer,Length,Northing,Easting", "EP,30,0,15", "Object is not a Survey Figure: X"}, File.ReadAllLines(report))
    End Sub
End Class
