' Stand-in for the HotDocument program's side of the form-picture handshake: it watches the
' add-in's HotDocV<n>.Ini files in %APPDATA%\HotDocument\Ini02\; when a status key reads 4 it
' writes a blank bitmap (the missing picture) to BMPFILENAME and sets the key to 1, the value the
' add-in waits for. It ends by itself after IdleSeconds (first argument, default 60) with no request.
Public Module HotDocMain
    Private ReadOnly StatusKeys() As String = {"ADDINEXECSTAT", "ADDINEXECSTAT_CS"}
    Private Const SECTION As String = "HOTDOC"

    Public Function Main(ByVal Args() As String) As Integer
        Dim IdleSeconds As Integer = If(Args.Length > 0, CInt(Args(0)), 60)
        Return Watch(Environ("APPDATA") & "\HotDocument\Ini02\", IdleSeconds)
    End Function

    ''' <summary>Answers requests until IdleSeconds pass without one; returns the count answered.</summary>
    Public Function Watch(ByVal IniDir As String, ByVal IdleSeconds As Integer) As Integer
        Dim Answered As Integer
        Dim LastRequest As Date = Now
        Do While (Now - LastRequest).TotalSeconds < IdleSeconds
            Dim Dir As String = IniDir.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.Directory.Exists(Dir) Then
                For Each IniFile As String In IO.Directory.GetFiles(Dir, "HotDocV*.Ini")
                    For Each StatusKey As String In StatusKeys
                        If ReadKey(IniFile, StatusKey) = "4" Then
                            Call SavePicture(ReadKey(IniFile, "BMPFILENAME"))
                            WritePrivateProfileString(SECTION, StatusKey, "1", IniFile)
                            Answered += 1
                            LastRequest = Now
                        End If
                    Next
                Next
            End If
            System.Threading.Thread.Sleep(100)
        Loop
        Return Answered
    End Function

    Private Function ReadKey(ByVal IniFile As String, ByVal Key As String) As String
        Dim Value As String = ""
        GetPrivateProfileString(SECTION, Key, "", Value, 1024, IniFile)
        Return Value
    End Function

    Private Sub SavePicture(ByVal BmpFileName As String)
        If BmpFileName = "" Then Exit Sub
        Using Picture As New System.Drawing.Bitmap(64, 48)
            Using Canvas As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Picture)
                Canvas.Clear(System.Drawing.Color.White)
            End Using
            Picture.Save(BmpFileName.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
    End Sub
End Module
