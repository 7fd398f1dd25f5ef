' Holds one surveyed point's values as text, plus a numeric station, and formats them as one
' comma-separated line.
Namespace C3D
Public Class HVRecord
    Public Point As String = ""
    Public ID As String = ""
    Public Station As String = ""
    Public Northing As String = ""
    Public Easting As String = ""
    Public Elevation As String = ""
    Public Offset As String = ""
    Public Parameter1 As String = ""
    Public Parameter2 As String = ""
    Public Parameter3 As String = ""
    Public Description As String = ""
    Public RawStation As Double = 0

    Public Function GetCSVLine() As String
        ' Description is written before Parameter1 to Parameter3, unlike the field order, and each
        ' line ends with a newline; RawStation is not written.
        Return String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}", Point, ID, Station, Northing, Easting, Elevation, Offset, Description, Parameter1, Parameter2, Parameter3) & vbNewLine
    End Function


End Class
End Namespace
