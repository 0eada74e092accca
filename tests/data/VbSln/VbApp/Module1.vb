Imports System.Runtime.InteropServices

Namespace Tools
    ''' <summary>
    ''' Helpers for
    ''' the application.
    ''' </summary>
    Public Module Module1
        Public Const MAX_COUNT As Integer = 10
        ''' <summary>
        ''' Two names in one declaration are annotated separately in the BAS output.
        ''' </summary>
        Private mTotal, mCount As Integer
        ''' <summary>
        ''' A Declare Function is reported as a Procedure of function kind.
        ''' </summary>
        Declare Function GetTickCount Lib "kernel32" () As Integer
        Public Delegate Sub Notify(ByVal Message As String)
        Public Event Changed(ByVal Value As Integer)

        ''' <summary>Adds two numbers.</summary>
        ''' <param name="a">The first number.</param>
        ''' <param name="b">The second number.</param>
        ''' <returns>The sum.</returns>
        Public Function Add(ByVal a As Integer, ByVal b As Integer) As Integer
#If (True) Then
            ' The bare (True) condition above becomes True = True in the output.
            Return a + b
#End If
        End Function

        Public Enum Colors
            Red = 1
            ''' <summary>
            ''' Green takes 2, following Red = 1.
            ''' </summary>
            Green
        End Enum

        Public Structure Point3
            ''' <summary>
            ''' A plain structure field stays unannotated in the output.
            ''' </summary>
            Public X As Integer
            ''' <summary>
            ''' Annotated as a MemSub member of Point3.
            ''' </summary>
            Public Function Length() As Double
                Return 0
            End Function
        End Structure

        Public Interface IShape
            Sub Draw()
        End Interface
    End Module

    Public Class Outer
        ''' <summary>The shape name.</summary>
        Public Property Name As String
        Public Class Inner
            Public Sub Run()
#If DEBUG Then
#End If
            End Sub
        End Class
    End Class
End Namespace
