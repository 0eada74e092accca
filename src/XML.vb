' Builds an XML description of a Visual Studio project and its source items through the EnvDTE
' automation model, then saves it in a document directory. The calls must come in order.
' PrintXMLFile creates the document in mMakeXML, writes project properties, references, web
' references, imports and configurations under a DTE root, and keeps a ProjectItems element in
' mCodeRootEmt. PrintXMLSourceData then appends one ProjectItem per call under that element from
' parsed source data, and PrintXMLFileEnd saves the document and releases it. Every node is built
' through mkElement or mkElementAtt, which append it as the last child of its parent, so output
' order follows call order.
Imports System.Xml
Imports EnvDTE
Imports VSLangProj

Friend Module XML

    ''' <summary>
    ''' These fragments are combined into element names; for example, SN_CODE + "Struct" + SN_S
    ''' gives "CodeStructs", and "Struct" + SN_MEMBER + SN_S gives "StructMembers".
    ''' </summary>
    Private Const SN_NAME As String = "Name"
    Private Const SN_CODE As String = "Code"
    Private Const SN_MEMBER As String = "Member"
    Private Const SN_PARAMETER As String = "Parameter"
    Private Const SN_FUNCTION As String = "Function"
    Private Const SN_PROPERTY As String = "Property"
    Private Const SN_PROPERTIES As String = "Properties"
    Private Const SN_S As String = "s"
    ''' <summary>
    ''' Holds the document under construction; PrintXMLFileEnd sets it to Nothing only after a
    ''' successful save, and the next PrintXMLFileInit replaces it.
    ''' </summary>
    Private mMakeXML As XmlDocument
    ''' <summary>
    ''' Holds the ProjectItems element that every PrintXMLSourceData call attaches to; it still
    ''' points into the previous document after PrintXMLFileEnd.
    ''' </summary>
    Private mCodeRootEmt As XmlElement
    Private mProjectName As String

    Private Function PrintXMLFileInit(ByVal nProject As Project) As XmlDocument

        mProjectName = nProject.Name
        mMakeXML = New XmlDocument
        ' The version and encoding of the XML declaration come from settings read through
        ' iGetLgIniFile; passing Nothing omits the standalone value.
        Dim xmldec As XmlDeclaration = mMakeXML.CreateXmlDeclaration(iGetLgIniFile("mXmlTagData.DtXmlVersion"), iGetLgIniFile("mXmlTagData.DtEncoding"), Nothing)
        mMakeXML.AppendChild(xmldec)
        Dim DTEEmt As XmlElement = mMakeXML.CreateElement("DTE")
        mMakeXML.AppendChild(DTEEmt)
        ' The root DTE element carries the project's full path in its Name attribute.
        mMakeXML.DocumentElement.SetAttribute(SN_NAME, nProject.FullName)

        Return mMakeXML

    End Function

    Public Sub PrintXMLFileEnd(ByVal XMLFileName As String)

        ' The output directory is read from settings only while gDocDir is empty, so a value
        ' already set takes precedence.
        If gDocDir = "" Then
            gDocDir = iGetHdIniFile("PUTTEXTDOCDIR")
        End If
        ' OrElse tries to create the directory only when it does not already exist. If creation
        ' fails, nothing is saved, no error is returned, and the document stays in mMakeXML.
        If sFileAccess(gDocDir) = ATTR_DIRECTORY OrElse sMkDir(gDocDir) = NORMAL_CODE Then
            ' The name is joined with a backslash, so XMLFileName should be a bare file name; Save
            ' overwrites an existing file.
            mMakeXML.Save(gDocDir + "\" + XMLFileName)
            mMakeXML = Nothing
        End If

    End Sub

    Public Function PrintXMLFile(ByVal applicationObject As DTE, ByVal nProject As Project) As Boolean

        Dim XMLObj As XmlDocument = PrintXMLFileInit(nProject)
        ' mCodeRootEmt must be set before any PrintXMLSourceData call, because that method
        ' attaches every ProjectItem to it.
        mCodeRootEmt = PrintXMLDTE(applicationObject, XMLObj.DocumentElement, nProject)
        ' Returns True in every case; errors while writing project details are absorbed inside
        ' PrintXMLDTE.
        Return True

    End Function

    Private Function PrintXMLDTE(ByVal applicationObject As DTE, _
                        ByVal ProjectEmt As XmlElement, _
                        ByVal nProject As Project) As XmlElement

        ' PrintXMLDTEProject has no handler of its own, so an error raised in it abandons the rest
        ' of that method and resumes here. The ProjectItems element is therefore still created and
        ' returned when the project details are incomplete.
        On Error Resume Next
        Call PrintXMLDTEProject(ProjectEmt, nProject)
        Return mkElement(ProjectEmt, "ProjectItems")

    End Function

    Private Sub PrintXMLDTEProject(ByVal ProjectEmt As XmlElement _
                               , ByVal nProject As Project)

        ' This sequence fixes the order of children under the root: ProjectProperties, References,
        ' WebReferencesFolder when present, Imports, then Configurations.
        PrintXMLProperties(ProjectEmt, nProject.Properties, "ProjectProperties")

        ' Print References
        Dim cnt As Integer
        Dim ReferencesEmt As XmlElement
        Dim reference As VSLangProj.Reference
        ReferencesEmt = mkElement(ProjectEmt, "References")
        ' nProject.Object is late bound here and must expose a References collection. Each
        ' reference becomes a Reference element, named after the reference, with its type,
        ' version, path, description, build number and strong-name flag as children.
        For Each reference In nProject.Object.References
            Dim ReferenceEmt As XmlElement
            ReferenceEmt = mkElementAtt(ReferencesEmt, "Reference", SN_NAME, reference.Name)
            mkElement(ReferenceEmt, "Type", reference.Type.ToString)
            mkElement(ReferenceEmt, "Version", reference.Version)
            mkElement(ReferenceEmt, "Path", reference.Path)
            mkElement(ReferenceEmt, "Description", reference.Description)
            mkElement(ReferenceEmt, "BuildNumber", reference.BuildNumber.ToString)
            mkElement(ReferenceEmt, "StrongName", reference.StrongName.ToString)
            ReferenceEmt = Nothing
        Next
        ReferencesEmt = Nothing

        PrintXMLWebData(ProjectEmt, nProject)

        ' Print Imports
        Dim ImportsEmt As XmlElement
        ImportsEmt = mkElement(ProjectEmt, "Imports")
        Dim nVSProject As VSProject
        nVSProject = nProject.Object
        cnt = nVSProject.Imports.Count
        ' The Imports collection is indexed from 1, so the loop runs from 1 to Count; an empty
        ' collection yields an empty Imports element.
        For i As Integer = 1 To cnt
            mkElementAtt(ImportsEmt, "Import", SN_NAME, nVSProject.Imports.Item(i).ToString)
        Next
        ImportsEmt = Nothing

        ' Print Configurations
        Dim ConfigurationsEmt As XmlElement
        ConfigurationsEmt = mkElement(ProjectEmt, "Configurations")
        ' Each configuration gets its own ConfigurationProperties block and its own OutputGroups
        ' list.
        For Each config As Configuration In nProject.ConfigurationManager
            Dim ConfigurationEmt As XmlElement
            ConfigurationEmt = mkElementAtt(ConfigurationsEmt, "Configuration", "ConfigurationName", config.ConfigurationName)
            PrintXMLProperties(ConfigurationEmt, config.Properties, "ConfigurationProperties")
            Dim OutputGroupsEmt As XmlElement
            OutputGroupsEmt = mkElement(ConfigurationEmt, "OutputGroups")
            For Each theOutputGroup As OutputGroup In config.OutputGroups
                Dim OutputGroupEmt As XmlElement
                OutputGroupEmt = mkElementAtt(OutputGroupsEmt, "OutputGroup", "DisplayName", theOutputGroup.DisplayName)
                mkElement(OutputGroupEmt, "Description", theOutputGroup.Description)
                mkElement(OutputGroupEmt, "CanonicalName", theOutputGroup.CanonicalName)
                Dim FilesEmt As XmlElement
                FilesEmt = mkElement(OutputGroupEmt, "Files")
                ' FileNames and FileURLs are parallel arrays indexed from 0, so the URL at index i
                ' is written under the element for the file at index i.
                For i As Integer = 0 To theOutputGroup.FileCount - 1
                    Dim FileEmt As XmlElement
                    FileEmt = mkElementAtt(FilesEmt, "File", SN_NAME, theOutputGroup.FileNames(i).ToString)
                    mkElement(FileEmt, "FileURLs", theOutputGroup.FileURLs(i).ToString)
                    FileEmt = Nothing
                Next
                FilesEmt = Nothing
                OutputGroupEmt = Nothing
            Next
            OutputGroupsEmt = Nothing
            ConfigurationEmt = Nothing
        Next
        ConfigurationsEmt = Nothing

    End Sub

    Private Sub PrintXMLWebData(ByVal ProjectEmt As XmlElement _
                               , ByVal nProject As Project)
        Dim pWebFolder As EnvDTE.ProjectItem
        ' When the project has no web references folder, this is Nothing and no
        ' WebReferencesFolder element is written.
        pWebFolder = CType(nProject.Object, VSProject).WebReferencesFolder
        If (Not pWebFolder Is Nothing) Then
            Dim WebReferencesFolderEmt As XmlElement
            WebReferencesFolderEmt = mkElement(ProjectEmt, "WebReferencesFolder")
            For Each WebReference As EnvDTE.ProjectItem In pWebFolder.ProjectItems
                Dim WebReferenceEmt As XmlElement
                ' Each web reference becomes a WebReferenceProperties element tagged with its
                ' Name. The returned element then receives a WebFiles list, in which each file's
                ' properties form a WebFile element.
                WebReferenceEmt = PrintXMLProperties(WebReferencesFolderEmt, WebReference.Properties, "WebReferenceProperties", SN_NAME, WebReference.Name)
                Dim WebFilesEmt As XmlElement
                WebFilesEmt = mkElement(WebReferenceEmt, "WebFiles")
                For Each WebFile As EnvDTE.ProjectItem In WebReference.ProjectItems
                    PrintXMLProperties(WebFilesEmt, WebFile.Properties, "WebFile", SN_NAME, WebFile.Name)
                Next
                WebFilesEmt = Nothing
            Next
            WebReferencesFolderEmt = Nothing
        End If
    End Sub

    Private Function PrintXMLProperties(ByVal ProjectEmt As XmlElement _
        , ByVal nProperties As Properties _
        , ByVal PropertyName As String _
        , Optional ByRef sAttribute As String = "" _
        , Optional ByRef sAttributeValue As String = "") As XmlElement

        Dim ProjectProperty As EnvDTE.Property
        Dim PropertiesEmt As XmlElement
        On Error Resume Next
        ' An empty sAttribute, which is the default, produces the element without an attribute,
        ' because mkElementAtt skips SetAttribute for an empty name.
        PropertiesEmt = mkElementAtt(ProjectEmt, PropertyName, sAttribute, sAttributeValue)
        ' Each property becomes a child element named after the property, with its value as text,
        ' and properties whose Value is Nothing are left out. A value that cannot be read, or a
        ' name that CreateElement rejects as an XML name, raises an error that On Error Resume
        ' Next passes over, so one bad property does not stop the rest.
        For Each ProjectProperty In nProperties
            If ProjectProperty.Value IsNot Nothing Then
                mkElement(PropertiesEmt, ProjectProperty.Name, ProjectProperty.Value.ToString)
            End If
        Next

        Return PropertiesEmt

    End Function

    Public Sub PrintXMLSourceData(ByVal SourceData As SourceToText.SOURCEINFO _
                                  , ByVal nProperties As Properties _
                                  , ByVal FormType As Boolean)

        Dim ProjectItemEmt As XmlElement
        Dim CodeElementEmt As XmlElement
        ' Each call appends a new ProjectItem, named by the item's full name, under the element
        ' kept from PrintXMLFile.
        ProjectItemEmt = mkElementAtt(mCodeRootEmt, "ProjectItem", SN_NAME, SourceData.FullName)
        If FormType Then
            ' Form items also record a bitmap path shaped ProjectName_Img\ClassName,FileName.BMP.
            ' For project "App", class "Form1" and file "Form1.vb", this gives
            ' App_Img\Form1,Form1.vb.BMP.
            mkElement(ProjectItemEmt, "ImageFileName", mProjectName + "_Img\" + SourceData.ClassName + "," + SourceData.FileName + ".BMP")
        End If
        PrintXMLProperties(ProjectItemEmt, nProperties, "ProjectItemProperties")
        CodeElementEmt = mkElement(ProjectItemEmt, "CodeElement")

        'Namespace
        Dim i As Integer
        Dim nameSpaceEmt As XmlElement
        Dim CodeNamespacesEmt As XmlElement
        CodeNamespacesEmt = mkElement(CodeElementEmt, "CodeNamespaces")
        ' The SOURCEINFO arrays are read from index 1 through their matching count, so index 0 is
        ' never written and a count of 0 leaves an empty container element.
        For i = 1 To SourceData.nCount
            nameSpaceEmt = mkElementAtt(CodeNamespacesEmt, "CodeNamespace", SN_NAME, SourceData.NamespaceData(i).Name)
            mkElement(nameSpaceEmt, "Data", SourceData.NamespaceData(i).Data)
            mkElement(nameSpaceEmt, "FullName", SourceData.NamespaceData(i).FullName)
            mkElement(nameSpaceEmt, "MemberCount", SourceData.NamespaceData(i).MemberCount)
            mkElement(nameSpaceEmt, "StartLine", SourceData.NamespaceData(i).StartLine)
            mkElement(nameSpaceEmt, "EndLine", SourceData.NamespaceData(i).EndLine)
            mkElement(nameSpaceEmt, "Comment", SourceData.NamespaceData(i).Comment)
            mkElement(nameSpaceEmt, "ExtenderCATID", SourceData.NamespaceData(i).ExtenderCATID)
            mkElement(nameSpaceEmt, "IsCodeType", SourceData.NamespaceData(i).IsCodeType)
            mkElement(nameSpaceEmt, "InfoLocation", SourceData.NamespaceData(i).InfoLocation)
            mkElement(nameSpaceEmt, "Kind", SourceData.NamespaceData(i).Kind)
            nameSpaceEmt = Nothing
        Next
        CodeNamespacesEmt = Nothing

        'Structure
        PrintXMLSourceStruct(SourceData.StructData, SourceData.sCount, "Struct", CodeElementEmt)
        ' Structs, interfaces and enums share one writer, which produces CodeStructs,
        ' CodeInterfaces and CodeEnums together with their member lists.
        PrintXMLSourceStruct(SourceData.InterfaceData, SourceData.iCount, "Interface", CodeElementEmt)

        'Class
        Dim classEmt As XmlElement
        Dim CodeClassesEmt As XmlElement
        CodeClassesEmt = mkElement(CodeElementEmt, "CodeClasses")
        For i = 1 To SourceData.lCount
            classEmt = mkElementAtt(CodeClassesEmt, "CodeClass", SN_NAME, SourceData.ClassData(i).Name)
            mkElement(classEmt, "Access", SourceData.ClassData(i).Access)
            mkElement(classEmt, "Data", SourceData.ClassData(i).Data)
            mkElement(classEmt, "FullName", SourceData.ClassData(i).FullName)
            mkElement(classEmt, "FileName", SourceData.ClassData(i).FileName)
            mkElement(classEmt, "MemberCount", SourceData.ClassData(i).MemberCount)
            mkElement(classEmt, "StartLine", SourceData.ClassData(i).StartLine)
            mkElement(classEmt, "EndLine", SourceData.ClassData(i).EndLine)
            mkElement(classEmt, "Comment", SourceData.ClassData(i).Comment)
            mkElement(classEmt, "DocComment", SourceData.ClassData(i).DocComment)
            mkElement(classEmt, "ExtenderCATID", SourceData.ClassData(i).ExtenderCATID)
            mkElement(classEmt, "InfoLocation", SourceData.ClassData(i).InfoLocation)
            mkElement(classEmt, "IsAbstract", SourceData.ClassData(i).IsAbstract)
            mkElement(classEmt, "IsCodeType", SourceData.ClassData(i).IsCodeType)
            classEmt = Nothing
        Next
        CodeClassesEmt = Nothing

        'Enum
        PrintXMLSourceStruct(SourceData.EnumData, SourceData.eCount, "Enum", CodeElementEmt)

        ' Print CodeVariables
        Dim variableEmt As XmlElement
        Dim CodeVariablesEmt As XmlElement
        CodeVariablesEmt = mkElement(CodeElementEmt, "CodeVariables")
        For i = 1 To SourceData.cCount
            variableEmt = mkElementAtt(CodeVariablesEmt, "CodeVariable", SN_NAME, SourceData.CnstVarbData(i).Name)
            mkElement(variableEmt, "Access", SourceData.CnstVarbData(i).Access)
            mkElement(variableEmt, "Data", SourceData.CnstVarbData(i).Data)
            mkElement(variableEmt, "FullName", SourceData.CnstVarbData(i).FullName)
            mkElement(variableEmt, "StartLine", SourceData.CnstVarbData(i).StartLine)
            mkElement(variableEmt, "EndLine", SourceData.CnstVarbData(i).EndLine)
            mkElement(variableEmt, "InitExpression", SourceData.CnstVarbData(i).InitExpression)
            mkElement(variableEmt, "Kind", SourceData.CnstVarbData(i).Kind)
            mkElement(variableEmt, "InfoLocation", SourceData.CnstVarbData(i).InfoLocation)
            mkElement(variableEmt, "DocComment", SourceData.CnstVarbData(i).DocComment)
            mkElement(variableEmt, "Comment", SourceData.CnstVarbData(i).Comment)
            mkElement(variableEmt, "ExtenderCATID", SourceData.CnstVarbData(i).ExtenderCATID)
            mkElement(variableEmt, "IsCodeType", SourceData.CnstVarbData(i).IsCodeType)
            mkElement(variableEmt, "IsShared", SourceData.CnstVarbData(i).IsShared)
            variableEmt = Nothing
        Next
        CodeVariablesEmt = Nothing

        'Delegate
        'Function
        'Property
        PrintXMLSourceFuncData(SourceData.DelegateData, SourceData.dCount, "Delegate", CodeElementEmt)
        ' Delegates and events are written without a filter. The function array, however, is
        ' written twice: the Property pass keeps only entries whose Data is "Prop", and the
        ' Function pass keeps all others. Each entry therefore lands in exactly one of
        ' CodeProperties and CodeFunctions.
        PrintXMLSourceFuncData(SourceData.FuncData, SourceData.fCount, SN_PROPERTY, CodeElementEmt)
        PrintXMLSourceFuncData(SourceData.FuncData, SourceData.fCount, SN_FUNCTION, CodeElementEmt)

        'Event
        PrintXMLSourceFuncData(SourceData.EventData, SourceData.vCount, "Event", CodeElementEmt)

    End Sub

    Private Sub PrintXMLSourceFuncData(ByRef FuncData() As SourceToText.FUNCINFO _
                                       , ByVal fCount As Integer _
                                       , ByVal FuncType As String _
                                       , ByVal CodeElementEmt As XmlElement)

        Dim i As Integer
        Dim FunctionDataEmt As XmlElement
        Dim CodeFunctionsEmt As XmlElement
        Dim CodeElementName As String
        ' Container names append "s" except for properties: "Function" gives CodeFunctions, while
        ' "Property" gives CodeProperties. Each entry element is "Code" plus the type, such as
        ' CodeFunction.
        CodeElementName = IIf(FuncType = SN_PROPERTY, SN_PROPERTIES, FuncType + SN_S)
        CodeFunctionsEmt = mkElement(CodeElementEmt, SN_CODE + CodeElementName)
        For i = 1 To fCount
            ' The two empty branches are the filters. A Property pass skips entries that are not
            ' "Prop", a Function pass skips "Prop" entries, and any other FuncType writes every
            ' entry.
            If FuncType = SN_PROPERTY And FuncData(i).Data <> "Prop" Then
                'Prop以外
            ElseIf FuncType = SN_FUNCTION And FuncData(i).Data = "Prop" Then
                'Prop
            Else
                FunctionDataEmt = mkElementAtt(CodeFunctionsEmt, SN_CODE + FuncType, SN_NAME, FuncData(i).Name)
                mkElement(FunctionDataEmt, "Access", FuncData(i).Access)
                mkElement(FunctionDataEmt, "Data", FuncData(i).Data)
                mkElement(FunctionDataEmt, "FullName", FuncData(i).FullName)
                mkElement(FunctionDataEmt, "Type", FuncData(i).Type)
                mkElement(FunctionDataEmt, "StartLine", FuncData(i).StartLine)
                mkElement(FunctionDataEmt, "EndLine", FuncData(i).EndLine)
                ' Parameters are grouped under a name that depends on the type, such as
                ' FunctionParameters holding FunctionParameter elements, and each parameter
                ' element carries only the argument's Name.
                PrintXMLFuncArgs(FunctionDataEmt, FuncData(i).Args, FuncData(i).ArgCount, FuncType + "Parameters", FuncType + SN_PARAMETER)
                mkElement(FunctionDataEmt, "IsOverloaded", FuncData(i).IsOverloaded)
                mkElement(FunctionDataEmt, "IsShared", FuncData(i).IsShared)
                mkElement(FunctionDataEmt, "IsCodeType", FuncData(i).IsCodeType)
                mkElement(FunctionDataEmt, "CanOverride", FuncData(i).CanOverride)
                mkElement(FunctionDataEmt, "DocComment", FuncData(i).DocComment)
                mkElement(FunctionDataEmt, "Comment", FuncData(i).Comment)
                mkElement(FunctionDataEmt, "AsFullName", FuncData(i).AsFullName)
                mkElement(FunctionDataEmt, "ExtenderCATID", FuncData(i).ExtenderCATID)
                mkElement(FunctionDataEmt, "InfoLocation", FuncData(i).InfoLocation)
                FunctionDataEmt = Nothing
            End If
        Next i
        CodeFunctionsEmt = Nothing

    End Sub

    Private Sub PrintXMLSourceStruct(ByRef StructData() As SourceToText.STRUCTINFO _
                                    , ByVal sCount As Integer _
                                    , ByVal StructType As String _
                                    , ByVal CodeElementEmt As XmlElement)

        Dim ix As Integer
        Dim jx As Integer
        Dim StructureEmt As XmlElement
        Dim CodeStructureEmt As XmlElement
        Dim StructMembersEmt As XmlElement
        Dim StructMemberEmt As XmlElement
        ' For StructType "Enum", this creates CodeEnums holding CodeEnum elements, each with an
        ' EnumMembers list of EnumMember elements.
        CodeStructureEmt = mkElement(CodeElementEmt, SN_CODE + StructType + SN_S)
        For ix = 1 To sCount
            StructureEmt = mkElementAtt(CodeStructureEmt, SN_CODE + StructType, SN_NAME, StructData(ix).Name)
            mkElement(StructureEmt, "Data", StructData(ix).Data)
            mkElement(StructureEmt, "FullName", StructData(ix).FullName)
            mkElement(StructureEmt, "Access", StructData(ix).Access)
            mkElement(StructureEmt, "StartLine", StructData(ix).StartLine)
            mkElement(StructureEmt, "EndLine", StructData(ix).EndLine)
            mkElement(StructureEmt, "Comment", StructData(ix).Comment)
            mkElement(StructureEmt, "DocComment", StructData(ix).DocComment)
            mkElement(StructureEmt, "ExtenderCATID", StructData(ix).ExtenderCATID)
            mkElement(StructureEmt, "Kind", StructData(ix).Kind)
            StructMembersEmt = mkElement(StructureEmt, StructType + SN_MEMBER + SN_S)
            With StructData(ix)
                ' Members are read from index 1 through each structure's own MemberCount.
                For jx = 1 To .MemberCount
                    StructMemberEmt = mkElementAtt(StructMembersEmt, StructType + SN_MEMBER, SN_NAME, .MemberData(jx).Name)
                    ' The member's XStartLine and XEndLine are written under the plain names
                    ' StartLine and EndLine.
                    mkElement(StructMemberEmt, "StartLine", .MemberData(jx).XStartLine)
                    mkElement(StructMemberEmt, "EndLine", .MemberData(jx).XEndLine)
                    mkElement(StructMemberEmt, "ExtenderCATID", .MemberData(jx).ExtenderCATID)
                    mkElement(StructMemberEmt, "FullName", .MemberData(jx).FullName)
                    StructMemberEmt = Nothing
                Next jx
            End With
            StructMembersEmt = Nothing
            StructureEmt = Nothing
        Next
        CodeStructureEmt = Nothing

    End Sub

    Private Sub PrintXMLFuncArgs(ByVal CodeEmt As XmlElement _
                                , ByVal Args() As SourceToText.ARGSINFO _
                                , ByVal ArgCount As Integer _
                                , ByVal ParentName As String _
                                , ByVal ChildName As String)
        Dim i As Integer
        Dim ArgsEmt As XmlElement
        ArgsEmt = mkElement(CodeEmt, ParentName)
        ' An ArgCount of 0 leaves the parameters element empty.
        For i = 1 To ArgCount
            mkElementAtt(ArgsEmt, ChildName, SN_NAME, Args(i).Name)
        Next i
        ArgsEmt = Nothing

    End Sub

    Private Function mkElementAtt(ByRef ParentEmt As XmlElement _
        , ByVal sElement As String _
        , Optional ByVal sAttribute As String = "" _
        , Optional ByVal sAttributeValue As String = "" _
        , Optional ByVal sNameSpace As String = "") As XmlElement

        Dim xe As XmlElement
        xe = ParentEmt.OwnerDocument.CreateElement(sElement)
        ' The attribute is written only when its name is non-empty; its value may be empty.
        If sAttribute <> "" Then
            xe.SetAttribute(sAttribute, sAttributeValue)
        End If
        ' The new element is appended after it is built, which keeps siblings in call order, and
        ' it is returned so callers can nest children under it.
        ParentEmt.AppendChild(xe)

        Return xe
    End Function

    Private Function mkElement(ByRef ParentEmt As XmlElement _
        , ByRef sElement As String _
        , Optional ByVal sText As String = "") As XmlElement

        Dim xe As XmlElement
        xe = ParentEmt.OwnerDocument.CreateElement(sElement)
        ' Empty text adds no text node, so the element serializes as an empty element such as
        ' <Comment />.
        If sText <> "" Then
            Dim stext1 As XmlText
            stext1 = ParentEmt.OwnerDocument.CreateTextNode(sText)
            xe.AppendChild(stext1)
            stext1 = Nothing
        End If
        ParentEmt.AppendChild(xe)

        Return xe
    End Function

    Private Sub mkComment(ByRef ParentEmt As XmlElement _
        , ByVal sComment As String)
        ' Adds an XML comment node as the last child of ParentEmt.
        ParentEmt.AppendChild(ParentEmt.OwnerDocument.CreateComment(sComment))
    End Sub

End Module
