' Stand-in for the host's coordinate-system library, handing on to ProjNET.
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace OSGeo.MapGuide
    ''' <summary>
    ''' Wraps ProjNET so that a code names a coordinate system and the factory builds a transform
    ''' between two of them. Transform then maps one XY pair and rejects points outside the domain.
    ''' </summary>
    Public Class MgCoordinate
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Friend Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
    End Class

    Public Class MgCoordinateSystem
        Friend Cs As CoordinateSystem
        Friend Epsg As Integer
        Public ReadOnly Property EpsgCode As Integer
            Get
                Return Epsg
            End Get
        End Property
    End Class

    Public Class MgCoordinateSystemTransform
        Friend T As ICoordinateTransformation
        ''' <summary>Longitude beyond 180 or latitude beyond 90, or a result that is no number, throws.</summary>
        Public Function Transform(x As Double, y As Double) As MgCoordinate
            If TypeOf T.SourceCS Is GeographicCoordinateSystem AndAlso (Math.Abs(x) > 180 OrElse Math.Abs(y) > 90) Then
                Throw New ArgumentException("The point is outside the coordinate system's domain.")
            End If
            Dim r = T.MathTransform.Transform(New Double() {x, y})
            If Double.IsNaN(r(0)) OrElse Double.IsInfinity(r(0)) OrElse Double.IsNaN(r(1)) OrElse Double.IsInfinity(r(1)) Then
                Throw New ArgumentException("The point is outside the coordinate system's domain.")
            End If
            Return New MgCoordinate(r(0), r(1))
        End Function
    End Class

    ''' <summary>
    ''' LL84, WGS84.PseudoMercator and UTM83-zone / UTM84-zone (north); any other code throws.
    ''' The NAD83 zones use the WGS84 ellipsoid, which differs from GRS80 by well under a millimetre
    ''' in these projections.
    ''' </summary>
    Public Class MgCoordinateSystemFactory
        Public Function CreateFromCode(code As String) As MgCoordinateSystem
            Dim m = Text.RegularExpressions.Regex.Match(If(code, ""), "^UTM(83|84)-(\d+)N?$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If code = "LL84" Then Return New MgCoordinateSystem With {.Cs = GeographicCoordinateSystem.WGS84, .Epsg = 4326}
            If code = "WGS84.PseudoMercator" Then Return New MgCoordinateSystem With {.Cs = ProjectedCoordinateSystem.WebMercator, .Epsg = 3857}
            If m.Success Then
                Dim zone = CInt(m.Groups(2).Value)
                If zone >= 1 AndAlso zone <= 60 Then
                    Return New MgCoordinateSystem With {.Cs = ProjectedCoordinateSystem.WGS84_UTM(zone, True), .Epsg = If(m.Groups(1).Value = "83", 26900, 32600) + zone}
                End If
            End If
            Throw New ArgumentException("Unknown coordinate system code: " & code)
        End Function

        ''' <summary>
        ''' Takes a code exactly as CreateFromCode does. MapGuide's Create expects a
        ''' coordinate-system definition text instead.
        ''' </summary>
        Public Function Create(code As String) As MgCoordinateSystem
            Return CreateFromCode(code)
        End Function

        Public Function GetTransform(source As MgCoordinateSystem, target As MgCoordinateSystem) As MgCoordinateSystemTransform
            Return New MgCoordinateSystemTransform With {.T = New CoordinateTransformationFactory().CreateFromCoordinateSystems(source.Cs, target.Cs)}
        End Function
    End Class
End Namespace
