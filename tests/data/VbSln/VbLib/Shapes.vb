''' <summary>
''' Gives VbLib one class whose Count returns 0.
''' </summary>
Public Class Shapes
    Public Function Count() As Integer
        Return 0
    End Function
End Class
