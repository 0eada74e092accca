Option Strict Off
Option Explicit On
Imports EnvDTE
Imports EnvDTE80

''' <summary>
''' The add-in's start: Visual Studio loads this class and runs its two commands.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ProgId("HotDocument.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements IDTCommandTarget

    ''' <summary>
    ''' Visual Studio passes full command names to QueryStatus and Exec; CMD_PREFIX matches the
    ''' ProgId followed by a period, so the full names are "HotDocument.Connect.HotDocument" and
    ''' "HotDocument.Connect.HotDocument_CS".
    ''' </summary>
    Private Const CMD_HOTDOC As String = "HotDocument"
    Private Const CMD_PREFIX As String = "HotDocument.Connect."
    ''' <summary>
    ''' Set once in OnConnection and read again by Exec, so Exec depends on OnConnection having run
    ''' for this instance.
    ''' </summary>
    Private applicationObject As DTE2
    Private addInInstance As AddIn

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnConnection
        applicationObject = CType(application, DTE2)
        addInInstance = CType(addInInst, AddIn)
        gAppExeName = EXECNAME
        ' Runs on every connection, before the registry branch below and before any command is
        ' added, and receives the DTE version string.
        Call iSetmIniPath(applicationObject.Version)
        If miVSVersion >= 8 Then
            Call SetRegVisualStudio80Add()
        Else
            Call SetRegPreloadAddinState()
        End If
        Dim iCommands As Commands2 = CType(applicationObject.Commands, Commands2)
        Dim iContextGUIDS() As Object = New Object() {}
        Try
            ' Both commands share one Try. AddNamedCommand2 throws ArgumentException when a
            ' command of that name already exists. If the first call throws, the exception is
            ' swallowed and the _CS call is skipped in that pass.
            iCommands.AddNamedCommand2(addInInstance, CMD_HOTDOC, CMD_HOTDOC, CMD_HOTDOC, True, 59, iContextGUIDS)
            iCommands.AddNamedCommand2(addInInstance, CMD_HOTDOC & "_CS", CMD_HOTDOC & "_CS", CMD_HOTDOC & "_CS", True, 59, iContextGUIDS)
        Catch ex As System.ArgumentException
        End Try
    End Sub

    Public Sub OnDisconnection(ByVal disconnectMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnStartupComplete(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    ''' <summary>
    ''' The edition of a command name, 0 when the name is not one of this add-in's commands.
    ''' </summary>
    Private Function CommandProgType(ByVal commandName As String) As Integer
        ' "HotDocument.Connect.HotDocument_CS" fails this test and matches the next one, giving
        ' VisualCsEd; any other name falls through to 0.
        If commandName = CMD_PREFIX & CMD_HOTDOC Then Return mProgTypes.VisualBasicEd
        If commandName = CMD_PREFIX & CMD_HOTDOC & "_CS" Then Return mProgTypes.VisualCsEd
        Return 0
    End Function

    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef status As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
        ' Only the status request is answered; when Visual Studio asks for a name or status text,
        ' status and commandText are left untouched.
        If neededText <> vsCommandStatusTextWanted.vsCommandStatusTextWantedNone Then Exit Sub
        Dim iProgType As Integer = CommandProgType(commandName)
        ' An unknown name stops before IsInsPrg is called; a known edition for which IsInsPrg is
        ' false is also reported unsupported.
        If iProgType <> 0 AndAlso IsInsPrg(iProgType) Then
            status = vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled
        Else
            status = vsCommandStatus.vsCommandStatusUnsupported
        End If
    End Sub

    Public Sub Exec(ByVal commandName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        handled = False
        ' Any option other than DoDefault returns at once with handled still False.
        If executeOption <> vsCommandExecOption.vsCommandExecOptionDoDefault Then Exit Sub
        Dim iProgType As Integer = CommandProgType(commandName)
        If iProgType = 0 Then Exit Sub
        ' handled becomes True only after all three calls return, so it stays False if one of them
        ' throws; SetGlobalData receives the edition before the other two run.
        Call SetGlobalData(applicationObject, iProgType)
        Call SetExecData(applicationObject)
        Call aPutVbpDataInit(applicationObject)
        handled = True
    End Sub
End Class
