Imports System.Windows.Forms

''' <summary>
''' Each test builds its own AddInHost, sets ini keys or exec stats, runs a solution from the test
''' data with a command, then checks the return value, the messages, OutDir and the keys.
''' </summary>
Public Class AddInTests
    ''' <summary>
    ''' One SelProj session is driven through two showings: an OK with nothing picked must leave the
    ''' dialog open, and the second pick exports VbApp alone.
    ''' </summary>
    <Fact>
    Public Sub ProjectDialogListsSelectsAndCancels()
        Dim Host As New AddInHost()
        Host.SetExecStat(20)
        Dim Listed, Selected As Integer
        Dim StayedOpen As Boolean
        Dim Clicks As Integer
        ' OnForm receives each form the run shows; Clicks counts the SelProj showings so the first
        ' and second take different paths.
        Host.OnForm = Sub(Dialog As Form)
                          If TypeOf Dialog IsNot SelProj Then Exit Sub
                          Dim Projects As SelProj = CType(Dialog, SelProj)
                          Clicks += 1
                          If Clicks = 1 Then
                              ' The solution has two projects, and both are expected to start
                              ' selected.
                              Listed = Projects.lstProject.Items.Count
                              Selected = Projects.lstProject.SelectedItems.Count
                              Projects.cmdNothing.PerformClick()
                              ' OK with nothing selected is expected not to close the dialog, so
                              ' OnForm is called for it a second time.
                              Projects.cmdOK.PerformClick()
                          ElseIf Clicks = 2 Then
                              StayedOpen = Projects.Visible
                              Projects.cmdAll.PerformClick()
                              ' Index 1 is VbLib, so only VbApp stays picked, which matches the
                              ' single Project= line checked below.
                              Projects.lstProject.SetSelected(1, False)
                              Projects.cmdOK.PerformClick()
                          End If
                      End Sub
        ' Run returns 0 once the picked projects are exported.
        Assert.Equal(0, Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND))
        Assert.Equal(2, Listed)
        Assert.Equal(2, Selected)
        Assert.True(StayedOpen)
        ' The VBG takes the solution's name and lists each exported project's VBP relative to
        ' OutDir.
        Assert.Equal({"Project=VbApp\VbApp.VBP"}, File.ReadAllLines(Path.Combine(Host.OutDir, "VbSln.VBG")))
        ' A project that is left out gets no folder at all.
        Assert.False(Directory.Exists(Path.Combine(Host.OutDir, "VbLib")))

        ' Closed from its title bar after an earlier OK: a cancel.
        Dim Closed As New AddInHost()
        Closed.SetExecStat(20)
        Closed.OnForm = Sub(Dialog As Form)
                            If TypeOf Dialog Is SelProj Then Dialog.Close()
                        End Sub
        Closed.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND)
        ' Nothing is written, the VBG included, so the group file waits for a confirmed selection.
        Assert.Empty(Directory.GetFileSystemEntries(Closed.OutDir))

        Dim Cancelled As New AddInHost()
        Cancelled.SetExecStat(20)
        Cancelled.OnForm = Sub(Dialog As Form)
                               ' The Cancel button ends the run the same way as closing the
                               ' window.
                               If TypeOf Dialog Is SelProj Then CType(Dialog, SelProj).cmdCancel.PerformClick()
                           End Sub
        Cancelled.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND)
        Assert.Empty(Directory.GetFileSystemEntries(Cancelled.OutDir))

        ' Two entries of the solution with one project file name: exported once.
        Dim Twice As New AddInHost()
        ' DataPath points inside the test data, so the copy sits beside VbSln.sln and its relative
        ' project paths resolve the same way.
        Dim Sln As String = AddInHost.DataPath("VbSln/Twice.sln")
        ' The VbLib entry is replaced by a second entry named VbAppCopy that uses VbApp's project
        ' file.
        File.WriteAllText(Sln, File.ReadAllText(AddInHost.DataPath("VbSln/VbSln.sln")).Replace("""VbLib"", ""VbLib\VbLib.vbproj""", """VbAppCopy"", ""VbApp\VbApp.vbproj"""))
        Twice.Run("VbSln/Twice.sln", AddInHost.VB_COMMAND)
        ' Both entries lead to one VBP, so only one Project= line is written.
        Assert.Equal({"Project=VbApp\VbApp.VBP"}, File.ReadAllLines(Path.Combine(Twice.OutDir, "Twice.VBG")))
    End Sub

    ''' <summary>
    ''' ExecInfo is shown while the export runs and is gone afterwards; ssleep is timed on its own.
    ''' </summary>
    <Fact>
    Public Sub RunningWindowIsShownDuringTheExportAndSleepWaitsOnTheTimer()
        Dim Host As New AddInHost()
        Host.SetExecStat(21)
        Dim Shown As String = Nothing
        Host.OnForm = Sub(Window As Form)
                          ' Title and label are joined with | so a single string compares both.
                          If TypeOf Window Is ExecInfo Then Shown = Window.Text & "|" & CType(Window, ExecInfo).lblExecInfo.Text
                      End Sub
        Assert.Equal(0, Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND))
        Assert.Equal("HotDocument アドイン実行中|ドキュメント用のテキストを作成しています。" & vbCrLf & "しばらくお待ち下さい。", Shown)
        ' After Run, no ExecInfo is still visible; the open forms are read through OnUi.
        Assert.False(AddInHost.OnUi(Function() Application.OpenForms.OfType(Of ExecInfo)().Any(Function(F) F.Visible)))
        Dim Slept As Double = AddInHost.OnUi(Function()
                                                 Dim Started As Date = Now
                                                 ' ssleep(5) is expected to take between 0.3 and 3
                                                 ' seconds, so it waits rather than returning at
                                                 ' once, and it does not hang.
                                                 ssleep(5)
                                                 Return (Now - Started).TotalSeconds
                                             End Function)
        Assert.InRange(Slept, 0.3, 3)
    End Sub

    ''' <summary>
    ''' MAKEXML=1 under SetKey 113 makes the run write VbApp_DTE.xml into DocDir, a dump of the
    ''' project's properties, references, imports, configurations and items.
    ''' </summary>
    <Fact>
    Public Sub XmlHoldsTheProjectSectionsAndItsItems()
        Dim Host As New AddInHost()
        Host.SetKey(113, "MAKEXML", "1")
        Assert.Equal(0, Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND))
        Dim Dte As XElement = XDocument.Load(Path.Combine(AddInHost.DocDir, "VbApp_DTE.xml")).Root
        Assert.EndsWith("VbApp.vbproj", Dte.Attribute("Name").Value)
        Assert.Equal("0", Dte.Element("ProjectProperties").Element("OutputType").Value)
        Assert.Contains("System.Web.Services", Dte.Element("References").Elements("Reference").Select(Function(R) R.Attribute("Name").Value))
        ' Web references sit in their own element, here the Svc reference.
        Assert.Equal("Svc", Dte.Element("WebReferencesFolder").Element("WebReferenceProperties").Attribute("Name").Value)
        Assert.Equal({"System", "System.Windows.Forms"}, Dte.Element("Imports").Elements("Import").Select(Function(I) I.Attribute("Name").Value))
        ' Single fails unless the dump holds exactly one configuration for VbApp.
        Dim Debug As XElement = Dte.Element("Configurations").Elements("Configuration").Single()
        Assert.Equal("Debug", Debug.Attribute("ConfigurationName").Value)
        Assert.EndsWith("bin\Debug\VbApp.exe", Debug.Element("OutputGroups").Element("OutputGroup").Element("Files").Element("File").Attribute("Name").Value)
        Dim Items = Dte.Element("ProjectItems").Elements("ProjectItem").ToList()
        Assert.Equal(4, Items.Count)
        ' Each item names a picture file built from its class and file name, under VbApp_Img.
        Assert.Equal("VbApp_Img\Form1,Form1.vb.BMP", Items(0).Element("ImageFileName").Value)
        ' The third item's code model holds Add with its two parameters, a and b.
        Dim Add As XElement = Items(2).Element("CodeElement").Element("CodeFunctions").Elements("CodeFunction").Single(Function(F) F.Attribute("Name").Value = "Add")
        Assert.Equal(2, Add.Element("FunctionParameters").Elements().Count())
    End Sub

    ''' <summary>
    ''' With ADDINLAYOUTSTAT=1 the run waits for Form1's picture; Watch on a separate thread is what
    ''' lets it finish.
    ''' </summary>
    <Fact>
    Public Sub FormPicturesWaitForTheHotDocumentProgram()
        Dim Host As New AddInHost()
        Host.SetKey(113, "ADDINLAYOUTSTAT", "1")
        Dim HotDoc As New Threading.Thread(Sub() HotDocStandIn.HotDocMain.Watch(Host.IniDir, 10))
        ' A background thread cannot keep the test process alive if Watch never returns.
        HotDoc.IsBackground = True
        HotDoc.Start()
        Dim Started As Date = Now
        Assert.Equal(0, Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND))
        ' The 15-second bound fails the test rather than letting a long wait pass.
        Assert.InRange((Now - Started).TotalSeconds, 0, 15)
        Dim Picture As String = Host.OutputLines("VbApp", "VbApp_Doc.BNF").Single()
        Assert.EndsWith("VbApp\Form1,Form1.vb.BMP", Picture)
        ' The backslashes are swapped so File.Exists can find the path where slashes separate
        ' folders.
        Assert.True(File.Exists(Picture.Replace("\", "/")))
        ' The run leaves ADDINEXECSTAT at 1 and WINFORM at 0 under key 113.
        Assert.Equal("1", Host.GetKey(113, "ADDINEXECSTAT"))
        Assert.Equal("0", Host.GetKey(113, "WINFORM"))
    End Sub

    ''' <summary>
    ''' A first run copies six settings files into IniDir, and a later run must not overwrite a
    ''' changed value.
    ''' </summary>
    <Fact>
    Public Sub FirstRunCopiesTheSettingsOnceAndOffersOnlyInstalledEditions()
        Dim Host As New AddInHost(FirstRun:=True)
        ' An empty solution and an empty command still perform the first-run setup.
        Host.Run("", "")
        Assert.Equal(6, Directory.GetFiles(Host.IniDir).Length)
        Assert.False(String.IsNullOrEmpty(Host.GetKey(113, "PUTTEXTDOCDIR")))
        Host.SetKey(113, "NETLANG", "7")
        ' NETLANG is still 7 after the second run, so the copy happens only once.
        Host.Run("", "")
        Assert.Equal("7", Host.GetKey(113, "NETLANG"))
        ' Without the 114 settings file in WinDir, the C# command returns 1 and shows no message.
        File.Delete(Path.Combine(Host.WinDir, "HotDocJ114.Ini"))
        Assert.Equal(1, Host.Run("CsSln/CsSln.sln", AddInHost.CS_COMMAND))
        Assert.Empty(Host.Messages)
    End Sub

    ''' <summary>
    ''' The run changes the preload value from 0 to 1; the test writes to the real current-user
    ''' registry.
    ''' </summary>
    <Fact>
    Public Sub ConnectionSetsThePreloadValue()
        Dim KeyName As String = "Software\Microsoft\VisualStudio\17.0\PreloadAddinStateManaged"
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(KeyName)
            Key.SetValue("HotDocument.Connect;HotDocument.AddIn", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End Using
        Dim Host As New AddInHost()
        Host.Run("", "")
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyName)
            Assert.Equal(1, Key.GetValue("HotDocument.Connect;HotDocument.AddIn"))
        End Using
    End Sub

    ''' <summary>
    ''' With SetExecStat(20, 21, 22), each project gets a &lt;project&gt;_LOG.TXT debug report in
    ''' DocDir.
    ''' </summary>
    <Fact>
    Public Sub DebugReportHoldsProjectOptionsAndItems()
        Dim Host As New AddInHost()
        Host.SetExecStat(20, 21, 22)
        Assert.Equal(0, Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND))
        Dim Log As String = File.ReadAllText(Path.Combine(AddInHost.DocDir, "VbApp_LOG.TXT"))
        Assert.Contains("RootNamespace : [VbApp]", Log)
        Assert.Contains("DefineConstants : DEBUG=-1", Log)
        Assert.Contains("Primary Output", Log)
        ' Multiline lets ^ and $ match at each line, and \r? allows CRLF endings, because $
        ' matches only before \n.
        Assert.Equal(10, Text.RegularExpressions.Regex.Matches(Log, "^\[\w+ : \w+\]\r?$", Text.RegularExpressions.RegexOptions.Multiline).Count)
        Assert.Contains("System.Windows.Forms", Log)
        Assert.Contains("[Web References:1]", Log)
        Assert.Contains(" [●][FileName : [Form1.vb]", Log)
        Assert.Contains("SubType : [Form]", Log)
        ' The class details: the base from the designer file's Inherits, the members of each part.
        Assert.Contains(" [Form1 : Form][要素2]", Log)
        Assert.Contains(" [Form1 : btnOK_Click][要素3]", Log)
        Assert.Contains(" [Form1 : InitializeComponent][要素3]", Log)
        ' A configuration without DefineConstants still gets its line, Release as well as Debug.
        Dim LibLog As String = File.ReadAllText(Path.Combine(AddInHost.DocDir, "VbLib_LOG.TXT"))
        ' The same \r? pattern counts lines that stop right after "DefineConstants : ".
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(LibLog, "^DefineConstants : \r?$", Text.RegularExpressions.RegexOptions.Multiline).Count)
    End Sub

    ''' <summary>
    ''' Each refusal shows exactly one message, and the first three write nothing.
    ''' </summary>
    <Fact>
    Public Sub RefusalsShowTheirMessageAndExportNothing()
        Dim Version As New AddInHost()
        ' The host reports 17.0, so a stored 16.0 is refused with a message that names 17.0.
        Version.SetKey(113, "VBVERSION", "16.0")
        Version.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND)
        Assert.Equal({"この Visual Studio のバージョン(17.0)には対応していません。"}, Version.Messages)

        Dim NoSolution As New AddInHost()
        ' An empty solution path means no solution is open.
        NoSolution.Run("", AddInHost.VB_COMMAND)
        Assert.Equal({"ソリューションが開かれていません。" & vbCrLf & "ソリューションを開いてから実行して下さい。"}, NoSolution.Messages)

        Dim NoProject As New AddInHost()
        ' The C# command on a solution of VB projects finds none and reports the count 0.
        NoProject.Run("VbSln/VbSln.sln", AddInHost.CS_COMMAND)
        Assert.Equal({"対象となる C# のプロジェクトがありません。(0)"}, NoProject.Messages)

        Dim Unsaved As New AddInHost()
        ' Before the run, the setup callback marks Shapes.vb, the first item of the second project
        ' VbLib, as dirty.
        Unsaved.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND, Sub(Dte) CType(CType(Dte.Solution.Projects.Items(1), DevEnv.VsProject).ProjectItems.Items(0), DevEnv.VsProjectItem).IsDirty = True)
        Assert.Equal({"プロジェクト VbLib のファイル Shapes.vb が保存されていません。" & vbCrLf & "保存してから実行して下さい。"}, Unsaved.Messages)

        Dim Blocked As New AddInHost()
        ' An existing file used as the temp directory makes creating VbSln.VBG beneath it fail.
        Dim Blocker As String = Path.Combine(Blocked.OutDir, "file")
        File.WriteAllText(Blocker, "")
        Blocked.SetKey(113, "TMPDIR_VB", Blocker)
        Blocked.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND)
        Assert.Single(Blocked.Messages)
        ' The message joins the configured path and VbSln.VBG with a backslash.
        Assert.StartsWith("ファイル " & Blocker & "\VbSln.VBG を開けません。", Blocked.Messages(0))

        For Each Refused As AddInHost In {Version, NoSolution, NoProject}
            Assert.Empty(Directory.GetFileSystemEntries(Refused.OutDir))
        Next
        ' The group file of the selection is written before the saved check.
        Assert.Equal({Path.Combine(Unsaved.OutDir, "VbSln.VBG")}, Directory.GetFileSystemEntries(Unsaved.OutDir))
        ' Only the blocking file remains; the failed open leaves nothing else behind.
        Assert.Single(Directory.GetFileSystemEntries(Blocked.OutDir))
    End Sub
End Class
