Option Strict Off
Option Explicit On
' Stand-in for the Windows API (kernel32 and user32) that the add-in declares: INI files, the
' temp path and the topmost window. There are no Windows DLLs under Mono, so these do the work in
' managed code. Compiled into the add-in by src/HotDocumentHotDocument.vbproj.
Module WinApi
    Private ReadOnly mUtf8 As New System.Text.UTF8Encoding(False)

    ''' <summary>
    ''' Reads Key of Section from a Windows-style INI file; names compare without case and ';'
    ''' lines are comments. Copies at most Size - 1 characters and returns their count; a missing
    ''' file, section or key gives Default.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim Value As String = lpDefault
        Dim Lines() As String = ReadIniLines(lpFileName)
        Dim InSection As Boolean
        For Each Line As String In Lines
            Dim T As String = Line.Trim()
            If T.StartsWith(";") Then Continue For
            If T.StartsWith("[") And T.EndsWith("]") Then
                InSection = String.Equals(T.Substring(1, T.Length - 2).Trim(), lpApplicationName, StringComparison.OrdinalIgnoreCase)
            ElseIf InSection And InStr(T, "=") > 0 Then
                If String.Equals(Left(T, InStr(T, "=") - 1).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    Value = Mid(T, InStr(T, "=") + 1).Trim()
                    Exit For
                End If
            End If
        Next
        If Value Is Nothing Then Value = ""
        If Value.Length > nSize - 1 Then Value = Value.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString = Value
        Return Value.Length
    End Function

    ''' <summary>
    ''' Replaces or adds Key in Section, adding the section and creating the file when absent.
    ''' Nonzero on success, 0 when the file can't be written.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim Lines As New System.Collections.Generic.List(Of String)(ReadIniLines(lpFileName))
        Dim SectionAt As Integer = -1
        Dim InsertAt As Integer = -1
        For i As Integer = 0 To Lines.Count - 1
            Dim T As String = Lines(i).Trim()
            If T.StartsWith("[") And T.EndsWith("]") Then
                If SectionAt >= 0 Then Exit For
                If String.Equals(T.Substring(1, T.Length - 2).Trim(), lpApplicationName, StringComparison.OrdinalIgnoreCase) Then
                    SectionAt = i
                    InsertAt = i + 1
                End If
            ElseIf SectionAt >= 0 And InStr(T, "=") > 0 And Not T.StartsWith(";") Then
                If String.Equals(Left(T, InStr(T, "=") - 1).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    Lines(i) = lpKeyName & "=" & lpString
                    Return WriteIniLines(lpFileName, Lines)
                End If
                InsertAt = i + 1
            End If
        Next
        If SectionAt < 0 Then
            Lines.Add("[" & lpApplicationName & "]")
            InsertAt = Lines.Count
        End If
        Lines.Insert(InsertAt, lpKeyName & "=" & lpString)
        Return WriteIniLines(lpFileName, Lines)
    End Function

    ''' <summary>The file is shared for reading and writing, as the HotDocument program reads it too.</summary>
    Private Function ReadIniLines(ByVal FileName As String) As String()
        Try
            Using Reader As New System.IO.StreamReader(New System.IO.FileStream(IniPath(FileName), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite), mUtf8)
                Return Reader.ReadToEnd().Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
            End Using
        Catch
            Return New String() {}
        End Try
    End Function

    Private Function WriteIniLines(ByVal FileName As String, ByVal Lines As System.Collections.Generic.List(Of String)) As Integer
        Try
            Using Writer As New System.IO.StreamWriter(New System.IO.FileStream(IniPath(FileName), System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite), mUtf8)
                Writer.Write(String.Join(vbCrLf, Lines) & vbCrLf)
            End Using
            Return 1
        Catch
            Return 0
        End Try
    End Function

    Private Function IniPath(ByVal FileName As String) As String
        Return FileName.Replace("\", System.IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>The system's temp folder with its trailing separator; returns its length.</summary>
    Public Function GetTempPath(ByVal nBufferLength As Integer, ByRef lpBuffer As String) As Integer
        Dim TempDir As String = System.IO.Path.GetTempPath()
        If Not TempDir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then TempDir &= System.IO.Path.DirectorySeparatorChar
        lpBuffer = TempDir
        Return TempDir.Length
    End Function

    ''' <summary>
    ''' Makes the form with that handle topmost when hWndInsertAfter is HWND_TOPMOST (-1), and not
    ''' topmost otherwise. Nonzero on success.
    ''' </summary>
    Public Function SetWindowPos(ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        Dim Frm As Form = TryCast(Control.FromHandle(New IntPtr(hwnd)), Form)
        If Frm Is Nothing Then Return 0
        Frm.TopMost = (hWndInsertAfter = -1)
        Return 1
    End Function
End Module
