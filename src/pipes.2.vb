' Registers a set of Civil 3D commands on TestClass, each of which runs on its own against the
' active drawing. They cover downloading an imagery tile for a picked corner, building COGO points
' and leaders from a comma-separated field file, adding survey figures as surface breaklines,
' dumping alignment station data, writing a section audit CSV, and some layout and side-database
' utilities. Each command fetches the active Document, its Database and, where needed, the
' CivilDocument, then edits inside a transaction that must be committed for changes to persist.
' Leaving a Using block early discards those edits. The audit command fills a list of QAItem
' records, sorts them by offset and writes them out.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.Aec.PropertyData
Imports Autodesk.Aec.PropertyData.DatabaseServices

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles

Imports System.Windows.Forms

Public Class TestClass

    'Imports a photo for the picked lower left corner using an ArcGIS REST service.
    <CommandMethod("impmos")> _
    Public Sub importMosaic()
        Dim acdb As Database
        Dim doc As Document
        Dim civdoc As CivilDocument

        Dim url As String
        ' Base map-service endpoint; the export query built below is appended to it to form the
        ' request.
        url = "http://intra.ws.giscache.lrc.gov.on.ca/arcgis/rest/services/LIO_Imagery/Ontario_Imagery_Service/MapServer"
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acdb = doc.Database
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument


        Dim szone As String
        ' The drawing's zone coordinate system code is turned into an MgCoordinateSystem so its
        ' EPSG code can be read.
        szone = civdoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode
        Dim factory As New OSGeo.MapGuide.MgCoordinateSystemFactory
        Dim mgcs As OSGeo.MapGuide.MgCoordinateSystem
        mgcs = factory.CreateFromCode(szone)
        Dim code As String
        code = mgcs.EpsgCode
        ' Only an OK pick continues; a cancelled or failed pick ends the command without any
        ' download.
        Dim pp As PromptPointResult = doc.Editor.GetPoint(New PromptPointOptions("Bottom Corner:"))
        If pp.Status = PromptStatus.OK Then

            Dim x As Double = pp.Value.X
            Dim y As Double = pp.Value.Y
            ' The requested box is 500 drawing units square with the picked point as its lower
            ' left corner, e.g. a pick at (300000, 4800000) gives bbox
            ' 300000,4800000,300500,4800500.
            Dim xmax As Double = pp.Value.X + 500
            Dim ymax As Double = pp.Value.Y + 500

            code = "32194"

            Dim urlpath As String
            ' bboxSR and imageSR both take the value held in code, so the box is read and the
            ' image returned in one spatial reference; 2000 pixels over 500 units gives 0.25 units
            ' per pixel.
            urlpath = "/export?bbox=" & x & "," & y & "," & xmax & "," & ymax & "&bboxSR=" & code & "&layers=&layerDefs=&size=2000,2000&imageSR=" & code & "&format=jpg&f=image"

            Dim filepath As String
            filepath = "C:\Users\jsmith\Desktop\testmos\img.jpg"


            'debugging
            MessageBox.Show(urlpath)

            Dim client As New System.Net.WebClient()
            ' DownloadFile overwrites any existing file at the target path, and a network or HTTP
            ' failure throws out of the command uncaught.
            client.DownloadFile(url & urlpath, filepath)

        End If

    End Sub

    <CommandMethod("topcon")>
    Public Sub Topcon()
        Dim acdb As Database
        Dim doc As Document
        Dim civdoc As CivilDocument

        'Get db
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acdb = doc.Database
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument

        'Dictionary to hold points, pointnumber->point objectid
        Dim cogoPts As Dictionary(Of String, ObjectId)

        ' The chosen file is read whole; each line is one comma-separated record whose first field
        ' decides how it is handled.
        Dim ofd As New OpenFileDialog()
        ofd.Title = "Open File Dialog"
        ofd.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ofd.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
        ofd.FilterIndex = 2
        ofd.RestoreDirectory = True


        If (ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK) Then Return


        'Read the file into a token array
        Dim path As String
        path = ofd.FileName
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(path)
        Dim whole As String = sr.ReadToEnd()
        sr.Close()

        ' Splitting on Environment.NewLine keeps empty lines as empty tokens; their first field is
        ' an empty string, so both passes below skip them.
        Dim toks As String() = whole.Split(New String() {Environment.NewLine}, StringSplitOptions.None)


        'define list of points, linework
        cogoPts = New Dictionary(Of String, ObjectId)


        'create cogo points, figures

        For Each tok As String In toks

            Dim line As String() = tok.Split(",")

            If line(0) = "P" Then
                Dim ptno As String = line(1)
                Dim north, east As Double
                ' Fields 2 and 3 hold northing and easting text converted by dmstodd; X is then
                ' taken from the easting and Y from the northing.
                north = C3D_CL.C3D.Commands.dmstodd(line(2))
                east = C3D_CL.C3D.Commands.dmstodd(line(3))

                Dim pt = New Point3d(east, north, 0)
                ' The point is built at zero elevation and passed through Project before it is
                ' added.
                pt = C3D_CL.C3D.Commands.Project(pt)

                Dim cgptoid = civdoc.CogoPoints.Add(pt, ptno)

                ' Dictionary.Add throws on a repeated point number, so P records in the file need
                ' unique numbers.
                cogoPts.Add(ptno, cgptoid)
            End If

        Next

        'Draw leaders

        For Each tok As String In toks

            Dim line As String() = tok.Split(",")

            If line(0) = "VRTK Topo" Then

                Dim vrtk1 As ObjectId = cogoPts(line(1))
                Dim vrtk2 As ObjectId = cogoPts(line(2))

                ' Each leader is drawn and committed in its own transaction, so leaders already
                ' committed remain if a later record fails.
                Using tr = acdb.TransactionManager.StartTransaction()

                    Dim vrtk1p As Autodesk.Civil.DatabaseServices.CogoPoint = tr.GetObject(vrtk1, OpenMode.ForRead)
                    Dim vrtk2p As Autodesk.Civil.DatabaseServices.CogoPoint = tr.GetObject(vrtk2, OpenMode.ForRead)

                    Dim bt As BlockTable = tr.GetObject(acdb.BlockTableId, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = tr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                    Dim ldr = New Leader

                    ' Vertices are appended second point first; the arrowhead sits at the first
                    ' vertex, so it marks the point named in field 2.
                    ldr.AppendVertex(vrtk2p.Location)
                    ldr.AppendVertex(vrtk1p.Location)
                    ldr.HasArrowHead = True


                    btr.AppendEntity(ldr)
                    tr.AddNewlyCreatedDBObject(ldr, True)

                    tr.Commit()


                End Using

            End If

        Next

    End Sub


    <CommandMethod("surf")> _
    Public Sub surf()

        Dim acdb As Database
        Dim doc As Document
        Dim civdoc As CivilDocument

        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acdb = doc.Database
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument

        'get surface name:
        Dim sname As String
        ' InputBox gives an empty string on cancel; that name still goes to Create, and any
        ' exception Create throws ends the command with a message.
        sname = InputBox("Enter new surface name:")
        Dim stoid As ObjectId
        Try
            stoid = TinSurface.Create(acdb, sname)
        Catch
            MessageBox.Show("Could not create surface")
            Return
        End Try

        Dim breaklinesv As New ObjectIdCollection()


        ' The document lock and one transaction wrap all breakline edits; the surface is opened
        ' for write once and each figure adds to its definition.
        Using doclock = doc.LockDocument()

            Using transa = acdb.TransactionManager.StartTransaction()
                Dim bt As BlockTable = transa.GetObject(acdb.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = transa.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim tinsurf As TinSurface = transa.GetObject(stoid, OpenMode.ForWrite)


                'get the breaklines
                Dim pr As PromptSelectionResult = doc.Editor.GetSelection(New PromptSelectionOptions())
                ' Leaving here disposes the transaction without Commit, so nothing in it is kept.
                If pr.Status <> PromptStatus.OK Then Exit Sub
                MessageBox.Show("Selected:" & pr.Value.Count)

                Dim objIDs As ObjectId() = pr.Value().GetObjectIds()

                Dim sf As SurveyFigure

                ' Objects that are not survey figures cast to Nothing and are skipped.
                For Each objid As ObjectId In objIDs

                    sf = TryCast(transa.GetObject(objid, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.SurveyFigure)



                    If sf IsNot Nothing Then

                        ' A fresh collection per figure makes each figure its own breakline
                        ' operation, whose description is then set to that figure's layer name.
                        breaklinesv = New ObjectIdCollection()
                        breaklinesv.Add(objid)
                        Dim blob As Autodesk.Civil.DatabaseServices.SurfaceOperationAddBreakline

                        'Add breaklines
                        blob = tinsurf.BreaklinesDefinition.AddStandardBreaklines(breaklinesv, 1.0, 0.0, 0, 0)
                        blob.Description = sf.Layer
                        breaklinesv = Nothing

                    End If

                Next


                ' The single Commit after the loop keeps every operation added; an exception in
                ' any AddStandardBreaklines call skips it and discards them all.
                transa.Commit()

            End Using

        End Using

    End Sub

    'Take information about the stations

    <CommandMethod("test")>
    Public Sub test()
        Dim curalignment As Autodesk.Civil.DatabaseServices.Alignment
        Dim civdoc As CivilDocument
        Dim acaddoc As Document
        Dim acaddb As Database
        acaddoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acaddb = acaddoc.Database
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument
        Using acT As Transaction = acaddb.TransactionManager.StartTransaction()
            'Select Alignment
            Dim PrEnOpt As New PromptEntityOptions("Choose Alignment:")
            PrEnOpt.SetRejectMessage("Not an Alignment...")
            PrEnOpt.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Alignment), True)
            Dim PrEnRes As PromptEntityResult = _
                acaddoc.Editor.GetEntity(PrEnOpt)
            'If (NOT established)
            If (PrEnRes.Status = PromptStatus.Cancel) Then
                Exit Sub
            End If
            ' Only Cancel ends the command; the picked id is then opened as an Alignment, the one
            ' class the prompt allows.
            curalignment = acT.GetObject(PrEnRes.ObjectId, OpenMode.ForRead)

            Dim line As String
            ' line accumulates the whole report: a header per station type, one row per station
            ' with raw station, station type and geometry station type, then one row per alignment
            ' entity type.
            line = "------GeometryPoint"
            Dim i, j As Integer
            Dim stas As Autodesk.Civil.DatabaseServices.Station()
            stas = curalignment.GetStationSet(Autodesk.Civil.DatabaseServices.StationTypes.GeometryPoint)
            For i = 0 To stas.Length - 1
                Dim sta As Autodesk.Civil.DatabaseServices.Station
                sta = stas(i)
                line = line & sta.RawStation & " " & sta.StationType.ToString & " " & sta.GeometryStationType.ToString & vbCrLf
            Next

            line = line & "------PIPoint"
            stas = curalignment.GetStationSet(Autodesk.Civil.DatabaseServices.StationTypes.PIPoint)
            For j = 0 To stas.Length - 1
                Dim sta As Autodesk.Civil.DatabaseServices.Station
                sta = stas(j)
                line = line & sta.RawStation & " " & sta.StationType.ToString & " " & sta.GeometryStationType.ToString & vbCrLf
            Next

            line = line & "------Equation"
            stas = curalignment.GetStationSet(Autodesk.Civil.DatabaseServices.StationTypes.Equation)
            For j = 0 To stas.Length - 1
                Dim sta As Autodesk.Civil.DatabaseServices.Station
                sta = stas(j)
                line = line & sta.RawStation & " " & sta.StationType.ToString & " " & sta.GeometryStationType.ToString & vbCrLf
            Next


            Dim ent As Autodesk.Civil.DatabaseServices.AlignmentEntity
            For Each ent In curalignment.Entities
                line = line & ent.EntityType.ToString & vbCrLf
            Next


            Dim desktopf As String
            desktopf = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            Try
                ' StationOffset.txt on the desktop is created or overwritten; a write error only
                ' shows a message box.
                Using sw As New System.IO.StreamWriter(desktopf & "\StationOffset.txt")
                    sw.Write(line)

                End Using
            Catch ex As System.Exception
                MessageBox.Show("Unable to write file.")
            End Try

        End Using


    End Sub

    <CommandMethod("testqa")>
    Public Shared Sub testqa()

        'last qa try
        Dim curalignment As Autodesk.Civil.DatabaseServices.Alignment
        ' qas collects one QAItem per breakline crossing and one per audit-figure vertex; it is
        ' sorted and written as CSV after the transaction ends.
        Dim qas As New List(Of QAItem)

        Dim civdoc As CivilDocument
        Dim acaddoc As Document
        Dim acaddb As Database
        acaddoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acaddb = acaddoc.Database
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument

        Dim report As String = ""

        Using dlock = acaddoc.LockDocument()
            Using actr = acaddb.TransactionManager.StartTransaction()
                'Select Alignment
                Dim alnoid As ObjectId = C3D_CL.C3D.Commands.SelectAlignment()
                ' A null ObjectId from the selection helper ends the command before anything is
                ' opened.
                If alnoid <> Nothing Then
                    curalignment = actr.GetObject(alnoid, OpenMode.ForRead)
                Else
                    Return
                End If

                Dim surfid As ObjectId = C3D_CL.C3D.Commands.SelectSurface()
                Dim surf As Autodesk.Civil.DatabaseServices.TinSurface
                If surfid <> Nothing Then
                    surf = actr.GetObject(surfid, OpenMode.ForRead)
                Else
                    Return
                End If

                Dim bt As BlockTable = actr.GetObject(acaddb.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = actr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                'Choose audit pl3d
                Dim PrEnOpt As New PromptEntityOptions("Choose Audit Figure:")
                PrEnOpt.SetRejectMessage("Not a Survey Figure...")
                PrEnOpt.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.SurveyFigure), True)
                Dim PrEnRes As PromptEntityResult = _
                    acaddoc.Editor.GetEntity(PrEnOpt)
                'If (NOT established)
                If (PrEnRes.Status = PromptStatus.Cancel) Then
                    Return
                End If
                Dim ca As Autodesk.Civil.DatabaseServices.SurveyFigure = _
                    actr.GetObject(PrEnRes.ObjectId, OpenMode.ForRead)

                Dim caname As String = ca.Name
                ' Only figures whose BaseCurve is a Polyline3d can be audited; both the crossing
                ' pass and the vertex pass work on that polyline.
                Dim capl3d As Autodesk.AutoCAD.DatabaseServices.Polyline3d = TryCast(ca.BaseCurve, Autodesk.AutoCAD.DatabaseServices.Polyline3d)
                If capl3d Is Nothing Then
                    acaddoc.Editor.WriteMessage("Could not get 3D Polyline From Figure")
                    Return
                End If

                Dim poptions As New PromptSelectionOptions
                poptions.MessageForAdding = "Select Crossing Breaklines..."
                Dim presult As PromptSelectionResult = acaddoc.Editor.GetSelection(poptions)
                If presult.Status <> PromptStatus.OK Then
                    acaddoc.Editor.WriteMessage("Selection error")
                    Return
                End If
                Dim bltids As ObjectId() = presult.Value.GetObjectIds()
                'Enumerate selection set and get intersections
                Dim blt As Autodesk.Civil.DatabaseServices.SurveyFigure

                For Each boid As ObjectId In bltids


                    blt = TryCast(actr.GetObject(boid, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.SurveyFigure)

                    If blt Is Nothing Then
                        acaddoc.Editor.WriteMessage("Object is not a Survey Figure")
                    Else
                        Dim bltname As String = blt.Name
                        'Get 3dPolyline from figure
                        Dim bltpl3d = TryCast(blt.BaseCurve, Autodesk.AutoCAD.DatabaseServices.Polyline3d)
                        If bltpl3d Is Nothing Then
                            acaddoc.Editor.WriteMessage("Could not get 3D Polyline from Survey Figure")
                        Else
                            'Get intersections with audit figure
                            Dim vector As New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1)
                            ' IntersectWith receives the XY plane, so crossings are found in plan
                            ' view whatever the elevations; ExtendThis lets the audit polyline be
                            ' extended to meet breaklines past its ends.
                            Dim pl As New Autodesk.AutoCAD.Geometry.Plane(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), vector)
                            Dim p3d As New Autodesk.AutoCAD.Geometry.Point3dCollection()
                            capl3d.IntersectWith(bltpl3d, Autodesk.AutoCAD.DatabaseServices.Intersect.ExtendThis, pl, p3d, Nothing, Nothing)
                            acaddoc.Editor.WriteMessage(bltname & " count:" & p3d.Count & vbCrLf)
                            For Each pt As Object In p3d
                                'Get station offset
                                Dim sta As Double
                                Dim offset As Double
                                ' pt is typed Object, so pt.x and pt.y are late-bound reads of
                                ' each Point3d; the offset from the alignment becomes the row's
                                ' sort key.
                                curalignment.StationOffset(pt.x, pt.y, sta, offset)
                                'Get elevation
                                ' A crossing off the surface keeps elevation 0.
                                Dim elev As Double
                                Try
                                    elev = surf.FindElevationAtXY(pt.x, pt.y)
                                Catch
                                End Try
                                ' Crossing rows store the surface elevation and take the default
                                ' Delta of 0.
                                qas.Add(New QAItem(offset, bltname, elev))
                            Next
                        End If
                    End If
                Next

                'now enumerate the audit figure and get intersects along it
                Dim st As Double = capl3d.StartParam
                Dim en As Double = capl3d.EndParam
                For step_ As Double = st To en Step 1
                    If (Not step_ = en) Then
                        'Get location
                        Dim ploc As Autodesk.AutoCAD.Geometry.Point3d = capl3d.GetPointAtParameter(step_)
                        Dim sta, off As Double
                        curalignment.StationOffset(ploc.X, ploc.Y, sta, off)
                        'Get elevation
                        Dim selev As Double
                        Try
                            ' Delta is surface elevation minus figure elevation, e.g. surface
                            ' 101.25 under a vertex at 100.00 gives 1.25; a point off the surface
                            ' throws and gets 0.
                            selev = surf.FindElevationAtXY(ploc.X, ploc.Y) - ploc.Z
                        Catch
                            selev = 0
                        End Try

                        'name, off, ploc.z, selev
                        qas.Add(New QAItem(off, caname, ploc.Z, selev))

                    End If

                Next


                ' Commit closes the transaction; the report is built only after both Using blocks
                ' are left.
                actr.Commit()

            End Using
        End Using

        'sort items based on offset
        qas.Sort(Function(x, y) x.Offset.CompareTo(y.Offset))
        report = report + "JALROTOR DTM Section Audit Report" & vbCrLf
        report = report + acaddoc.Name & vbCrLf
        report = report + "Offset,Code,Elevation,Delta" & vbCrLf

        For Each qa As QAItem In qas
            ' Each row rounds offset, elevation and delta to 3 decimals, e.g. 12.34567 becomes
            ' 12.346.
            report = report & Math.Round(qa.Offset, 3) & "," & qa.Code & "," & Math.Round(qa.Elevation, 3) & "," & Math.Round(qa.Delta, 3) & vbCrLf
        Next


        'Save file
        Dim sfd As New SaveFileDialog
        sfd.Filter = "CSV|*.csv"
        sfd.Title = "Audit Report File"
        sfd.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)




        ' The dialog result is not checked; a cancelled dialog leaves FileName empty, which the
        ' next test uses to stop.
        sfd.ShowDialog()

        If sfd.FileName = "" Then
            Return
        End If


        Try
            ' StreamWriter creates or overwrites the chosen file; the success message is shown
            ' before the writer is closed.
            Using sw As New System.IO.StreamWriter(sfd.FileName)
                sw.Write(report)
                MessageBox.Show("Created file: " & sfd.FileName)

            End Using
        Catch ex As System.Exception
            MessageBox.Show("Unable to write file.")
        End Try

    End Sub

    <CommandMethod("mtopipes")>
    Public Shared Sub testpipes()
        ' A modeless dialog lets the user keep working in the drawing while the Pipes form stays
        ' open.
        Dim myDialog = New Pipes()
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(myDialog)
    End Sub


    <CommandMethod("listlayout")>
    Public Shared Sub listLayout()
        Dim acdb As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acdb = doc.Database

        Using doclock = doc.LockDocument()

            Using transa = acdb.TransactionManager.StartTransaction()

                ' Each entry of the layout dictionary is printed by its key, which is the layout
                ' name.
                Dim layoutslist As DBDictionary = transa.GetObject(acdb.LayoutDictionaryId, OpenMode.ForWrite)
                doc.Editor.WriteMessage(vbLf & "Layouts:")
                For Each de As DBDictionaryEntry In layoutslist
                    doc.Editor.WriteMessage(vbLf & "  " & de.Key)
                Next
                transa.Commit()
            End Using

        End Using

    End Sub

    <CommandMethod("impDraw")>
    Public Shared Sub ImportDrawing()


        Dim acadb As Database

        Dim fname As String
        fname = "C:\Users\jsmith\Desktop\BC13295841.dwg"

        acadb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database


        'get objs
        Using fdb As New Database(False, False)
        ' FileShare.Read lets other processes read the file while it is open here.
        fdb.ReadDwgFile(fname, System.IO.FileShare.Read, False, Nothing)

        'get the objects to clone
        Dim target As New ObjectIdCollection
        Using tr = fdb.TransactionManager.StartTransaction()

            Dim bt As BlockTable
            Dim btr As BlockTableRecord

            Dim msid As ObjectId

            bt = tr.GetObject(fdb.BlockTableId, OpenMode.ForRead)
            btr = tr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            ' Every model space entity id of the side drawing is collected for cloning.
            For Each msid In btr
                target.Add(msid)
            Next

            MessageBox.Show("Count: " & target.Count)

            tr.Commit()
        End Using

        'clone to main db
        Using tr = acadb.TransactionManager.StartTransaction()

            Dim bt As BlockTable
            Dim btr As BlockTableRecord

            bt = tr.GetObject(acadb.BlockTableId, OpenMode.ForRead)
            ' Only the model space id is needed as the clone owner, so read access suffices.
            btr = tr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            Dim idmap = New IdMapping
            ' WblockCloneObjects copies the collected entities into the active model space;
            ' existing records with the same name, such as layers, are replaced by the incoming
            ' ones, and idmap holds the old-to-new id pairs.
            fdb.WblockCloneObjects(target, btr.ObjectId, idmap, DuplicateRecordCloning.Replace, False)

            tr.Commit()
        End Using


        End Using

    End Sub

    <CommandMethod("sidedb")>
    Public Shared Sub sidedb()

        Dim acadb As Database
        Dim doc As Document

        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acadb = doc.Database

        'open external drawing

        Using db As New Database(False, False) ' not build the default dictionaries


        Dim fname As String
        fname = "C:\Users\jsmith\Desktop\BC13295841.dwg"

        ' FileShare.None opens the drawing exclusively; the True argument allows code-page
        ' conversion while reading.
        db.ReadDwgFile(fname, System.IO.FileShare.None, True, Nothing)


        Using exTrans As Transaction = db.TransactionManager.StartTransaction()
        ' ObjectId.GetObject works through the top transaction of the owning database, here
        ' exTrans, so it has to run inside that Using.
        Dim ex_bt As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
        Dim ex_btr As BlockTableRecord = ex_bt(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForRead)
        End Using


        Using acTrans As Transaction = acadb.TransactionManager.StartTransaction()

            acTrans.Commit()
        End Using

        ' Save writes the side database back to the file it was read from.
        db.Save()
        End Using

    End Sub

    <CommandMethod("fixlayout")>
    Public Shared Sub fixLayout()

        Dim acadb As Database
        Dim doc As Document

        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acadb = doc.Database


        Using dlock = doc.LockDocument()

            Using actr = acadb.TransactionManager.StartTransaction()


                Dim layoutslist As DBDictionary = actr.GetObject(acadb.LayoutDictionaryId, OpenMode.ForWrite)


                ' Indexing the dictionary with PDF throws if no layout of that name exists, ending
                ' the command with nothing changed.
                Dim pdflay As Autodesk.AutoCAD.DatabaseServices.Layout = actr.GetObject(layoutslist("PDF"), OpenMode.ForWrite)

                ' The layout is erased and its dictionary entry removed; both take effect only
                ' when the transaction commits.
                pdflay.Erase()
                layoutslist.Remove("PDF")

                actr.Commit()
            End Using
        End Using


    End Sub

    <CommandMethod("pqazaz")>
    Public Shared Sub photoqa()
        Dim acdb As Database
        Dim doc As Document

        'Get db
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acdb = doc.Database
        Dim civdoc As CivilDocument
        civdoc = Autodesk.Civil.ApplicationServices.Civilapplication.ActiveDocument

        Using doclock = doc.LockDocument()
            Using tr = acdb.TransactionManager.StartTransaction
                'Open the Block table for read 
                Dim acblkTbl As BlockTable
                acblkTbl = tr.GetObject(acdb.BlockTableId, OpenMode.ForRead)

                'Open the Block table record Model space for write 
                Dim acblkTblRec As BlockTableRecord
                acblkTblRec = tr.GetObject(acblkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim sf As Autodesk.Civil.DatabaseServices.SurveyFigure
                'Find some figures
                Dim sfrtc As RXClass = RXObject.GetClass(GetType(Autodesk.Civil.DatabaseServices.SurveyFigure))

                ' ObjectClass is read from each id without opening the object, so counting figures
                ' in model space opens nothing.
                Dim figsids As New ObjectIdCollection
                For Each obj As ObjectId In acblkTblRec
                    If obj.ObjectClass.IsDerivedFrom(sfrtc) Then
                        figsids.Add(obj)
                    End If
                Next
                MessageBox.Show("SFs in dwg: " & figsids.Count)

                ' Requires COGO point number 1 and at least one figure; figsids(0) throws in a
                ' drawing without figures.
                Dim pt As Autodesk.Civil.DatabaseServices.CogoPoint = tr.GetObject(civdoc.CogoPoints.GetPointByPointNumber(1), OpenMode.ForRead)

                sf = tr.GetObject(figsids(0), OpenMode.ForRead)

                Try


                    'Create a line and draw it
                    Dim sfptc = sf.GetClosestPointTo(pt.Location, False)


                    Dim pts As New Autodesk.AutoCAD.Geometry.Point3dCollection
                    pts.Add(pt.Location)
                    pts.Add(sfptc)

                    ' A two-vertex simple 3D polyline runs from the point to the nearest point on
                    ' the figure, found without extending the figure.
                    Dim pl3d = New Autodesk.AutoCAD.DatabaseServices.Polyline3d(Poly3dType.SimplePoly, pts, False)

                    acblkTblRec.AppendEntity(pl3d)
                    tr.AddNewlyCreatedDBObject(pl3d, True)

                    ' Commit sits inside the Try, so any failure while building the polyline skips
                    ' it and the transaction is discarded without notice.
                    tr.Commit()

                Catch

                End Try

            End Using
        End Using


    End Sub

End Class
''' <summary>
''' One audit row: offset from the alignment, the figure name as code, an elevation, and a delta
''' that defaults to 0 when the caller leaves it out.
''' </summary>
Friend Class QAItem

    Public Offset As Double
    Public Code As String
    Public Delta As Double
    Public Elevation As Double

    Public Sub New(offset_ As Double, code_ As String, elev_ As Double, Optional delta_ As Double = 0)
        Offset = offset_
        Code = code_
        Elevation = elev_
        Delta = delta_
    End Sub

End Class
