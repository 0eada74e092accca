' Stand-in for Visual Studio: a project's VSLangProj.VSProject (references, imports, web
' references) and its configurations with their output groups, from the project file.
Imports System.IO
Imports System.Xml.Linq

Public Class VsConfiguration
    Inherits StandIn
    Public ConfigurationName As String
    Public PlatformName As String
    Public ReadOnly Properties As New VsProperties()
    Public ReadOnly OutputGroups As New VsCollection(GetType(EnvDTE.OutputGroups))

    Public Sub New(ByVal Project As VsProject, ByVal Condition As String, ByVal Group As XElement)
        MyBase.New(GetType(EnvDTE.Configuration))
        Dim Names() As String = Condition.Split("'"c)(If(Condition.Contains("==") , 3, 1)).Split("|"c)
        ConfigurationName = Names(0).Trim()
        PlatformName = If(Names.Length > 1, Names(1).Trim(), "Any CPU")
        For Each Prop As XElement In Group.Elements()
            Properties.Add(Prop.Name.LocalName, Prop.Value)
        Next
        If Properties.Value("DefineConstants") Is Nothing Then Properties.Add("DefineConstants", "")
        Dim OutputPath As String = Properties.Value("OutputPath")
        Dim AssemblyName As String = Project.PropertyValue("AssemblyName")
        If AssemblyName = "" Then AssemblyName = Path.GetFileNameWithoutExtension(Project.FullName.Replace("\"c, "/"c))
        Dim Built As String = Win(Native(Project.Dir, If(OutputPath, "bin\" & ConfigurationName & "\"))) & "\" & AssemblyName & If(Project.PropertyValue("OutputType") = "2", ".dll", ".exe")
        OutputGroups.Items.Add(New VsOutputGroup(Built))
    End Sub
End Class

Public Class VsOutputGroup
    Inherits StandIn
    Public ReadOnly DisplayName As String = "Primary Output"
    Public ReadOnly CanonicalName As String = "Built"
    Public ReadOnly Description As String = "Contains the DLL or EXE built by the project."
    Public ReadOnly FileNames As Object
    Public ReadOnly FileURLs As Object
    Public ReadOnly FileCount As Integer = 1

    Public Sub New(ByVal Built As String)
        MyBase.New(GetType(EnvDTE.OutputGroup))
        FileNames = New Object() {Built}
        FileURLs = New Object() {"file:///" & Built.Replace("\"c, "/"c).TrimStart("/"c)}
    End Sub
End Class

Public Class VsConfigurationManager
    Inherits VsCollection

    Public Sub New()
        MyBase.New(GetType(EnvDTE.ConfigurationManager))
    End Sub

    Public Sub Add(ByVal Project As VsProject, ByVal Condition As String, ByVal Group As XElement)
        Items.Add(New VsConfiguration(Project, Condition, Group))
    End Sub

    Public ReadOnly Property ActiveConfiguration As StandIn
        Get
            ' Gives the first configuration read from the project file, unlike Visual Studio,
            ' which gives the configuration selected for the solution; when no configuration was
            ' read, the list index throws.
            Return Items(0)
        End Get
    End Property
End Class

Public Class VsReference
    Inherits StandIn
    Public Name As String
    Public ReadOnly Type As Integer = 0
    Public Version As String = "0.0.0.0"
    Public Path As String = ""
    Public Description As String
    ''' <summary>
    ''' Fixed at 0 whatever Version holds, unlike Visual Studio, where BuildNumber is the build part
    ''' of the reference's version.
    ''' </summary>
    Public ReadOnly BuildNumber As Integer = 0
    Public StrongName As Boolean

    Public Sub New(ByVal Include As String, ByVal HintPath As String)
        MyBase.New(GetType(VSLangProj.Reference))
        Dim Parts() As String = Include.Split(","c)
        Name = Parts(0).Trim()
        If Name.Contains("\") Then Name = System.IO.Path.GetFileNameWithoutExtension(Name.Replace("\"c, "/"c))
        Description = Name
        ' Path keeps the HintPath text as written, relative or empty, unlike Visual Studio, which
        ' gives the full path of the resolved file.
        Path = HintPath
        For Each Part As String In Parts.Skip(1)
            Dim Pair() As String = Part.Trim().Split("="c)
            If Pair(0) = "Version" Then Version = Pair(1)
            If Pair(0) = "PublicKeyToken" Then StrongName = (Pair(1) <> "null")
        Next
    End Sub
End Class

Public Class VsImports
    Inherits StandIn
    Public ReadOnly Names As New List(Of String)

    Public Sub New()
        MyBase.New(GetType(VSLangProj.Imports))
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Names.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As String
        Return Names(Index - 1)
    End Function
End Class

Public Class VsVSProject
    Inherits StandIn
    Public ReadOnly Project As VsProject
    Public ReadOnly References As New VsCollection(GetType(VSLangProj.References))
    Public ReadOnly [Imports] As New VsImports()
    Public ReadOnly WebReferencesFolder As VsProjectItem

    ''' <summary>
    ''' References from the Reference and ProjectReference items; the web references folder from
    ''' the WebReferences item, a folder per WebReferenceUrl item with the files on disk.
    ''' </summary>
    Public Sub New(ByVal OwnerProject As VsProject)
        MyBase.New(GetType(VSLangProj.VSProject))
        Project = OwnerProject
        For Each RefElement As XElement In Project.Elements("Reference").Concat(Project.Elements("ProjectReference"))
            Dim Hint As XElement = RefElement.Elements().FirstOrDefault(Function(E) E.Name.LocalName = "HintPath")
            References.Items.Add(New VsReference(CStr(RefElement.Attribute("Include")), If(Hint Is Nothing, "", Hint.Value)))
        Next
        For Each ImportElement As XElement In Project.Elements("Import")
            If ImportElement.Parent.Name.LocalName = "ItemGroup" Then [Imports].Names.Add(CStr(ImportElement.Attribute("Include")))
        Next
        Dim WebFolder As XElement = Project.Elements("WebReferences").FirstOrDefault()
        If WebFolder Is Nothing Then Exit Sub
        Dim FolderPath As String = Native(Project.Dir, CStr(WebFolder.Attribute("Include")))
        WebReferencesFolder = New VsProjectItem(Project, FolderPath)
        For Each UrlElement As XElement In Project.Elements("WebReferenceUrl")
            Dim Meta = Function(MetaName As String) CStr(UrlElement.Elements().Where(Function(E) E.Name.LocalName = MetaName).Select(Function(E) E.Value).FirstOrDefault())
            Dim RefPath As String = Native(Project.Dir, Meta("RelPath"))
            If Not Directory.Exists(RefPath) Then Continue For
            Dim WebRef As VsProjectItem = VsProjectItem.FromDisk(Project, RefPath, WebReferencesFolder.ProjectItems)
            WebRef.Properties.Add("UrlBehavior", If(Meta("UrlBehavior") = "Dynamic", 1, 0))
            WebRef.Properties.Add("WebReference", CStr(UrlElement.Attribute("Include")))
            WebRef.Properties.Add("URL", If(Meta("UpdateFromURL"), CStr(UrlElement.Attribute("Include"))))
            WebRef.Properties.Add("DefaultNamespace", Project.PropertyValue("RootNamespace"))
            WebReferencesFolder.ProjectItems.Items.Add(WebRef)
        Next
    End Sub
End Class
