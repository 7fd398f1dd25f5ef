' Stand-in for the host's entities, with the geometry the plug-in relies on computed for real.
Imports System.Globalization
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices
    ''' <summary>
    ''' Gives the plug-in host classes whose geometry is actually computed. Each Curve is reduced to
    ''' straight segments between the vertices its subclass supplies. Start and end points,
    ''' parameters, extents, closest points and plan crossings are all worked out from that segment
    ''' list. The entities also write themselves out as pipe-separated record lines. Colours,
    ''' transients and view focus are reduced to placeholders.
    ''' </summary>
    Public Enum Intersect
        OnBothOperands
        ExtendThis
        ExtendArgument
        ExtendBoth
    End Enum

    Public Enum Poly3dType
        SimplePoly
    End Enum

    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

    Public Structure Extents3d
        Public ReadOnly MinPoint As Point3d, MaxPoint As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min : MaxPoint = max
        End Sub
    End Structure

    Public MustInherit Class Entity
        Inherits DBObject
        Public Property Layer As String = "0"
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        ''' <summary>
        ''' Only the layer is reset to "0" here. AutoCAD's SetDatabaseDefaults takes the layer,
        ''' colour, linetype and other settings from the database's current values.
        ''' </summary>
        Public Sub SetDatabaseDefaults()
            Layer = "0"
        End Sub
        Friend Shared Function N(v As Double) As String
            Return v.ToString("R", CultureInfo.InvariantCulture)
        End Function
        Friend Shared Function P(v As Point3d) As String
            Return N(v.X) & "," & N(v.Y) & "," & N(v.Z)
        End Function
        Friend Shared Function Pts(v As IEnumerable(Of Point3d)) As String
            Return String.Join(" ", v.Select(AddressOf P))
        End Function
    End Class

    ''' <summary>
    ''' A curve through straight segments between vertices; parameter i lies at vertex i.
    ''' </summary>
    Public MustInherit Class Curve
        Inherits Entity
        Friend MustOverride Function Vertices() As List(Of Point3d)
        Friend Overridable ReadOnly Property IsClosed As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function Segments() As List(Of Point3d())
            Dim v = Vertices()
            Dim s As New List(Of Point3d())
            For i = 0 To v.Count - 2
                s.Add({v(i), v(i + 1)})
            Next
            If IsClosed AndAlso v.Count > 2 Then s.Add({v(v.Count - 1), v(0)})
            Return s
        End Function

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return Vertices()(0)
            End Get
        End Property
        Public ReadOnly Property EndPoint As Point3d
            Get
                Return If(IsClosed, Vertices()(0), Vertices().Last())
            End Get
        End Property
        Public ReadOnly Property StartParam As Double
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property EndParam As Double
            Get
                Return Segments().Count
            End Get
        End Property
        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim v = Vertices()
                Return New Extents3d(New Point3d(v.Min(Function(p) p.X), v.Min(Function(p) p.Y), v.Min(Function(p) p.Z)),
                                     New Point3d(v.Max(Function(p) p.X), v.Max(Function(p) p.Y), v.Max(Function(p) p.Z)))
            End Get
        End Property

        Private Shared Function Lerp(a As Point3d, b As Point3d, t As Double) As Point3d
            Return New Point3d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Z + (b.Z - a.Z) * t)
        End Function

        ''' <summary>
        ''' Every curve's parameter runs from 0 to its segment count, so a Line runs from 0 to 1. In
        ''' AutoCAD a line's parameter is the distance from its start, so it runs from 0 to the
        ''' line's length.
        ''' </summary>
        Public Function GetPointAtParameter(param As Double) As Point3d
            Dim s = Segments()
            If param < 0 OrElse param > s.Count Then Throw New Exception("eInvalidInput")
            Dim i = Math.Min(CInt(Math.Floor(param)), s.Count - 1)
            Return Lerp(s(i)(0), s(i)(1), param - i)
        End Function

        ''' <summary>Nearest point in space; with extend the end segments run on past the ends.</summary>
        Public Function GetClosestPointTo(pt As Point3d, extend As Boolean) As Point3d
            Dim s = Segments()
            Dim best As Point3d, bestD = Double.MaxValue
            For i = 0 To s.Count - 1
                Dim a = s(i)(0), b = s(i)(1)
                Dim dx = b.X - a.X, dy = b.Y - a.Y, dz = b.Z - a.Z
                Dim l2 = dx * dx + dy * dy + dz * dz
                Dim t = If(l2 = 0, 0, ((pt.X - a.X) * dx + (pt.Y - a.Y) * dy + (pt.Z - a.Z) * dz) / l2)
                If Not (extend AndAlso i = 0 AndAlso Not IsClosed) Then t = Math.Max(t, 0)
                If Not (extend AndAlso i = s.Count - 1 AndAlso Not IsClosed) Then t = Math.Min(t, 1)
                Dim c = Lerp(a, b, t)
                Dim d = (c.X - pt.X) ^ 2 + (c.Y - pt.Y) ^ 2 + (c.Z - pt.Z) ^ 2
                If d < bestD Then bestD = d : best = c
            Next
            Return best
        End Function

        ''' <summary>Crossings seen in plan, as points on this curve.</summary>
        Public Sub IntersectWith(entity As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As Long, otherGraphicSystemMarker As Long)
            IntersectWith(entity, intersectType, New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1)), points, thisGraphicSystemMarker, otherGraphicSystemMarker)
        End Sub

        ''' <summary>
        ''' The projection plane is ignored, and crossings are always found in the XY plan. Only
        ''' Curve arguments are tried, so a Circle yields no points. Here Circle derives from
        ''' Entity, while in AutoCAD it is a Curve.
        ''' </summary>
        Public Sub IntersectWith(entity As Entity, intersectType As Intersect, projectionPlane As Plane, points As Point3dCollection, thisGraphicSystemMarker As Long, otherGraphicSystemMarker As Long)
            Dim other = TryCast(entity, Curve)
            If other Is Nothing Then Return
            Dim extThis = intersectType = Intersect.ExtendThis OrElse intersectType = Intersect.ExtendBoth
            Dim extOther = intersectType = Intersect.ExtendArgument OrElse intersectType = Intersect.ExtendBoth
            Dim s1 = Segments(), s2 = other.Segments()
            For i = 0 To s1.Count - 1
                For j = 0 To s2.Count - 1
                    Dim a = s1(i)(0), b = s1(i)(1), c = s2(j)(0), d = s2(j)(1)
                    Dim den = (b.X - a.X) * (d.Y - c.Y) - (b.Y - a.Y) * (d.X - c.X)
                    If Math.Abs(den) < 0.000000000001 Then Continue For
                    Dim t = ((c.X - a.X) * (d.Y - c.Y) - (c.Y - a.Y) * (d.X - c.X)) / den
                    Dim u = ((c.X - a.X) * (b.Y - a.Y) - (c.Y - a.Y) * (b.X - a.X)) / den
                    If Not InRange(t, i, s1.Count, extThis AndAlso Not IsClosed) Then Continue For
                    If Not InRange(u, j, s2.Count, extOther AndAlso Not other.IsClosed) Then Continue For
                    Dim p = Lerp(a, b, t)
                    If Not points.Any(Function(q) Math.Abs(q.X - p.X) < 0.000000001 AndAlso Math.Abs(q.Y - p.Y) < 0.000000001) Then points.Add(p)
                Next
            Next
        End Sub

        Private Shared Function InRange(t As Double, i As Integer, count As Integer, extend As Boolean) As Boolean
            Const eps = 0.000000001
            Return (t >= -eps OrElse (extend AndAlso i = 0)) AndAlso (t <= 1 + eps OrElse (extend AndAlso i = count - 1))
        End Function
    End Class

    Public Class Line
        Inherits Curve
        Public Shadows Property StartPoint As Point3d
        Public Shadows Property EndPoint As Point3d
        Public Sub New()
        End Sub
        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            StartPoint = pointer1 : EndPoint = pointer2
        End Sub
        Friend Overrides Function Vertices() As List(Of Point3d)
            Return New List(Of Point3d) From {StartPoint, EndPoint}
        End Function
        Friend Overrides Function Record() As String
            Return "LINE|start=" & P(StartPoint) & "|end=" & P(EndPoint)
        End Function
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Friend Overrides Function Record() As String
            Return "CIRCLE|center=" & P(Center) & "|radius=" & N(Radius)
        End Function
    End Class

    Public Class Polyline
        Inherits Curve
        Friend Points As New List(Of Point2d)
        Public Property Closed As Boolean
        ''' <summary>
        ''' Bulge and widths are dropped, so every segment stays straight. AutoCAD draws a segment
        ''' with a nonzero bulge as an arc.
        ''' </summary>
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Points.Insert(index, pt)
        End Sub
        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return Points.Count
            End Get
        End Property
        Friend Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return Closed
            End Get
        End Property
        Friend Overrides Function Vertices() As List(Of Point3d)
            Return Points.Select(Function(q) New Point3d(q.X, q.Y, 0)).ToList()
        End Function
        Friend Overrides Function Record() As String
            Return "POLYLINE|closed=" & If(Closed, 1, 0) & "|pts=" & Pts(Vertices())
        End Function
    End Class

    Public Class Polyline3d
        Inherits Curve
        Friend Points As New List(Of Point3d)
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The polyType and closed arguments are ignored, so the polyline is always open. AutoCAD
        ''' closes it when closed is True.
        ''' </summary>
        Public Sub New(polyType As Poly3dType, vertices As Point3dCollection, closed As Boolean)
            Points.AddRange(vertices)
        End Sub
        Friend Overrides Function Vertices() As List(Of Point3d)
            Return Points
        End Function
        Friend Overrides Function Record() As String
            Return "POLYLINE3D|pts=" & Pts(Points)
        End Function
    End Class

    Public Class MText
        Inherits Entity
        Public Property Location As Point3d
        Public Property Contents As String = ""
        Public Property Height As Double
        Public Property TextHeight As Double = 2.5
        Public Property Rotation As Double
        Public Property Attachment As AttachmentPoint = AttachmentPoint.TopLeft
        Public Property TextStyleId As ObjectId
        Friend Overrides Function Record() As String
            Dim style = If(TextStyleId.IsNull, "", "|style=" & CType(TextStyleId.Target, SymbolTableRecord).Name)
            Return "MTEXT|at=" & P(Location) & "|text=" & Contents & "|height=" & N(Height) & "|textheight=" & N(TextHeight) &
                "|rotation=" & N(Rotation) & "|attach=" & Attachment.ToString() & style
        End Function
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property TextString As String = ""
        Public Property Height As Double = 2.5
        Public Property Rotation As Double
        Friend Overrides Function Record() As String
            Return "TEXT|at=" & P(Position) & "|text=" & TextString & "|height=" & N(Height) & "|rotation=" & N(Rotation)
        End Function
    End Class

    Public Class Leader
        Inherits Entity
        Friend Points As New List(Of Point3d)
        Public Property HasArrowHead As Boolean
        Public Function AppendVertex(pt As Point3d) As Boolean
            Points.Add(pt)
            Return True
        End Function
        Friend Overrides Function Record() As String
            Return "LEADER|arrow=" & If(HasArrowHead, 1, 0) & "|pts=" & Pts(Points)
        End Function
    End Class

    ''' <summary>A multileader; MText hands out and takes copies, as the host does.</summary>
    Public Class MLeader
        Inherits Entity
        Private text As New MText
        Public Property MText As MText
            Get
                Return Copy(text)
            End Get
            Set(value As MText)
                text = Copy(value)
            End Set
        End Property
        ''' <summary>
        ''' Only location, contents, rotation and text height survive the copy, so attachment,
        ''' height and text style are lost. AutoCAD's MLeader.MText keeps them.
        ''' </summary>
        Private Shared Function Copy(t As MText) As MText
            Return New MText With {.Location = t.Location, .Contents = t.Contents, .Rotation = t.Rotation, .TextHeight = t.TextHeight}
        End Function
        Friend Overrides Function Record() As String
            Return "MLEADER|at=" & P(text.Location) & "|text=" & text.Contents & "|rotation=" & N(text.Rotation)
        End Function
    End Class

    Public Class RasterImageDef
        Inherits DBObject
        Public Property SourceFileName As String
        Friend Key As String
        Friend Bytes As Byte()

        Public Shared Function GetImageDictionary(db As Database) As ObjectId
            Dim nod As DBDictionary = db.NamedObjectsDictionaryId.Target
            Return If(nod.Contains("ACAD_IMAGE_DICT"), nod.GetAt("ACAD_IMAGE_DICT"), ObjectId.Null)
        End Function

        Public Shared Function CreateImageDictionary(db As Database) As ObjectId
            Dim nod As DBDictionary = db.NamedObjectsDictionaryId.Target
            Return nod.SetAt("ACAD_IMAGE_DICT", New DBDictionary)
        End Function

        ''' <summary>Reads the image: an http URL, or a path against the drawing's folder.</summary>
        Public Sub Load()
            If SourceFileName.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then
                Using c As New Net.WebClient
                    Bytes = c.DownloadData(SourceFileName)
                End Using
            Else
                Dim folder = IO.Path.GetDirectoryName(IO.Path.GetFullPath(ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.Filename))
                Bytes = IO.File.ReadAllBytes(IO.Path.Combine(folder, SourceFileName.Replace("\", "/")))
            End If
            Using s As New IO.MemoryStream(Bytes), img = Drawing.Image.FromStream(s)
            End Using
        End Sub

        ''' <summary>Erasing a definition erases the images that use it.</summary>
        Public Overrides Sub [Erase]()
            Dim ms = Database.ModelSpace
            For Each id In ms.Entities()
                Dim img = TryCast(id.Target, RasterImage)
                If img IsNot Nothing AndAlso img.ImageDefId = ObjectId Then img.Erase()
            Next
            MyBase.Erase()
        End Sub

        Friend Overrides Function Record() As String
            Return "IMAGEDEF|key=" & Key & "|source=" & SourceFileName
        End Function
    End Class

    Public Class RasterImage
        Inherits Entity
        Public Property ImageDefId As ObjectId
        Public Property Orientation As CoordinateSystem3d
        Public Property Rotation As Double
        ''' <summary>
        ''' The body is empty, so no reactors are switched on, unlike in AutoCAD.
        ''' </summary>
        Public Shared Sub EnableReactors(enable As Boolean)
        End Sub
        Public Sub AssociateRasterDef(def As RasterImageDef)
            ImageDefId = def.ObjectId
        End Sub
        Friend Overrides Function Record() As String
            Dim o = Orientation
            Return "IMAGE|def=" & CType(ImageDefId.Target, RasterImageDef).Key & "|origin=" & P(o.Origin) &
                "|u=" & N(o.Xaxis.X) & "," & N(o.Xaxis.Y) & "|v=" & N(o.Yaxis.X) & "," & N(o.Yaxis.Y) & "|rotation=" & N(Rotation)
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByAci = 195
        ByLayer = 192
    End Enum

    Public Class Color
        Public ReadOnly Property ColorIndex As Short
        ''' <summary>
        ''' The method argument is ignored and only the index is kept. AutoCAD's Color remembers its
        ''' ColorMethod, so ByAci and ByLayer colours can be told apart there but not here.
        ''' </summary>
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color With {._ColorIndex = index}
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.GraphicsInterface
    Public MustInherit Class Drawable
    End Class

    Public Enum TransientDrawingMode
        DirectShortTerm
        DirectTopmost
        Highlight
        Main
    End Enum

    ''' <summary>Transients draw nothing here: there is no screen.</summary>
    Public Class TransientManager
        Public Shared ReadOnly Property CurrentTransientManager As New TransientManager
        Public Function AddTransient(d As Drawable, mode As TransientDrawingMode, subDrawingMode As Integer, viewportNumbers As Geometry.IntegerCollection) As Boolean
            Return True
        End Function
        Public Sub UpdateTransient(d As Drawable, viewportNumbers As Geometry.IntegerCollection)
        End Sub
        Public Function EraseTransient(d As Drawable, viewportNumbers As Geometry.IntegerCollection) As Boolean
            Return True
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Internal
    ''' <summary>Focus and redraw do nothing here: there is no screen.</summary>
    Public Class Utils
        Public Shared Sub SetFocusToDwgView()
        End Sub
        Public Shared Sub FlushGraphics()
        End Sub
    End Class
End Namespace
