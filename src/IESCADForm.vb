''' <summary>
''' The plug-in's tool window: each button runs what its command runs.
''' </summary>
Public Class IESCADForm

    ''' <summary>
    ''' Most buttons call a Shared method of ClassFormBuilder directly, with no instance; GPS, Pipes
    ''' and Segment QA below go other ways.
    ''' </summary>
    Private Sub buttonCheckCL_Click(sender As Object, e As EventArgs) Handles buttonCheckCL.Click
        ClassFormBuilder.CLForm()
    End Sub

    Private Sub buttonStaOff_Click(sender As Object, e As EventArgs) Handles buttonStaOff.Click
        ClassFormBuilder.SOForm()
    End Sub

    Private Sub buttonDBD_Click(sender As Object, e As EventArgs) Handles buttonDBD.Click
        ClassFormBuilder.DrawBearingDistance()
    End Sub

    Private Sub buttonGPS_Click(sender As Object, e As EventArgs) Handles buttonGPS.Click
        ' OpenGPSForm is called on an instance, so each click builds a new ClassFormBuilder just
        ' for this call.
        Call New ClassFormBuilder().OpenGPSForm()
    End Sub

    Private Sub buttonFRI_Click(sender As Object, e As EventArgs) Handles buttonFRI.Click
        ClassFormBuilder.InsertFRI()
    End Sub

    Private Sub buttonQA_Click(sender As Object, e As EventArgs) Handles buttonQA.Click
        ClassFormBuilder.qa()
    End Sub

    Private Sub buttonPQA_Click(sender As Object, e As EventArgs) Handles buttonPQA.Click
        ClassFormBuilder.pqa()
    End Sub

    Private Sub buttonConSp_Click(sender As Object, e As EventArgs) Handles buttonConSp.Click
        ClassFormBuilder.controlspacing()
    End Sub

    Private Sub buttonPipes_Click(sender As Object, e As EventArgs) Handles buttonPipes.Click
        ' Pipes goes to TestClass instead of ClassFormBuilder.
        TestClass.testpipes()
    End Sub

    ''' <summary>
    ''' Segment QA asks for the maximum length and the figures at the command line.
    ''' </summary>
    Private Sub buttonSegmentQA_Click(sender As Object, e As EventArgs) Handles buttonSegmentQA.Click
        ' Goes straight to C3D.Commands rather than through ClassFormBuilder.
        C3D.Commands.segmentqa()
    End Sub

    Private Sub buttonHelp_Click(sender As Object, e As EventArgs) Handles buttonHelp.Click
        ClassFormBuilder.helpform()
    End Sub

End Class
