' Adds Civil 3D and AutoCAD commands that work on the active drawing. One routine labels survey
' figure segments longer than a threshold and saves a CSV report. Other commands draw a northing
' and easting grid clipped to a picked boundary, turn point descriptions into MText, and rotate
' points, text and leaders to an alignment's bearing. Another writes a point's station and offset
' into its user-defined properties. Most routines follow the same path: get the active document,
' open model space for write inside a transaction, and create layers on demand through Layer,
' which starts its own transaction nested in the caller's. The alignment commands take an ObjectId
' from SelectAlignment and reopen the alignment in a new transaction before using it, and Project
' rebuilds its coordinate transform from the drawing's current zone on every call.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports OSGeo.MapGuide
Imports system.Diagnostics
Imports Region = Autodesk.AutoCAD.DatabaseServices.Region
Imports System.Environment
Imports System.IO
Imports Autodesk.AutoCAD.Geometry
Namespace C3D
'This is the class for managing commands in Civil3d
Public Class Commands
    Dim workingpath As String
    ''' <summary>
    ''' Makes sure a layer with this name exists, adding one with default properties if it is
    ''' missing, and returns the same name so callers can assign the result straight to
    ''' Entity.Layer. When called while another transaction is open, this transaction nests inside
    ''' it.
    ''' </summary>
    Shared Function Layer(NewLayerName As String) As String
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim docLock As DocumentLock = doc.LockDocument
        Using docLock
            Dim ed As Editor = doc.Editor
            Dim db As Database = doc.Database
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim layerTable As LayerTable
                layerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead, False)
                If layerTable.Has(NewLayerName) = False Then
                    Dim layerTableRecord As New LayerTableRecord
                    layerTableRecord.Name = NewLayerName
                    ' The table was opened ForRead so that the usual case of an existing layer
                    ' needs no write access; it is upgraded only when a record must be added.
                    layerTable.UpgradeOpen()
                    layerTable.Add(layerTableRecord)
                    ' Registers the new record with the transaction so it is committed or
                    ' discarded together with it.
                    tr.AddNewlyCreatedDBObject(layerTableRecord, True)
                End If
                tr.Commit()
            End Using
        End Using
        Return NewLayerName
    End Function
    ''' <summary>
    ''' Asks for a maximum length and a selection, then walks each selected survey figure's 3D
    ''' polyline segment by segment. Every segment longer than the limit gets an MText label at its
    ''' midpoint and a CSV row. Objects that are not figures, or figures without a Polyline3d base
    ''' curve, add a message line to the same report text instead.
    ''' </summary>
    Shared Sub segmentqa()

        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        ' Message lines for rejected objects are added to this same text, so the file mixes CSV
        ' rows with free-text lines.
        Dim reportstring = "Layer,Length,Northing,Easting" + vbNewLine
        Dim maxlen As Double = acDoc.Editor.GetDouble(New Autodesk.AutoCAD.EditorInput.PromptDoubleOptions("Enter max length: ")).Value
        Using acLckDoc As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim acBlockTbl As BlockTable, acBlockTblRec As BlockTableRecord
                acBlockTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                ' Model space is opened for write once, so every label created in the loop can be
                ' appended to it.
                acBlockTblRec = acTrans.GetObject(acBlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim PSR As PromptSelectionResult = acDoc.Editor.GetSelection(New PromptSelectionOptions)
                ' On a cancelled selection the routine exits before any label exists, and the
                ' transaction is disposed without a commit.
                If PSR.Status <> PromptStatus.OK Then
                    Exit Sub
                End If
                Dim srfs = PSR.Value.GetObjectIds
                For i As Integer = 0 To srfs.Length - 1
                    Dim id As ObjectId = srfs(i)
                    ' TryCast returns Nothing for entities that are not survey figures instead of
                    ' throwing, which routes them to the report message.
                    Dim SF As SurveyFigure = TryCast(acTrans.GetObject(id, OpenMode.ForRead), SurveyFigure)
                    If SF Is Nothing Then
                        Dim obj As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(id, OpenMode.ForRead)
                        reportstring += "Object is not a Survey Figure: " + obj.Layer + vbNewLine
                    Else
                        ' Only figures whose BaseCurve is a Polyline3d are measured; any other
                        ' curve type is reported by layer.
                        Dim SFpline = TryCast(SF.BaseCurve, Polyline3d)
                        If SFpline Is Nothing Then
                            Dim obj As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(id, OpenMode.ForRead)
                            reportstring += "Could not get 3dpolyline from Survey Figure: " + obj.Layer + vbNewLine
                        Else
                            Dim etp As Double = SFpline.EndParam
                            Dim stp As Double = SFpline.StartParam

                            ' The loop treats vertices as sitting at whole parameter values one
                            ' apart, so a four-vertex open polyline with parameters 0 to 3 yields
                            ' the segments 0-1, 1-2 and 2-3.
                            For ii As Double = stp To etp
                                ' The last parameter is skipped because no vertex follows it.
                                If ii <> etp Then
                                    Dim pt1 As Point3d = SFpline.GetPointAtParameter(ii)
                                    Dim pt2 As Point3d = SFpline.GetPointAtParameter(ii + 1)
                                    ' The length is horizontal only and rounded to 3 decimals
                                    ' before the comparison, so (0,0,5) to (3,4,9) measures 5.000
                                    ' whatever the change in elevation.
                                    Dim dist = Math.Round((((pt1.X - pt2.X) ^ 2 + (pt1.Y - pt2.Y) ^ 2) ^ 0.5), 3)
                                    If dist > maxlen Then
                                        ' The label sits at the segment midpoint with Z forced to
                                        ' 0.
                                        Dim locpt As New Point3d((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2, 0)
                                        Dim ntxt As New MText
                                        ntxt.Height = 3
                                        ' Layer runs for every label, but once QASegments exists
                                        ' each call only checks the table.
                                        ntxt.Layer = Layer("QASegments")
                                        ntxt.Contents = dist
                                        ntxt.Location = locpt
                                        ntxt.Attachment = AttachmentPoint.MiddleCenter
                                        acBlockTblRec.AppendEntity(ntxt)
                                        acTrans.AddNewlyCreatedDBObject(ntxt, True)
                                        ' Each row holds the layer, the rounded length, then the
                                        ' midpoint's Y as northing and X as easting, in the
                                        ' header's order.
                                        reportstring += String.Format("{0},{1},{2},{3}", SF.Layer, dist, locpt.Y, locpt.X) + vbNewLine
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                ' The commit happens before the save dialog, so the labels stay in the drawing
                ' even if the user declines to save the report.
                acTrans.Commit()
            End Using
        End Using
        'process complete, write the files
        Dim savefile As SaveFileDialog = New SaveFileDialog
        savefile.Filter = "CSV|*.csv"
        savefile.Title = "Surface Line Segment Report File"
        savefile.InitialDirectory = GetFolderPath(SpecialFolder.Desktop)
        savefile.ShowDialog()
        ' Cancelling the dialog leaves FileName empty, so no file is written.
        If savefile.FileName = "" Then
            Exit Sub
        End If
        ' Any failure to create or write the file shows one generic message; the drawing changes
        ' are already committed at this point.
        Try
            Using sw As New StreamWriter(savefile.FileName)
                sw.Write(reportstring)
                MessageBox.Show("Created file: " & savefile.FileName)
            End Using
        Catch
            MessageBox.Show("Unable to write file.")
        End Try

    End Sub
    ''' <summary>
    ''' Shows alignmentForm as an AutoCAD modal dialog and returns its OID when the dialog closes
    ''' with OK. Otherwise the function ends without a Return and gives back the default ObjectId,
    ''' which callers test with `&lt;&gt; Nothing`.
    ''' </summary>
    Shared Function SelectAlignment() As ObjectId
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim alignform As New alignmentForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(alignform)
        If alignform.DialogResult = DialogResult.OK Then
            Return alignform.OID
        End If
    End Function
    ''' <summary>
    ''' Works like SelectAlignment but with surfaceForm: it returns OID on OK and the default
    ''' ObjectId otherwise.
    ''' </summary>
    Shared Function SelectSurface() As ObjectId
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim Form As New surfaceForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Form)
        If Form.DialogResult = DialogResult.OK Then
            Return Form.OID
        End If
    End Function

    ''' <summary>
    ''' Prompts for a grid interval and boundary points, then draws the closed boundary. Horizontal
    ''' and vertical scan lines at whole multiples of the interval are intersected with the
    ''' boundary, each crossing gets a coordinate label, and the pieces inside the boundary become
    ''' grid lines on MT-G-GRID.
    ''' </summary>
    <CommandMethod("mtogrid")> _
    Shared Sub grid()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        Dim GPI As Autodesk.AutoCAD.EditorInput.PromptIntegerOptions
        GPI = New Autodesk.AutoCAD.EditorInput.PromptIntegerOptions("Enter interval:")
        Dim PIR As Autodesk.AutoCAD.EditorInput.PromptIntegerResult
        ' The loop exits only on an OK status; any other status, Esc included, prints the message
        ' and prompts again.
        Do
            PIR = acDoc.Editor.GetInteger(GPI)
            If Not PIR.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                acDoc.Editor.WriteMessage("Please enter a whole number...")
            Else
                Exit Do
            End If
        Loop
        Dim interval As Integer = PIR.Value
        'ask pick points
        Dim pline = New Polyline
        Dim pr As PromptPointResult = acDoc.Editor.GetPoint(New Autodesk.AutoCAD.EditorInput.PromptPointOptions("Start Point:"))
        Dim pprev As Point3d = pr.Value
        ' If the first pick is cancelled, the command exits before anything is drawn or locked.
        If pr.Status = PromptStatus.OK Then pline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(pr.Value.X, pr.Value.Y), 0, 0, 0) Else Exit Sub
        ' The outline is shown as a transient graphic while points are picked; it is not in the
        ' database until the transaction below.
        Autodesk.AutoCAD.GraphicsInterface.TransientManager.CurrentTransientManager.AddTransient(pline, Autodesk.AutoCAD.GraphicsInterface.TransientDrawingMode.DirectShortTerm, 0, New Autodesk.AutoCAD.Geometry.IntegerCollection())
        While True
            Dim pops As New Autodesk.AutoCAD.EditorInput.PromptPointOptions("Next Point (Esc to end):")
            pops.UseBasePoint = True
            pops.BasePoint = pprev
            pr = acDoc.Editor.GetPoint(pops)
            ' Each next prompt uses the last picked point as its base point, so a rubber-band line
            ' is drawn from it.
            pprev = pr.Value
            If pr.Status = PromptStatus.OK Then
                ' Each vertex is inserted at index 0, so the vertices are stored in reverse pick
                ' order, which makes no difference to a closed boundary.
                pline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(pr.Value.X, pr.Value.Y), 0, 0, 0)
                Autodesk.AutoCAD.GraphicsInterface.TransientManager.CurrentTransientManager.UpdateTransient(pline, New Autodesk.AutoCAD.Geometry.IntegerCollection())
            Else
                Exit While
            End If
        End While
        ' Closing the polyline joins the last pick back to the first, making the loop that the
        ' scan lines are intersected against.
        pline.Closed = True
        pline.Layer = Layer("MT-G-GRID")
        Dim acLckDoc As DocumentLock = acDoc.LockDocument()
        Using acLckDoc
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acBlockTbl As BlockTable, acBlockTblRec As BlockTableRecord
                acBlockTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                acBlockTblRec = acTrans.GetObject(acBlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' GeometricExtents is read after the boundary is appended, and the boundary stays
                ' in model space as a drawing entity.
                acBlockTblRec.AppendEntity(pline)
                acTrans.AddNewlyCreatedDBObject(pline, True)
                'x is east, y is north
                Dim xmax = pline.GeometricExtents.MaxPoint.X
                Dim ymax = pline.GeometricExtents.MaxPoint.Y
                Dim xmin = pline.GeometricExtents.MinPoint.X
                Dim ymin = pline.GeometricExtents.MinPoint.Y
                ' For interval 10 with ymin 123.4 and ymax 187.9: ysel is 120 and yspa is 6.45, so
                ' i runs from 120 to 194.5 in steps of 10, giving 120, 130 … 190. The first and
                ' last lines fall outside the extents and simply find no crossings.
                Dim ysel = Math.Floor(ymin / interval) * interval
                Dim yspa = (ymax - ymin) / interval
                Dim xsel = Math.Floor(xmin / interval) * interval
                Dim xspa = (xmax - xmin) / interval
                ' Each i is a constant northing; ysel is a Double, so the loop runs on Doubles.
                For i = ysel To ysel + yspa * interval + interval Step interval
                    Dim xline = New Line
                    xline.StartPoint = New Point3d(xmax, i, 0)
                    xline.EndPoint = New Point3d(xmin, i, 0)
                    Dim xplist = New Autodesk.AutoCAD.Geometry.Point3dCollection
                    ' With ExtendBoth the scan line is treated as unbounded, so its endpoints at
                    ' the extents only fix its direction.
                    pline.IntersectWith(xline, Intersect.ExtendBoth, xplist, 0, 0)
                    Dim nline = New Polyline
                    ' Crossings are taken in order along the scan line and paired: a concave
                    ' boundary gives several pairs, and each pair is one grid line inside it.
                    For Each pt In xplist.OrderByDescending(Function(p) p.X)
                        nline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(pt.x, pt.y), 0, 0, 0)
                        Dim gridtext As New MText
                        ' The northing label shows the crossing's raw Y in default Double
                        ' formatting and is placed 1 unit above the crossing.
                        gridtext.Contents = "N " & pt.y
                        gridtext.Location = New Point3d(pt.x, pt.y + 1, pt.z)
                        gridtext.Attachment = AttachmentPoint.BottomCenter
                        gridtext.Layer = Layer("MT-G-GRID-T")
                        acBlockTblRec.AppendEntity(gridtext)
                        acTrans.AddNewlyCreatedDBObject(gridtext, True)
                        If nline.NumberOfVertices = 2 Then
                            nline.Layer = Layer("MT-G-GRID")
                            acBlockTblRec.AppendEntity(nline)
                            acTrans.AddNewlyCreatedDBObject(nline, True)
                            nline = New Polyline
                        End If
                    Next
                Next
                ' The vertical pass mirrors the horizontal one: constant eastings at multiples of
                ' the interval, starting at or below xmin, so every column the boundary spans is
                ' covered.
                For i = xsel To xsel + xspa * interval + interval Step interval
                    Dim yline = New Line
                    yline.StartPoint = New Point3d(i, ymax, 0)
                    yline.EndPoint = New Point3d(i, ymin, 0)
                    Dim yplist = New Autodesk.AutoCAD.Geometry.Point3dCollection
                    pline.IntersectWith(yline, Intersect.ExtendBoth, yplist, 0, 0)
                    Dim nline = New Polyline
                    ' Here crossings are ordered by Y, the direction of travel along a vertical
                    ' line.
                    For Each pt In yplist.OrderByDescending(Function(p) p.Y)
                        nline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(pt.x, pt.y), 0, 0, 0)
                        Dim gridtext As New MText
                        gridtext.Contents = "E " & pt.x
                        gridtext.Attachment = AttachmentPoint.BottomCenter
                        gridtext.Location = New Point3d(pt.x - 1, pt.y, pt.z)
                        ' The easting label is rotated a quarter turn so it reads along the
                        ' vertical grid line, and it is offset 1 unit to the left of the crossing.
                        gridtext.Rotation = (Math.PI / 2)
                        gridtext.Layer = Layer("MT-G-GRID-T")
                        acBlockTblRec.AppendEntity(gridtext)
                        acTrans.AddNewlyCreatedDBObject(gridtext, True)
                        If nline.NumberOfVertices = 2 Then
                            nline.Layer = Layer("MT-G-GRID")
                            acBlockTblRec.AppendEntity(nline)
                            acTrans.AddNewlyCreatedDBObject(nline, True)
                            nline = New Polyline
                        End If
                    Next
                Next
                acTrans.Commit()
            End Using
        End Using
        ' The transient is removed only after the commit; the boundary itself stays in model space
        ' on MT-G-GRID.
        Autodesk.AutoCAD.GraphicsInterface.TransientManager.CurrentTransientManager.EraseTransient(pline, New Autodesk.AutoCAD.Geometry.IntegerCollection)
        pline.Dispose()
    End Sub

    ''' <summary>
    ''' After an alignment is chosen, repeatedly picks a COGO point, MText, DBText or MLeader and
    ''' rotates it by π/2 − bearing. The bearing is the alignment's bearing at the station nearest
    ''' the object: a bearing of 0 gives 90 degrees, and a bearing of π/2 gives 0. Each pick runs in
    ''' its own committed transaction, so earlier rotations persist when Esc ends the loop.
    ''' </summary>
    <CommandMethod("rpts")> _
    Shared Sub rotatepoints()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        Dim alignid As ObjectId
        Dim align As Alignment
        ' This first transaction only confirms that the chosen ID opens as an alignment; the
        ' object is reopened in each pick transaction because this one is disposed.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            alignid = SelectAlignment()
            If alignid <> Nothing Then
                align = acTrans.GetObject(alignid, OpenMode.ForRead)
            Else : Exit Sub
            End If
        End Using
        Dim offset, station, bearing, northing, easting As Double
        Dim PEO As New Autodesk.AutoCAD.EditorInput.PromptEntityOptions("Choose Object:")
        PEO.SetRejectMessage("Not a valid object...")
        ' Passing True for exactMatch allows only these exact classes, not classes derived from
        ' them.
        PEO.AddAllowedClass(GetType(CogoPoint), True)
        PEO.AddAllowedClass(GetType(MText), True)
        PEO.AddAllowedClass(GetType(DBText), True)
        PEO.AddAllowedClass(GetType(MLeader), True)
        While True
            Using acTrans0 As Transaction = acCurDb.TransactionManager.StartTransaction
                align = acTrans0.GetObject(alignid, OpenMode.ForRead)
                Dim PER = acDoc.Editor.GetEntity(PEO)
                ' Only a Cancel status ends the loop; that iteration's transaction is disposed
                ' without a commit.
                If PER.Status = PromptStatus.Cancel Then Exit While
                Dim objidP As ObjectId = PER.ObjectId
                ' The branch is chosen by the picked object's DXF class name rather than by
                ' casting.
                Dim objname = objidP.ObjectClass.DxfName
                If objname = "MULTILEADER" Then
                    Dim mleader As MLeader = acTrans0.GetObject(PER.ObjectId, OpenMode.ForWrite)
                    ' If StationOffset or PointLocation throws, the leader is left unrotated and
                    ' the empty Catch moves on to the commit and the next pick.
                    Try
                        align.StationOffset(mleader.MText.Location.X, mleader.MText.Location.Y, station, offset)
                        ' Asking for the point at offset 0 yields the alignment's bearing at that
                        ' station; the easting and northing outputs are not used.
                        align.PointLocation(station, offset, 0, easting, northing, bearing)
                        Dim ntxt As MText
                        ntxt = mleader.MText
                        ntxt.Rotation = (Math.PI / 2) - bearing
                        mleader.MText = ntxt
                    Catch
                    End Try
                ElseIf objname = "AECC_COGO_POINT" Then
                    Dim cogo As CogoPoint = acTrans0.GetObject(PER.ObjectId, OpenMode.ForWrite)
                    Try
                        align.StationOffset(cogo.Easting, cogo.Northing, station, offset)
                        align.PointLocation(station, offset, 0, easting, northing, bearing)
                        ' The label and the marker get the same rotation.
                        cogo.LabelRotation = (Math.PI / 2) - bearing
                        cogo.MarkerRotation = (Math.PI / 2) - bearing
                    Catch
                    End Try
                ElseIf objname = "MTEXT" Then
                    Dim text As MText = acTrans0.GetObject(PER.ObjectId, OpenMode.ForWrite)
                    Try
                        align.StationOffset(text.Location.X, text.Location.Y, station, offset)
                        align.PointLocation(station, offset, 0, easting, northing, bearing)
                        text.Rotation = (Math.PI / 2) - bearing
                    Catch
                    End Try
                ElseIf objname = "TEXT" Then
                    Dim text As DBText = acTrans0.GetObject(PER.ObjectId, OpenMode.ForWrite)
                    Try
                        ' DBText is located by Position, where MText uses Location.
                        align.StationOffset(text.Position.X, text.Position.Y, station, offset)
                        align.PointLocation(station, offset, 0, easting, northing, bearing)
                        text.Rotation = (Math.PI / 2) - bearing
                    Catch
                    End Try
                End If
                acTrans0.Commit()
            End Using
        End While
    End Sub
    ''' <summary>
    ''' Goes through every COGO point and, for each whose raw description starts with TX, adds a
    ''' 2-unit MText at the point's easting and northing with Z 0. The text is the part after the
    ''' first colon, so "TX:ROAD:EDGE" gives "ROAD". The text style is TEXT20 when it exists and
    ''' Standard otherwise, and the layer is SP-G-TEXT only when that layer already exists, with the
    ''' database default used otherwise.
    ''' </summary>
    <CommandMethod("xtxt")> _
    Shared Sub ExtractText()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acLckDoc As DocumentLock = acDoc.LockDocument()
        Using acLckDoc
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlockTbl As BlockTable, acBlockTblRec As BlockTableRecord
            acBlockTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            acBlockTblRec = acTrans.GetObject(acBlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
            Dim MTpointid As ObjectId
            Dim pt As CogoPoint
            Dim LayerTbl As LayerTable = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            For Each MTpointid In civDoc.CogoPoints
                pt = MTpointid.GetObject(OpenMode.ForRead)
                ' Like with a trailing * matches any description whose first two characters are
                ' TX, including TX alone.
                If pt.RawDescription Like "TX*" Then
                    Dim text As MText = New MText()
                    text.SetDatabaseDefaults()
                    text.Location = New Point3d(pt.Easting, pt.Northing, 0)
                    Dim ts As TextStyleTable = acTrans.GetObject(acCurDb.TextStyleTableId, OpenMode.ForRead)
                    Dim tstext = "Standard"
                    If ts.Has("TEXT20") Then tstext = "TEXT20"
                    text.TextStyleId = ts(tstext)
                    If LayerTbl.Has("SP-G-TEXT") Then text.Layer = "SP-G-TEXT"
                    text.TextHeight = 2
                    Try
                        ' A description with no colon makes index 1 out of range; the Catch then
                        ' skips the append, so the new MText never reaches the drawing.
                        text.Contents = pt.RawDescription.Split(":")(1)
                        acBlockTblRec.AppendEntity(text)
                        acTrans.AddNewlyCreatedDBObject(text, True)
                    Catch
                    End Try
                End If
            Next
            acTrans.Commit()
        End Using
        End Using
        ' Regen runs after the commit so the new text is displayed, and focus then returns to the
        ' drawing window.
        acDoc.Editor.Regen()
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
    End Sub
    <CommandMethod("rallpts")> _
    Shared Sub rotateallpoints()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        ' The lock is taken before the alignment is chosen and held through both transactions.
        Dim acLckDoc As DocumentLock = acDoc.LockDocument()
        Dim max_offset, ofs, stat As Double
        Dim North0, East0, Bearing0 As Double
        Dim TransAlign As Alignment
        Dim CP As CogoPoint
        Dim CPID, AlignID As ObjectId
        Using acLckDoc
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                AlignID = SelectAlignment()
                If AlignID <> Nothing Then
                    TransAlign = acTrans.GetObject(AlignID, OpenMode.ForRead)
                Else : Exit Sub
                End If
            End Using
            ' The offset limit is symmetric: with 10 entered, a point at offset −9.99 is rotated
            ' and one at exactly −10 is not.
            max_offset = acDoc.Editor.GetDouble(New Autodesk.AutoCAD.EditorInput.PromptDoubleOptions("Enter max offset: ")).Value
            Using AliTR = acCurDb.TransactionManager.StartTransaction()
                TransAlign = AliTR.GetObject(AlignID, OpenMode.ForRead)
                For Each CPID In civDoc.CogoPoints
                    ' Every point is opened for write, including those that turn out to lie beyond
                    ' the offset limit.
                    CP = AliTR.GetObject(CPID, OpenMode.ForWrite)
                    Try
                        TransAlign.StationOffset(CP.Easting, CP.Northing, stat, ofs)
                        ' The comparison is strict on both sides, giving the open range
                        ' (−max_offset, max_offset).
                        If ofs < (max_offset) And ofs > (max_offset * -1) Then
                            TransAlign.PointLocation(stat, ofs, 0, East0, North0, Bearing0)
                            CP.LabelRotation = (Math.PI / 2) - Bearing0
                            CP.MarkerRotation = (Math.PI / 2) - Bearing0
                        End If
                    Catch
                    End Try
                Next
                AliTR.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' For every COGO point, computes its station and offset from the chosen alignment and stores
    ''' them in the user-defined properties named Station and Offset, where such properties exist.
    ''' Points the alignment cannot project are skipped through the empty Catch.
    ''' </summary>
    <CommandMethod("stapts")> _
    Shared Sub stationpoints()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument
        Dim TransAlign As Alignment
        Dim AlignID As ObjectId
        Dim stat, ofs As Double
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            AlignID = SelectAlignment()
            If AlignID <> Nothing Then
                TransAlign = acTrans.GetObject(AlignID, OpenMode.ForRead)
            Else : Exit Sub
            End If
        End Using
        Using AliTR = acCurDb.TransactionManager.StartTransaction()
            TransAlign = AliTR.GetObject(AlignID, OpenMode.ForRead)
            Dim CPID As ObjectId, CP As CogoPoint
            For Each CPID In civDoc.CogoPoints
                CP = AliTR.GetObject(CPID, OpenMode.ForWrite)
                Try
                    TransAlign.StationOffset(CP.Easting, CP.Northing, stat, ofs)
                    ' The station string includes the alignment's station equations, so it can
                    ' differ from the raw station value.
                    Dim stationstring = TransAlign.GetStationStringWithEquations(stat)
                    ' Both property names are checked in one pass over the document's point UDPs;
                    ' a name that matches no UDP is simply never written.
                    For Each udps As UDPString In civDoc.PointUDPs
                        If udps.Name = "Station" Then CP.SetUDPValue(udps, stationstring)
                        ' The offset is stored as text rounded to 3 decimals, so 12.34567 becomes
                        ' "12.346".
                        If udps.Name = "Offset" Then CP.SetUDPValue(udps, CStr(Math.Round(ofs, 3)))
                    Next
                Catch
                End Try
            Next
            AliTR.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Packs whole degrees, minutes and seconds into one number and formats it as "#0 00 00". For
    ''' example, 12.5 gives 12·10000 + 30·100 + 0 = 123000, which is shown as "12 30 00".
    ''' </summary>
    Private Function ddtodms(ByVal Degrees As Single) As String
        ddtodms = Format(Int(Degrees) * 10000 + Int(Degrees * 60 Mod 60) * 100 + Int(Degrees * 3600 Mod 60), "#0 00 00")
    End Function
    ''' <summary>
    ''' Parses "D M S" separated by single spaces into decimal degrees. For a negative angle the
    ''' minutes and seconds are subtracted, so "-12 30 00" gives −12.5. The check looks at the
    ''' leading "-" rather than deg &lt; 0, so "-0 30 00" still gives −0.5.
    ''' </summary>
    Shared Function dmstodd(ByVal dms As String) As Double
        Dim s() As String = dms.Split(" ")
        Dim deg As Integer = s(0)
        Dim min As Integer = s(1)
        Dim sec As Double = s(2)
        Dim dd As Double
        If Not s(0).StartsWith("-") Then dd = ((sec / 60.0) + min) / 60.0 + deg Else dd = deg - (((sec / 60.0) + min) / 60.0)
        Return dd
    End Function

    ''' <summary>
    ''' Take a Point3d and transform the Lat/Lon to Civil 3d Drawing Zone
    ''' </summary>
    ''' <param name="point_LL84"></param>
    ''' <returns></returns>
    Public Shared Function Project(point_LL84 As Point3d) As Point3d
        ' Only X and Y are passed, taken as longitude and latitude in LL84 order, so the input Z
        ' is not carried into the result. A new transform is built on every call, so it follows
        ' any change to the drawing's zone.
        Dim xyzpt As MgCoordinate = CSTransform().Transform(point_LL84.X, point_LL84.Y)
        'return Point3D in new projection
        Return New Point3d(xyzpt.X, xyzpt.Y, xyzpt.Z)
    End Function

    ''' <summary>
    ''' Builds the transform from LL84 to the drawing's coordinate system
    ''' </summary>
    Private Shared Function CSTransform() As MgCoordinateSystemTransform
        'Have target cs.
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        ' The target system is the coordinate system code set in the Civil 3D drawing's unit and
        ' zone settings.
        Dim targetCsCode As String = doc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode
        ' Debug.Print only produces output in builds with DEBUG defined.
        Debug.Print("Current CS: " & targetCsCode)
        'Set up a csfactory
        Dim csFactory As New MgCoordinateSystemFactory
        Dim tcs As MgCoordinateSystem = csFactory.CreateFromCode(targetCsCode) 'auto cad drawing local CSYS
        'Transform from LL84
        'to the target cs defined above.
        Dim wsc As MgCoordinateSystem = csFactory.Create("LL84")
        ' LL84 is the source system and the drawing's system is the target, so Transform maps
        ' longitude and latitude into drawing coordinates.
        Return csFactory.GetTransform(wsc, tcs)
    End Function

End Class
End Namespace
