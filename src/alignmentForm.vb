' Lets the user pick one alignment of the active Civil document by name and exposes its ObjectId
' in OID once OK is chosen; the load handler must fill the name-to-id map that OK reads.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.ApplicationServices

Public Class alignmentForm
    Public OID As ObjectId
    Public d As New Dictionary(Of String, ObjectId)
    Private Sub buttonOk_Click(sender As Object, e As EventArgs) Handles buttonOk.Click
        ' Typed text that matches no listed name leaves the dialog open and OID unset.
        If Not d.ContainsKey(listAlignments.Text) Then Return
        Me.DialogResult = DialogResult.OK
        OID = d(listAlignments.Text)
        Me.Close()
    End Sub

    Private Sub alignmentForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim hCurDoc As CivilDocument = CivilApplication.ActiveDocument

        Using tr As Transaction = db.TransactionManager.StartTransaction

            For Each id As ObjectId In hCurDoc.GetAlignmentIds
                Dim alignmentObj As Alignment = tr.GetObject(id, OpenMode.ForRead)
                listAlignments.Items.Add(alignmentObj.Name)
                ' Two alignments sharing one name make Add throw on the second.
                d.Add(alignmentObj.Name, id)
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Closes without setting OID or an OK result.
    ''' </summary>
    Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub
End Class
