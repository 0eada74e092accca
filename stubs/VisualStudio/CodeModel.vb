' Stand-in for Visual Studio: a source file's code model (FileCodeModel.CodeElements), handed on to
' Roslyn's syntax trees for Visual Basic and C#.
Imports System.IO
Imports EnvDTE
Imports Microsoft.CodeAnalysis
Imports VB = Microsoft.CodeAnalysis.VisualBasic
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports CS = Microsoft.CodeAnalysis.CSharp
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax

Public Class VsTypeRef
    Inherits StandIn
    Public AsString As String
    Public AsFullName As String

    Public Sub New(ByVal TypeText As String)
        MyBase.New(GetType(EnvDTE.CodeTypeRef))
        AsString = TypeText
        ' Both names hold the type as written in the source, such as Integer; in Visual Studio,
        ' CodeTypeRef.AsFullName gives the resolved qualified name, such as System.Int32.
        AsFullName = TypeText
    End Sub
End Class

''' <summary>One code element of any kind; its proxy stands for the interface of its kind.</summary>
Public Class VsCodeElement
    Inherits StandIn
    Public Kind As vsCMElement
    Public Name As String
    Public FullName As String
    Public Access As vsCMAccess = vsCMAccess.vsCMAccessPublic
    Public StartLine As Integer
    Public EndLine As Integer
    Public DocComment As String = ""
    ''' <summary>
    ''' Never filled in this stub, unlike Visual Studio, where Comment gives the ordinary comment
    ''' lines written just before the element.
    ''' </summary>
    Public Comment As String = ""
    Public ExtenderCATID As String = ""
    ''' <summary>
    ''' Fixed to project here for every element, including the base types, interfaces and attributes
    ''' that AddReference adds; Visual Studio reports vsCMInfoLocationExternal for elements defined
    ''' outside the project.
    ''' </summary>
    Public ReadOnly InfoLocation As vsCMInfoLocation = vsCMInfoLocation.vsCMInfoLocationProject
    Public ReadOnly IsCodeType As Boolean
    Public Members As VsCollection
    Public Parameters As VsCollection
    Public TypeText As String = ""
    Public FunctionKind As vsCMFunction = vsCMFunction.vsCMFunctionOther
    Public IsShared As Boolean
    Public IsOverloaded As Boolean
    Public CanOverride As Boolean
    Public IsAbstract As Boolean
    Public IsConstant As Boolean
    Public InitExpression As Object = ""
    Public ProjectItem As VsProjectItem
    Public Getter As VsCodeElement
    Public Setter As VsCodeElement
    ''' <summary>What a class names: its base, its interfaces, its attributes; none derive from it here.</summary>
    Public ReadOnly Bases As New VsCollection(GetType(CodeElements))
    Public ReadOnly ImplementedInterfaces As New VsCollection(GetType(CodeElements))
    Public ReadOnly Attributes As New VsCollection(GetType(CodeElements))
    Public ReadOnly DerivedTypes As New VsCollection(GetType(CodeElements))
    Public ReadOnly ExtenderNames As Object = New Object() {}

    Private Shared ReadOnly Faces As New Dictionary(Of vsCMElement, Type) From {
        {vsCMElement.vsCMElementNamespace, GetType(CodeNamespace)}, {vsCMElement.vsCMElementClass, GetType(CodeClass)},
        {vsCMElement.vsCMElementModule, GetType(CodeClass)}, {vsCMElement.vsCMElementStruct, GetType(CodeStruct)},
        {vsCMElement.vsCMElementInterface, GetType(CodeInterface)}, {vsCMElement.vsCMElementEnum, GetType(CodeEnum)},
        {vsCMElement.vsCMElementFunction, GetType(CodeFunction)}, {vsCMElement.vsCMElementDeclareDecl, GetType(CodeFunction)},
        {vsCMElement.vsCMElementProperty, GetType(CodeProperty)}, {vsCMElement.vsCMElementVariable, GetType(CodeVariable)},
        {vsCMElement.vsCMElementDelegate, GetType(CodeDelegate)}, {vsCMElement.vsCMElementEvent, GetType(EnvDTE80.CodeEvent)},
        {vsCMElement.vsCMElementParameter, GetType(CodeParameter)}, {vsCMElement.vsCMElementAttribute, GetType(CodeAttribute)}}

    Public Sub New(ByVal ElementKind As vsCMElement, ByVal ElementName As String, ByVal Container As String, ByVal Node As SyntaxNode, ByVal Item As VsProjectItem)
        MyBase.New(Faces(ElementKind))
        Kind = ElementKind
        Name = ElementName
        FullName = If(Container = "", ElementName, Container & "." & ElementName)
        IsCodeType = Faces(ElementKind) Is GetType(CodeClass) OrElse ElementKind = vsCMElement.vsCMElementStruct OrElse ElementKind = vsCMElement.vsCMElementInterface OrElse ElementKind = vsCMElement.vsCMElementEnum OrElse ElementKind = vsCMElement.vsCMElementDelegate
        ProjectItem = Item
        Members = New VsCollection(GetType(CodeElements), Me)
        Parameters = New VsCollection(GetType(CodeElements), Me)
        Dim Lines = Node.GetLocation().GetLineSpan()
        StartLine = Lines.StartLinePosition.Line + 1
        EndLine = Lines.EndLinePosition.Line + 1
        DocComment = GetDocComment(Node)
    End Sub

    Public ReadOnly Property StartPoint As VsTextPoint
        Get
            Return New VsTextPoint(Nothing, StartLine, GetType(TextPoint))
        End Get
    End Property

    Public ReadOnly Property EndPoint As VsTextPoint
        Get
            Return New VsTextPoint(Nothing, EndLine, GetType(TextPoint))
        End Get
    End Property

    Public ReadOnly Property Type As VsTypeRef
        Get
            Return New VsTypeRef(TypeText)
        End Get
    End Property

    Public ReadOnly Property Children As VsCollection
        Get
            Return Members
        End Get
    End Property

    ''' <summary>The XML comment as Visual Studio gives it: its lines inside &lt;doc&gt;, or "".</summary>
    Private Shared Function GetDocComment(ByVal Node As SyntaxNode) As String
        For Each Trivia As SyntaxTrivia In Node.GetLeadingTrivia()
            Dim Text As String = Trivia.ToFullString().Trim()
            If Trivia.HasStructure AndAlso (Text.StartsWith("'''") OrElse Text.StartsWith("///")) Then
                Dim Body = Text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf).Select(Function(L) L.Trim().TrimStart("'"c, "/"c).Trim())
                Return "<doc>" & vbCrLf & String.Join(vbCrLf, Body) & vbCrLf & "</doc>"
            End If
        Next
        Return ""
    End Function
End Class

''' <summary>Builds the code elements of one file from its Visual Basic or C# syntax tree.</summary>
Public Class VsFileCodeModel
    Inherits StandIn
    Public ReadOnly CodeElements As VsCollection
    Private ReadOnly mItem As VsProjectItem

    Public Sub New(ByVal Item As VsProjectItem)
        MyBase.New(GetType(FileCodeModel))
        mItem = Item
        CodeElements = New VsCollection(GetType(EnvDTE.CodeElements), Me)
        Dim Text As String = File.ReadAllText(Item.NativePath)
        If Item.Name.EndsWith(".cs", StringComparison.OrdinalIgnoreCase) Then
            AddMembers(CS.CSharpSyntaxTree.ParseText(Text).GetRoot().ChildNodes(), "", CodeElements, vsCMElement.vsCMElementNamespace)
        Else
            ' Imports, Option and using lines match no case in AddVb or AddCs and yield no element
            ' in this stub, whereas the FileCodeModel in Visual Studio lists them as import and
            ' option elements.
            AddMembers(VB.VisualBasicSyntaxTree.ParseText(Text).GetRoot().ChildNodes(), "", CodeElements, vsCMElement.vsCMElementNamespace)
        End If
    End Sub

    Private Sub AddMembers(ByVal Nodes As IEnumerable(Of SyntaxNode), ByVal Container As String, ByVal Target As VsCollection, ByVal ContainerKind As vsCMElement)
        For Each Node As SyntaxNode In Nodes
            If TypeOf Node Is VB.VisualBasicSyntaxNode Then AddVb(Node, Container, Target, ContainerKind) Else AddCs(Node, Container, Target, ContainerKind)
        Next
        For Each Element As VsCodeElement In Target.Items.OfType(Of VsCodeElement)()
            Element.IsOverloaded = Target.Items.OfType(Of VsCodeElement)().Count(Function(E) E.Name = Element.Name AndAlso E.Kind = Element.Kind) > 1
        Next
    End Sub

    Private Function NewElement(ByVal Kind As vsCMElement, ByVal Name As String, ByVal Container As String, ByVal Node As SyntaxNode, ByVal Target As VsCollection, ByVal Modifiers As SyntaxTokenList, ByVal ContainerKind As vsCMElement) As VsCodeElement
        Dim Element As New VsCodeElement(Kind, Name, Container, Node, mItem)
        Dim Words As New HashSet(Of String)(Modifiers.Select(Function(M) M.ValueText.ToLower()))
        If Words.Contains("public") Then
            Element.Access = vsCMAccess.vsCMAccessPublic
        ElseIf Words.Contains("protected") AndAlso (Words.Contains("friend") OrElse Words.Contains("internal")) Then
            Element.Access = vsCMAccess.vsCMAccessProjectOrProtected
        ElseIf Words.Contains("protected") Then
            Element.Access = vsCMAccess.vsCMAccessProtected
        ElseIf Words.Contains("friend") OrElse Words.Contains("internal") Then
            Element.Access = vsCMAccess.vsCMAccessProject
        ElseIf Words.Contains("private") Then
            Element.Access = vsCMAccess.vsCMAccessPrivate
        ElseIf ContainerKind = vsCMElement.vsCMElementInterface OrElse ContainerKind = vsCMElement.vsCMElementEnum Then
            Element.Access = vsCMAccess.vsCMAccessPublic
        ElseIf Element.IsCodeType AndAlso ContainerKind = vsCMElement.vsCMElementNamespace Then
            Element.Access = vsCMAccess.vsCMAccessProject
        ElseIf TypeOf Node Is CS.CSharpSyntaxNode OrElse Kind = vsCMElement.vsCMElementVariable Then
            Element.Access = vsCMAccess.vsCMAccessPrivate
        End If
        Element.IsShared = Words.Contains("shared") OrElse Words.Contains("static")
        Element.IsAbstract = Words.Contains("mustinherit") OrElse Words.Contains("mustoverride") OrElse Words.Contains("abstract")
        Element.CanOverride = Words.Contains("overridable") OrElse Words.Contains("virtual") OrElse Words.Contains("overrides") OrElse Words.Contains("override") OrElse Element.IsAbstract
        Element.IsConstant = Words.Contains("const")
        Target.Items.Add(Element)
        Return Element
    End Function

    Private Sub AddParameters(ByVal Element As VsCodeElement, ByVal Params As IEnumerable(Of SyntaxNode))
        For Each Param As SyntaxNode In Params
            Dim ParamElement As VsCodeElement
            If TypeOf Param Is VBS.ParameterSyntax Then
                Dim VbParam = CType(Param, VBS.ParameterSyntax)
                ParamElement = New VsCodeElement(vsCMElement.vsCMElementParameter, VbParam.Identifier.Identifier.ValueText, Element.FullName, Param, mItem)
                If VbParam.AsClause IsNot Nothing Then ParamElement.TypeText = VbParam.AsClause.Type.ToString()
            Else
                Dim CsParam = CType(Param, CSS.ParameterSyntax)
                ParamElement = New VsCodeElement(vsCMElement.vsCMElementParameter, CsParam.Identifier.ValueText, Element.FullName, Param, mItem)
                If CsParam.Type IsNot Nothing Then ParamElement.TypeText = CsParam.Type.ToString()
            End If
            Element.Parameters.Items.Add(ParamElement)
        Next
    End Sub

    Private Function Accessor(ByVal Owner As VsCodeElement, ByVal Node As SyntaxNode, ByVal Kind As vsCMFunction) As VsCodeElement
        Dim Element As New VsCodeElement(vsCMElement.vsCMElementFunction, Owner.Name, "", Node, mItem)
        Element.FullName = Owner.FullName
        Element.FunctionKind = Kind
        Element.Parameters = Owner.Parameters
        Return Element
    End Function

    Private Sub AddVb(ByVal Node As SyntaxNode, ByVal Container As String, ByVal Target As VsCollection, ByVal ContainerKind As vsCMElement)
        Dim Element As VsCodeElement
        Select Case True
            Case TypeOf Node Is VBS.NamespaceBlockSyntax
                Dim Block = CType(Node, VBS.NamespaceBlockSyntax)
                Element = NewElement(vsCMElement.vsCMElementNamespace, Block.NamespaceStatement.Name.ToString(), Container, Node, Target, Nothing, ContainerKind)
                AddMembers(Block.Members, Element.FullName, Element.Members, Element.Kind)
            Case TypeOf Node Is VBS.TypeBlockSyntax
                Dim Block = CType(Node, VBS.TypeBlockSyntax)
                Dim Kind As vsCMElement = If(TypeOf Node Is VBS.ModuleBlockSyntax, vsCMElement.vsCMElementModule, If(TypeOf Node Is VBS.StructureBlockSyntax, vsCMElement.vsCMElementStruct, If(TypeOf Node Is VBS.InterfaceBlockSyntax, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementClass)))
                Element = NewElement(Kind, Block.BlockStatement.Identifier.ValueText, Container, Node, Target, Block.BlockStatement.Modifiers, ContainerKind)
                For Each BaseType As VBS.TypeSyntax In Block.Inherits.SelectMany(Function(S) S.Types)
                    AddReference(vsCMElement.vsCMElementClass, BaseType, Element.Bases)
                Next
                For Each Implemented As VBS.TypeSyntax In Block.Implements.SelectMany(Function(S) S.Types)
                    AddReference(vsCMElement.vsCMElementInterface, Implemented, Element.ImplementedInterfaces)
                Next
                For Each Attribute As VBS.AttributeSyntax In Block.BlockStatement.AttributeLists.SelectMany(Function(L) L.Attributes)
                    AddReference(vsCMElement.vsCMElementAttribute, Attribute.Name, Element.Attributes)
                Next
                AddMembers(Block.Members, Element.FullName, Element.Members, Element.Kind)
            Case TypeOf Node Is VBS.EnumBlockSyntax
                Dim Block = CType(Node, VBS.EnumBlockSyntax)
                Element = NewElement(vsCMElement.vsCMElementEnum, Block.EnumStatement.Identifier.ValueText, Container, Node, Target, Block.EnumStatement.Modifiers, ContainerKind)
                For Each Member As VBS.EnumMemberDeclarationSyntax In Block.Members.OfType(Of VBS.EnumMemberDeclarationSyntax)()
                    Dim Value = NewElement(vsCMElement.vsCMElementVariable, Member.Identifier.ValueText, Element.FullName, Member, Element.Members, Nothing, vsCMElement.vsCMElementEnum)
                    If Member.Initializer IsNot Nothing Then Value.InitExpression = Member.Initializer.Value.ToString()
                Next
            Case TypeOf Node Is VBS.MethodBlockBaseSyntax OrElse TypeOf Node Is VBS.MethodBaseSyntax
                Dim Statement As VBS.MethodBaseSyntax = If(TypeOf Node Is VBS.MethodBlockBaseSyntax, CType(Node, VBS.MethodBlockBaseSyntax).BlockStatement, CType(Node, VBS.MethodBaseSyntax))
                Dim Kind As vsCMElement = vsCMElement.vsCMElementFunction
                Dim Name As String = ""
                Dim FuncKind As vsCMFunction = vsCMFunction.vsCMFunctionSub
                Dim AsClause As VBS.AsClauseSyntax = Nothing
                If TypeOf Statement Is VBS.MethodStatementSyntax Then
                    Dim Method = CType(Statement, VBS.MethodStatementSyntax)
                    Name = Method.Identifier.ValueText
                    If Method.SubOrFunctionKeyword.ValueText = "Function" Then FuncKind = vsCMFunction.vsCMFunctionFunction
                    AsClause = Method.AsClause
                ElseIf TypeOf Statement Is VBS.SubNewStatementSyntax Then
                    Name = "New"
                    FuncKind = vsCMFunction.vsCMFunctionConstructor
                ElseIf TypeOf Statement Is VBS.DeclareStatementSyntax Then
                    Dim DeclareNode = CType(Statement, VBS.DeclareStatementSyntax)
                    Kind = vsCMElement.vsCMElementDeclareDecl
                    Name = DeclareNode.Identifier.ValueText
                    If DeclareNode.SubOrFunctionKeyword.ValueText = "Function" Then FuncKind = vsCMFunction.vsCMFunctionFunction
                    AsClause = DeclareNode.AsClause
                ElseIf TypeOf Statement Is VBS.OperatorStatementSyntax Then
                    Name = CType(Statement, VBS.OperatorStatementSyntax).OperatorToken.ValueText
                    FuncKind = vsCMFunction.vsCMFunctionOperator
                    AsClause = CType(Statement, VBS.OperatorStatementSyntax).AsClause
                ElseIf TypeOf Statement Is VBS.PropertyStatementSyntax Then
                    AddVbProperty(Node, CType(Statement, VBS.PropertyStatementSyntax), Container, Target, ContainerKind)
                    Exit Sub
                ElseIf TypeOf Statement Is VBS.EventStatementSyntax Then
                    Dim EventStatement = CType(Statement, VBS.EventStatementSyntax)
                    Element = NewElement(vsCMElement.vsCMElementEvent, EventStatement.Identifier.ValueText, Container, Node, Target, Statement.Modifiers, ContainerKind)
                    If EventStatement.AsClause IsNot Nothing Then Element.TypeText = EventStatement.AsClause.Type.ToString()
                    If EventStatement.ParameterList IsNot Nothing Then AddParameters(Element, EventStatement.ParameterList.Parameters)
                    Exit Sub
                ElseIf TypeOf Statement Is VBS.DelegateStatementSyntax Then
                    Dim DelegateStatement = CType(Statement, VBS.DelegateStatementSyntax)
                    Element = NewElement(vsCMElement.vsCMElementDelegate, DelegateStatement.Identifier.ValueText, Container, Node, Target, Statement.Modifiers, ContainerKind)
                    Element.TypeText = If(DelegateStatement.AsClause Is Nothing, "Void", DelegateStatement.AsClause.Type.ToString())
                    If Statement.ParameterList IsNot Nothing Then AddParameters(Element, Statement.ParameterList.Parameters)
                    Exit Sub
                Else
                    Exit Sub
                End If
                Element = NewElement(Kind, Name, Container, Node, Target, Statement.Modifiers, ContainerKind)
                Element.FunctionKind = FuncKind
                Element.TypeText = If(AsClause Is Nothing, "Void", VbType(AsClause))
                If Statement.ParameterList IsNot Nothing Then AddParameters(Element, Statement.ParameterList.Parameters)
            Case TypeOf Node Is VBS.FieldDeclarationSyntax
                Dim Field = CType(Node, VBS.FieldDeclarationSyntax)
                For Each Declarator As VBS.VariableDeclaratorSyntax In Field.Declarators
                    For Each Identifier As VBS.ModifiedIdentifierSyntax In Declarator.Names
                        Element = NewElement(vsCMElement.vsCMElementVariable, Identifier.Identifier.ValueText, Container, Node, Target, Field.Modifiers, ContainerKind)
                        If Declarator.AsClause IsNot Nothing Then Element.TypeText = VbType(Declarator.AsClause)
                        If Declarator.Initializer IsNot Nothing Then Element.InitExpression = Declarator.Initializer.Value.ToString()
                    Next
                Next
        End Select
    End Sub

    ''' <summary>A type or attribute as written, without its type arguments.</summary>
    Private Shared Function WrittenName(ByVal Node As SyntaxNode) As String
        Return Node.ToString().Split("("c, "<"c)(0).Trim()
    End Function

    ''' <summary>Adds a code element for a type or attribute that a class names; its Name is the simple name.</summary>
    Private Sub AddReference(ByVal Kind As vsCMElement, ByVal Node As SyntaxNode, ByVal Target As VsCollection)
        Dim Written As String = WrittenName(Node)
        Dim Dot As Integer = Written.LastIndexOf("."c)
        ' Name and FullName come from the text as written, so Inherits Form gives the FullName
        ' Form here, while Visual Studio resolves it to System.Windows.Forms.Form.
        Target.Items.Add(New VsCodeElement(Kind, Written.Substring(Dot + 1), If(Dot < 0, "", Written.Substring(0, Dot)), Node, mItem))
    End Sub

    ''' <summary>The names of the interfaces that the project's C# files declare.</summary>
    Private Function ProjectInterfaces() As HashSet(Of String)
        Dim Project As VsProject = mItem.ContainingProject
        If Project.InterfaceNames Is Nothing Then
            Project.InterfaceNames = New HashSet(Of String)(Project.SourceFiles.SelectMany(Function(F) CS.CSharpSyntaxTree.ParseText(File.ReadAllText(F)).GetRoot().DescendantNodes().OfType(Of CSS.InterfaceDeclarationSyntax)()).Select(Function(I) I.Identifier.ValueText))
        End If
        Return Project.InterfaceNames
    End Function

    ''' <summary>The type of an As clause, "As New T(...)" giving T.</summary>
    Private Shared Function VbType(ByVal AsClause As VBS.AsClauseSyntax) As String
        Dim TypeText As String = AsClause.ToString().Trim().Substring(2).Trim()
        If TypeText.StartsWith("New ") Then TypeText = TypeText.Substring(4).Split("("c)(0).Trim()
        Return TypeText
    End Function

    Private Sub AddVbProperty(ByVal Node As SyntaxNode, ByVal Statement As VBS.PropertyStatementSyntax, ByVal Container As String, ByVal Target As VsCollection, ByVal ContainerKind As vsCMElement)
        Dim Element = NewElement(vsCMElement.vsCMElementProperty, Statement.Identifier.ValueText, Container, Node, Target, Statement.Modifiers, ContainerKind)
        If Statement.AsClause IsNot Nothing Then Element.TypeText = VbType(Statement.AsClause)
        If Statement.ParameterList IsNot Nothing Then AddParameters(Element, Statement.ParameterList.Parameters)
        Dim Words = Statement.Modifiers.Select(Function(M) M.ValueText)
        If TypeOf Node Is VBS.PropertyBlockSyntax Then
            For Each AccessorBlock As VBS.AccessorBlockSyntax In CType(Node, VBS.PropertyBlockSyntax).Accessors
                If AccessorBlock.Kind() = VB.SyntaxKind.GetAccessorBlock Then Element.Getter = Accessor(Element, AccessorBlock, vsCMFunction.vsCMFunctionPropertyGet)
                If AccessorBlock.Kind() = VB.SyntaxKind.SetAccessorBlock Then Element.Setter = Accessor(Element, AccessorBlock, vsCMFunction.vsCMFunctionPropertySet)
            Next
        Else
            If Not Words.Contains("WriteOnly") Then Element.Getter = Accessor(Element, Node, vsCMFunction.vsCMFunctionPropertyGet)
            If Not Words.Contains("ReadOnly") Then Element.Setter = Accessor(Element, Node, vsCMFunction.vsCMFunctionPropertySet)
        End If
    End Sub

    Private Sub AddCs(ByVal Node As SyntaxNode, ByVal Container As String, ByVal Target As VsCollection, ByVal ContainerKind As vsCMElement)
        Dim Element As VsCodeElement
        Select Case True
            Case TypeOf Node Is CSS.BaseNamespaceDeclarationSyntax
                Dim Block = CType(Node, CSS.BaseNamespaceDeclarationSyntax)
                Element = NewElement(vsCMElement.vsCMElementNamespace, Block.Name.ToString(), Container, Node, Target, Nothing, ContainerKind)
                AddMembers(Block.Members, Element.FullName, Element.Members, Element.Kind)
            Case TypeOf Node Is CSS.TypeDeclarationSyntax
                Dim Block = CType(Node, CSS.TypeDeclarationSyntax)
                Dim Kind As vsCMElement = If(TypeOf Node Is CSS.StructDeclarationSyntax, vsCMElement.vsCMElementStruct, If(TypeOf Node Is CSS.InterfaceDeclarationSyntax, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementClass))
                Element = NewElement(Kind, Block.Identifier.ValueText, Container, Node, Target, Block.Modifiers, ContainerKind)
                ' The first entry of the base list that names no interface of the project is the base.
                For Each BaseType As CSS.BaseTypeSyntax In If(Block.BaseList Is Nothing, Nothing, Block.BaseList.Types)
                    ' Only interfaces declared in the project's own C# files are recognised, so a
                    ' library interface such as IDisposable lands in Bases here when no base came
                    ' before it; Visual Studio resolves it as an implemented interface.
                    If ProjectInterfaces().Contains(WrittenName(BaseType.Type).Split("."c).Last()) Then
                        AddReference(vsCMElement.vsCMElementInterface, BaseType.Type, Element.ImplementedInterfaces)
                    ElseIf Element.Bases.Count = 0 Then
                        AddReference(vsCMElement.vsCMElementClass, BaseType.Type, Element.Bases)
                    End If
                Next
                For Each Attribute As CSS.AttributeSyntax In Block.AttributeLists.SelectMany(Function(L) L.Attributes)
                    AddReference(vsCMElement.vsCMElementAttribute, Attribute.Name, Element.Attributes)
                Next
                AddMembers(Block.Members, Element.FullName, Element.Members, Element.Kind)
            Case TypeOf Node Is CSS.EnumDeclarationSyntax
                Dim Block = CType(Node, CSS.EnumDeclarationSyntax)
                Element = NewElement(vsCMElement.vsCMElementEnum, Block.Identifier.ValueText, Container, Node, Target, Block.Modifiers, ContainerKind)
                For Each Member As CSS.EnumMemberDeclarationSyntax In Block.Members
                    Dim Value = NewElement(vsCMElement.vsCMElementVariable, Member.Identifier.ValueText, Element.FullName, Member, Element.Members, Nothing, vsCMElement.vsCMElementEnum)
                    If Member.EqualsValue IsNot Nothing Then Value.InitExpression = Member.EqualsValue.Value.ToString()
                Next
            Case TypeOf Node Is CSS.BaseMethodDeclarationSyntax
                Dim Method = CType(Node, CSS.BaseMethodDeclarationSyntax)
                Dim Name As String = ""
                Dim FuncKind As vsCMFunction = vsCMFunction.vsCMFunctionFunction
                Dim TypeText As String = "void"
                If TypeOf Node Is CSS.MethodDeclarationSyntax Then
                    Name = CType(Node, CSS.MethodDeclarationSyntax).Identifier.ValueText
                    TypeText = CType(Node, CSS.MethodDeclarationSyntax).ReturnType.ToString()
                ElseIf TypeOf Node Is CSS.ConstructorDeclarationSyntax Then
                    Name = CType(Node, CSS.ConstructorDeclarationSyntax).Identifier.ValueText
                    FuncKind = vsCMFunction.vsCMFunctionConstructor
                ElseIf TypeOf Node Is CSS.DestructorDeclarationSyntax Then
                    Name = "~" & CType(Node, CSS.DestructorDeclarationSyntax).Identifier.ValueText
                    FuncKind = vsCMFunction.vsCMFunctionDestructor
                ElseIf TypeOf Node Is CSS.OperatorDeclarationSyntax Then
                    Name = "operator " & CType(Node, CSS.OperatorDeclarationSyntax).OperatorToken.ValueText
                    FuncKind = vsCMFunction.vsCMFunctionOperator
                Else
                    Exit Sub
                End If
                Element = NewElement(vsCMElement.vsCMElementFunction, Name, Container, Node, Target, Method.Modifiers, ContainerKind)
                Element.FunctionKind = FuncKind
                Element.TypeText = TypeText
                AddParameters(Element, Method.ParameterList.Parameters)
            Case TypeOf Node Is CSS.BasePropertyDeclarationSyntax AndAlso Not TypeOf Node Is CSS.EventDeclarationSyntax
                Dim Prop = CType(Node, CSS.BasePropertyDeclarationSyntax)
                Dim Name As String = If(TypeOf Node Is CSS.PropertyDeclarationSyntax, CType(Node, CSS.PropertyDeclarationSyntax).Identifier.ValueText, "this")
                Element = NewElement(vsCMElement.vsCMElementProperty, Name, Container, Node, Target, Prop.Modifiers, ContainerKind)
                Element.TypeText = Prop.Type.ToString()
                If TypeOf Node Is CSS.IndexerDeclarationSyntax Then AddParameters(Element, CType(Node, CSS.IndexerDeclarationSyntax).ParameterList.Parameters)
                If Prop.AccessorList Is Nothing Then
                    Element.Getter = Accessor(Element, Node, vsCMFunction.vsCMFunctionPropertyGet)
                Else
                    For Each PropAccessor As CSS.AccessorDeclarationSyntax In Prop.AccessorList.Accessors
                        If PropAccessor.Keyword.ValueText = "get" Then Element.Getter = Accessor(Element, PropAccessor, vsCMFunction.vsCMFunctionPropertyGet)
                        If PropAccessor.Keyword.ValueText = "set" Then Element.Setter = Accessor(Element, PropAccessor, vsCMFunction.vsCMFunctionPropertySet)
                    Next
                End If
            Case TypeOf Node Is CSS.EventDeclarationSyntax
                Dim EventNode = CType(Node, CSS.EventDeclarationSyntax)
                Element = NewElement(vsCMElement.vsCMElementEvent, EventNode.Identifier.ValueText, Container, Node, Target, EventNode.Modifiers, ContainerKind)
                Element.TypeText = EventNode.Type.ToString()
            Case TypeOf Node Is CSS.BaseFieldDeclarationSyntax
                Dim Field = CType(Node, CSS.BaseFieldDeclarationSyntax)
                Dim Kind As vsCMElement = If(TypeOf Node Is CSS.EventFieldDeclarationSyntax, vsCMElement.vsCMElementEvent, vsCMElement.vsCMElementVariable)
                For Each Variable As CSS.VariableDeclaratorSyntax In Field.Declaration.Variables
                    Element = NewElement(Kind, Variable.Identifier.ValueText, Container, Node, Target, Field.Modifiers, ContainerKind)
                    Element.TypeText = Field.Declaration.Type.ToString()
                    If Variable.Initializer IsNot Nothing Then Element.InitExpression = Variable.Initializer.Value.ToString()
                Next
            Case TypeOf Node Is CSS.DelegateDeclarationSyntax
                Dim DelegateNode = CType(Node, CSS.DelegateDeclarationSyntax)
                Element = NewElement(vsCMElement.vsCMElementDelegate, DelegateNode.Identifier.ValueText, Container, Node, Target, DelegateNode.Modifiers, ContainerKind)
                Element.TypeText = DelegateNode.ReturnType.ToString()
                AddParameters(Element, DelegateNode.ParameterList.Parameters)
        End Select
    End Sub
End Class
