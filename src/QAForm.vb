' Compares Civil 3D points against a surface and measures survey figure segments, writing each
' result as CSV text. On load, the form fills two drop-downs with the drawing's surfaces and point
' groups, keeping name-to-ObjectId maps so later clicks can reopen the chosen objects. One button
' reports each grouped point's height above the chosen surface, then opens the saved file. The
' other asks for a selection of survey figures, labels every segment longer than 25 units with
' MText on a dedicated layer, and lists those segments. Each action builds its report in memory
' inside a transaction and shows the save dialog only after that transaction ends.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing.Imaging.ImageFormat
Imports System.Drawing.Text.TextRenderingHint
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Internal
Public Class QAForm
    ''' <summary>
    ''' Point group name to ObjectId, filled once on load and read by Button1; a second group with
    ''' the same name would make Add throw.
    ''' </summary>
    Public pgd As New Dictionary(Of String, ObjectId)
    ''' <summary>
    ''' Surface name to ObjectId, filled the same way as pgd, so names must also be unique.
    ''' </summary>
    Public sud As New Dictionary(Of String, ObjectId)
    Private Sub QAForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db = doc.Database
        Dim civilDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        Using tx As Transaction = db.TransactionManager.StartTransaction()
            For Each s As Autodesk.AutoCAD.DatabaseServices.ObjectId In civilDoc.GetSurfaceIds()
                Dim surface As Autodesk.Civil.DatabaseServices.Surface = tx.GetObject(s, OpenMode.ForRead)
                comboSurfaces.Items.Add(surface.Name)
                sud.Add(surface.Name, s)
            Next
            For Each s As Autodesk.AutoCAD.DatabaseServices.ObjectId In civilDoc.PointGroups
                Dim pointGroup As Autodesk.Civil.DatabaseServices.PointGroup = tx.GetObject(s, OpenMode.ForRead)
                comboPG.Items.Add(pointGroup.Name)
                pgd.Add(pointGroup.Name, s)
            Next
        End Using
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db = doc.Database
        Dim civilDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        Dim savefolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim filetext As String = "AU Point,Code,Delta" + vbCrLf
        ' Validation uses the combo text, so text typed into a box that matches no loaded name is
        ' rejected before any object is opened.
        If (Not sud.ContainsKey(comboSurfaces.Text) Or Not pgd.ContainsKey(comboPG.Text)) Then MessageBox.Show("Please select a Surface and a Point Group.") : Exit Sub
        Using tx As Transaction = db.TransactionManager.StartTransaction()

            Dim pointGroup As Autodesk.Civil.DatabaseServices.PointGroup = tx.GetObject(pgd.Item(comboPG.Text), OpenMode.ForRead)
            ' Refreshes the group's membership before its point numbers are read, so the report
            ' reflects the current points.
            pointGroup.Update()
            Dim surface As Autodesk.Civil.DatabaseServices.Surface = tx.GetObject(sud.Item(comboSurfaces.Text), OpenMode.ForRead)
            For Each i As Integer In pointGroup.GetPointNumbers()
                Dim cp As Autodesk.Civil.DatabaseServices.CogoPoint = tx.GetObject(civilDoc.CogoPoints.GetPointByPointNumber(i), OpenMode.ForRead)
                Try
                    ' FindElevationAtXY throws when the point lies outside the surface, which
                    ' sends that point to the Catch line instead of the CSV row.
                    Dim s As Double = surface.FindElevationAtXY(cp.Easting, cp.Northing)
                    ' Delta is point minus surface, so a positive value means the point is above
                    ' it; for example, 101.25 against 100.5004 gives 0.7496, written as 0.75.
                    filetext += String.Format("{0},{1},{2}", cp.PointNumber, cp.RawDescription, Math.Round(cp.Elevation - s, 3)) + vbCrLf
                Catch
                    filetext += "Point " & cp.PointNumber & " is not on the DTM." + vbCrLf
                End Try
            Next
        End Using

        Dim saveFileDialog As SaveFileDialog = New SaveFileDialog()
        saveFileDialog.Filter = "CSV|*.csv"
        saveFileDialog.Title = "Surface Audit Report File"
        saveFileDialog.InitialDirectory = savefolder
        saveFileDialog.ShowDialog()
        ' Cancelling the dialog leaves FileName empty, so nothing is written.
        If saveFileDialog.FileName = "" Then Exit Sub
        Try
            Using outfile As New IO.StreamWriter(saveFileDialog.FileName)
                outfile.Write(filetext)
                MessageBox.Show("Created file: " & saveFileDialog.FileName)
                ' The form closes after the confirmation, and the file is then opened with its
                ' associated program; a failure in writing or opening shows the same message.
                Me.Close()
            End Using
            System.Diagnostics.Process.Start(saveFileDialog.FileName)
        Catch
            MessageBox.Show("Unable to write file.")
        End Try

    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' Focus goes to the drawing so the selection prompt in segmentqa is answered there rather
        ' than in the form.
        Utils.SetFocusToDwgView()
        segmentqa()
    End Sub
    Public Sub segmentqa()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db = doc.Database
        Dim civildoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim filetext As String = "Layer,Length,Northing,Easting" + vbCrLf
        ' The lock is needed because this runs from a form event and the transaction adds MText to
        ' model space.
        Using doclock As DocumentLock = doc.LockDocument
            Using tx As Transaction = db.TransactionManager.StartTransaction
                Dim bt As BlockTable = tx.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr1 As BlockTableRecord = tx.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim pso As New PromptSelectionOptions()
                Dim psr As PromptSelectionResult = doc.Editor.GetSelection(pso)
                ' Cancelling the selection leaves without committing, so no labels are kept and no
                ' report is offered.
                If (psr.Status <> PromptStatus.OK) Then Exit Sub
                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In psr.Value.GetObjectIds
                    ' Objects that are not survey figures are noted by layer in the report and
                    ' skipped.
                    Dim surveyFigure As Autodesk.Civil.DatabaseServices.SurveyFigure = TryCast(tx.GetObject(id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.SurveyFigure)
                    If surveyFigure Is Nothing Then
                        Dim en As Autodesk.AutoCAD.DatabaseServices.Entity = tx.GetObject(id, OpenMode.ForRead)
                        filetext += "Object is not a Survey Figure: " & en.Layer & vbCrLf
                        Continue For
                    End If
                    ' Only figures whose base curve is a Polyline3d are measured; any other curve
                    ' type is reported and skipped.
                    Dim pl3d As Autodesk.AutoCAD.DatabaseServices.Polyline3d = TryCast(surveyFigure.BaseCurve, Autodesk.AutoCAD.DatabaseServices.Polyline3d)
                    If pl3d Is Nothing Then
                        Dim en As Autodesk.AutoCAD.DatabaseServices.Entity = tx.GetObject(id, OpenMode.ForRead)
                        filetext += "Could not get 3dpolyline from Survey Figure: " & en.Layer & vbCrLf
                        Continue For
                    End If
                    Dim Start_Param As Double = pl3d.StartParam
                    Dim End_Param As Double = pl3d.EndParam
                    ' Vertex parameters are whole numbers, so each step is one segment; the guard
                    ' skips the last parameter so i + 1 stays in range, giving segments 0-1, 1-2
                    ' and 2-3 for parameters 0 to 3.
                    For i As Double = Start_Param To End_Param Step 1
                        If Not i = End_Param Then
                            Dim start_Point As Point3d = pl3d.GetPointAtParameter(i)
                            Dim end_point As Point3d = pl3d.GetPointAtParameter(i + 1)
                            ' Length is horizontal only, Z is ignored; from (0,0) to (30,40) it is
                            ' 50, which exceeds 25 and gets a label.
                            Dim distance As Double = Math.Round(((start_Point.X - end_point.X) ^ 2 + (start_Point.Y - end_point.Y) ^ 2) ^ 0.5, 3)
                            If distance > 25 Then
                                ' The label sits at the segment's midpoint, flattened to Z = 0.
                                Dim location As Point3d = New Point3d((start_Point.X + end_point.X) / 2, (start_Point.Y + end_point.Y) / 2, 0)
                                Dim dbtext As Autodesk.AutoCAD.DatabaseServices.MText = New Autodesk.AutoCAD.DatabaseServices.MText
                                dbtext.Height = 3
                                ' Layer makes sure the layer exists before it is assigned, once
                                ' for each label.
                                dbtext.Layer = Layer("QASegments")
                                dbtext.Contents = distance
                                dbtext.Location = location
                                dbtext.Attachment = AttachmentPoint.MiddleCenter
                                btr1.AppendEntity(dbtext)
                                tx.AddNewlyCreatedDBObject(dbtext, True)
                                ' Northing is written from Y and Easting from X, matching the
                                ' header.
                                filetext += String.Format("{0},{1},{2},{3}", surveyFigure.Layer, distance, location.Y, location.X) + vbCrLf
                            End If
                        End If
                    Next
                Next
                ' Committing keeps the labels; the report is saved only after the lock is
                ' released.
                tx.Commit()
            End Using
        End Using

        Dim saveFileDialog As SaveFileDialog = New SaveFileDialog()
        saveFileDialog.Filter = "CSV|*.csv"
        saveFileDialog.Title = "Surface Line Segment Report File"
        saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        saveFileDialog.ShowDialog()
        If saveFileDialog.FileName = "" Then Exit Sub
        Try
            Using outfile As New IO.StreamWriter(saveFileDialog.FileName)
                outfile.Write(filetext)
                MessageBox.Show("Created file: " & saveFileDialog.FileName)
            End Using
        Catch
            MessageBox.Show("Unable to write file.")
        End Try
    End Sub
    ''' <summary>
    ''' Creates the named layer with default properties if it is missing and returns the name
    ''' unchanged, so the call can be used inline as a property value. It takes its own lock and
    ''' transaction, which nest inside the ones held by segmentqa.
    ''' </summary>
    Function Layer(ByVal NewLayerName As String) As String
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using doclock As DocumentLock = doc.LockDocument
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = doc.Editor
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database
            Using tx As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction
                Dim lt As Autodesk.AutoCAD.DatabaseServices.LayerTable = tx.GetObject(db.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
                If Not lt.Has(NewLayerName) Then
                    Dim ltr As New Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
                    ltr.Name = NewLayerName
                    ' The table is opened for write only when a layer must be added.
                    lt.UpgradeOpen()
                    lt.Add(ltr)
                    tx.AddNewlyCreatedDBObject(ltr, True)
                End If
                tx.Commit()
            End Using
        End Using
        Layer = NewLayerName
    End Function

End Class
