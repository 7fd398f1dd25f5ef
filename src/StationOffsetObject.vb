''' <summary>
''' Holds a station string and a rounded offset for one point.
''' </summary>
Public Class StationOffsetObject
    Public Station As String
    Public Offset As String
End Class
