Friend Class QAItem
    Public Offset As Double
    Public Code As String
    Public Elevation As Double
    Public Delta As Double
    ''' <summary>
    ''' Argument order is offset, code, elevation, delta; values are stored unchecked.
    ''' </summary>
    Public Sub New(ByVal os As Double, ByVal c As String, ByVal elev As Double, ByVal d As Double)
        Offset = os
        Code = c
        Elevation = elev
        Delta = d
    End Sub

End Class
