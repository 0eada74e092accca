''' <summary>The main form.</summary>
Public Class Form1
    ''' <summary>
    ''' Handles ties this to btnOK; the debug report lists it under Form1.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
