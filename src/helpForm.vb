''' <summary>
''' Lists the plug-in's commands, one line each.
''' </summary>
Public Class helpForm

    ''' <summary>
    ''' The help text is fixed here and built on each load of the form, so adding a command to the
    ''' plug-in means adding its line to this array by hand.
    ''' </summary>
    Private Sub helpForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' vbCrLf is the Windows line break, so in a multiline text box each entry shows on its own
        ' line. The last two entries each list two commands on one line, separated by a period.
        ' The qa entry also describes the Segment QA button.
        txtHelp.Text = String.Join(vbCrLf, {
            "mto - opens the MTO tool window.",
            "mtogrid - draws a boundary from picked points with labelled grid lines at an interval.",
            "rpts - turns picked points, text and leaders to follow an alignment.",
            "rallpts - turns every point within an offset of an alignment to follow it.",
            "stapts - writes each point's station and offset into its Station and Offset properties.",
            "xtxt - turns points described TX:... into text.",
            "checkcl - lists and marks the points of a group that lie off an alignment.",
            "staoff - writes the station and offset of a group's points to a CSV report.",
            "consp - writes the spacing of a group's points along an alignment to a CSV report.",
            "dbd - draws a line from a bearing and a distance.",
            "gps - tracks a GPS receiver on the drawing.",
            "fri - places imagery tiles for a picked area.",
            "impmos - downloads an exported image for a picked corner.",
            "topcon - imports points and leaders from a survey file.",
            "qa - reports point elevations against a surface; Segment QA labels long figure segments.",
            "pqa - reports points against a surface and the nearest survey figure.",
            "testqa - audits a figure against crossing figures and a surface.",
            "surf - creates a surface from survey figures.",
            "pqazaz - draws a line from point 1 to the nearest survey figure.",
            "test - writes an alignment's stations to StationOffset.txt.",
            "mtopipes - lays pipes along survey figures.",
            "listlayout - lists the layouts. fixlayout - removes the PDF layout.",
            "impDraw - copies a drawing's objects into this one. sidedb - opens and saves a side drawing."})
    End Sub

End Class
