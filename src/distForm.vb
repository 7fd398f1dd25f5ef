' Builds a Civil 3D dialog that exports the points of a chosen point group to CSV, listing each
' point's station along a chosen alignment, its point number and its raw description, ordered by
' station. On load it fills both combo boxes from the active drawing and records name-to-ObjectId
' maps, which the create handler reads back by the combo text. The output path starts as a desktop
' CSV named after the drawing and can be changed through a save dialog. After a write attempt the
' file is opened and the form closes.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class distForm


    ''' <summary>
    ''' Name-to-id maps filled on load. Dictionary.Add throws on a repeated name, which would stop
    ''' the load.
    ''' </summary>
    Public pgd As New Dictionary(Of String, ObjectId)
    Public ald As New Dictionary(Of String, ObjectId)
    Public desktop As String
    Public ftString As String

    Private Sub distForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        desktop = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim fileName As String = IO.Path.GetFileNameWithoutExtension(doc.Name)
        ' For example, a drawing named Site.dwg gives Desktop\Site.csv.
        txtFN.Text = desktop & "\" & fileName & ".csv"
        Dim cDoc As CivilDocument = CivilApplication.ActiveDocument

        Dim pointGroupId As ObjectId
        Dim pointGroup As Autodesk.Civil.DatabaseServices.PointGroup
        Dim alId As ObjectId
        Dim align As Autodesk.Civil.DatabaseServices.Alignment
        Using trans As Transaction = db.TransactionManager.StartTransaction
            For Each pointGroupId In cDoc.PointGroups
                pointGroup = trans.GetObject(pointGroupId, OpenMode.ForRead)
                comboPG.Items.Add(pointGroup.Name)
                pgd.Add(pointGroup.Name, pointGroupId)
            Next

            For Each alId In cDoc.GetAlignmentIds
                align = trans.GetObject(alId, OpenMode.ForRead)
                comboAlign.Items.Add(align.Name)
                ald.Add(align.Name, alId)
            Next
        End Using


    End Sub

    Private Sub buttonChange_Click(sender As Object, e As EventArgs) Handles buttonChange.Click
        Dim SaveFileDialog As New SaveFileDialog
        SaveFileDialog.Filter = "csv|*.csv"
        SaveFileDialog.Title = "Distance Report File"
        SaveFileDialog.InitialDirectory = desktop
        SaveFileDialog.ShowDialog()
        ' FileName stays empty when the dialog is cancelled, so the current path is kept.
        If SaveFileDialog.FileName <> "" Then
            txtFN.Text = SaveFileDialog.FileName
        End If

    End Sub

    Protected Overridable Sub buttonCreate_Click(sender As Object, e As EventArgs) Handles buttonCreate.Click
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim cDoc As CivilDocument = CivilApplication.ActiveDocument
        Dim align As Autodesk.Civil.DatabaseServices.Alignment
        Dim pointGroup As Autodesk.Civil.DatabaseServices.PointGroup


        ' The lookups below need the combo text to match a listed name exactly; otherwise the
        ' window stays open for a selection.
        If Not ald.ContainsKey(comboAlign.Text) Or Not pgd.ContainsKey(comboPG.Text) Then
            MessageBox.Show("Please select an Alignment and a Point Group.")
            Exit Sub
        Else

            Using trans As Transaction = db.TransactionManager.StartTransaction
                align = trans.GetObject(ald(comboAlign.Text), OpenMode.ForRead)

            End Using
            Dim list As New List(Of Object)


            Using trans As Transaction = db.TransactionManager.StartTransaction
                Dim station As Double
                Dim offset As Double

                Dim point As Autodesk.Civil.DatabaseServices.CogoPoint

                align = trans.GetObject(ald(comboAlign.Text), OpenMode.ForRead)

                pointGroup = trans.GetObject(pgd(comboPG.Text), OpenMode.ForRead)

                ' The group's point numbers are resolved one by one through the drawing's COGO
                ' point collection.
                Dim listP As UInt32() = pointGroup.GetPointNumbers
                For i As Integer = 0 To listP.Length - 1
                    Dim p As Integer = listP(i)
                    point = trans.GetObject(cDoc.CogoPoints.GetPointByPointNumber(p), OpenMode.ForRead)
                    Try

                        ' Points that the alignment cannot project make StationOffset throw. The
                        ' empty Catch leaves them out of the report.
                        align.StationOffset(point.Easting, point.Northing, station, offset)
                        ' Each row has five slots, and the last two stay Nothing. Only station,
                        ' number and description are written.
                        list.Add(New Object(4) {station, point.PointNumber, point.RawDescription, Nothing, Nothing})

                    Catch

                    End Try
                Next
            End Using

            ' Sorts ascending by station through a late-bound CompareTo on the boxed Double, so
            ' the distance column below measures consecutive stations.
            list.Sort(Function(x, y) x(0).CompareTo(y(0)))
            Try
                Using writer As New System.IO.StreamWriter(txtFN.Text)
                    ' The first line is the drawing name, followed by one row per point.
                    writer.Write(doc.Name & vbNewLine)
                    Dim last As Object = Nothing
                    For Each l In list
                        writer.Write(l(0) & "," & l(1) & "," & l(2) & ",")
                        If last IsNot Nothing Then
                            ' The fourth column is the station gap to the previous row, rounded to
                            ' three decimals. For example, stations 10.0 and 25.4567 give 15.457.
                            ' The first row leaves it empty.
                            writer.Write(Math.Round(l(0) - last(0), 3) & vbNewLine)
                        Else
                            writer.Write(vbNewLine)


                        End If

                        last = l
                    Next
                End Using
                MessageBox.Show("Created file: " & txtFN.Text)
                ' Opens the CSV with whatever application is associated with the extension.
                Process.Start(txtFN.Text)
            Catch
                ' An exception from Process.Start after a successful write also reaches this
                ' message.
                MessageBox.Show("Unable to write file.")
            End Try
        End If
        ' The form closes whether or not the write succeeded. Only the selection check above keeps
        ' it open.
        Me.Close()


    End Sub




End Class
