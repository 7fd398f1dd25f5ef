' The stand-in's drawing file: UTF-8 text, one record a line, KIND|key=value|key=value...
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles

Namespace AcHost
    Public Class DrawingFile
        Friend Shared Function Fields(line As String) As Dictionary(Of String, String)
            Dim f As New Dictionary(Of String, String)
            Dim parts = line.Split("|"c)
            f("kind") = parts(0).Trim().ToUpperInvariant()
            For Each p In parts.Skip(1)
                Dim i = p.IndexOf("="c)
                If i > 0 Then f(p.Substring(0, i).Trim()) = p.Substring(i + 1)
            Next
            Return f
        End Function

        Friend Shared Function Num(s As String) As Double
            Return Double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function TryPoint(s As String) As Point3d?
            Dim c = s.Split(","c)
            Dim v(2) As Double
            If c.Length < 2 OrElse c.Length > 3 Then Return Nothing
            For i = 0 To c.Length - 1
                If Not Double.TryParse(c(i), NumberStyles.Float, CultureInfo.InvariantCulture, v(i)) Then Return Nothing
            Next
            Return New Point3d(v(0), v(1), v(2))
        End Function

        Friend Shared Function Pts(s As String) As List(Of Point3d)
            Return s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) TryPoint(p).Value).ToList()
        End Function

        ''' <summary>The model-space entity with the given handle, if there is one.</summary>
        Friend Shared Function Entity(db As Database, handle As String) As ObjectId?
            Dim h As Long
            If Not Long.TryParse(handle, h) Then Return Nothing
            Dim id = db.ModelSpace.Entities().FirstOrDefault(Function(i) i.Handle = h)
            If id.IsNull Then Return Nothing
            Return id
        End Function

        ''' <summary>
        ''' A drawing opened in AutoCAD always has layer 0, the Standard text style and the Model
        ''' layout; this stub adds each of them only when the loaded file did not list it.
        ''' </summary>
        Friend Shared Sub AddDefaults(db As Database)
            Dim lt As LayerTable = db.LayerTableId.Target
            If Not lt.Has("0") Then lt.Add(New LayerTableRecord With {.Name = "0"})
            Dim ts As TextStyleTable = db.TextStyleTableId.Target
            If Not ts.Has("Standard") Then ts.Add(New TextStyleTableRecord With {.Name = "Standard"})
            Dim lay As DBDictionary = db.LayoutDictionaryId.Target
            If Not lay.Contains("Model") Then lay.SetAt("Model", New Layout With {.Name = "Model"})
        End Sub

        Private Shared Function Named(Of T As DBObject)(ids As IEnumerable(Of ObjectId), name As String, getName As Func(Of T, String)) As T
            Return ids.Select(Function(i) CType(i.Target, T)).First(Function(o) getName(o) = name)
        End Function

        ''' <summary>
        ''' This stub reads a UTF-8 text file of records, whereas AutoCAD's Database.ReadDwgFile
        ''' reads the binary DWG format.
        ''' </summary>
        Public Shared Sub Load(db As Database, path As String)
            db.Filename = IO.Path.GetFullPath(path)
            Dim records = File.ReadAllLines(path).Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#")).Select(AddressOf Fields).ToList()
            For Each f In records
                If f.ContainsKey("handle") Then db.NextHandle = Math.Max(db.NextHandle, CLng(f("handle")) + 1)
            Next
            For Each f In records
                Dim ent = Parse(db, f)
                If ent IsNot Nothing Then
                    If f.ContainsKey("handle") Then db.Add(ent, CLng(f("handle")))
                    db.ModelSpace.AppendEntity(ent)
                End If
            Next
            AddDefaults(db)
            For Each g In db.Civil().PointGroups
                CType(g.Target, PointGroup).Update()
            Next
        End Sub

        ''' <summary>
        ''' Makes the entity of an entity record (not yet in the drawing); other records are added
        ''' to the drawing here and give Nothing.
        ''' </summary>
        Friend Shared Function Parse(db As Database, f As Dictionary(Of String, String)) As Entity
            Dim civ = db.Civil()
            Dim g = Function(k As String) If(f.ContainsKey(k), f(k), "")
            Dim d = Function(k As String) If(f.ContainsKey(k), Num(f(k)), 0.0)
            Dim h = If(f.ContainsKey("handle"), CLng(f("handle")), 0L)
            Dim families = Function() civ.PartsListIds.SelectMany(Function(i) CType(i.Target, PartsList).Families)
            Dim obj As DBObject = Nothing
            Dim ent As Entity = Nothing
            Select Case f("kind")
                Case "DRAWING"
                    db.Cs = g("cs")
                    Dim u = If(TryPoint(g("ucs")), New Point3d(0, 0, 0))
                    db.Ucs = New Matrix3d(New Point2d(u.X, u.Y), u.Z)
                Case "LAYER", "TEXTSTYLE"
                    Dim rec As SymbolTableRecord = If(f("kind") = "LAYER", New LayerTableRecord, CType(New TextStyleTableRecord, SymbolTableRecord))
                    rec.Name = g("name")
                    db.Add(rec, h)
                    CType(If(f("kind") = "LAYER", db.LayerTableId, db.TextStyleTableId).Target, SymbolTable).Add(rec)
                Case "LAYOUT"
                    obj = New Layout With {.Name = g("name")}
                    db.Add(obj, h)
                    CType(db.LayoutDictionaryId.Target, DBDictionary).SetAt(g("name"), obj)
                Case "UDP" : civ.PointUDPs.Add(New UDPString With {.Name = g("name")})
                Case "POINTGROUP" : civ.GroupIds.Add(db.Add(New PointGroup With {.Name = g("name"), .Rule = g("numbers")}, h))
                Case "PARTSLIST" : civ.PartsListIds.Add(db.Add(New PartsList With {.Name = g("name")}, h))
                Case "PARTFAMILY"
                    Dim list = Named(Of PartsList)(civ.PartsListIds, g("list"), Function(o) o.Name)
                    list.Families.Add(db.Add(New PartFamily With {.Name = g("name"), .List = list, .SweptShape = [Enum].Parse(GetType(SweptShapeType), g("shape"), True)}, h))
                Case "PARTSIZE"
                    Dim fam = Named(Of PartFamily)(families(), g("family"), Function(o) o.Name)
                    Dim size As New PartSize With {.Name = g("name"), .Family = fam}
                    size.SizeDataRecord.Values(PartContextType.PipeInnerDiameter) = d("diameter")
                    size.SizeDataRecord.Values(PartContextType.PipeInnerWidth) = d("width")
                    size.SizeDataRecord.Values(PartContextType.PipeInnerHeight) = d("height")
                    fam.Sizes.Add(db.Add(size, h))
                Case "NETWORK" : civ.NetworkIds.Add(db.Add(New Network With {.Name = g("name")}, h))
                Case "IMAGEDEF"
                    obj = New RasterImageDef With {.SourceFileName = g("source")}
                    db.Add(obj, h)
                    Dim dict = RasterImageDef.GetImageDictionary(db)
                    If dict.IsNull Then dict = RasterImageDef.CreateImageDictionary(db)
                    CType(dict.Target, DBDictionary).SetAt(g("key"), obj)
                Case "VIEW"
                    Dim c = TryPoint(g("center")).Value
                    db.View = New ViewTableRecord With {.CenterPoint = New Point2d(c.X, c.Y), .Width = d("width"), .Height = d("height")}
                Case "POINT"
                    Dim p As New CogoPoint With {.PointNumber = CUInt(g("number")), .Location = TryPoint(g("at")).Value, .RawDescription = g("desc"), .LabelRotation = d("label"), .MarkerRotation = d("marker")}
                    For Each k In f.Keys.Where(Function(x) x.StartsWith("udp."))
                        p.Udps(k.Substring(4)) = f(k)
                    Next
                    ent = p
                Case "ALIGNMENT" : ent = New Alignment With {.Name = g("name"), .StartStation = d("start"), .Points = Pts(g("pts"))}
                Case "SURFACE"
                    Dim s As New TinSurface With {.Name = g("name"), .Points = Pts(g("pts"))}
                    For Each b In g("breaklines").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                        s.Operations.Add(New SurfaceOperationAddBreakline With {.Description = b})
                    Next
                    ent = s
                Case "FIGURE" : ent = New SurveyFigure With {.Name = g("name"), .Points = Pts(g("pts"))}
                Case "LINE" : ent = New Line(TryPoint(g("start")).Value, TryPoint(g("end")).Value)
                Case "CIRCLE" : ent = New Circle With {.Center = TryPoint(g("center")).Value, .Radius = d("radius")}
                Case "POLYLINE"
                    Dim pl As New Polyline With {.Closed = g("closed") = "1"}
                    pl.Points.AddRange(Pts(g("pts")).Select(Function(q) New Point2d(q.X, q.Y)))
                    ent = pl
                Case "POLYLINE3D" : ent = New Polyline3d With {.Points = Pts(g("pts"))}
                Case "MTEXT"
                    Dim t As New MText With {.Location = TryPoint(g("at")).Value, .Contents = g("text"), .Height = d("height"), .TextHeight = d("textheight"), .Rotation = d("rotation")}
                    If f.ContainsKey("attach") Then t.Attachment = [Enum].Parse(GetType(AttachmentPoint), f("attach"))
                    If f.ContainsKey("style") Then t.TextStyleId = CType(db.TextStyleTableId.Target, TextStyleTable)(f("style"))
                    ent = t
                Case "TEXT" : ent = New DBText With {.Position = TryPoint(g("at")).Value, .TextString = g("text"), .Height = d("height"), .Rotation = d("rotation")}
                Case "LEADER"
                    Dim l As New Leader With {.HasArrowHead = g("arrow") = "1"}
                    l.Points.AddRange(Pts(g("pts")))
                    ent = l
                Case "MLEADER" : ent = New MLeader With {.MText = New MText With {.Location = TryPoint(g("at")).Value, .Contents = g("text"), .Rotation = d("rotation")}}
                Case "IMAGE"
                    Dim dict As DBDictionary = RasterImageDef.GetImageDictionary(db).Target
                    Dim o = TryPoint(g("origin")).Value, u = TryPoint(g("u")).Value, v = TryPoint(g("v")).Value
                    ent = New RasterImage With {.ImageDefId = dict.GetAt(g("def")), .Rotation = d("rotation"),
                        .Orientation = New CoordinateSystem3d(o, New Vector3d(u.X, u.Y, 0), New Vector3d(v.X, v.Y, 0))}
                Case "PIPE"
                    Dim net = Named(Of Network)(civ.NetworkIds, g("network"), Function(o) o.Name)
                    Dim fam = Named(Of PartFamily)(families(), g("family"), Function(o) o.Name)
                    Dim p As New Pipe With {.Network = net, .Family = fam, .Size = Named(Of PartSize)(fam.Sizes, g("size"), Function(o) o.Name),
                        .Segment = New LineSegment3d(TryPoint(g("start")).Value, TryPoint(g("end")).Value), .Description = g("desc")}
                    If g("alignment") <> "" Then p.RefAlignmentId = Named(Of Alignment)(civ.GetAlignmentIds(), g("alignment"), Function(o) o.Name).ObjectId
                    ent = p
                Case Else
                    Throw New InvalidDataException("Unknown drawing record: " & f("kind"))
            End Select
            If ent IsNot Nothing Then
                If f.ContainsKey("layer") Then ent.Layer = f("layer")
                If f.ContainsKey("color") Then ent.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(f("color")))
            End If
            Return ent
        End Function

        Private Shared Function Line(o As DBObject, Optional extra As String = "") As String
            Dim r = o.Record()
            Dim i = r.IndexOf("|"c)
            Return r.Substring(0, i) & "|handle=" & o.ObjectId.Handle & r.Substring(i) & extra
        End Function

        ''' <summary>Writes every object with its handle, model-space entities in draw order.</summary>
        Public Shared Sub Save(db As Database, path As String)
            ' This stub writes the same text records that Load reads, whereas AutoCAD's
            ' Database.SaveAs writes the binary DWG format.
            Dim civ = db.Civil()
            Dim out As New List(Of String) From {"DRAWING|cs=" & db.Cs & "|ucs=" & Autodesk.AutoCAD.DatabaseServices.Entity.P(New Point3d(db.Ucs.Origin.X, db.Ucs.Origin.Y, db.Ucs.Angle))}
            Dim objs = Function(ids As IEnumerable) ids.Cast(Of ObjectId)().Select(Function(i) i.Target)
            out.AddRange(objs(db.LayerTableId.Target).Select(Function(o) Line(o)))
            out.AddRange(objs(db.TextStyleTableId.Target).Select(Function(o) Line(o)))
            Dim dictIds = Function(id As ObjectId) CType(id.Target, DBDictionary).GetEnumerator()
            Dim e = dictIds(db.LayoutDictionaryId)
            While e.MoveNext() : out.Add(Line(e.Current.Value.Target)) : End While
            out.AddRange(civ.PointUDPs.Select(Function(u) "UDP|name=" & u.Name))
            out.AddRange(objs(civ.PointGroups).Select(Function(o) Line(o)))
            For Each pl As PartsList In objs(civ.Styles.PartsListSet)
                out.Add(Line(pl))
                For Each fam As PartFamily In objs(pl.GetPartFamilyIdsByDomain(DomainType.Pipe))
                    out.Add(Line(fam))
                    out.AddRange(objs(fam.Sizes).Select(Function(o) Line(o)))
                Next
            Next
            out.AddRange(objs(civ.GetPipeNetworkIds()).Select(Function(o) Line(o)))
            Dim imgDict = RasterImageDef.GetImageDictionary(db)
            If Not imgDict.IsNull Then
                e = dictIds(imgDict)
                While e.MoveNext() : out.Add(Line(e.Current.Value.Target)) : End While
            End If
            For Each ent As Entity In objs(db.ModelSpace.Entities())
                If ent.Record() IsNot Nothing Then out.Add(Line(ent, "|layer=" & ent.Layer & Database.ColorField(ent)))
            Next
            If db.View IsNot Nothing Then
                Dim n = Function(v As Double) Autodesk.AutoCAD.DatabaseServices.Entity.N(v)
                out.Add("VIEW|center=" & n(db.View.CenterPoint.X) & "," & n(db.View.CenterPoint.Y) & "|width=" & n(db.View.Width) & "|height=" & n(db.View.Height))
            End If
            File.WriteAllLines(path, out)
        End Sub
    End Class
End Namespace
