' Stand-in for the civil-design layer of the host: COGO points and groups, alignments, TIN
' surfaces, survey figures, parts lists and pipe networks, computed from the drawing's records.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Triangulate
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.Civil.ApplicationServices
    Public Class CivilApplication
        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.Civil
            End Get
        End Property
    End Class

    Public Class CivilDocument
        Friend ReadOnly Db As Database
        Friend GroupIds As New List(Of ObjectId), PartsListIds As New List(Of ObjectId), NetworkIds As New List(Of ObjectId)
        Public ReadOnly Property PointUDPs As New List(Of UDPString)
        Public ReadOnly Property CogoPoints As CogoPointCollection
        Public ReadOnly Property Settings As New SettingsRoot
        Public ReadOnly Property Styles As New StylesRoot

        Friend Sub New(db As Database)
            Me.Db = db
            CogoPoints = New CogoPointCollection With {.Doc = Me}
            Settings.DrawingSettings.UnitZoneSettings.Db = db
            Styles.Doc = Me
        End Sub

        Friend Function Live(ids As List(Of ObjectId)) As ObjectIdCollection
            Dim c As New ObjectIdCollection
            For Each id In ids.Where(AddressOf Db.Alive) : c.Add(id) : Next
            Return c
        End Function

        Friend Function OfType(Of T)() As ObjectIdCollection
            Return Live(Db.ModelSpace.Entities().Where(Function(i) TypeOf i.Target Is T).ToList())
        End Function

        Public ReadOnly Property PointGroups As ObjectIdCollection
            Get
                Return Live(GroupIds)
            End Get
        End Property
        Public Function GetAlignmentIds() As ObjectIdCollection
            Return OfType(Of Alignment)()
        End Function
        Public Function GetSurfaceIds() As ObjectIdCollection
            Return OfType(Of Surface)()
        End Function
        Public Function GetPipeNetworkIds() As ObjectIdCollection
            Return Live(NetworkIds)
        End Function
    End Class

    Public Class SettingsRoot
        Public ReadOnly Property DrawingSettings As New SettingsDrawing
    End Class
    Public Class SettingsDrawing
        Public ReadOnly Property UnitZoneSettings As New SettingsUnitZone
    End Class
    Public Class SettingsUnitZone
        Friend Db As Database
        Public ReadOnly Property CoordinateSystemCode As String
            Get
                Return Db.Cs
            End Get
        End Property
    End Class
    Public Class StylesRoot
        Friend Doc As CivilDocument
        Public ReadOnly Property PartsListSet As ObjectIdCollection
            Get
                Return Doc.Live(Doc.PartsListIds)
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.Civil.DatabaseServices
    Public Class UDP
        Public Property Name As String
    End Class
    Public Class UDPString
        Inherits UDP
    End Class

    Public Class CogoPoint
        Inherits Entity
        Public Property PointNumber As UInteger
        Public Property Location As Point3d
        Public Property RawDescription As String = ""
        Public Property LabelRotation As Double
        Public Property MarkerRotation As Double
        Friend Udps As New Dictionary(Of String, String)
        Public ReadOnly Property Easting As Double
            Get
                CheckOpen()
                Return Location.X
            End Get
        End Property
        Public ReadOnly Property Northing As Double
            Get
                CheckOpen()
                Return Location.Y
            End Get
        End Property
        Public ReadOnly Property Elevation As Double
            Get
                Return Location.Z
            End Get
        End Property
        Public Sub SetUDPValue(udp As UDPString, value As String)
            Udps(udp.Name) = value
        End Sub
        Friend Overrides Function Record() As String
            Return "POINT|number=" & PointNumber & "|at=" & P(Location) & "|desc=" & RawDescription & "|label=" & N(LabelRotation) &
                "|marker=" & N(MarkerRotation) & String.Concat(Udps.Select(Function(u) "|udp." & u.Key & "=" & u.Value))
        End Function
    End Class

    Public Class CogoPointCollection
        Implements IEnumerable
        Friend Doc As ApplicationServices.CivilDocument
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Doc.OfType(Of CogoPoint)().GetEnumerator()
        End Function
        Public Function GetPointByPointNumber(number As UInteger) As ObjectId
            For Each id As ObjectId In Me
                If CType(id.Target, CogoPoint).PointNumber = number Then Return id
            Next
            Throw New ArgumentException("No point numbered " & number)
        End Function
        ''' <summary>Adds a point numbered one past the highest number in the drawing.</summary>
        Public Function Add(location As Point3d, rawDescription As String) As ObjectId
            Dim nums = Doc.OfType(Of CogoPoint)().Select(Function(i) CType(i.Target, CogoPoint).PointNumber)
            Dim p As New CogoPoint With {.Location = location, .RawDescription = rawDescription, .PointNumber = If(nums.Any(), nums.Max() + 1UI, 1UI)}
            Return Doc.Db.ModelSpace.AppendEntity(p)
        End Function
    End Class

    ''' <summary>A point group whose rule ("1-5,9" or "*") is re-read by Update.</summary>
    Public Class PointGroup
        Inherits DBObject
        Public Property Name As String
        Friend Rule As String
        Private numbers As UInteger() = {}
        Public Sub Update()
            Dim all = Database.Civil.OfType(Of CogoPoint)().Select(Function(i) CType(i.Target, CogoPoint).PointNumber)
            numbers = all.Where(Function(n) Matches(n)).OrderBy(Function(n) n).ToArray()
        End Sub
        Private Function Matches(n As UInteger) As Boolean
            For Each part In Rule.Split(","c)
                Dim r = part.Trim().Split("-"c)
                If r(0) = "*" OrElse (r.Length = 1 AndAlso n = CUInt(r(0))) OrElse (r.Length = 2 AndAlso n >= CUInt(r(0)) AndAlso n <= CUInt(r(1))) Then Return True
            Next
            Return False
        End Function
        Public Function GetPointNumbers() As UInteger()
            Return numbers.ToArray()
        End Function
        Friend Overrides Function Record() As String
            Return "POINTGROUP|name=" & Name & "|numbers=" & Rule
        End Function
    End Class

    Public Enum StationTypes
        GeometryPoint = 1
        PIPoint = 4
        Equation = 16
    End Enum

    Public Enum GeometryStationType
        None
        AlignmentBeginning
        AlignmentEnd
        PI
    End Enum

    Public Class Station
        Public Property RawStation As Double
        Public Property StationType As StationTypes
        Public Property GeometryStationType As GeometryStationType
    End Class

    Public Enum AlignmentEntityType
        Line = 257
    End Enum

    Public Class AlignmentEntity
        Public Property EntityType As AlignmentEntityType
    End Class

    ''' <summary>An alignment of straight tangents through its points, from a start station.</summary>
    Public Class Alignment
        Inherits Entity
        Public Property Name As String
        Friend Points As New List(Of Point3d)
        Friend StartStation As Double

        Private Function StationAt(i As Integer) As Double
            Dim s = StartStation
            For k = 1 To i
                s += Math.Sqrt((Points(k).X - Points(k - 1).X) ^ 2 + (Points(k).Y - Points(k - 1).Y) ^ 2)
            Next
            Return s
        End Function

        ''' <summary>Offset is positive right of the direction of travel; beyond either end throws.</summary>
        Public Sub StationOffset(easting As Double, northing As Double, ByRef station As Double, ByRef offset As Double)
            CheckOpen()
            Dim bestD = Double.MaxValue, beyond = True
            For i = 0 To Points.Count - 2
                Dim a = Points(i), b = Points(i + 1)
                Dim dx = b.X - a.X, dy = b.Y - a.Y, len = Math.Sqrt(dx * dx + dy * dy)
                Dim along = ((easting - a.X) * dx + (northing - a.Y) * dy) / len
                Dim out = (along < 0 AndAlso i = 0) OrElse (along > len AndAlso i = Points.Count - 2)
                Dim t = Math.Max(0, Math.Min(len, along))
                Dim cx = a.X + dx * t / len, cy = a.Y + dy * t / len
                Dim d = Math.Sqrt((easting - cx) ^ 2 + (northing - cy) ^ 2)
                If d < bestD - 0.000000001 Then
                    bestD = d : beyond = out
                    station = StationAt(i) + t
                    offset = If((dy * (easting - a.X) - dx * (northing - a.Y)) >= 0, d, -d)
                End If
            Next
            If beyond Then Throw New RtException("ePointNotOnEntity")
        End Sub

        ''' <summary>The point at a station and offset, and the direction there clockwise from north.</summary>
        Public Sub PointLocation(station As Double, offset As Double, tolerance As Double, ByRef easting As Double, ByRef northing As Double, ByRef bearing As Double)
            CheckOpen()
            Dim i = 0
            While i < Points.Count - 2 AndAlso station > StationAt(i + 1)
                i += 1
            End While
            If station < StartStation - 0.000001 OrElse station > StationAt(Points.Count - 1) + 0.000001 Then Throw New RtException("eInvalidInput")
            Dim a = Points(i), b = Points(i + 1)
            Dim dx = b.X - a.X, dy = b.Y - a.Y, len = Math.Sqrt(dx * dx + dy * dy)
            Dim t = station - StationAt(i)
            easting = a.X + dx * t / len + dy / len * offset
            northing = a.Y + dy * t / len - dx / len * offset
            bearing = Math.Atan2(dx, dy)
        End Sub

        Public Function GetStationStringWithEquations(rawStation As Double) As String
            CheckOpen()
            ' A fixed km+mmm.mm form with no station equations: 1234.567 rounds to 1234.57, km is
            ' 1, and it prints 1+234.57. Civil 3D applies the alignment's station equations and
            ' the drawing's station format instead.
            Dim s = Math.Round(rawStation, 2)
            Dim km = Math.Floor(s / 1000)
            Return km & "+" & (s - km * 1000).ToString("000.00", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function GetStationSet(type As StationTypes) As Station()
            Dim r As New List(Of Station)
            For i = 0 To Points.Count - 1
                Dim g = If(i = 0, GeometryStationType.AlignmentBeginning, If(i = Points.Count - 1, GeometryStationType.AlignmentEnd, GeometryStationType.PI))
                ' Only GeometryPoint or PIPoint on its own yields stations here; Equation or
                ' combined flags give an empty array, where Civil 3D returns the station-equation
                ' stations for Equation.
                If type = StationTypes.GeometryPoint OrElse (type = StationTypes.PIPoint AndAlso g = GeometryStationType.PI) Then
                    r.Add(New Station With {.RawStation = StationAt(i), .StationType = type, .GeometryStationType = g})
                End If
            Next
            Return r.ToArray()
        End Function

        Public ReadOnly Property Entities As List(Of AlignmentEntity)
            Get
                ' Every entity reports Line because this alignment is only straight tangents;
                ' Civil 3D alignments can also hold arcs and spirals.
                Return Enumerable.Range(0, Points.Count - 1).Select(Function(i) New AlignmentEntity With {.EntityType = AlignmentEntityType.Line}).ToList()
            End Get
        End Property

        Friend Overrides Function Record() As String
            Return "ALIGNMENT|name=" & Name & "|start=" & N(StartStation) & "|pts=" & Pts(Points)
        End Function
    End Class

    Public Class SurfaceOperationAddBreakline
        Public Property Description As String = ""
    End Class

    Public Class SurfaceDefinitionBreaklines
        Friend Surface As TinSurface
        ''' <summary>Adds the vertices of the given curves to the surface as one operation.</summary>
        Public Function AddStandardBreaklines(entities As ObjectIdCollection, midOrdinateDistance As Double, maximumDistance As Double, weedingDistance As Double, weedingAngle As Double) As SurfaceOperationAddBreakline
            ' The mid-ordinate, maximum and weeding distances and the weeding angle are ignored,
            ' and every vertex is added as it is; Civil 3D uses them to add or weed vertices along
            ' the curve.
            For Each id In entities
                Surface.Points.AddRange(CType(id.Target, Curve).Vertices())
            Next
            Surface.Triangles = Nothing
            Dim op As New SurfaceOperationAddBreakline
            Surface.Operations.Add(op)
            Return op
        End Function
    End Class

    Public MustInherit Class Surface
        Inherits Entity
        Public Property Name As String
        Friend Points As New List(Of Point3d)
        Friend Triangles As List(Of Point3d())

        ''' <summary>Interpolates on the Delaunay triangulation of the points; outside it throws.</summary>
        Public Function FindElevationAtXY(x As Double, y As Double) As Double
            If Triangles Is Nothing Then Triangulate()
            For Each t In Triangles
                Dim a = t(0), b = t(1), c = t(2)
                Dim den = (b.Y - c.Y) * (a.X - c.X) + (c.X - b.X) * (a.Y - c.Y)
                Dim l1 = ((b.Y - c.Y) * (x - c.X) + (c.X - b.X) * (y - c.Y)) / den
                Dim l2 = ((c.Y - a.Y) * (x - c.X) + (a.X - c.X) * (y - c.Y)) / den
                Dim l3 = 1 - l1 - l2
                Const eps = -0.000000001
                If l1 >= eps AndAlso l2 >= eps AndAlso l3 >= eps Then Return l1 * a.Z + l2 * b.Z + l3 * c.Z
            Next
            Throw New ArgumentException("The point is not on the surface.")
        End Function

        Private Sub Triangulate()
            Dim z As New Dictionary(Of String, Double)
            Dim coords As New List(Of Coordinate)
            For Each pt In Points
                z(Key(pt.X, pt.Y)) = pt.Z
                coords.Add(New Coordinate(pt.X, pt.Y))
            Next
            ' Breakline vertices enter this triangulation as plain points, not as constrained
            ' edges as in a Civil 3D TIN, so triangles may cross a breakline.
            Dim builder As New DelaunayTriangulationBuilder()
            builder.SetSites(coords)
            Triangles = New List(Of Point3d())
            Dim tris = builder.GetTriangles(New GeometryFactory())
            For i = 0 To tris.NumGeometries - 1
                Dim cs = tris.GetGeometryN(i).Coordinates
                Triangles.Add(cs.Take(3).Select(Function(c) New Point3d(c.X, c.Y, z(Key(c.X, c.Y)))).ToArray())
            Next
        End Sub

        Private Shared Function Key(x As Double, y As Double) As String
            Return N(x) & "," & N(y)
        End Function
    End Class

    Public Class TinSurface
        Inherits Surface
        Friend Operations As New List(Of SurfaceOperationAddBreakline)
        Public ReadOnly Property BreaklinesDefinition As SurfaceDefinitionBreaklines
            Get
                Return New SurfaceDefinitionBreaklines With {.Surface = Me}
            End Get
        End Property
        ''' <summary>An empty name or one that a surface already has is refused.</summary>
        Public Shared Function Create(db As Database, surfaceName As String) As ObjectId
            Dim doc = ApplicationServices.CivilApplication.ActiveDocument
            If String.IsNullOrEmpty(surfaceName) OrElse doc.GetSurfaceIds().Any(Function(i) CType(i.Target, Surface).Name = surfaceName) Then
                Throw New ArgumentException("Invalid surface name")
            End If
            Return db.ModelSpace.AppendEntity(New TinSurface With {.Name = surfaceName})
        End Function
        Friend Overrides Function Record() As String
            Return "SURFACE|name=" & Name & "|pts=" & Pts(Points) & "|breaklines=" & String.Join(";", Operations.Select(Function(o) o.Description))
        End Function
    End Class

    Public Class SurveyFigure
        Inherits Curve
        Public Property Name As String
        Friend Points As New List(Of Point3d)
        Friend Overrides Function Vertices() As List(Of Point3d)
            Return Points
        End Function
        Public ReadOnly Property BaseCurve As Curve
            Get
                Dim p As New Polyline3d
                p.Points.AddRange(Points)
                Return p
            End Get
        End Property
        Friend Overrides Function Record() As String
            Return "FIGURE|name=" & Name & "|pts=" & Pts(Points)
        End Function
    End Class

    Public Enum DomainType
        Pipe = 1
        [Structure] = 2
    End Enum

    Public Enum SweptShapeType
        Undefined
        Circular
        EggShaped
        Rectangular
    End Enum

    Public Enum PartContextType
        PipeInnerDiameter
        PipeInnerWidth
        PipeInnerHeight
    End Enum

    Public Class PartDataField
        Public Property Name As String
        Public Property Value As Object
    End Class

    ''' <summary>The values of a size to be added to a family.</summary>
    Public Class SizeFilterRecord
        Friend Fields As New Dictionary(Of String, PartDataField)
        Public Sub New(family As PartFamily)
        End Sub
        Public Function GetParamByContextAndIndex(context As PartContextType, index As Integer) As PartDataField
            ' The index is ignored and the context's name alone picks the field; Civil 3D uses the
            ' index to choose among parameters that share the context.
            Return Item(context.ToString())
        End Function
        Default Public ReadOnly Property Item(name As String) As PartDataField
            Get
                If Not Fields.ContainsKey(name) Then Fields(name) = New PartDataField With {.Name = name, .Value = 0.0}
                Return Fields(name)
            End Get
        End Property
    End Class

    Public Class Pipe
        Inherits Entity
        Public Property RefAlignmentId As ObjectId
        Public Property Description As String = ""
        Friend Network As Network, Family As PartFamily, Size As PartSize
        Friend Segment As LineSegment3d
        Friend Overrides Function Record() As String
            Dim al = If(RefAlignmentId.IsNull, "", CType(RefAlignmentId.Target, Alignment).Name)
            Return "PIPE|network=" & Network.Name & "|family=" & Family.Name & "|size=" & Size.Name & "|start=" & P(Segment.StartPoint) &
                "|end=" & P(Segment.EndPoint) & "|alignment=" & al & "|desc=" & Description
        End Function
    End Class

    Public Class Network
        Inherits DBObject
        Public Property Name As String
        ''' <summary>An empty name or one that a network already has is refused.</summary>
        Public Shared Function Create(doc As ApplicationServices.CivilDocument, networkName As String) As ObjectId
            If String.IsNullOrEmpty(networkName) OrElse doc.GetPipeNetworkIds().Any(Function(i) CType(i.Target, Network).Name = networkName) Then
                Throw New ArgumentException("Invalid network name")
            End If
            Dim id = doc.Db.Add(New Network With {.Name = networkName})
            doc.NetworkIds.Add(id)
            Return id
        End Function
        Public Sub AddLinePipe(partFamilyId As ObjectId, partSizeId As ObjectId, line As LineSegment3d, ByRef newPipeId As ObjectId, applyRules As Boolean)
            ' applyRules is ignored, so no design rules run, unlike Civil 3D when it is True.
            Dim p As New Pipe With {.Network = Me, .Family = partFamilyId.Target, .Size = partSizeId.Target, .Segment = line}
            newPipeId = Database.ModelSpace.AppendEntity(p)
        End Sub
        Friend Overrides Function Record() As String
            Return "NETWORK|name=" & Name
        End Function
    End Class
End Namespace

Namespace Autodesk.Civil.DatabaseServices.Styles
    Public Class PartsList
        Inherits DBObject
        Public Property Name As String
        Friend Families As New List(Of ObjectId)
        Public Function GetPartFamilyIdsByDomain(domain As DomainType) As ObjectIdCollection
            ' The domain is ignored and every family of the list comes back; Civil 3D returns only
            ' the families of that domain.
            Return Database.Civil.Live(Families)
        End Function
        Friend Overrides Function Record() As String
            Return "PARTSLIST|name=" & Name
        End Function
    End Class

    Public Class PartFamily
        Inherits DBObject
        Public Property Name As String
        Public Property SweptShape As SweptShapeType
        Friend List As PartsList
        Friend Sizes As New List(Of ObjectId)
        Public ReadOnly Property PartSizeCount As Integer
            Get
                Return Sizes.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return Sizes(index)
            End Get
        End Property
        ''' <summary>Adds a size named from its values in mm.</summary>
        Public Function AddPartSize(record As SizeFilterRecord) As ObjectId
            Dim s As New PartSize With {.Family = Me}
            For Each f In record.Fields.Values
                s.SizeDataRecord.Values([Enum].Parse(GetType(PartContextType), f.Name)) = CDbl(f.Value)
            Next
            s.Name = If(SweptShape = SweptShapeType.EggShaped, s.Mm(PartContextType.PipeInnerWidth) & " x " & s.Mm(PartContextType.PipeInnerHeight), s.Mm(PartContextType.PipeInnerDiameter)) & " mm"
            Dim id = Database.Add(s)
            Sizes.Add(id)
            Return id
        End Function
        Friend Overrides Function Record() As String
            Return "PARTFAMILY|list=" & List.Name & "|name=" & Name & "|shape=" & SweptShape.ToString()
        End Function
    End Class

    Public Class PartDataRecord
        Friend Values As New Dictionary(Of PartContextType, Double)
        Public Function GetDataFieldBy(context As PartContextType) As PartDataField
            Return New PartDataField With {.Name = context.ToString(), .Value = If(Values.ContainsKey(context), Values(context), 0.0)}
        End Function
    End Class

    Public Class PartSize
        Inherits DBObject
        Public Property Name As String
        Public ReadOnly Property SizeDataRecord As New PartDataRecord
        Friend Family As PartFamily
        Friend Function Mm(c As PartContextType) As String
            Return Entity.N(SizeDataRecord.GetDataFieldBy(c).Value)
        End Function
        Friend Overrides Function Record() As String
            Return "PARTSIZE|family=" & Family.Name & "|name=" & Name & "|diameter=" & Mm(PartContextType.PipeInnerDiameter) &
                "|width=" & Mm(PartContextType.PipeInnerWidth) & "|height=" & Mm(PartContextType.PipeInnerHeight)
        End Function
    End Class
End Namespace
