' Reads a quadrant bearing in degrees, minutes and seconds, a distance and a unit choice, and
' draws one line of that bearing and length from a point the user picks. buttonStart_Click
' validates the input, turns it into an angle in radians counterclockwise from the X axis and a
' length in drawing units, then passes both to drawline. The other handlers select a box's whole
' text on focus or click, so typing replaces it.
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Public Class DBD
    Private Sub DBD_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub buttonStart_Click(sender As Object, e As EventArgs) Handles buttonStart.Click

        ' And evaluates all four checks; if any box is not numeric, nothing is drawn and only this
        ' generic message appears.
        If IsNumeric(txtD.Text) And IsNumeric(txtM.Text) And IsNumeric(txtS.Text) And IsNumeric(txtDist.Text) Then

            Dim D, M, S, deg, dist, angr, metric As Double
            ' Radians per degree (pi / 180), applied once the quadrant angle is known.
            deg = 1.7453292519944444E-02
            D = CDbl(txtD.Text)
            M = CDbl(txtM.Text)
            S = CDbl(txtS.Text)
            dist = CDbl(txtDist.Text)

            ' Only the first failing check is reported, and the bounds are inclusive, so 90
            ' degrees or 60 minutes pass.
            If D < 0 Or D > 90 Then
                MessageBox.Show("Enter valid Degrees")
            ElseIf M < 0 Or M > 60 Then
                MessageBox.Show("Enter valid Minutes")
            ElseIf S < 0 Or S > 60 Then
                MessageBox.Show("Enter valid Seconds")
            ElseIf dist < 0 Then
                MessageBox.Show("Enter valid Distance")
            Else
                Dim bear As Double
                ' Decimal degrees: for 45° 30' 36'', bear = 45 + (30 + 36 / 60) / 60 = 45.51.
                bear = D + (((M + S / 60) / 60))
                ' If neither unit option is checked, metric keeps its default 0 and the line gets
                ' length 0.
                If optionMetric.Checked = True Then
                    metric = 1.0
                ElseIf optionImperial.Checked = True Then
                    metric = 0.3048
                End If

                ' Converts a bearing measured from north or south toward east or west into a
                ' counterclockwise angle from +X: N 30° W gives 120, N 30° E 60, S 30° W 240, S
                ' 30° E 300. With no quadrant checked, angr stays 0, pointing along +X.
                If optionNW.Checked = True Then
                    angr = 90 + bear
                ElseIf optionNE.Checked = True Then
                    angr = 90 - bear
                ElseIf optionSW.Checked = True Then
                    angr = 270 - bear
                ElseIf optionSE.Checked = True Then
                    angr = 270 + bear
                End If
                angr = (angr * deg)
                Dim L1 As Double
                ' Imperial input is scaled by 0.3048, the metres in one foot, so 100 feet becomes
                ' 30.48 units.
                L1 = (dist * metric)

                drawline(angr, L1)
            End If

        Else
            MessageBox.Show("Enter numeric values")

        End If

    End Sub

    ''' <summary>
    ''' ang is in radians and dist in drawing units; the new line lies in model space. The start
    ''' point and the bearing are taken in the current user coordinate system.
    ''' </summary>
    Public Sub drawline(ByVal ang As Object, ByVal dist As Object)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim pr1 As New PromptPointOptions("")
        ' Moves focus from the modeless form to the drawing so the point prompt can take a pick.
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        pr1.Message = vbLf & "Enter the start point of the line: " & vbCrLf
        Dim ppr1 As PromptPointResult = doc.Editor.GetPoint(pr1)
        Dim ptX, ptY As Double
        Dim ppEnd As Point3d
        ' Only an accepted point draws a line.
        If ppr1.Status = PromptStatus.OK Then
            Dim ppStart As Point3d = ppr1.Value
            ' Polar to rectangular: for 120° (about 2.094 rad) and length 10, the offset is about
            ' (-5, 8.66).
            ptX = (Math.Cos(CDbl(ang))) * dist
            ptY = (Math.Sin(CDbl(ang))) * dist
            ' The end point's Z in the user coordinate system is always 0, whatever the start
            ' point's Z is.
            ppEnd = New Point3d(ppStart.X + ptX, ppStart.Y + ptY, 0)
            Using trn As Transaction = db.TransactionManager.StartTransaction()
                ' Changing the database from a modeless form's event needs a document lock; it is
                ' released only after the commit.
                Dim lcmd As DocumentLock = doc.LockDocument()
                Dim tbl As BlockTable = trn.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim rec As BlockTableRecord = trn.GetObject(tbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' GetPoint returns user-coordinate points, so both ends are transformed into world
                ' coordinates before the line is built.
                Dim pline As New Line(ppStart.TransformBy(doc.Editor.CurrentUserCoordinateSystem), ppEnd.TransformBy(doc.Editor.CurrentUserCoordinateSystem))
                rec.AppendEntity(pline)
                trn.AddNewlyCreatedDBObject(pline, True)
                ' Without Commit, disposing the transaction at End Using would discard the new
                ' line.
                trn.Commit()
                lcmd.Dispose()
            End Using
        End If

    End Sub

    Private Sub txtD_Enter(sender As Object, e As EventArgs) Handles txtD.Enter
        txtD.SelectAll()

    End Sub

    Private Sub txtM_Enter(sender As Object, e As EventArgs) Handles txtM.Enter
        txtM.SelectAll()

    End Sub

    Private Sub txtS_Enter(sender As Object, e As EventArgs) Handles txtS.Enter
        txtS.SelectAll()

    End Sub

    Private Sub txtDist_Enter(sender As Object, e As EventArgs) Handles txtDist.Enter
        txtDist.SelectAll()

    End Sub

    Private Sub DBD_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        txtD.SelectAll()


    End Sub

    ''' <summary>
    ''' Each activation reselects the degrees box so a new bearing can be typed straight over it.
    ''' </summary>
    Private Sub DBD_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        txtD.SelectAll()


    End Sub
    Private Sub txtD_Click(sender As Object, e As EventArgs) Handles txtD.Click
        txtD.SelectAll()

    End Sub

    Private Sub txtM_Click(sender As Object, e As EventArgs) Handles txtM.Click
        txtM.SelectAll()

    End Sub

    Private Sub txtS_Click(sender As Object, e As EventArgs) Handles txtS.Click
        txtS.SelectAll()

    End Sub

    Private Sub txtDist_Click(sender As Object, e As EventArgs) Handles txtDist.Click
        txtDist.SelectAll()

    End Sub
End Class
