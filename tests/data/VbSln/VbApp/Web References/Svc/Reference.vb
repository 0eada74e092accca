Namespace Svc
    ''' <summary>
    ''' Listed in the WNF output for Svc, not in an LNF.
    ''' </summary>
    Public Class Service
        Public Function Hello() As String
            Return "Hello"
        End Function
    End Class
End Namespace
