''' <summary>One export of the VB test solution, shared by the tests of its outputs.</summary>
Public Class VbExport
    ''' <summary>
    ''' Host must come before Result, because field initializers run in declaration order and
    ''' Result's initializer calls Run on it.
    ''' </summary>
    Public ReadOnly Host As New AddInHost()
    ''' <summary>
    ''' Run happens once, while the fixture is built; the callback gives VbApp a StartupObject
    ''' property whose Value raises, and the export still has to finish, as the VNF check shows.
    ''' </summary>
    Public ReadOnly Result As Integer = Host.Run("VbSln/VbSln.sln", AddInHost.VB_COMMAND,
        Sub(Dte) Dte.Solution.Projects.Items.Cast(Of DevEnv.VsProject)().First(Function(P) P.Name = "VbApp").Properties.Items.Add(New UnreadableProperty("StartupObject")))
End Class

''' <summary>A project property whose value raises on read, as some of Visual Studio's do.</summary>
Public Class UnreadableProperty
    Inherits DevEnv.VsProperty

    Public Sub New(ByVal PropName As String)
        ' The base value is Nothing; reads go to the getter below.
        MyBase.New(PropName, Nothing)
    End Sub

    Public Shadows ReadOnly Property Value As Object
        Get
            ' Every read through this getter raises instead of returning a value.
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>One export of the C# test solution, with the debug report.</summary>
Public Class CsExport
    Public ReadOnly Host As New AddInHost()
    Public ReadOnly Result As Integer

    Public Sub New()
        ' These are the same three exec stats as in the VB debug report test, so CsApp_LOG.TXT
        ' gets written.
        Host.SetExecStat(20, 21, 22)
        Result = Host.Run("CsSln/CsSln.sln", AddInHost.CS_COMMAND)
    End Sub
End Class

''' <summary>
''' IClassFixture hands the one VbExport to every test in the class, so tests only read its outputs
''' and must not change them.
''' </summary>
Public Class VbExportTests
    Implements IClassFixture(Of VbExport)
    Private ReadOnly Host As AddInHost
    Private ReadOnly Result As Integer

    Public Sub New(ByVal Export As VbExport)
        Host = Export.Host
        Result = Export.Result
    End Sub

    ''' <summary>The fields of the first annotation of a line, as SetDevData reads them.</summary>
    Private Shared Function Fields(ByVal Line As String) As String()
        ' Skips the four characters [[●○ and splits on ○; for example
        ' "[[●○Const○Public○MAX_COUNT○○Tools.Module1.MAX_COUNT○○]]  code" gives Const, Public,
        ' MAX_COUNT, an empty field, the full name, another empty field, and a last field holding
        ' ]] and the code.
        Return Line.Substring(Line.IndexOf("[[●○") + 4).Split("○"c)
    End Function

    Private Function LineOf(ByVal Lines() As String, ByVal Code As String) As String
        ' Single fails unless exactly one line ends with Code, so every code line looked up here
        ' must be unique in its file.
        Return Lines.Single(Function(L) L.EndsWith(Code))
    End Function

    <Fact>
    Public Sub ExportsEveryProjectWithItsFilesAndHandsThemOver()
        Assert.Equal(0, Result)
        Assert.Empty(Host.Messages)
        ' VbApp comes before VbLib, one Project= line each.
        Assert.Equal({"Project=VbApp\VbApp.VBP", "Project=VbLib\VbLib.VBP"}, File.ReadAllLines(Path.Combine(Host.OutDir, "VbSln.VBG")))
        Dim Vbp() As String = Host.OutputLines("VbApp", "VbApp.VBP")
        ' There are four lines, one per project item.
        Assert.Equal(4, Vbp.Length)
        Assert.StartsWith("Form=Form1,Form1.vb.FRM|", Vbp(0))
        ' Module1.vb's entry carries the name Outer, the same name the BAS uses in its VB_Name
        ' line.
        Assert.StartsWith("Module=Outer,Module1.vb.BAS|", Vbp(2))
        Assert.NotNull(Host.Output("VbApp", "VbApp_Doc.BNF"))
        Assert.Contains("出力の種類" & vbTab & "Windows アプリケーション", Host.Output("VbApp", "VbApp.VNF"))
        Assert.Contains("Option Strict" & vbTab & "Off", Host.Output("VbApp", "VbApp.VNF"))
        ' The unreadable StartupObject drops the スタートアップ オブジェクト entry while Result stays 0.
        Assert.DoesNotContain("スタートアップ オブジェクト", Host.Output("VbApp", "VbApp.VNF"))
        Assert.NotNull(Host.Output("VbLib", "Shapes,Shapes.vb.LNF"))
        Assert.NotNull(Host.Output("VbApp", "Form1,Form1.vb.FRM"))
        ' ADDIN2HOTDOC points at the group file; the C# run stores its VBP under a separate key.
        Assert.Equal(Path.Combine(Host.OutDir, "VbSln.VBG"), Host.GetKey(113, "ADDIN2HOTDOC").Replace("\", "/"))
        ' VBFILETYPE is 0 here and 1 after the C# run.
        Assert.Equal("0", Host.GetKey(113, "VBFILETYPE"))
        Assert.Equal("4", Host.GetKey(113, "TABSTOP"))
        Assert.Equal("4", Host.GetKey(113, "INDENTSIZE"))
    End Sub

    <Fact>
    Public Sub AnnotatesEachElementOnItsLinesWithEndAndMemberLines()
        Dim Bas() As String = Host.OutputLines("VbApp", "Outer,Module1.vb.BAS")
        Assert.Equal("Attribute VB_Name = ""Outer""", Bas(0))
        Assert.Equal({"Const", "Public", "MAX_COUNT", "", "Tools.Module1.MAX_COUNT", "", "]]        Public Const MAX_COUNT As Integer = 10"}, Fields(LineOf(Bas, "Public Const MAX_COUNT As Integer = 10")))
        Dim TwoVariables As String = LineOf(Bas, "Private mTotal, mCount As Integer")
        ' Two variables on one line get two consecutive annotations, each with its own name.
        Assert.Contains("[[●○Variable○Private○mTotal○○Tools.Module1.mTotal○○]][[●○Variable○Private○mCount○", TwoVariables)
        ' A Declare Function is a Procedure of kind vsCMFunctionFunction.
        Assert.Equal({"Procedure", "Public", "GetTickCount", "0", "Tools.Module1.GetTickCount", "vsCMFunctionFunction"}, Fields(LineOf(Bas, "Declare Function GetTickCount Lib ""kernel32"" () As Integer")).Take(6))
        Assert.Equal({"Delegate", "Public", "Notify", "1"}, Fields(LineOf(Bas, "Public Delegate Sub Notify(ByVal Message As String)")).Take(4))
        Assert.Equal({"Struct", "Public", "Point3", "2"}, Fields(LineOf(Bas, "Public Structure Point3")).Take(4))
        Assert.Equal({"End", "Public", "Point3"}, Fields(LineOf(Bas, "End Structure")).Take(3))
        ' Structure members are MemSub, with an empty access field and a full name under Point3.
        Assert.Equal({"MemSub", "", "Length", "", "Tools.Module1.Point3.Length"}, Fields(LineOf(Bas, "Public Function Length() As Double")).Take(5))
        ' First is used because several lines end with End Function.
        Assert.Equal("MemSEnd", Fields(Bas.First(Function(L) L.EndsWith("End Function") AndAlso L.Contains("Length")))(0))
        ' A field inside the structure keeps its indent and gets no annotation.
        Assert.Equal("            Public X As Integer", LineOf(Bas, "Public X As Integer"))
        Assert.Equal("End", Fields(LineOf(Bas, "End Namespace"))(0))
        ' The summary goes before a procedure's line and after other lines; the other parts follow.
        Dim AddAt As Integer = Array.FindIndex(Bas, Function(L) L.EndsWith("Public Function Add(ByVal a As Integer, ByVal b As Integer) As Integer"))
        Assert.StartsWith("{{●Adds two numbers.}}[[●○Procedure○Public○Add○", Bas(AddAt))
        Assert.Equal({"'引数: a The first number.", "'引数: b The second number.", "'戻り値: The sum."}, Bas.Skip(AddAt + 1).Take(3))
        ' The three-line summary is joined into one line and appended after ''.
        Assert.EndsWith("Public Module Module1 ''{{●Helpers for the application.}}", LineOf(Bas, "Public Module Module1 ''{{●Helpers for the application.}}"))
        ' SetPrepro rewrites only a bare True or False condition.
        Assert.Contains("#If True = True Then", Bas)
        ' The parenthesised True in Add is the case that gets rewritten.
        Assert.DoesNotContain(Bas, Function(L) L.Contains("#If (True)"))
        Assert.Contains("#If DEBUG Then", Bas)
    End Sub

    <Fact>
    Public Sub ListsTopLevelClassesAsHeadersAndNestedOnesAsMembers()
        Dim Mnf() As String = Host.OutputLines("VbApp", "Outer,Module1.vb.MNF")
        ' Module1's tab-separated MNF header ends with its summary.
        Assert.Equal({"■Module1", "Public", "Module1.vb", "", "Tools.Module1", "8", "Module", "{{●Helpers for the application.}}"}, Mnf(0).Split(vbTab(0)))
        Assert.Contains(Mnf, Function(L) L.StartsWith("■Outer" & vbTab & "Public" & vbTab & "Module1.vb"))
        ' The nested Inner is a member line with its annotation, not a ■ header.
        Assert.Contains(Mnf, Function(L) L.StartsWith("Inner" & vbTab & "Class" & vbTab & "Public" & vbTab & "Tools.Outer.Inner" & vbTab & "[[●○Class"))
        Assert.Contains(Mnf, Function(L) L.StartsWith("Add" & vbTab & "Procedure" & vbTab & "Public" & vbTab & "Tools.Module1.Add"))
        ' End and MemSub annotations are left out of the MNF.
        Assert.DoesNotContain(Mnf, Function(L) L.Contains("○End○") OrElse L.Contains("MemSub"))
        ' Form1's header comes from its designer file, which gives System.Windows.Forms.Form as
        ' the base.
        Assert.StartsWith("■Form1" & vbTab & "Project" & vbTab & "Form1.Designer.vb" & vbTab & "System.Windows.Forms.Form", Host.OutputLines("VbApp", "Form1,Form1.Designer.vb.LNF")(0))
    End Sub

    <Fact>
    Public Sub ListsFormControlsWithSizeLocationTabIndexAndText()
        Dim Fnf() As String = Host.OutputLines("VbApp", "Form1,Form1.Designer.vb.FNF")
        ' The header's size and location are the arguments of the Size and Location lines, so New
        ' System.Drawing.Size(75, 23) gives (75, 23); TabIndex and Text follow.
        Assert.Equal("■btnOK" & vbTab & "Forms.Button" & vbTab & "(75, 23)" & vbTab & "(12, 40)" & vbTab & "1" & vbTab & """OK""", Fnf(0))
        ' btnOK has exactly four property lines, which puts txtName's header at index 5.
        Assert.Equal({"Location" & vbTab & "New System.Drawing.Point(12, 40)", "Size" & vbTab & "New System.Drawing.Size(75, 23)", "TabIndex" & vbTab & "1", "Text" & vbTab & """OK"""}, Fnf.Skip(1).Take(4))
        ' txtName sets no Text, so its header ends with an empty last field.
        Assert.Equal("■txtName" & vbTab & "Forms.TextBox" & vbTab & "(120, 19)" & vbTab & "(12, 12)" & vbTab & "0" & vbTab, Fnf(5))
    End Sub

    <Fact>
    Public Sub ListsWebReferencesAndTheirGeneratedClasses()
        Dim WebRefer() As String = Host.OutputLines("VbApp", "WebRefer.txt")
        ' The first line gives the reference name, 動的 and the service URL.
        Assert.Equal({"■Svc", "動的", "http://localhost/Svc.asmx"}, WebRefer(0).Split(vbTab(0)).Take(3))
        Assert.StartsWith("Reference.map" & vbTab & "MSDiscoCodeGenerator" & vbTab & vbTab & "Reference.vb" & vbTab, WebRefer(1))
        ' Classes of a web reference go to the WNF instead of the LNF.
        Assert.StartsWith("■Service" & vbTab & "Public" & vbTab & "Reference.vb", Host.Output("VbApp", "Service,Reference.vb.WNF"))
        Assert.Null(Host.Output("VbApp", "Service,Reference.vb.LNF"))
    End Sub
End Class

''' <summary>
''' Shares one CsExport in the same way VbExportTests shares VbExport.
''' </summary>
Public Class CsExportTests
    Implements IClassFixture(Of CsExport)
    Private ReadOnly Host As AddInHost
    Private ReadOnly Result As Integer

    Public Sub New(ByVal Export As CsExport)
        Host = Export.Host
        Result = Export.Result
    End Sub

    <Fact>
    Public Sub ExportsTheCSharpProjectWithItsOwnKeys()
        Assert.Equal(0, Result)
        Assert.Empty(Host.Messages)
        ' There are three lines, one per CsApp item.
        Assert.Equal(3, Host.OutputLines("CsApp", "CsApp.VBP").Length)
        Assert.Contains("出力の種類" & vbTab & "コンソール アプリケーション", Host.Output("CsApp", "CsApp.VNF"))
        ' The C# key points at CsApp's VBP itself, not at a group file.
        Assert.EndsWith("CsApp/CsApp.VBP", Host.GetKey(114, "ADDIN2HOTDOC_CS").Replace("\", "/"))
        Assert.Equal("1", Host.GetKey(114, "VBFILETYPE"))
        Assert.StartsWith("■Program" & vbTab & "Public" & vbTab & "Program.cs", Host.Output("CsApp", "Program,Program.cs.LNF"))
        ' Runner in MainForm.cs carries Program.IRunner in its base field.
        Assert.StartsWith("■Runner" & vbTab & "Project" & vbTab & "MainForm.cs" & vbTab & "Program.IRunner" & vbTab, Host.Output("CsApp", "MainForm,MainForm.cs.LNF"))
        ' Event wiring lines keep the C# handler expression.
        Assert.Contains("Click" & vbTab & "new System.EventHandler(this.btnGo_Click)", Host.OutputLines("CsApp", "MainForm,MainForm.Designer.cs.FNF"))
    End Sub

    <Fact>
    Public Sub JoinsAttributeLinesAndUsesCSharpComments()
        Dim Bas() As String = Host.OutputLines("CsApp", "Program,Program.cs.BAS")
        ' The [Serializable] line is joined onto the class line, and /// marks the summary in C#.
        Assert.Contains("[[●○Class○Public○Program○10○CsApp.Program○○]]    [Serializable]    public class Program ///{{●Entry point.}}", Bas)
        ' The DllImport line is joined the same way, and an extern method with no modifier is
        ' reported as Private.
        Assert.Contains(Bas, Function(L) L.StartsWith("[[●○Procedure○Private○GetTickCount○") AndAlso L.EndsWith("[DllImport(""kernel32.dll"")]        static extern int GetTickCount();"))
        Assert.Contains("//引数: args The arguments.", Bas)
        Assert.Contains("[[●○End○Public○Program○10○CsApp.Program○○]]    }", Bas)
        ' Fields of the nested Pair are MemSub, like VB structure members.
        Assert.Contains("[[●○MemSub○○Left○○CsApp.Program.Pair.Left○○]]            public int Left;", Bas)
    End Sub

    <Fact>
    Public Sub DebugReportTellsTheBaseClassFromTheProjectsInterfaces()
        Dim Log As String = File.ReadAllText(Path.Combine(AddInHost.DocDir, "CsApp_LOG.TXT"))
        ' MainForm is reported with Form and IRunner under different tags, and IRunner never
        ' appears under 要素2.
        Assert.Contains(" [CsApp.MainForm : Form][要素2]", Log)
        Assert.Contains(" [CsApp.MainForm : IRunner][要素1]", Log)
        Assert.DoesNotContain("IRunner][要素2]", Log)
        Assert.Contains(" [CsApp.Program : Serializable][要素6-1]", Log)
    End Sub
End Class
