' Places web map tiles as raster images under a picked area of a Civil 3D drawing, and removes
' them again. On load the form shows the drawing's coordinate system code, and sub_url holds a
' tile URL template. Button1 asks for two corners and converts them to Web Mercator with
' towebmerc. It then works out the tile columns and rows at the chosen zoom, converts each tile's
' corners back with totm, and hands the URL, corner and edge lengths to addfri, or to addfrilocal
' when CheckBox1 is checked. Both adders key their image definitions with an "FRI" prefix, which
' Button2 uses to erase them, and Button3 edits the template.
Imports C3D_CL.DataClass
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.IO

Public Class ImageryForm

    Private workingpath As String

    ''' <summary>
    ''' Tile URL template: Button1 replaces its {z}, {x} and {y} placeholders with the zoom level,
    ''' column and row of each tile. It is set on load and can be replaced through Button3.
    ''' </summary>
    Dim sub_url As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub MainFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Button1 replaces each placeholder by name, so the order of {y} and {x} inside the
        ' template does not matter.
        sub_url = "http://tiles.example/arcgis/rest/services/Basemap/Tile_Service/MapServer/tile/{z}/{y}/{x}"
        Dim thisDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim ProjCode As String
        ' The drawing's coordinate system code from its drawing settings is copied into textCS,
        ' and Button1 checks that text box before doing any work.
        ProjCode = thisDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode

        Dim csf As New OSGeo.MapGuide.MgCoordinateSystemFactory()
        Dim drawingCs As OSGeo.MapGuide.MgCoordinateSystem
        drawingCs = csf.CreateFromCode(ProjCode)

        Me.textCS.Text = ProjCode
    End Sub

    ''' <summary>
    ''' Converts an X,Y pair from the drawing's coordinate system to WGS84.PseudoMercator and
    ''' returns a new two-element array; only frompt(0) and frompt(1) are read. The code, factory
    ''' and transform are rebuilt on every call.
    ''' </summary>
    Public Function towebmerc(frompt() As Double) As Double()
        Dim thisDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim ProjCode As String
        ProjCode = thisDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode

        Dim csf As New OSGeo.MapGuide.MgCoordinateSystemFactory()
        Dim drawingCs As OSGeo.MapGuide.MgCoordinateSystem
        drawingCs = csf.CreateFromCode(ProjCode)
        Dim webMercator As OSGeo.MapGuide.MgCoordinateSystem
        webMercator = csf.CreateFromCode("WGS84.PseudoMercator")

        Dim xform As OSGeo.MapGuide.MgCoordinateSystemTransform
        xform = csf.GetTransform(drawingCs, webMercator)
        Dim ptnew As OSGeo.MapGuide.MgCoordinate
        ptnew = xform.Transform(frompt(0), frompt(1))

        Dim topt(1) As Double
        topt(0) = ptnew.X
        topt(1) = ptnew.Y
        Return topt
    End Function
    ''' <summary>
    ''' Inverse of towebmerc, with the same steps and the transform direction reversed: it takes a
    ''' PseudoMercator X,Y back to drawing coordinates. Button1 calls it three times per tile.
    ''' </summary>
    Public Function totm(frompt() As Double) As Double()
        Dim thisDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim ProjCode As String
        ProjCode = thisDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode

        Dim csf As New OSGeo.MapGuide.MgCoordinateSystemFactory()
        Dim webMercator As OSGeo.MapGuide.MgCoordinateSystem
        webMercator = csf.CreateFromCode("WGS84.PseudoMercator")
        Dim drawingCs As OSGeo.MapGuide.MgCoordinateSystem
        drawingCs = csf.CreateFromCode(ProjCode)

        Dim xform As OSGeo.MapGuide.MgCoordinateSystemTransform
        xform = csf.GetTransform(webMercator, drawingCs)
        Dim ptnew As OSGeo.MapGuide.MgCoordinate
        ptnew = xform.Transform(frompt(0), frompt(1))

        Dim topt(1) As Double
        topt(0) = ptnew.X
        topt(1) = ptnew.Y
        Return topt
    End Function
    ''' <summary>
    ''' Returns the whole text of the file at path and closes the reader before returning.
    ''' </summary>
    Public Function readFile(ByVal path As String) As String
        Dim sr As StreamReader = New StreamReader(path)
        readFile = sr.ReadToEnd()
        sr.Close()
    End Function

    Public Function addmosaic(ByVal url As String, ByVal insertionPoint() As Double, ByVal dist As Double, ByVal rot As Double, ByVal distx As Double, ByVal disty As Double)

    End Function

    ''' <summary>
    ''' Adds one raster image to model space whose source is the URL itself. insertionPoint sets the
    ''' lower-left corner, and distx and disty set the width and height before rot is applied.
    ''' Everything runs under a document lock in one transaction that is committed only at the end.
    ''' </summary>
    Public Function addfri(ByVal url As String, ByVal insertionPoint() As Double, ByVal dist As Double, ByVal rot As Double, ByVal distx As Double, ByVal disty As Double)
        Dim myDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Using myDocLock As DocumentLock = doc.LockDocument()
            Using acTrans As Transaction = myDb.TransactionManager.StartTransaction()
                ' The definition key comes from the insertion point. An existing definition with
                ' the same key is reused instead of loading a new source. The "FRI" prefix is what
                ' Button2_Click matches when deleting.
                Dim rasID As String = "FRI" + CStr(insertionPoint(0)) + "_" + CStr(insertionPoint(1))
                Dim fileName As String = url
                Dim created As Boolean = False
                ' Creates the drawing's image dictionary when it has none yet, so the lookup below
                ' always has a dictionary to search.
                Dim sfDict As ObjectId = RasterImageDef.GetImageDictionary(myDb)
                If (sfDict.IsNull) Then
                    sfDict = RasterImageDef.CreateImageDictionary(myDb)
                End If

                Dim imageDict As DBDictionary = acTrans.GetObject(sfDict, OpenMode.ForRead)
                Dim sfImgDefId As ObjectId
                Dim sfImgDef As RasterImageDef

                ' Placing a tile at an insertion point already used keeps the earlier definition
                ' and its source, even if the URL differs this time.
                If (imageDict.Contains(rasID)) Then

                    sfImgDefId = imageDict.GetAt(rasID)
                    sfImgDef = acTrans.GetObject(sfImgDefId, OpenMode.ForWrite)

                Else

                    Dim img As New RasterImageDef()
                    System.Diagnostics.Debug.WriteLine("URL:" & fileName)

                    img.SourceFileName = fileName
                    img.Load()
                    ' The dictionary was opened for read, so it must be upgraded before SetAt can
                    ' add the new definition.
                    imageDict.UpgradeOpen()
                    sfImgDefId = imageDict.SetAt(rasID, img)
                    acTrans.AddNewlyCreatedDBObject(img, True)
                    sfImgDef = img

                    created = True
                End If

                Dim blkTblRec As BlockTableRecord

                Dim blockTable1 As BlockTable = acTrans.GetObject(myDb.BlockTableId, OpenMode.ForRead)
                blkTblRec = acTrans.GetObject(blockTable1(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim objectIds As ObjectIdCollection = New ObjectIdCollection()

                Dim sfImg As RasterImage = New RasterImage()

                Try
                    Dim img_objId As ObjectId


                    sfImg.ImageDefId = sfImgDefId

                    ' Width runs along X and height along Y, so the image first lands axis-aligned
                    ' at the origin with its size taken from distx and disty; rot then turns it.
                    Dim width As Vector3d = New Vector3d(distx, 0, 0)
                    Dim height As Vector3d = New Vector3d(0, disty, 0)
                    Dim origin As Point3d = New Point3d(insertionPoint(0), insertionPoint(1), 0)

                    Dim cs3D As CoordinateSystem3d = New CoordinateSystem3d(origin, width, height)
                    sfImg.Orientation = cs3D

                    sfImg.Rotation = rot
                    img_objId = blkTblRec.AppendEntity(sfImg)
                    acTrans.AddNewlyCreatedDBObject(sfImg, True)

                    objectIds.Add(img_objId)


                    RasterImage.EnableReactors(True)

                    sfImg.AssociateRasterDef(sfImgDef)
                    ' Only a definition made in this call is disposed here; a reused one was
                    ' opened through the transaction.
                    If created = True Then
                        sfImgDef.Dispose()
                    End If
                Finally
                    If Not sfImg Is Nothing Then
                        sfImg.Dispose()
                    End If
                End Try


                ' Moving the new image to the bottom of the draw order keeps it beneath the
                ' existing model-space entities.
                Dim drawOrderTable As DrawOrderTable = acTrans.GetObject(blkTblRec.DrawOrderTableId, OpenMode.ForWrite)
                drawOrderTable.MoveToBottom(objectIds)

                acTrans.Commit()
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Places a tile the same way as addfri, but first downloads it to a fri folder beside the
    ''' drawing, and the definition points at that local copy. The file name is the insertion point
    ''' rounded to whole units: 1234.6, 5678.2 gives 1235_5678.png, so two tiles whose corners round
    ''' alike share one file.
    ''' </summary>
    Public Function addfrilocal(ByVal url As String, ByVal insertionPoint() As Double, ByVal dist As Double, ByVal rot As Double, ByVal distx As Double, ByVal disty As Double)
        Dim myDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim file As String = System.IO.Path.GetDirectoryName(myDb.Filename)
        Dim path As String = file
        Dim subdir As String = "fri"
        Dim filename As String = CStr(Math.Round(insertionPoint(0), 0)) + "_" + CStr(Math.Round(insertionPoint(1), 0)) + ".png"

        Using client As New System.Net.WebClient()
        client.Headers.Set("user-agent", "Mozilla/5.0 (Windows NT 6.1) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/41.0.2228.0 Safari/537.36")

        Try
            If Not (System.IO.Directory.Exists(path & "\" & subdir)) Then
                ' ディレクトリ作成()を呼ぶ
                System.IO.Directory.CreateDirectory(path & "\" & subdir)
            End If

            ' Any failure while creating the folder or downloading ends the function with nothing
            ' added to the drawing and no message shown.
            client.DownloadFile(url, path & "\" & subdir & "\" & filename)
        Catch ex As System.Exception
            Exit Function
        End Try

        Using myDocLock As DocumentLock = doc.LockDocument()
            Using acTrans As Transaction = myDb.TransactionManager.StartTransaction()
                ' The key uses the unrounded coordinates, unlike the file name, so it matches the
                ' key addfri builds for the same corner.
                Dim rasID As String = "FRI" + CStr(insertionPoint(0)) + "_" + CStr(insertionPoint(1))
                ' The stored source is relative, for example fri\1235_5678.png, rather than the
                ' full path used for the download.
                Dim relFileName As String = subdir & "\" & filename
                Dim created As Boolean = False

                Dim sfDict As ObjectId = RasterImageDef.GetImageDictionary(myDb)
                If (sfDict.IsNull) Then
                    sfDict = RasterImageDef.CreateImageDictionary(myDb)
                End If

                Dim imageDict As DBDictionary = acTrans.GetObject(sfDict, OpenMode.ForRead)
                Dim sfImgDefId As ObjectId
                Dim sfImgDef As RasterImageDef

                If (imageDict.Contains(rasID)) Then

                    sfImgDefId = imageDict.GetAt(rasID)
                    sfImgDef = acTrans.GetObject(sfImgDefId, OpenMode.ForWrite)

                Else

                    Dim img As New RasterImageDef()

                    img.SourceFileName = relFileName
                    img.Load()
                    imageDict.UpgradeOpen()
                    sfImgDefId = imageDict.SetAt(rasID, img)
                    acTrans.AddNewlyCreatedDBObject(img, True)
                    sfImgDef = img

                    created = True
                End If

                Dim blkTblRec As BlockTableRecord

                Dim blockTable1 As BlockTable = acTrans.GetObject(myDb.BlockTableId, OpenMode.ForRead)
                blkTblRec = acTrans.GetObject(blockTable1(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim objectIds As ObjectIdCollection = New ObjectIdCollection()

                Dim sfImg As RasterImage = New RasterImage()

                Try
                    Dim img_objId As ObjectId


                    sfImg.ImageDefId = sfImgDefId

                    Dim width As Vector3d = New Vector3d(distx, 0, 0)
                    Dim height As Vector3d = New Vector3d(0, disty, 0)
                    Dim origin As Point3d = New Point3d(insertionPoint(0), insertionPoint(1), 0)

                    Dim cs3D As CoordinateSystem3d = New CoordinateSystem3d(origin, width, height)
                    sfImg.Orientation = cs3D

                    sfImg.Rotation = rot
                    img_objId = blkTblRec.AppendEntity(sfImg)
                    acTrans.AddNewlyCreatedDBObject(sfImg, True)

                    objectIds.Add(img_objId)


                    RasterImage.EnableReactors(True)

                    sfImg.AssociateRasterDef(sfImgDef)
                    If created = True Then
                        sfImgDef.Dispose()
                    End If
                Finally
                    If Not sfImg Is Nothing Then
                        sfImg.Dispose()
                    End If
                End Try


                Dim drawOrderTable As DrawOrderTable = acTrans.GetObject(blkTblRec.DrawOrderTableId, OpenMode.ForWrite)
                drawOrderTable.MoveToBottom(objectIds)

                acTrans.Commit()
            End Using
        End Using
        End Using
    End Function

    ''' <summary>
    ''' Hides the form while the user picks points, computes the tile range covering the picked
    ''' rectangle and places each tile. Every exit from the picking, the error handling or the tile
    ''' loop shows the form again.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim myDb As Database = Nothing
        Dim doc As Document = Nothing
        Dim thisDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Nothing

        If (Me.textCS.Text <> ".") Then
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            myDb = doc.Database
            thisDoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
            Try


                Me.Hide()


                Dim nwcornerx As Double = -20037508.3427892
                Dim nwcornery As Double = 20037508.3427892
                Dim zoomline As String = Me.comboZoom.Text
                ' Ground size of one tile pixel at the chosen zoom: the grid width divided by 256
                ' pixels times 2^zoom tiles. Zoom 0 gives about 156543.03 per pixel, and one tile
                ' then spans the whole grid width; each zoom step halves it. zoomline is converted
                ' implicitly, so a non-numeric zoom throws into the outer Catch.
                Dim pixelsize As Double = 40075016.68557849 / (256 * 2 ^ zoomline)
                Dim distx As Double = 256 * pixelsize

                Dim result As PromptPointResult = doc.Editor.GetPoint(New PromptPointOptions("First Corner:"))
                If result.Status <> PromptStatus.OK Then
                    Me.Show()
                    Exit Sub
                End If
                Dim result2 As PromptPointResult = doc.Editor.GetCorner(New PromptCornerOptions("Second Corner:", result.Value))
                If result2.Status <> PromptStatus.OK Then
                    Me.Show()
                    Exit Sub
                End If
                Dim point1(1), point2(1), tmppoint(1) As Double
                point1(0) = result.Value.X
                point1(1) = result.Value.Y
                point2(0) = result2.Value.X
                point2(1) = result2.Value.Y

                ' Swapping each axis on its own leaves point1 as the lower-left corner and point2
                ' as the upper-right, whichever way the user dragged.
                If point2(0) < point1(0) Then
                    tmppoint(0) = point1(0)
                    point1(0) = point2(0)
                    point2(0) = tmppoint(0)
                End If
                If point2(1) < point1(1) Then
                    tmppoint(1) = point1(1)
                    point1(1) = point2(1)
                    point2(1) = tmppoint(1)
                End If

                Dim ssx, ssy, sex, sey As Double
                Dim point3(), point4() As Double
                Try
                    point3 = towebmerc(point1)
                    ' Column index counted from nwcornerx. Ceiling(...) - 1 maps a point inside
                    ' tile n to n, and a point exactly on a boundary to the tile west or north of
                    ' it. At zoom 1, where a tile is 20037508.34 wide, x = 0 gives 1 - 1 = 0 and x
                    ' = 1 gives 2 - 1 = 1. Rows count down from nwcornery, so the lower-left
                    ' corner gives the last row (sey) and the upper-right corner the first row
                    ' (ssy).
                    ssx = Math.Ceiling((point3(0) - nwcornerx) / pixelsize / 256#) - 1
                    sey = Math.Ceiling((nwcornery - point3(1)) / pixelsize / 256#) - 1
                    point4 = towebmerc(point2)
                    sex = Math.Ceiling((point4(0) - nwcornerx) / pixelsize / 256#) - 1
                    ssy = Math.Ceiling((nwcornery - point4(1)) / pixelsize / 256#) - 1
                Catch
                    MessageBox.Show("Coordinate System Error.")
                    ' When a conversion fails, the jump skips the tile loop but still reaches the
                    ' label that shows the form.
                    GoTo finally1
                End Try


                ' Both loops are inclusive, so a rectangle inside a single tile still yields
                ' exactly one tile; tiles are placed column by column.
                For i As Double = ssx To sex
                    For j As Double = ssy To sey

                        Dim point_c_LL(), point_c_LR(), point_c_UL() As Double
                        Dim point_c_LL_m(), point_c_LR_m(), point_c_UL_m() As Double
                        Dim fri As String
                        Dim left_x, right_x, top_y, bottom_y As Double
                        Dim rot, distx_add, disty_add As Double


                        ' Tile edges in PseudoMercator, computed from the indices as the inverse
                        ' of the index formula above.
                        left_x = i * 256 * pixelsize + nwcornerx
                        right_x = (i + 1) * 256 * pixelsize + nwcornerx
                        ' Rows grow southward, so row j spans from nwcornery - j*tile at the top
                        ' down to nwcornery - (j+1)*tile at the bottom.
                        bottom_y = nwcornery - (j + 1) * 256 * pixelsize
                        top_y = nwcornery - j * 256 * pixelsize

                        fri = Me.sub_url.Replace("{z}", zoomline)
                        ' i and j are whole-valued Doubles, so the implicit conversion writes them
                        ' without a decimal part.
                        fri = fri.Replace("{x}", i)
                        fri = fri.Replace("{y}", j)

                        point_c_LL = {left_x, bottom_y}
                        point_c_LR = {right_x, bottom_y}
                        point_c_UL = {left_x, top_y}

                        point_c_LL_m = totm(point_c_LL)
                        point_c_LR_m = totm(point_c_LR)
                        point_c_UL_m = totm(point_c_UL)
                        ' The tile's bottom edge, once converted to drawing coordinates, gives the
                        ' rotation as the Atan of its slope and the width as its length; the left
                        ' edge gives the height.
                        rot = Math.Atan((point_c_LR_m(1) - point_c_LL_m(1)) / (point_c_LR_m(0) - point_c_LL_m(0)))
                        distx_add = ((point_c_LR_m(1) - point_c_LL_m(1)) ^ 2 + (point_c_LR_m(0) - point_c_LL_m(0)) ^ 2) ^ 0.5
                        ' distx is reused here. The grid math above uses pixelsize * 256, not
                        ' distx, so overwriting it does not move later tiles.
                        distx = distx_add
                        disty_add = ((point_c_UL_m(1) - point_c_LL_m(1)) ^ 2 + (point_c_UL_m(0) - point_c_LL_m(0)) ^ 2) ^ 0.5

                        ' The converted lower-left corner becomes the insertion point, and the
                        ' adders build the tile's dictionary key from it.
                        Dim insertionPoint As Double() = {point_c_LL_m(0), point_c_LL_m(1), 0}
                        System.Diagnostics.Debug.WriteLine(fri)

                        If Me.CheckBox1.Checked Then
                            ' distx_add reaches the adder twice, once as dist and once through
                            ' distx.
                            Call addfrilocal(fri, insertionPoint, distx_add, rot, distx, disty_add)
                        Else
                            Call addfri(fri, insertionPoint, distx_add, rot, distx, disty_add)
                        End If
                    Next
                Next
            Catch ex As System.Exception
                ' A failure on any tile stops the remaining tiles, but tiles already added keep
                ' their committed transactions.
                MessageBox.Show(ex.Message)
                System.Diagnostics.Debug.WriteLine(ex.Message)
            End Try
finally1:
            Me.Show()
        Else
            MessageBox.Show("Specify Coordinate System in Drawing Settings.")
        End If
    End Sub

    ''' <summary>
    ''' Erases, in one transaction, each image definition whose key starts with FRI, the prefix both
    ''' adders use, then redraws the screen. Entries under other keys are left alone.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using myDocLock As DocumentLock = doc.LockDocument()
            Using AcTrans As Transaction = db.TransactionManager.StartTransaction

                Dim NOD As DBDictionary = AcTrans.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)
                ' The image dictionary is found by name in the named objects dictionary and opened
                ' for write so that entries can be erased during the walk.
                Dim ImgDict As DBDictionary = AcTrans.GetObject(NOD.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForWrite, False)
                Using enumerator As DbDictionaryEnumerator = ImgDict.GetEnumerator

                    While enumerator.MoveNext()
                        Dim dictEnt As DBDictionaryEntry = enumerator.Current

                        If dictEnt.Key.ToString.StartsWith("FRI") = True Then
                            Dim riDef As RasterImageDef = AcTrans.GetObject(dictEnt.Value, OpenMode.ForWrite)

                            riDef.Erase()

                        End If
                    End While
                End Using

                AcTrans.Commit()

            End Using
        End Using
        Autodesk.AutoCAD.Internal.Utils.FlushGraphics()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The current template is offered as the default text, and whatever the box returns,
        ' including an empty string on Cancel, becomes the new template.
        Me.sub_url = InputBox("Set Service URL", "ArcGIS Tile Service URL", Me.sub_url)
    End Sub
End Class
