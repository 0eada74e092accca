' Stand-in for Visual Studio: the solution, its projects, items, documents and text, read from the
' .sln and project files on disk. Paths are reported with backslashes, as on Windows.
Imports System.IO
Imports System.Xml.Linq
Imports EnvDTE

Public Module VsPaths
    Public Function Win(ByVal NativePath As String) As String
        Return NativePath.Replace("/"c, "\"c)
    End Function

    Public Function Native(ByVal BaseDir As String, ByVal RelPath As String) As String
        Return Path.GetFullPath(Path.Combine(BaseDir, RelPath.Replace("\"c, "/"c))).TrimEnd("/"c)
    End Function
End Module

Public Class VsSolution
    Inherits StandIn
    Public FullName As String = ""
    Public ReadOnly Projects As New VsCollection(GetType(EnvDTE.Projects))
    Public ReadOnly Properties As New VsProperties()

    Public Sub New(ByVal Dte As VsDte, ByVal SlnPath As String)
        MyBase.New(GetType(EnvDTE.Solution))
        If SlnPath = "" Then Exit Sub
        SlnPath = Path.GetFullPath(SlnPath)
        FullName = Win(SlnPath)
        Properties.Add("Name", Path.GetFileNameWithoutExtension(SlnPath))
        Properties.Add("Path", FullName)
        Dim ProjectLine As New System.Text.RegularExpressions.Regex("^Project\(""[^""]*""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*)""")
        For Each Line As String In File.ReadAllLines(SlnPath)
            Dim Found = ProjectLine.Match(Line)
            ' Project lines whose path has no extension are skipped, so solution folders do not
            ' appear in Projects here, unlike Visual Studio, which lists each solution folder as a
            ' project.
            If Found.Success AndAlso Path.HasExtension(Found.Groups(2).Value) Then
                Projects.Items.Add(New VsProject(Dte, Found.Groups(1).Value, Found.Groups(2).Value, Native(Path.GetDirectoryName(SlnPath), Found.Groups(2).Value)))
            End If
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Projects.Count
        End Get
    End Property
End Class

Public Class VsProject
    Inherits StandIn
    Public ReadOnly Dte As VsDte
    Public Name As String
    Public FullName As String
    Public FileName As String
    Public UniqueName As String
    Public ReadOnly Properties As New VsProperties()
    Public ReadOnly ProjectItems As VsCollection
    Public ReadOnly [Object] As VsVSProject
    Public ReadOnly ConfigurationManager As New VsConfigurationManager()
    Public ReadOnly Dir As String
    Public ReadOnly Xml As XDocument
    ''' <summary>The Compile items' files; the names of the interfaces they declare, read once by the code model.</summary>
    Public ReadOnly SourceFiles As New List(Of String)
    Public InterfaceNames As HashSet(Of String)

    ''' <summary>Values Visual Studio reports as the number of their enum.</summary>
    Private Shared ReadOnly EnumValues As New Dictionary(Of String, String()) From {
        {"OutputType", {"WinExe", "Exe", "Library"}}, {"OptionStrict", {"Off", "On"}},
        {"OptionExplicit", {"Off", "On"}}, {"OptionCompare", {"Binary", "Text"}}}

    Public Sub New(ByVal Host As VsDte, ByVal ProjName As String, ByVal RelPath As String, ByVal NativePath As String)
        MyBase.New(GetType(EnvDTE.Project))
        Dte = Host
        Name = ProjName
        FullName = Win(NativePath)
        FileName = FullName
        UniqueName = RelPath
        Dir = Path.GetDirectoryName(NativePath)
        ProjectItems = New VsCollection(GetType(EnvDTE.ProjectItems), Me)
        Xml = XDocument.Load(NativePath)
        For Each Group As XElement In Elements("PropertyGroup")
            Dim Condition As String = CStr(Group.Attribute("Condition"))
            If Condition Is Nothing Then
                For Each Prop As XElement In Group.Elements()
                    Properties.Add(Prop.Name.LocalName, ToEnumValue(Prop.Name.LocalName, Prop.Value))
                Next
            Else
                ConfigurationManager.Add(Me, Condition, Group)
            End If
        Next
        Properties.Add("FullPath", Win(Dir) & "\")
        Properties.Add("FileName", Path.GetFileName(NativePath))
        Properties.Add("LocalPath", Win(Dir) & "\")
        If ConfigurationManager.Count = 0 Then
            ConfigurationManager.Add(Me, "'Debug|AnyCPU'", New XElement("PropertyGroup", New XElement("OutputPath", "bin\Debug\")))
            ConfigurationManager.Add(Me, "'Release|AnyCPU'", New XElement("PropertyGroup", New XElement("OutputPath", "bin\Release\")))
        End If
        SetItems()
        [Object] = New VsVSProject(Me)
    End Sub

    Public Function Elements(ByVal LocalName As String) As IEnumerable(Of XElement)
        Return Xml.Root.Descendants().Where(Function(E) E.Name.LocalName = LocalName)
    End Function

    Public Function PropertyValue(ByVal PropName As String) As String
        Return If(Properties.Value(PropName), "")
    End Function

    Private Shared Function ToEnumValue(ByVal PropName As String, ByVal Value As String) As Object
        If Not EnumValues.ContainsKey(PropName) Then Return Value
        Dim Index As Integer = Array.FindIndex(EnumValues(PropName), Function(V) String.Equals(V, Value, StringComparison.OrdinalIgnoreCase))
        Return If(Index < 0, CObj(Value), CObj(Index))
    End Function

    ''' <summary>The metadata of the project's item for a file, by its path relative to the project.</summary>
    Public Function ItemMetadata(ByVal NativePath As String, ByVal MetaName As String) As String
        Dim Rel As String = Win(NativePath.Substring(Dir.Length + 1))
        For Each ItemElement As XElement In Xml.Root.Elements().Where(Function(E) E.Name.LocalName = "ItemGroup").SelectMany(Function(G) G.Elements())
            Dim Include As String = If(CStr(ItemElement.Attribute("Include")), CStr(ItemElement.Attribute("Update")))
            If String.Equals(Include, Rel, StringComparison.OrdinalIgnoreCase) Then
                Dim Meta As XElement = ItemElement.Elements().FirstOrDefault(Function(E) E.Name.LocalName = MetaName)
                If Meta IsNot Nothing Then Return Meta.Value
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The Compile items (an SDK-style project: the source files under its folder), nested by
    ''' DependentUpon; then an App_WebReferences folder from the disk.
    ''' </summary>
    Private Sub SetItems()
        Dim SourceExt As String = If(FullName.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase), "*.cs", "*.vb")
        If Xml.Root.Attribute("Sdk") IsNot Nothing Then
            For Each SourceFile As String In Directory.GetFiles(Dir, SourceExt, SearchOption.AllDirectories)
                Dim Rel As String = SourceFile.Substring(Dir.Length + 1)
                If Not (Rel.StartsWith("bin/") OrElse Rel.StartsWith("obj/")) Then SourceFiles.Add(SourceFile)
            Next
        Else
            For Each Compile As XElement In Elements("Compile")
                SourceFiles.Add(Native(Dir, CStr(Compile.Attribute("Include"))))
            Next
        End If
        Dim ByPath As New Dictionary(Of String, VsProjectItem)(StringComparer.OrdinalIgnoreCase)
        For Each SourceFile As String In SourceFiles
            ByPath(SourceFile) = New VsProjectItem(Me, SourceFile)
        Next
        For Each SourceFile As String In SourceFiles
            Dim Upon As String = ItemMetadata(SourceFile, "DependentUpon")
            If Upon = "" AndAlso SourceFile.EndsWith(".Designer" & Path.GetExtension(SourceFile), StringComparison.OrdinalIgnoreCase) Then
                Upon = Path.GetFileName(SourceFile.Substring(0, SourceFile.Length - 9 - Path.GetExtension(SourceFile).Length) & Path.GetExtension(SourceFile))
            End If
            Dim ParentPath As String = If(Upon = "", "", Native(Path.GetDirectoryName(SourceFile), Upon))
            If ByPath.ContainsKey(ParentPath) Then
                ByPath(ParentPath).AddChild(ByPath(SourceFile))
            Else
                ' Items that no DependentUpon nests go straight into the project's top-level
                ' collection, whatever their subfolder. Visual Studio nests them under folder
                ' items instead, and it also lists non-Compile items, which this stub leaves out.
                ProjectItems.Items.Add(ByPath(SourceFile))
                ByPath(SourceFile).Collection = ProjectItems
            End If
        Next
        If Directory.Exists(Path.Combine(Dir, "App_WebReferences")) Then
            ProjectItems.Items.Add(VsProjectItem.FromDisk(Me, Path.Combine(Dir, "App_WebReferences"), ProjectItems))
        End If
    End Sub
End Class

Public Class VsProjectItem
    Inherits StandIn
    Public ReadOnly ContainingProject As VsProject
    Public ReadOnly NativePath As String
    Public Name As String
    Public ReadOnly Properties As New VsProperties()
    Public ReadOnly ProjectItems As VsCollection
    Public Collection As VsCollection
    Public IsDirty As Boolean
    Public Document As VsDocument
    Public ReadOnly SubProject As Object = Nothing
    Private mCodeModel As VsFileCodeModel

    Public Sub New(ByVal Project As VsProject, ByVal ItemPath As String)
        MyBase.New(GetType(EnvDTE.ProjectItem))
        ContainingProject = Project
        NativePath = ItemPath
        Name = Path.GetFileName(ItemPath)
        ProjectItems = New VsCollection(GetType(EnvDTE.ProjectItems), Me)
        Dim IsFolder As Boolean = Directory.Exists(ItemPath)
        Properties.Add("FileName", Name)
        Properties.Add("FullPath", Win(ItemPath) & If(IsFolder, "\", ""))
        Properties.Add("LocalPath", Win(ItemPath) & If(IsFolder, "\", ""))
        Properties.Add("Extension", Path.GetExtension(ItemPath))
        Properties.Add("SubType", Project.ItemMetadata(ItemPath, "SubType"))
        Properties.Add("CustomTool", Project.ItemMetadata(ItemPath, "Generator"))
        Properties.Add("CustomToolOutput", Project.ItemMetadata(ItemPath, "LastGenOutput"))
        Properties.Add("CustomToolNamespace", Project.ItemMetadata(ItemPath, "CustomToolNamespace"))
        ' IsLink is fixed at False here. Visual Studio reports True for a file that is linked in
        ' from outside the project.
        Properties.Add("IsLink", False)
        If Not IsFolder Then
            Properties.Add("Filesize", New FileInfo(ItemPath).Length)
            Properties.Add("DateCreated", File.GetCreationTime(ItemPath).ToString())
            Properties.Add("DateModified", File.GetLastWriteTime(ItemPath).ToString())
        End If
    End Sub

    ''' <summary>A folder item with its subfolders and files as they are on disk.</summary>
    Public Shared Function FromDisk(ByVal Project As VsProject, ByVal FolderPath As String, ByVal Owner As VsCollection) As VsProjectItem
        Dim Folder As New VsProjectItem(Project, FolderPath)
        Folder.Collection = Owner
        For Each SubDir As String In Directory.GetDirectories(FolderPath)
            Folder.ProjectItems.Items.Add(FromDisk(Project, SubDir, Folder.ProjectItems))
        Next
        For Each FilePath As String In Directory.GetFiles(FolderPath)
            Folder.AddChild(New VsProjectItem(Project, FilePath))
        Next
        Return Folder
    End Function

    Public Sub AddChild(ByVal Child As VsProjectItem)
        ProjectItems.Items.Add(Child)
        Child.Collection = ProjectItems
    End Sub

    Public ReadOnly Property FileCount As Integer
        Get
            Return ProjectItems.Count
        End Get
    End Property

    Public ReadOnly Property HasDesigner As Boolean
        Get
            Return New String() {"Form", "UserControl", "Component", "ASPXCodeBehind"}.Contains(CStr(Properties.Item("SubType").Value))
        End Get
    End Property

    Public ReadOnly Property FileCodeModel As Object
        Get
            If Not (Name.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) OrElse Name.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)) Then Return Nothing
            If mCodeModel Is Nothing Then mCodeModel = New VsFileCodeModel(Me)
            Return mCodeModel
        End Get
    End Property

    Public Function Open(Optional ByVal ViewKind As String = "") As Object
        ' ViewKind is ignored, so Open always gives the code window, even where Visual Studio
        ' would open the designer for the view asked for.
        Return ShowWindow(False)
    End Function

    ''' <summary>Opens the document when closed and gives its code or designer window.</summary>
    Public Function ShowWindow(ByVal Designer As Boolean) As VsWindow
        If Document Is Nothing Then Document = New VsDocument(Me)
        Dim Dte As VsDte = ContainingProject.Dte
        For Each Existing As VsWindow In Dte.Windows.Items.OfType(Of VsWindow)()
            If Existing.Document Is Document AndAlso Existing.IsDesigner = Designer Then Return Existing
        Next
        Dim NewWindow As New VsWindow(Dte, Name & If(Designer, " [デザイン]", ""), "Document", If(Designer, vsWindowType.vsWindowTypeDesigner, vsWindowType.vsWindowTypeCodeWindow))
        NewWindow.Document = Document
        NewWindow.IsDesigner = Designer
        Dte.Windows.Items.Add(NewWindow)
        Return NewWindow
    End Function
End Class

Public Class VsDocument
    Inherits StandIn
    Public ReadOnly Item As VsProjectItem

    Public Sub New(ByVal ProjectItem As VsProjectItem)
        MyBase.New(GetType(EnvDTE.Document))
        Item = ProjectItem
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return Win(Item.NativePath)
        End Get
    End Property

    Public ReadOnly Property ProjectItem As VsProjectItem
        Get
            Return Item
        End Get
    End Property

    Public ReadOnly Property ActiveWindow As VsWindow
        Get
            Dim Active As VsWindow = Item.ContainingProject.Dte.ActiveWindow
            If Active IsNot Nothing AndAlso Active.Document Is Me Then Return Active
            Return Item.ContainingProject.Dte.Windows.Items.OfType(Of VsWindow)().FirstOrDefault(Function(W) W.Document Is Me)
        End Get
    End Property

    ''' <summary>The text selection of the code window; Nothing while the designer is shown.</summary>
    Public ReadOnly Property Selection As Object
        Get
            If ActiveWindow Is Nothing OrElse ActiveWindow.IsDesigner Then Return Nothing
            Return New VsTextPoint(Me, 1, GetType(EnvDTE.TextSelection))
        End Get
    End Property

    ''' <summary>Closes its windows; closing the last one closes the document.</summary>
    Public Sub Close(Optional ByVal SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo)
        For Each DocWindow As VsWindow In Item.ContainingProject.Dte.Windows.Items.OfType(Of VsWindow)().Where(Function(W) W.Document Is Me).ToList()
            DocWindow.Close(SaveChanges)
        Next
    End Sub

    Private mLines() As String

    Public Function Lines() As String()
        ' The text is read from disk once and then kept. Later changes to the file are not seen,
        ' unlike a Visual Studio document, which shows its live buffer.
        If mLines Is Nothing Then mLines = File.ReadAllText(Item.NativePath).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
        Return mLines
    End Function
End Class

''' <summary>A point of a document's text (also its selection, its text document and edit point).</summary>
Public Class VsTextPoint
    Inherits StandIn
    Public ReadOnly Doc As VsDocument
    ''' <summary>
    ''' A point has only a line and no column, so each point sits at the start of its line. EndPoint
    ''' is therefore at the start of the last line, not at its end as in Visual Studio.
    ''' </summary>
    Public Line As Integer

    Public Sub New(ByVal Document As VsDocument, ByVal LineNo As Integer, ByVal FaceType As Type)
        MyBase.New(FaceType)
        Doc = Document
        Line = LineNo
    End Sub

    Public ReadOnly Property TopPoint As VsTextPoint
        Get
            Return New VsTextPoint(Doc, 1, GetType(EnvDTE.TextPoint))
        End Get
    End Property

    Public ReadOnly Property EndPoint As VsTextPoint
        Get
            Return New VsTextPoint(Doc, Doc.Lines().Length, GetType(EnvDTE.TextPoint))
        End Get
    End Property

    Public Function CreateEditPoint() As VsTextPoint
        Return New VsTextPoint(Doc, Line, GetType(EnvDTE.EditPoint))
    End Function

    Public ReadOnly Property Parent As VsTextPoint
        Get
            Return New VsTextPoint(Doc, 1, GetType(EnvDTE.TextDocument))
        End Get
    End Property

    Public Sub StartOfDocument()
        Line = 1
    End Sub

    Public Sub LineDown(Optional ByVal Count As Integer = 1)
        Line = Math.Max(1, Math.Min(Line + Count, Doc.Lines().Length))
    End Sub

    Public ReadOnly Property LineLength As Integer
        Get
            Return Doc.Lines()(Line - 1).Length
        End Get
    End Property

    Public Function GetText(ByVal PointOrCount As Object) As String
        Dim Text As String = Doc.Lines()(Line - 1)
        ' The argument is taken only as a character count, starting from the start of the line and
        ' stopping at its end. Visual Studio also accepts a TextPoint here, and it reads a count
        ' across line breaks.
        Return Text.Substring(0, Math.Min(CInt(PointOrCount), Text.Length))
    End Function
End Class
