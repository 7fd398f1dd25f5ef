' Checks COGO points against a chosen Civil 3D alignment and flags any point whose offset from it
' is beyond a typed tolerance. On load, the form fills the alignment and point group lists and
' records each group's ObjectId in pgd by name. The check button finds the alignment through
' AlignmentbyName and walks the chosen group's points. It lists each out-of-tolerance point by
' station, offset and number, and draws a circle and offset label for it in model space. Selecting
' a listed row reads back the point number and zooms the view to that point.
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices

Public Class CheckCLForm
    Private alignname As String
    ''' <summary>
    ''' Maps point group name to ObjectId, filled on load; Button1_Click looks the chosen group up
    ''' here, so a name typed into comboPG that is not a key is rejected.
    ''' </summary>
    Public pgd As New Dictionary(Of String, ObjectId)

    ''' <summary>
    ''' Returns the station, formatted with any station equations, and the offset rounded to three
    ''' places, e.g. 4.12749 becomes 4.127, for the point at northing n and easting e; if the Civil
    ''' call throws, nothing is returned.
    ''' </summary>
    Private Function StationOffset(ByVal align, ByVal n, ByVal e) As StationOffsetObject

        Dim alignment As Alignment
        Dim station As Double
        Dim offset As Double

        Dim stoobj As New StationOffsetObject
        ' Opened before AlignmentbyName so the alignment it returns stays usable until this
        ' transaction ends.
        Using tx As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
        alignment = AlignmentbyName(align)

        Try
            '   Calculate the station and offset for the point
            alignment.StationOffset(e, n, station, offset)
            stoobj.Station = alignment.GetStationStringWithEquations(station)

            stoobj.Offset = Math.Round(offset, 3)

            Return stoobj

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
        End Using

    End Function

  ''' <summary>
  ''' If several alignments share the name, the last one found is returned. If none match, Nothing
  ''' is returned. Its transaction is committed into the caller's, so call this inside an open
  ''' transaction and use the alignment before that one ends.
  ''' </summary>
  Private Function AlignmentbyName(ByVal name As String)

    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim db As Database = doc.Database
    'Sets the current civil document
    Dim civildoc As CivilDocument = CivilApplication.ActiveDocument

    'Find specific alignment id based on chosen text
    Using tx As Transaction = db.TransactionManager.StartTransaction()
      For Each alignmentId As ObjectId In civildoc.GetAlignmentIds
        Dim CLAlign As Alignment = tx.GetObject(alignmentId, OpenMode.ForRead)
        If CLAlign.Name = name Then
          AlignmentbyName = CLAlign
        End If
      Next
      tx.Commit()
    End Using

  End Function

    Private Sub CheckCLForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '----------------------
        Dim docMgr As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        Dim doc As Document = docMgr.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim civildoc As CivilDocument = CivilApplication.ActiveDocument
        Dim idcAlignment As ObjectIdCollection = civildoc.GetAlignmentIds
        '-----------------------
        Using tx As Transaction = db.TransactionManager.StartTransaction
            ' Each group name goes to both comboPG and pgd; Dictionary.Add throws on a repeated
            ' key, so two groups sharing a name would stop the load partway.
            For Each pgID As ObjectId In civildoc.PointGroups
                Dim pg As PointGroup = tx.GetObject(pgID, OpenMode.ForRead)
                comboPG.Items.Add(pg.Name)
                pgd.Add(pg.Name, pgID)
            Next

            ' Only names are listed; the check later finds the alignment again by name.
            For Each alID As ObjectId In idcAlignment
                Dim solAlign As Alignment = tx.GetObject(alID, OpenMode.ForRead)
                ComboBox1.Items.Add(solAlign.Name)
            Next
        End Using

    End Sub

  Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

    ' FocusedItem is Nothing when the list is empty or was just cleared, leaving no point to zoom
    ' to.
    If ListView1.FocusedItem Is Nothing Then
      Exit Sub
    End If

    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim db As Database = doc.Database

    Dim civildoc As CivilDocument = CivilApplication.ActiveDocument
    Dim cpt As CogoPoint

    Using tx As Transaction = db.TransactionManager.StartTransaction
      ' Column 2 holds the point number written by Button1_Click (station, offset, number), parsed
      ' as unsigned to find the COGO point.
      cpt = tx.GetObject(civildoc.CogoPoints.GetPointByPointNumber(CUInt(ListView1.Items(ListView1.FocusedItem.Index).SubItems(2).Text)), OpenMode.ForRead)

    System.Diagnostics.Debug.WriteLine("---2")

    Try
      ' A 15 by 15 drawing-unit view centred on the point's plan position zooms in on it.
      Dim vtr1 As New ViewTableRecord
      vtr1.CenterPoint = New Point2d(cpt.Easting, cpt.Northing)
      vtr1.Width = 15
      vtr1.Height = 15

      doc.Editor.SetCurrentView(vtr1)

    Catch ex As Autodesk.AutoCAD.Runtime.Exception

    End Try
    End Using

    System.Diagnostics.Debug.WriteLine("---3")

  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '----------------------
        Dim offset As Double
        Dim station As Double
        Dim alignment As alignment

        ' Results from an earlier run are cleared before checking again.
        ListView1.Items.Clear()
        alignname = ComboBox1.Text
        '-------------------------
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim civildoc As CivilDocument = CivilApplication.ActiveDocument

      Using tx As Transaction = db.TransactionManager.StartTransaction
        '-----------
        If ComboBox1.Text <> "" Then
            alignment = AlignmentbyName(alignname)
        End If
      '-------------
          ' The check needs a listed alignment and point group, and a tolerance that is a number.
          If alignment Is Nothing Or Not pgd.ContainsKey(comboPG.Text) Then MessageBox.Show("Please select an Alignment and a Point Group.") : Exit Sub
          ' Only checks that the tolerance parses; the value itself is read again for each point
          ' below.
          If Not Double.TryParse(txtTolerance.Text, Nothing) Then MessageBox.Show("Input invalid.") : Exit Sub
          Dim pg As PointGroup = tx.GetObject(pgd.Item(comboPG.Text), OpenMode.ForRead)
          ' Brings the group's point list up to date before its numbers are read.
          pg.Update()
          For Each pn As Integer In pg.GetPointNumbers
              Dim pt As CogoPoint = tx.GetObject(civildoc.CogoPoints.GetPointByPointNumber(pn), OpenMode.ForRead)
              Try

                  alignment.StationOffset(pt.Easting, pt.Northing, station, offset)
              Catch
                  ' A point that the alignment cannot take has no offset to check.
                  Continue For
              End Try

              Dim AbsOffset As Double = CDbl(txtTolerance.Text)

              ' For example, tolerance 0.05 and offset -0.072 give 0.072 > 0.05, so the point is
              ' flagged; an offset exactly equal to the tolerance is not.
              If Math.Abs(offset) > AbsOffset Then
                  ' Writing to model space from a form event needs the document locked; each
                  ' flagged point gets its own inner transaction, committed into tx and kept only
                  ' when tx commits.
                  Using dl As DocumentLock = doc.LockDocument
                      Using tx2 As Transaction = db.TransactionManager.StartTransaction
                          ' The column order station, offset, point number is what
                          ' ListView1_SelectedIndexChanged relies on when it reads the number
                          ' back.
                          Dim lvi As New ListViewItem({Math.Round(station, 3), Math.Round(offset, 3), pt.PointNumber})
                          ListView1.Items.Add(lvi)
                          '-----------------------------
                          Dim bt As BlockTable = tx2.GetObject(db.BlockTableId, OpenMode.ForRead)
                          Dim btr As BlockTableRecord = tx2.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                          Dim circle As New Circle
                          circle.Center = New Point3d(pt.Easting, pt.Northing, 0)
                          ' The radius equals the tolerance, so the circle marks how far the
                          ' alignment may lie from the point.
                          circle.Radius = AbsOffset

                          btr.AppendEntity(circle)
                          tx2.AddNewlyCreatedDBObject(circle, True)
                          Dim ntxt As New DBText
                          ntxt.Position = New Point3d(pt.Easting, pt.Northing, 0)
                          ntxt.Height = 2
                          ' The label shows the signed offset to three places at height 2,
                          ' anchored at the point.
                          ntxt.TextString = Math.Round(offset, 3)

                          btr.AppendEntity(ntxt)
                          tx2.AddNewlyCreatedDBObject(ntxt, True)
                          '-----------------------------
                          tx2.Commit()
                      End Using
                  End Using
              End If
          Next
          ' Committing the outer transaction keeps the drawn circles and labels; leaving by Exit
          ' Sub above ends it uncommitted.
          tx.Commit()
      End Using
      doc.Editor.WriteMessage("Done checking centreline.")
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' A list from a previous alignment no longer matches the new choice.
        ListView1.Items.Clear()
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub txtTolerance_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTolerance.KeyPress
        ' Lets through backspace (8), the period (46) and digits 0 to 9 (48 to 57); every other
        ' key is swallowed by setting Handled.
        If (Asc(e.KeyChar) <> 8) Then
            If (Asc(e.KeyChar) <> 46) Then

                If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) Then
                    e.Handled = True
                End If
            End If

        End If
    End Sub
End Class
