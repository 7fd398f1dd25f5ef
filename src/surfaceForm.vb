' Lets the user pick a Civil 3D surface in the active drawing and returns its ObjectId. On load,
' each surface is read in one transaction, and its name fills both the list and a name-to-id map.
' The first button looks up the chosen name, sets an OK result and OID, then closes. The second
' button only closes.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class surfaceForm
    Public OID As ObjectId
    Public d As New Dictionary(Of String, ObjectId)

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' If the text matches no loaded name, the form stays open and OID stays unset.
        If Not Me.d.ContainsKey(Me.listSurfaces.Text) Then Return
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OID = Me.d.Item(Me.listSurfaces.Text)
        Me.Close()
    End Sub

    Private Sub surfaceForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim cdoc = CivilApplication.ActiveDocument
        Dim s As Surface
        Dim soid As ObjectId
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For Each soid In cdoc.GetSurfaceIds
                s = tr.GetObject(soid, OpenMode.ForRead)
                Me.listSurfaces.Items.Add(s.Name)
                ' A second surface with an already loaded name makes Dictionary.Add throw.
                Me.d.Add(s.Name, soid)
            Next
        End Using

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()

    End Sub

End Class
