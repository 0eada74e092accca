Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in as Visual Studio does, through the Visual Studio stand-in, in this process:
''' on one UI thread for all tests (the add-in's forms and DisBuf's timer live there), with
''' APPDATA, windir and the output folders of its own. Message boxes are closed and recorded.
''' </summary>
Public Class AddInHost
    Public Const VB_COMMAND As String = "HotDocument.Connect.HotDocument"
    Public Const CS_COMMAND As String = "HotDocument.Connect.HotDocument_CS"
    Private Shared ReadOnly Work As New BlockingCollection(Of Action)
    Private Shared ReadOnly UiThread As Thread = StartUiThread()
    ''' <summary>PUTTEXTDOCDIR of every run: the add-in reads it once per process for the XML.</summary>
    Public Shared ReadOnly DocDir As String = NewDir("doc")

    Public ReadOnly AppData As String = NewDir("app")
    Public ReadOnly WinDir As String = NewDir("win")
    Public ReadOnly OutDir As String = NewDir("out")
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Called on each tick for every visible form other than a message box.</summary>
    Public OnForm As Action(Of Form)

    ''' <summary>With FirstRun False the settings are in APPDATA already, set for a plain unattended run.</summary>
    Public Sub New(Optional ByVal FirstRun As Boolean = False)
        For Each IniFile As String In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "Windows"))
            File.Copy(IniFile, Path.Combine(WinDir, Path.GetFileName(IniFile)))
        Next
        If FirstRun Then Exit Sub
        Directory.CreateDirectory(IniDir)
        For Each IniFile As String In Directory.GetFiles(WinDir)
            File.Copy(IniFile, Path.Combine(IniDir, Path.GetFileName(IniFile)))
        Next
        For Each Edition As Integer In {113, 114}
            SetKey(Edition, "TMPDIR_VB", OutDir)
            SetKey(Edition, "PUTTEXTDOCDIR", DocDir)
        Next
        SetExecStat(20, 21)
    End Sub

    Public Shared Function NewDir(ByVal Name As String) As String
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "hdtest-" & Guid.NewGuid().ToString("N").Substring(0, 8), Name)
        Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    Public ReadOnly Property IniDir As String
        Get
            Return Path.Combine(AppData, "HotDocument", "Ini02")
        End Get
    End Property

    Public Shared Function DataPath(ByVal RelPath As String) As String
        Return Path.Combine(AppContext.BaseDirectory, "data", RelPath)
    End Function

    ''' <summary>Sets a key of HotDocV(Edition).Ini in APPDATA.</summary>
    Public Sub SetKey(ByVal Edition As Integer, ByVal Key As String, ByVal Value As String)
        Dim IniFile As String = Path.Combine(IniDir, "HotDocV" & Edition & ".Ini")
        Dim Lines As List(Of String) = File.ReadAllLines(IniFile).Where(Function(L) Not L.StartsWith(Key & "=")).ToList()
        Lines.Insert(1, Key & "=" & Value)
        File.WriteAllLines(IniFile, Lines)
    End Sub

    Public Function GetKey(ByVal Edition As Integer, ByVal Key As String) As String
        Dim Line As String = File.ReadAllLines(Path.Combine(IniDir, "HotDocV" & Edition & ".Ini")).FirstOrDefault(Function(L) L.StartsWith(Key & "="))
        Return If(Line Is Nothing, Nothing, Line.Substring(Key.Length + 1))
    End Function

    ''' <summary>EXECSTAT with the given digits (1-based) set to 1 and all others 0.</summary>
    Public Sub SetExecStat(ByVal ParamArray Digits() As Integer)
        Dim Stat As Char() = New String("0"c, 30).ToCharArray()
        For Each Digit As Integer In Digits
            Stat(Digit - 1) = "1"c
        Next
        For Each Edition As Integer In {113, 114}
            SetKey(Edition, "EXECSTAT", New String(Stat))
        Next
    End Sub

    ''' <summary>Runs "devenv Solution /Command CommandName" and returns the stand-in's result.</summary>
    Public Function Run(ByVal Solution As String, ByVal CommandName As String, Optional ByVal Prepare As Action(Of DevEnv.VsDte) = Nothing) As Integer
        Dim Args As New List(Of String)
        If Solution <> "" Then Args.Add(DataPath(Solution))
        If CommandName <> "" Then Args.AddRange({"/Command", CommandName})
        Environment.SetEnvironmentVariable("APPDATA", AppData)
        Environment.SetEnvironmentVariable("windir", WinDir)
        Return OnUi(Function()
                        Using Closer As New System.Windows.Forms.Timer With {.Interval = 100}
                            AddHandler Closer.Tick, AddressOf CloseBoxes
                            Closer.Start()
                            Return DevEnv.DevEnvMain.Run(Args.ToArray(), Prepare)
                        End Using
                    End Function)
    End Function

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each OpenForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If OpenForm.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(OpenForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(OpenForm)))
                OpenForm.Close()
            ElseIf OpenForm.Visible AndAlso OnForm IsNot Nothing Then
                OnForm(OpenForm)
            End If
        Next
    End Sub

    ''' <summary>Runs Job on the UI thread; fails the test after Seconds instead of hanging.</summary>
    Public Shared Function OnUi(Of T)(ByVal Job As Func(Of T), Optional ByVal Seconds As Integer = 120) As T
        Dim Result As T
        Dim Failure As Exception = Nothing
        Dim Done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         Result = Job()
                     Catch ex As Exception
                         Failure = ex
                     End Try
                     Done.Set()
                 End Sub)
        If Not Done.Wait(Seconds * 1000) Then Throw New TimeoutException("The add-in did not finish in " & Seconds & " s.")
        If Failure IsNot Nothing Then Throw New Exception("The run failed: " & Failure.Message, Failure)
        Return Result
    End Function

    Private Shared Function StartUiThread() As Thread
        Dim Ui As New Thread(Sub()
                                 For Each Job As Action In Work.GetConsumingEnumerable()
                                     Job()
                                 Next
                             End Sub)
        Ui.IsBackground = True
        Ui.SetApartmentState(ApartmentState.STA)
        Ui.Start()
        Return Ui
    End Function

    ''' <summary>The text of an output file under the project's folder, Nothing when it is missing.</summary>
    Public Function Output(ByVal Project As String, ByVal FileName As String) As String
        Dim FilePath As String = Path.Combine(OutDir, Project, FileName)
        Return If(File.Exists(FilePath), File.ReadAllText(FilePath), Nothing)
    End Function

    Public Function OutputLines(ByVal Project As String, ByVal FileName As String) As String()
        Return File.ReadAllLines(Path.Combine(OutDir, Project, FileName))
    End Function
End Class
