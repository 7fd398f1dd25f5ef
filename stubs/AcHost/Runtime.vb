' Stand-in for the host's runtime API (command attribute, RX classes, host exception).
Imports System.Collections.ObjectModel

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(name As String)
            GlobalName = name
        End Sub
    End Class

    ''' <summary>The host's error, thrown by the stand-in where the host throws.</summary>
    Public Class Exception
        Inherits System.Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class RXObject
        Public Shared Function GetClass(t As Type) As RXClass
            Return New RXClass(t)
        End Function
    End Class

    ''' <summary>Run-time class of a database object, named as in the host's DXF output.</summary>
    Public Class RXClass
        Friend ReadOnly Type As Type
        Friend Sub New(t As Type)
            Type = t
        End Sub
        Public ReadOnly Property DxfName As String
            Get
                Select Case Type.Name
                    Case "CogoPoint" : Return "AECC_COGO_POINT"
                    Case "DBText" : Return "TEXT"
                    Case "MLeader" : Return "MULTILEADER"
                    Case "SurveyFigure" : Return "AECC_SURVEY_FIGURE"
                    Case "Alignment" : Return "AECC_ALIGNMENT"
                    ' Any other type gets its own name upper-cased in this stub, while the host
                    ' answers its own DXF name, such as LWPOLYLINE for Polyline and INSERT for
                    ' BlockReference.
                    Case Else : Return Type.Name.ToUpperInvariant()
                End Select
            End Get
        End Property
        Public Function IsDerivedFrom(other As RXClass) As Boolean
            Return other.Type.IsAssignableFrom(Type)
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point2d
        Public ReadOnly X As Double, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        ''' <summary>
        ''' This stub only turns X and Y by Angle about Z and then moves them by Origin, leaving Z
        ''' as it is; the host's TransformBy applies the whole 4x4 matrix to all three coordinates.
        ''' </summary>
        Public Function TransformBy(m As Matrix3d) As Point3d
            Dim c = Math.Cos(m.Angle), s = Math.Sin(m.Angle)
            Return New Point3d(m.Origin.X + X * c - Y * s, m.Origin.Y + X * s + Y * c, Z)
        End Function
    End Structure

    ''' <summary>A user coordinate system's transform to world, in plan: turn by Angle about Z, then move to Origin.</summary>
    Public Structure Matrix3d
        Friend ReadOnly Origin As Point2d, Angle As Double
        Friend Sub New(origin As Point2d, angle As Double)
            Me.Origin = origin : Me.Angle = angle
        End Sub
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    Public Class Plane
        Public ReadOnly Property Origin As Point3d
        Public ReadOnly Property Normal As Vector3d
        Public Sub New(origin As Point3d, normal As Vector3d)
            Me.Origin = origin : Me.Normal = normal
        End Sub
    End Class

    Public Class Point3dCollection
        Inherits Collection(Of Point3d)
    End Class

    Public Class IntegerCollection
        Inherits Collection(Of Integer)
    End Class

    Public Structure CoordinateSystem3d
        Public ReadOnly Origin As Point3d, Xaxis As Vector3d, Yaxis As Vector3d
        Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            Me.Origin = origin : Me.Xaxis = xAxis : Me.Yaxis = yAxis
        End Sub
    End Structure

    Public Class LineSegment3d
        Public ReadOnly Property StartPoint As Point3d
        Public ReadOnly Property EndPoint As Point3d
        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint
        End Sub
    End Class
End Namespace
