' Stand-in for Visual Studio (devenv): "DevEnv [solution.sln] [/Command name]" opens the
' solution, loads the add-in's Connect class, runs the named command where the add-in registered
' it and enables it, and unloads the add-in.
Imports EnvDTE

Public Module DevEnvMain
    Public Const ADDIN_PROGID As String = "HotDocument.Connect"

    <STAThread()>
    Public Function Main(ByVal Args() As String) As Integer
        Return Run(Args)
    End Function

    ''' <summary>
    ''' 0 when the command ran (or none was given), 1 when it is unknown or disabled. Prepare, when
    ''' given, sees the opened solution before the add-in is loaded (as a user editing a file would).
    ''' </summary>
    Public Function Run(ByVal Args() As String, Optional ByVal Prepare As Action(Of VsDte) = Nothing) As Integer
        Dim SlnPath As String = ""
        Dim CommandName As String = ""
        For i As Integer = 0 To Args.Length - 1
            If Args(i).Equals("/Command", StringComparison.OrdinalIgnoreCase) AndAlso i + 1 < Args.Length Then
                CommandName = Args(i + 1)
                i += 1
            Else
                SlnPath = Args(i)
            End If
        Next
        Dim Dte As New VsDte(SlnPath)
        If Prepare IsNot Nothing Then Prepare(Dte)
        Dim AddInObject As New VsAddIn(ADDIN_PROGID)
        Dim AddIn As New HotDocument.HotDocument.Connect()
        Call RegisterAddIn(Dte.Version)
        Dim Custom As Array = New Object() {}
        AddIn.OnConnection(Dte.AsProxy(), Extensibility.ext_ConnectMode.ext_cm_Startup, AddInObject.AsProxy(), Custom)
        Dim Result As Integer = If(CommandName = "", 0, 1)
        If CommandName <> "" AndAlso Dte.Commands.Items.Cast(Of VsCommand)().Any(Function(C) C.Name = CommandName) Then
            Dim Status As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
            Dim CommandText As Object = Nothing
            AddIn.QueryStatus(CommandName, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, Status, CommandText)
            If (Status And vsCommandStatus.vsCommandStatusEnabled) <> 0 Then
                Dim Handled As Boolean
                AddIn.Exec(CommandName, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, Handled)
                Result = If(Handled, 0, 1)
            End If
        End If
        AddIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Custom)
        Return Result
    End Function

    ''' <summary>
    ''' Lists the add-in under PreloadAddinStateManaged, as Visual Studio does for the add-ins it
    ''' knows (its ProgID and add-in file), unless it is listed already.
    ''' </summary>
    Private Sub RegisterAddIn(ByVal Version As String)
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\VisualStudio\" & Version & "\PreloadAddinStateManaged")
            If Key.GetValueNames().Any(Function(ValueName) ValueName.Split(";"c)(0) = ADDIN_PROGID) Then Exit Sub
            Key.SetValue(ADDIN_PROGID & ";" & GetType(HotDocument.HotDocument.Connect).Assembly.Location, 0, Microsoft.Win32.RegistryValueKind.DWord)
        End Using
    End Sub
End Module
