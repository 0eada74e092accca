' Walks the Visual Studio code model of one project item and writes text files about it into
' mPrjTmpDirName, each named as class name, comma, file name and an extension. SourceToTextMain
' sets the order: aInitSourceData sizes the SOURCEINFO arrays, SetSourceData and SetSourceDataSub
' recurse through namespaces, classes and members to record names, kinds, access and line ranges,
' and SetInheritsData reads base types from the editor text. The printing routines then walk the
' document through one shared EditPoint and rewind it with StartOfDocument before each pass.
' PrintSource, PrintClassInfo and the form routines pair each line with the record SetAttData
' returns for that line number. The outputs are the annotated source (FRM or BAS), control layouts
' (FNF) and a class and member list (MNF, LNF or WNF).
Option Explicit On
Partial Module SourceToText

    ''' <summary>
    ''' SN_SYSDATA opens the record embedded in a line, SN_SEP separates its fields and SN_MPARR2
    ''' closes it; SetDevData and GetSyntaxData cut and split on these three markers.
    ''' </summary>
    Public Const SN_SEP As String = "○"
    Public Const SN_SYSDATA As String = "[[●○"
    Public Const SN_MPARR2 As String = "]]"

    Public Const SN_XMLCMT As String = "{{●"
    Public Const SN_CPARR2 As String = "}}"

    ''' <summary>
    ''' Kind names stored in the Data fields below or compared with field SNN_DATA of a record;
    ''' PrintClassInfo and PrintSource branch on them.
    ''' </summary>
    Public Const SN_PROC As String = "Procedure"
    Public Const SN_STRUCT As String = "Struct"

    Public Const SN_MEMSUB As String = "MemSub"
    Public Const SN_MEMSUBEND As String = "MemSEnd"
    Private Const SN_CONST As String = "Const"
    Private Const SN_VARB As String = "Variable"
    Public Const SN_PROP As String = "Prop"
    Public Const SN_ENUM As String = "Enum"
    Public Const SN_INTERFACE As String = "Interface"
    Public Const SN_DELEGATE As String = "Delegate"
    Public Const SN_EVENT As String = "Event"
    Private Const SN_NAMESPACE As String = "Namespace"
    Private Const SN_CLASS As String = "Class"
    Private Const SN_MODULE As String = "Module"
    Public Const SN_END As String = "End"

    Private Const C_CLASS As String = "class"
    Private Const S_DLLIMPORT As String = "[DllImport("

    ''' <summary>
    ''' Positions, counted from 1, of the fields SetDevData returns after splitting a record on
    ''' SN_SEP.
    ''' </summary>
    Private Const SNN_DATA As Integer = 1
    Private Const SNN_ACCESS As Integer = 2
    Private Const SNN_NAME As Integer = 3
    Private Const SNN_COUNT As Integer = 4
    Private Const SNN_FULLNAME As Integer = 5
    Private Const SNN_FUNCTYPE As Integer = 6

    ''' <summary>
    ''' Cap on each per-kind counter in SetSourceDataSub. The arrays are sized by SRCDATAMAX, so
    ''' they hold indices 0 to 1024; a counter stops at 1024 and slot 0 is never filled.
    ''' </summary>
    Private Const ARR_MAX As Integer = 1024

    Private Const S_ATT_VB_NAME As String = "Attribute VB_Name = "

    Private Const S_INHERITS As String = "Inherits " 'は付かないときがある。
    Private Const S_CTLDEFFUNC As String = "InitializeComponent"

    Private Const S_MEP As String = "Me."
    Private Const S_THISP As String = "this."

    Private Const S_P_TRUE As String = "True"
    Private Const S_P_FALSE As String = "False"

    Private Const S_P_IF As String = "#If "
    Private Const S_P_THEN As String = "Then"
    Private Const S_P_CONST As String = "#Const "
    Private Const S_P_DEFINE As String = "#define "
    ''*
    Public Const SRCDATAMAX As Integer = 1024
    ''' <summary>
    ''' Upper bounds of Args and MemberData. SetSourceParameters and SetSourceStructMembers stop
    ''' after 256 entries, so a 257th parameter or member is dropped.
    ''' </summary>
    Private Const ARGSMAX As Integer = 256
    Private Const MEMBERMAX As Integer = 256
    ''' <summary>
    ''' Holds everything collected from one project item. Each xxxData array is used from index 1 up
    ''' to its counter: fCount for FuncData (functions, properties, declares), sCount for
    ''' StructData, cCount for CnstVarbData, eCount for EnumData, iCount for InterfaceData, dCount
    ''' for DelegateData, vCount for EventData, nCount for NamespaceData, lCount for ClassData and
    ''' tCount for EventCsData.
    ''' </summary>
    Public Structure SOURCEINFO
        Dim ClassName As String
        Dim FileName As String
        Dim FullName As String
        Dim fCount As Integer
        Dim sCount As Integer
        Dim cCount As Integer
        Dim eCount As Integer
        Dim iCount As Integer
        Dim dCount As Integer
        Dim vCount As Integer
        Dim nCount As Integer
        Dim lCount As Integer
        Dim tCount As Integer

        Dim FuncData() As FUNCINFO
        Dim StructData() As STRUCTINFO
        Dim CnstVarbData() As CNSTVARBINFO
        Dim EnumData() As STRUCTINFO
        Dim InterfaceData() As STRUCTINFO
        Dim DelegateData() As FUNCINFO

        Dim EventData() As FUNCINFO
        Dim NamespaceData() As NAMESPACEINFO
        Dim ClassData() As CLASSINFO
        Dim EventCsData() As EVENTCSINFO
        '
        Public Sub Initialize()
            ' ReDim allocates fresh arrays of 1025 elements (0 to SRCDATAMAX) and drops earlier
            ' contents. The nested Args and MemberData arrays stay Nothing until aInitSourceData
            ' calls each element's Initialize.
            ReDim FuncData(SRCDATAMAX)
            ReDim StructData(SRCDATAMAX)
            ReDim CnstVarbData(SRCDATAMAX)
            ReDim EnumData(SRCDATAMAX)
            ReDim InterfaceData(SRCDATAMAX)
            ReDim DelegateData(SRCDATAMAX)

            ReDim EventData(SRCDATAMAX)
            ReDim NamespaceData(SRCDATAMAX)
            ReDim ClassData(SRCDATAMAX)
            ReDim EventCsData(SRCDATAMAX)
        End Sub
    End Structure
    '
    Public Structure FUNCINFO
        ''' <summary>
        ''' Data holds SN_PROP, SN_DELEGATE, SN_EVENT or, for functions, the FunctionKind enum name.
        ''' The Is*, CanOverride and similar strings hold Boolean or enum values as text and are
        ''' filled only when gPutXml is set.
        ''' </summary>
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim Access As String
        Dim Type As String

        Dim ArgCount As Integer
        ''' <summary>
        ''' Filled from index 1 to ArgCount; Initialize must have sized it before
        ''' SetSourceParameters writes into it.
        ''' </summary>
        Dim Args() As ARGSINFO

        ''' <summary>
        ''' Taken from the code model's start and end points. SetInheritsData, PrintClassInfo and
        ''' PrintFormCtlInfo move through the document by these numbers.
        ''' </summary>
        Dim StartLine As Integer
        Dim EndLine As Integer

        'IsOverloaded
        'IsShared 
        'IsCodeType 
        Dim IsOverloaded As String
        Dim IsShared As String
        Dim IsCodeType As String

        'CanOverride
        Dim CanOverride As String

        'DocComment
        Dim DocComment As String
        'Comment
        Dim Comment As String
        'AsFullName
        Dim AsFullName As String

        Dim ExtenderCATID As String
        Dim InfoLocation As String
        '
        Public Sub Initialize()
            ReDim Args(ARGSMAX)
        End Sub
    End Structure
    '
    Public Structure STRUCTINFO
        ''' <summary>
        ''' Shared by structures, enums and interfaces. Data tells them apart with SN_STRUCT,
        ''' SN_ENUM or SN_INTERFACE, and MemberData is filled from 1 to MemberCount.
        ''' </summary>
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim Access As String

        Dim StartLine As Integer
        Dim EndLine As Integer
        '
        Dim Comment As String
        Dim DocComment As String
        Dim ExtenderCATID As String
        Dim Kind As String

        Dim MemberCount As Integer
        Dim MemberData() As MEMBERINFO

        '
        Public Sub Initialize()
            ReDim MemberData(MEMBERMAX)
        End Sub
    End Structure
    '*
    Public Structure ARGSINFO
        Dim Name As String
        Dim FullName As String
        Dim ExtenderCATID As String
        Dim IsCodeType As String
    End Structure
    '*
    Public Structure CLASSINFO
        ''' <summary>
        ''' Data is SN_CLASS or SN_MODULE and MemberCount is the member count as text. InheritsStr
        ''' is filled later by SetInheritsData from the editor text, not from the code model.
        ''' </summary>
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim FileName As String
        Dim Access As String

        Dim MemberCount As String


        Dim StartLine As Integer
        Dim EndLine As Integer

        Dim InheritsStr As String

        Dim Comment As String
        Dim DocComment As String

        Dim ExtenderCATID As String
        Dim InfoLocation As String
        Dim IsAbstract As String
        Dim IsCodeType As String
    End Structure
    '*
    Public Structure CNSTVARBINFO
        ''' <summary>
        ''' Data is SN_CONST or SN_VARB, chosen by IsConstant; InitExpression is the trimmed
        ''' initializer text.
        ''' </summary>
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim Access As String
        Dim Type As String
        Dim InitExpression As String

        Dim StartLine As Integer
        Dim EndLine As Integer
        'Kind
        Dim Kind As String
        'InfoLocation
        Dim InfoLocation As String
        'DocComment 
        Dim DocComment As String
        'Comment 
        Dim Comment As String
        'ExtenderCATID
        Dim ExtenderCATID As String
        'IsCodeType
        Dim IsCodeType As String
        'IsShared 
        Dim IsShared As String

    End Structure
    ''' <summary>
    ''' Filled only for C# events (gLangVB False). This happens in addition to any EventData entry,
    ''' so one event can be recorded in both arrays.
    ''' </summary>
    Public Structure EVENTCSINFO
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim Type As String
        Dim StartLine As Integer
        Dim EndLine As Integer
    End Structure
    '*
    Public Structure MEMBERINFO
        ''' <summary>
        ''' StartLine and EndLine stay 0 for enum members and for VB fields. XStartLine and XEndLine
        ''' are read only when both gPutXml and gLangVB are set.
        ''' </summary>
        Dim Name As String
        Dim StartLine As Integer
        Dim EndLine As Integer
        Dim XStartLine As Integer
        Dim XEndLine As Integer
        Dim ExtenderCATID As String
        Dim FullName As String
    End Structure
    '*
    Public Structure NAMESPACEINFO
        ''' <summary>
        ''' Filled by the namespace branch of SetSourceDataSub; MemberCount is the member count as
        ''' text.
        ''' </summary>
        Dim Data As String
        Dim Name As String
        Dim FullName As String
        Dim MemberCount As String
        Dim StartLine As Integer
        Dim EndLine As Integer
        Dim Comment As String
        Dim ExtenderCATID As String
        Dim IsCodeType As String
        Dim InfoLocation As String
        Dim Kind As String
    End Structure
    '*
    Public Function SourceToTextMain(ByVal nProjectItems As EnvDTE.ProjectItem, ByVal FormType As Boolean _
                        , ByRef ClassName As String _
                        , ByVal WebClassFNameCnt As Integer, ByVal WebClassFName() As String) As Boolean
        Dim i As Integer
        Dim PrjItemKindStr As String

        Dim vFileName As String
        Dim SourceData As SOURCEINFO

        vFileName = nProjectItems.Name

        If nProjectItems.Document.Selection Is Nothing Then 'Form等でのxmlコードデザインウィンドゥの場合
            'EnvDTEのvsWindowKindEnum列挙体はLikeで作成されていない。
            System.IO.File.Create(mPrjTmpDirName & ClassName & "," & vFileName & "." & IIf(FormType, "FRM", "BAS")).Close()
            SourceToTextMain = True
        Else

            Dim EP As EnvDTE.EditPoint
            ' This one EditPoint is reused by SetInheritsData, PrintFormInfo and PrintSource. Each
            ' of them starts with StartOfDocument, so none depends on where the previous one left
            ' it.
            EP = nProjectItems.Document.Selection.TopPoint.CreateEditPoint
            '
            aInitSourceData(SourceData)

            ' With no code elements the source file is still written, but without the VB_Name
            ' header because SourceData.ClassName is still unset. No class info file is produced
            ' and ClassName is cleared for the caller.
            If nProjectItems.Document.ProjectItem.FileCodeModel.CodeElements.Count = 0 Then 'コードがない場合,空のファイルを作成。
                SourceToTextMain = PrintSource(EP, vFileName, SourceData, FormType)
                ClassName = ""
                EP = Nothing
                GoTo Exit_SourceToTextMain
            End If

            ' Must run before SetInheritsData and the printers, because it fills the line ranges
            ' they walk. ClassName comes back as the last class or module visited.
            SetSourceData(nProjectItems.Document.ProjectItem.FileCodeModel.CodeElements, SourceData, ClassName)

            ' SourceData is passed by value, but its arrays are references shared with this copy.
            ' InheritsStr written into ClassData elements is therefore seen here and by
            ' PrintClassInfo.
            SetInheritsData(SourceData, EP)

            ' Control layout is written for form items and for files whose name part pStriCmp
            ' matches with Designer.
            If FormType Or pStriCmp(pStrFileNameIndex(pStrFileBaseName(vFileName)), "Designer") Then
                PrintFormInfo(EP, vFileName, SourceData)
            End If

            ' This reads the first recorded class or module. With none recorded, its Data is
            ' Nothing, which is not "Module", and the kind stays "LNF".
            PrjItemKindStr = CStr(IIf(SourceData.ClassData(1).Data = SN_MODULE, "MNF", "LNF"))
            ' A document listed in WebClassFName overrides the kind with WNF. The list is 1-based
            ' and compared case-insensitively by full path, and the first match ends the search.
            For i = 1 To WebClassFNameCnt
                If UCase(WebClassFName(i)) = UCase(nProjectItems.Document.FullName) Then
                    PrjItemKindStr = "WNF"
                    Exit For
                End If
            Next
            ' The extension chosen above is MNF when the first recorded class is a module, WNF for
            ' listed web classes, and LNF otherwise.
            PrintClassInfo(vFileName, SourceData, PrjItemKindStr)
            '20110210Up Webクラス対応
            SourceToTextMain = PrintSource(EP, vFileName, SourceData, FormType)

            ' The return value reflects only PrintSource; the XML output runs afterwards whatever
            ' it returned.
            If gPutXml Then PrintXMLSourceData(SourceData, nProjectItems.Properties, FormType)

            EP = Nothing

        End If

Exit_SourceToTextMain:
    End Function
    '
    Private Sub SetSourceData(ByVal nCodeElements As EnvDTE.CodeElements, ByRef SourceData As SOURCEINFO, ByRef ClassName As String)
        Dim nCodeElement As EnvDTE.CodeElement
        Dim nCodeType As EnvDTE.CodeType

        ' Recursive walk. Namespaces recurse into their members, and classes and modules hand each
        ' direct member to SetSourceDataSub; any other element kind reaching this loop is ignored.
        ' A class nested inside a class is recorded, but its own members are not visited.
        For Each nCodeElement In nCodeElements
            If mCheckExecStat(X_ADDINPUTTEST) Then
                If nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementClass Then DebugPrintClass(CType(nCodeElement, EnvDTE.CodeClass))
            End If
            If nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementStruct Or _
                        nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementEnum Or _
                         nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementDelegate Or _
                          nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementEvent Or _
                           nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementInterface Then
                'SetSourceData
                SetSourceDataSub(nCodeElement, SourceData)

            ElseIf nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementNamespace Then
                'ネームスペース処理
                SetSourceDataSub(nCodeElement, SourceData)
                ' Members is read late-bound. The recursion fills the same SourceData, so
                ' namespace contents collect in the same arrays as top-level elements.
                SetSourceData(CObj(nCodeElement).Members, SourceData, ClassName)

            ElseIf nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementClass Or _
                    nCodeElement.Kind = EnvDTE.vsCMElement.vsCMElementModule Then
                '20120806名前にﾊﾃﾅマークが付く(My)クラスは除く。
                If pIndex(nCodeElement.Name, "?") = 0 Then
                    ' The class is recorded before its members, so ClassData(1) is the first outer
                    ' class or module in file order, which SourceToTextMain reads to choose MNF.
                    SetSourceDataSub(nCodeElement, SourceData)

                    nCodeType = CType(nCodeElement, EnvDTE.CodeType)
                    ' These are overwritten for each class or module, so when there are several,
                    ' the last one visited names the output files.
                    SourceData.ClassName = nCodeType.Name
                    SourceData.FileName = nCodeType.ProjectItem.Name
                    If gPutXml Then SourceData.FullName = nCodeType.ProjectItem.Document.FullName
                    ClassName = nCodeType.Name

                    'クラスの場合、メンバーコードを指示。
                    For Each nMemberElement As EnvDTE.CodeElement In nCodeType.Members
                        ' Only direct members pass through here, and every member kind, nested
                        ' classes included, goes to SetSourceDataSub.
                        SetSourceDataSub(nMemberElement, SourceData)
                    Next
                    nCodeType = Nothing
                End If
            End If
        Next 'nCodeElements
    End Sub
    '
    Private Sub SetSourceDataSub(ByVal Member As EnvDTE.CodeElement, ByRef SourceData As SOURCEINFO)
        ' The counters are copied into locals, raised by the branch for this element and written
        ' back at the end. Under On Error Resume Next a failing read skips only that statement, so
        ' an entry whose counter was already raised stays with some fields empty.
        Dim fCount As Integer = SourceData.fCount       'Function数
        Dim sCount As Integer = SourceData.sCount       'Struct数
        Dim cCount As Integer = SourceData.cCount       'Const,Variable数
        Dim eCount As Integer = SourceData.eCount       'Enum数
        Dim iCount As Integer = SourceData.iCount       'Interface数
        Dim dCount As Integer = SourceData.dCount       'Delegate数
        'Event数
        Dim vCount As Integer = SourceData.vCount
        Dim nCount As Integer = SourceData.nCount       'namespace数
        Dim lCount As Integer = SourceData.lCount       'class数
        Dim tCount As Integer = SourceData.tCount       'Eventステートメント数

        ' Error trapping depends on the X_ADDINSETSRCERR execution state. When it is 0, errors are
        ' ignored for the rest of this routine; otherwise they propagate to SetSourceData.
        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error Resume Next

        ' Each branch requires its counter to be below ARR_MAX before raising it, so there are at
        ' most 1024 entries per kind. An element past that cap falls through to the later ElseIf
        ' tests and is normally dropped.
        If Member.Kind = EnvDTE.vsCMElement.vsCMElementVariable And cCount < ARR_MAX Then   'ステートメント部分
            Dim nCodeVariable As EnvDTE.CodeVariable
            nCodeVariable = CType(Member, EnvDTE.CodeVariable)
            'Const/Variable
            cCount = cCount + 1
            SourceData.CnstVarbData(cCount).Data = CStr(IIf(nCodeVariable.IsConstant, SN_CONST, SN_VARB))
            With SourceData.CnstVarbData(cCount)
                .Access = SetVsAccess(nCodeVariable.Access.ToString)
            End With
            SourceData.CnstVarbData(cCount).Name = nCodeVariable.Name
            SourceData.CnstVarbData(cCount).FullName = nCodeVariable.FullName
            SourceData.CnstVarbData(cCount).StartLine = nCodeVariable.StartPoint.Line
            SourceData.CnstVarbData(cCount).EndLine = nCodeVariable.EndPoint.Line
            SourceData.CnstVarbData(cCount).Type = nCodeVariable.Type.AsString

            SourceData.CnstVarbData(cCount).DocComment = nCodeVariable.DocComment

            SourceData.CnstVarbData(cCount).InitExpression = Trim(CStr(nCodeVariable.InitExpression))
            '2015.04.22 InitExpressionについて、型を判定して、Stringの場合、ダブルコートする。
            If UCase(SourceData.CnstVarbData(cCount).Type) <> UCase("string") Then
                SourceData.CnstVarbData(cCount).InitExpression = pStrBtStr(SourceData.CnstVarbData(cCount).InitExpression, Chr(&H22), Chr(&H22))
            End If
            If gPutXml Then
                '
                If gLangVB Then SourceData.CnstVarbData(cCount).ExtenderCATID = nCodeVariable.ExtenderCATID

                SourceData.CnstVarbData(cCount).Kind = nCodeVariable.Kind.ToString
                SourceData.CnstVarbData(cCount).InfoLocation = nCodeVariable.InfoLocation.ToString
                SourceData.CnstVarbData(cCount).Comment = nCodeVariable.Comment
                SourceData.CnstVarbData(cCount).IsCodeType = nCodeVariable.IsCodeType.ToString
                SourceData.CnstVarbData(cCount).IsShared = nCodeVariable.IsShared.ToString
            End If
            nCodeVariable = Nothing

        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementStruct And sCount < ARR_MAX Then

            'Struct
            Dim nCodeStruct As EnvDTE.CodeStruct
            nCodeStruct = CType(Member, EnvDTE.CodeStruct)
            sCount = sCount + 1
            SetSourceStruct(SourceData.StructData(sCount), SN_STRUCT, Member, nCodeStruct.Access.ToString)
            nCodeStruct = Nothing

        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementEnum And eCount < ARR_MAX Then

            Dim nCodeEnum As EnvDTE.CodeEnum
            nCodeEnum = CType(Member, EnvDTE.CodeEnum)
            eCount = eCount + 1
            SetSourceStruct(SourceData.EnumData(eCount), SN_ENUM, Member, nCodeEnum.Access.ToString)
            nCodeEnum = Nothing

        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementInterface And iCount < ARR_MAX Then

            Dim nCodeInterface As EnvDTE.CodeInterface
            nCodeInterface = CType(Member, EnvDTE.CodeInterface)
            iCount = iCount + 1
            SetSourceStruct(SourceData.InterfaceData(iCount), SN_INTERFACE, Member, nCodeInterface.Access.ToString)
            nCodeInterface = Nothing

        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementProperty And fCount < ARR_MAX Then 'プロパティー
            Dim nCodeProperty As EnvDTE.CodeProperty
            nCodeProperty = CType(Member, EnvDTE.CodeProperty)
            fCount = fCount + 1
            SourceData.FuncData(fCount).Data = SN_PROP
            SourceData.FuncData(fCount).Name = nCodeProperty.Name
            SourceData.FuncData(fCount).FullName = nCodeProperty.FullName
            SourceData.FuncData(fCount).StartLine = nCodeProperty.StartPoint.Line
            SourceData.FuncData(fCount).EndLine = nCodeProperty.EndPoint.Line
            With SourceData.FuncData(fCount)
                .Access = SetVsAccess(nCodeProperty.Access.ToString)
            End With
            SourceData.FuncData(fCount).DocComment = nCodeProperty.DocComment
            ' Parameters come from the setter when there is one, else from the getter; with
            ' neither, ArgCount stays 0. Type and the extra fields are read only for VB with XML
            ' output.
            If gPutXml And gLangVB Then
                Dim nCodeElements As EnvDTE.CodeElements
                If Not nCodeProperty.Setter Is Nothing Then
                    nCodeElements = nCodeProperty.Setter.Parameters
                ElseIf Not nCodeProperty.Getter Is Nothing Then
                    nCodeElements = nCodeProperty.Getter.Parameters
                End If
                If Not nCodeElements Is Nothing Then SourceData.FuncData(fCount).ArgCount = SetSourceParameters(nCodeElements, SourceData.FuncData(fCount).Args)

                SourceData.FuncData(fCount).Type = nCodeProperty.Type.AsString
                SetSourceFuncData(SourceData.FuncData(fCount), nCodeProperty)

            End If
            nCodeProperty = Nothing

        ElseIf (Member.Kind = EnvDTE.vsCMElement.vsCMElementFunction Or _
               Member.Kind = EnvDTE.vsCMElement.vsCMElementDeclareDecl) And fCount < ARR_MAX Then 'Function
            '20130727 add 定義外Function対応
            If mIsDeclareEvent Or Member.Kind = EnvDTE.vsCMElement.vsCMElementFunction Then
            ' Declare statements reach this point only when mIsDeclareEvent is set; otherwise a
            ' DeclareDecl element is skipped and not counted.
            Dim nCodeFunction As EnvDTE.CodeFunction
            nCodeFunction = CType(Member, EnvDTE.CodeFunction)
            fCount = fCount + 1
            With SourceData.FuncData(fCount)
                ' Unlike the other branches, which store an SN_ constant, Data here holds the
                ' FunctionKind enum name as text.
                .Data = nCodeFunction.FunctionKind.ToString
            End With
            SourceData.FuncData(fCount).Name = nCodeFunction.Name
            SourceData.FuncData(fCount).FullName = nCodeFunction.FullName
            SourceData.FuncData(fCount).StartLine = nCodeFunction.StartPoint.Line
            SourceData.FuncData(fCount).EndLine = nCodeFunction.EndPoint.Line

            'EnvDTEのAccess列挙体はLikeで作成されていない。
            With SourceData.FuncData(fCount)
                .Access = SetVsAccess(nCodeFunction.Access.ToString)
            End With
            SourceData.FuncData(fCount).DocComment = nCodeFunction.DocComment
            If gPutXml Then
                ' Parameters are read late-bound through the element, and only when XML output is
                ' on.
                SourceData.FuncData(fCount).ArgCount = _
                   SetSourceParameters(CObj(Member).Parameters, _
                                       SourceData.FuncData(fCount).Args)

                SourceData.FuncData(fCount).Type = nCodeFunction.Type.AsString

                SetSourceFuncData(SourceData.FuncData(fCount), nCodeFunction)
            End If
            nCodeFunction = Nothing
            End If
        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementDelegate And dCount < ARR_MAX Then 'Delegate
            Dim nCodeDelegate As EnvDTE.CodeDelegate
            nCodeDelegate = CType(Member, EnvDTE.CodeDelegate)
            dCount = dCount + 1

            With SourceData.DelegateData(dCount)
                .Data = SN_DELEGATE
                .Name = nCodeDelegate.Name
                .FullName = nCodeDelegate.FullName
                .StartLine = nCodeDelegate.StartPoint.Line
                .EndLine = nCodeDelegate.EndPoint.Line

                'EnvDTEのAccess列挙体はLikeで作成されていない。
                .Access = SetVsAccess(nCodeDelegate.Access.ToString)
                .Type = nCodeDelegate.Type.AsString

                ' Unlike functions, delegates have their parameters and type read whether or not
                ' gPutXml is set.
                .ArgCount = SetSourceParameters(CObj(Member).Parameters, .Args)

                .DocComment = nCodeDelegate.DocComment

            End With
            If gPutXml Then
                SetSourceFuncData(SourceData.DelegateData(dCount), nCodeDelegate)
            End If
            nCodeDelegate = Nothing

        ElseIf mIsDeclareEvent Then
            'Event処理
            If Member.Kind = EnvDTE.vsCMElement.vsCMElementEvent And vCount < ARR_MAX Then
                Dim nCodeEvent As EnvDTE.CodeElement
                nCodeEvent = Member
                vCount = vCount + 1
                With SourceData.EventData(vCount)
                    .Data = SN_EVENT
                    .Name = nCodeEvent.Name
                    .FullName = nCodeEvent.FullName
                    .StartLine = nCodeEvent.StartPoint.Line
                    .EndLine = nCodeEvent.EndPoint.Line

                End With
                If gPutXml Then SetSourceFuncData(SourceData.EventData(vCount), nCodeEvent)
                nCodeEvent = Nothing
            End If

        End If

        ' Second, independent chain: namespaces, classes, modules and C# events are tested here
        ' regardless of which branch above ran.
        If Member.Kind = EnvDTE.vsCMElement.vsCMElementNamespace And nCount < ARR_MAX Then
            Dim nCodeNamespace As EnvDTE.CodeNamespace
            nCodeNamespace = CType(Member, EnvDTE.CodeNamespace)
            nCount = nCount + 1
            With SourceData.NamespaceData(nCount)
                .Data = SN_NAMESPACE
                .Name = nCodeNamespace.Name
                .FullName = nCodeNamespace.FullName
                ' The member count is kept as text, as in CLASSINFO.
                .MemberCount = CStr(nCodeNamespace.Members.Count)
                .StartLine = nCodeNamespace.StartPoint.Line
                .EndLine = nCodeNamespace.EndPoint.Line

                If gPutXml Then
                    If gLangVB Then
                        .Comment = nCodeNamespace.Comment
                        .ExtenderCATID = nCodeNamespace.ExtenderCATID
                    End If
                    .IsCodeType = nCodeNamespace.IsCodeType.ToString
                    .InfoLocation = nCodeNamespace.InfoLocation.ToString
                    .Kind = nCodeNamespace.Kind.ToString
                End If
            End With
            nCodeNamespace = Nothing

        ElseIf (Member.Kind = EnvDTE.vsCMElement.vsCMElementClass Or _
                 Member.Kind = EnvDTE.vsCMElement.vsCMElementModule) And lCount < ARR_MAX Then
            Dim nCodeClass As EnvDTE.CodeClass
            ' Modules are cast to CodeClass as well; the Data field below tells the two kinds
            ' apart.
            nCodeClass = CType(Member, EnvDTE.CodeClass)
            lCount = lCount + 1
            With SourceData.ClassData(lCount)
                .Data = CStr(IIf(Member.Kind = EnvDTE.vsCMElement.vsCMElementClass, SN_CLASS, SN_MODULE))
                .Name = nCodeClass.Name
                .FullName = nCodeClass.FullName
                .FileName = nCodeClass.ProjectItem.Name

                'EnvDTEのAccess列挙体はLikeで作成されていない。
                .Access = SetVsAccess(nCodeClass.Access.ToString)

                .MemberCount = CStr(nCodeClass.Members.Count)

                .StartLine = nCodeClass.StartPoint.Line
                .EndLine = nCodeClass.EndPoint.Line

                .DocComment = nCodeClass.DocComment

                If gPutXml Then
                    If gLangVB Then .ExtenderCATID = nCodeClass.ExtenderCATID
                    .InfoLocation = nCodeClass.InfoLocation.ToString
                    .IsAbstract = nCodeClass.IsAbstract.ToString
                    .IsCodeType = nCodeClass.IsCodeType.ToString
                End If
            End With
            nCodeClass = Nothing
        ElseIf Member.Kind = EnvDTE.vsCMElement.vsCMElementEvent And Not gLangVB And tCount < ARR_MAX Then
            Dim nCodeEvent As EnvDTE.CodeElement
            nCodeEvent = Member
            tCount = tCount + 1
            With SourceData.EventCsData(tCount)
                .Data = SN_EVENT
                .Name = nCodeEvent.Name
                .FullName = nCodeEvent.FullName
                .StartLine = nCodeEvent.StartPoint.Line
                .EndLine = nCodeEvent.EndPoint.Line
                .Type = CStr(CObj(nCodeEvent).Type.AsString)
            End With
            nCodeEvent = Nothing
        End If

        ' The local counters are written back here. This runs even when a read above failed under
        ' On Error Resume Next.
        SourceData.fCount = fCount
        SourceData.sCount = sCount
        SourceData.cCount = cCount
        SourceData.eCount = eCount
        SourceData.iCount = iCount
        SourceData.dCount = dCount
        SourceData.vCount = vCount
        SourceData.nCount = nCount
        SourceData.lCount = lCount
        SourceData.tCount = tCount
        '
        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error GoTo 0
        '
    End Sub
    '
    Private Sub SetSourceStruct(ByRef StructData As STRUCTINFO, ByVal StructType As String, ByVal Member As EnvDTE.CodeElement, ByVal Access As String)
        ' Fills one StructData, EnumData or InterfaceData slot. DocComment, Comment and Members
        ' are read late-bound, so one routine serves all three element types.
        With StructData
            .Data = StructType
            .Name = Member.Name
            .FullName = Member.FullName
            .Access = SetVsAccess(Access)
            .StartLine = Member.StartPoint.Line
            .EndLine = Member.EndPoint.Line
            .DocComment = CStr(CObj(Member).DocComment)
            If gPutXml And gLangVB Then
                .Comment = CStr(CObj(Member).Comment)
                .ExtenderCATID = Member.ExtenderCATID
                .Kind = Member.Kind.ToString
            End If
            ' MemberCount is the number SetSourceStructMembers stored, capped at MEMBERMAX.
            .MemberCount = SetSourceStructMembers(StructData, CObj(Member).Members)
        End With

    End Sub
    '
    Private Function SetSourceStructMembers(ByRef StructData As STRUCTINFO, ByVal Members As EnvDTE.CodeElements) As Integer
        Dim nCodeElement As EnvDTE.CodeElement
        ' Members are stored from index 1, so MemberData must already be sized by
        ' STRUCTINFO.Initialize.
        Dim int As Integer = 0

        For Each nCodeElement In Members
            int = int + 1
            With StructData.MemberData(int)
                .Name = nCodeElement.Name
                If gPutXml Then
                    If gLangVB Then
                        ' Read errors for these optional fields are ignored only when
                        ' X_ADDINSETSRCERR is 0, and trapping is switched off again right after.
                        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error Resume Next
                        .ExtenderCATID = nCodeElement.ExtenderCATID
                        .FullName = nCodeElement.FullName
                        .XStartLine = nCodeElement.StartPoint.Line
                        .XEndLine = nCodeElement.EndPoint.Line
                        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error GoTo 0
                    End If
                End If
                ' Start and end lines are kept except for VB fields and for members of an enum.
                ' Those keep 0, and with XML output only the X lines carry their position.
                If (nCodeElement.Kind <> EnvDTE.vsCMElement.vsCMElementVariable Or Not gLangVB) And Members.Parent.kind <> EnvDTE.vsCMElement.vsCMElementEnum Then
                    .StartLine = nCodeElement.StartPoint.Line
                    .EndLine = nCodeElement.EndPoint.Line
                End If
            End With
            ' Stops after MEMBERMAX = 256 entries, the last valid index of MemberData.
            If int = MEMBERMAX Then Exit For
        Next
        Return int
    End Function
    '
    Private Sub SetSourceFuncData(ByRef FuncData As FUNCINFO, ByVal nCodeElement As EnvDTE.CodeElement)
        ' Late binding reads members that not every element kind has. With
        ' mCheckExecStat(X_ADDINSETSRCERR) = 0 a missing member only leaves its field empty;
        ' otherwise the error reaches the caller.
        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error Resume Next
        ' Called for functions, properties, delegates and events, always after the element was
        ' recorded and only when gPutXml is set.
        FuncData.IsOverloaded = CObj(nCodeElement).IsOverloaded.ToString
        FuncData.IsShared = CObj(nCodeElement).IsShared.ToString
        FuncData.IsCodeType = nCodeElement.IsCodeType.ToString
        FuncData.CanOverride = CObj(nCodeElement).CanOverride.ToString
        FuncData.Comment = CObj(nCodeElement).Comment
        ' AsFullName takes the full type name, while FUNCINFO.Type keeps the AsString form set by
        ' the caller.
        FuncData.AsFullName = CObj(nCodeElement).Type.AsFullName
        FuncData.ExtenderCATID = nCodeElement.ExtenderCATID
        FuncData.InfoLocation = nCodeElement.InfoLocation.ToString
        If mCheckExecStat(X_ADDINSETSRCERR) = 0 Then On Error GoTo 0
    End Sub
    '
    Private Function SetSourceParameters(ByVal nParameters As EnvDTE.CodeElements, ByRef Args() As ARGSINFO) As Integer
        Dim nCodeElement As EnvDTE.CodeElement
        Dim argNo As Integer

        ' argNo starts at 0 and is returned as ArgCount, so an empty parameter list gives 0.
        ' Counting stops at ARGSMAX, after Args(256).
        For Each nCodeElement In nParameters
            argNo = argNo + 1 '最大ARGSMAX
            Args(argNo).Name = nCodeElement.Name
            If gPutXml Then
                If gLangVB Then Args(argNo).ExtenderCATID = nCodeElement.ExtenderCATID
                Args(argNo).IsCodeType = nCodeElement.IsCodeType.ToString
            End If
            If argNo = ARGSMAX Then
                Exit For
            End If
        Next
        Return argNo
    End Function
    '*
    Private Function SetVsAccess(ByVal AccessName As String) As String
        ' Strips the enum prefix from the access name; for example, vsCMAccessPublic becomes
        ' Public.
        Return pStrSub(AccessName, "vsCMAccess", "")
    End Function
    '
    Private Sub SetInheritsData(ByVal SourceData As SOURCEINFO, ByVal EP As EnvDTE.EditPoint)
        Dim buf As String
        Dim i As Integer

        Dim nClassData As Integer = SourceData.lCount
        For nClass As Integer = 1 To nClassData
            EP.StartOfDocument()
            EP.LineDown(SourceData.ClassData(nClass).StartLine - 1)
            ' The counter no rises with every line read, but the cut-off at 10 applies only to
            ' non-empty lines. Blank lines always advance, and the scan ends at the first
            ' non-matching, non-empty line once no reaches 10.
            For no As Integer = 1 To SourceData.ClassData(nClass).EndLine - SourceData.ClassData(nClass).StartLine
                buf = EP.GetText(EP.LineLength)
                ' Comments are always stripped here (StartComment True), so the searches below see
                ' only code text.
                buf = GetExecLine(buf, True)
                ' For C#, the first line holding both "class " (at its start or after a space)
                ' and ":" supplies the base list, cut at "{". VB uses the first line holding
                ' "Inherits ".
                If (Not gLangVB) And (pIndex(" " & buf, " class ") <> 0) And (pIndex(buf, ":") <> 0) Then
                    SourceData.ClassData(nClass).InheritsStr = Trim(pStrICpy(pStrIrCpy(buf, ":"), "{"))
                    Exit For
                End If
                If buf = "" Then
                    EP.LineDown(1)
                Else
                    i = pIndex(buf, S_INHERITS)
                    If i <> 0 Then
                        ' VB takes the rest of the line after "Inherits " as the base type,
                        ' without trimming.
                        SourceData.ClassData(nClass).InheritsStr = pStrIrCpy(buf, S_INHERITS)
                        Exit For
                    End If
                    If no < 10 Then
                        EP.LineDown(1)
                    Else
                        Exit For
                    End If
                End If
            Next
        Next

    End Sub
    '*
    Private Sub PrintClassInfo(ByVal FileName As String, ByVal SourceData As SOURCEINFO, ByVal Index As String)
        Dim LineNo As Integer
        Dim nSrcData As String
        Dim ClassStr As String
        Dim ClassName As String
        Dim ClassToolTip As String = ""
        Dim CodeComment As String

        Dim IFCount As Integer
        Dim SEPData() As String
        ' SEPData holds the full names of classes and modules already written, from index 1 to
        ' IFCount. A nested class met again inside its outer class's range is therefore written
        ' only once.
        ReDim SEPData(1024)
        IFCount = 0
        Dim FileNum As Short = FreeFile()
        'Class/Module情報ファイル
        If sOpenOutput(mPrjTmpDirName & SourceData.ClassName & "," & FileName & "." & Index, FileNum) Then Exit Sub
        Dim nClassData As Integer = SourceData.lCount
        For nClass As Integer = 1 To nClassData
            ' Every line of every class range goes to SetAttData. Lines of a nested class lie
            ' inside the outer range too, so they are visited once for each enclosing class.
            For LineNo = SourceData.ClassData(nClass).StartLine To SourceData.ClassData(nClass).EndLine
                ClassToolTip = ""
                nSrcData = SetAttData(LineNo, SourceData, ClassToolTip, CodeComment, False)
                If nSrcData = "" Then Continue For
                'kind,access,name,fullname,classfile,inherit,public,'string
                ClassStr = SetDevData(nSrcData, SNN_DATA)
                '***nested等End Classの場合、classを出力されたくない。
                If Not pStrArg1LCmp(SN_END, ClassStr) Or Not pStrArg1LCmp(SN_MEMSUB, ClassStr) Or Not pStrArg1LCmp(SN_MEMSUBEND, ClassStr) Then
                    GoTo cont_PrintClassInfo
                End If
                ClassName = SetDevData(nSrcData, SNN_FULLNAME)
                '++1307 add
                If pArrExist(SEPData, IFCount, ClassName) Then GoTo cont_PrintClassInfo
                ClassStr = SetDevData(nSrcData, SNN_DATA)
                If ClassStr = SN_CLASS Or ClassStr = SN_MODULE Then
                    IFCount += 1
                    SEPData(IFCount) = ClassName
                    ' A class or module is written as a header line prefixed with C_VIN only when
                    ' pStrIbCpy(ClassName, ".") is not among the names listed before it. Otherwise
                    ' it falls through and is written as a member line.
                    If Not pArrExist(SEPData, IFCount - 1, pStrIbCpy(ClassName, ".")) Then
                        PrintLine(FileNum, _
                                  C_VIN & SetDevData(nSrcData, SNN_NAME) & vbTab & _
                                  SetDevData(nSrcData, SNN_ACCESS) & vbTab & _
                                  SourceData.ClassData(nClass).FileName & vbTab & _
                                  SourceData.ClassData(nClass).InheritsStr & vbTab & _
                                  ClassName & vbTab & _
                                  SourceData.ClassData(nClass).StartLine & vbTab & _
                                  SourceData.ClassData(nClass).Data & vbTab & _
                                  ClassToolTip)
                        GoTo cont_PrintClassInfo
                    End If
                End If
                'kind,name,access,count,fullname   
                'Event,Enum,Function,Property,Structure,Variable,Constant
                PrintLine(FileNum, SetDevData(nSrcData, SNN_NAME) & vbTab & _
                          ClassStr & vbTab & _
                          SetDevData(nSrcData, SNN_ACCESS) & vbTab & _
                          ClassName & vbTab & _
                          nSrcData)
cont_PrintClassInfo:
            Next
        Next
        FileClose(FileNum)
    End Sub
    '*
    Private Function SetDevData(ByVal LineData As String, ByVal No As Integer) As String
        ' Cuts the line to the text after SN_SYSDATA, keeps it up to SN_MPARR2 and splits it on
        ' SN_SEP, returning field No. For a record with fewer fields, higher numbers give Nothing
        ' from the unfilled array slot.
        Dim strArr(1024) As String

        LineData = GetSyntaxData(pStrIrCpy(LineData, SN_SYSDATA))
        pSplitCount(LineData, SN_SEP, strArr, 1024S)
        SetDevData = strArr(No)
    End Function
    '*
    Private Function GetSyntaxData(ByVal buf As String) As String
        ' SN_MPARR2 is put back after the cut, so the result always ends with the closing marker.
        GetSyntaxData = Trim(pStrICpy(buf, SN_MPARR2) & SN_MPARR2)
    End Function
    '*
    'コントロールの配置位置情報出力
    Private Sub PrintFormInfo(ByVal EP As EnvDTE.EditPoint, ByVal FileName As String, ByVal SourceData As SOURCEINFO)
        ' Control variables are collected first, then InitializeComponent is read for their
        ' settings, and one FNF record is written per control; the count returned by the first
        ' call bounds the second.
        Dim CtlVarbs(1024) As String
        Dim CtlTypes(1024) As String
        Dim CtlVarbsCnt As Integer
        Dim FileNum As Short = FreeFile()

        If sOpenOutput(mPrjTmpDirName & SourceData.ClassName & "," & FileName & ".FNF", FileNum) Then Exit Sub
        'コントロールの定義情報取得
        CtlVarbsCnt = PrintFormCtlVarb(SourceData, CtlVarbs, CtlTypes)

        'コントロールの設定情報取得
        PrintFormCtlInfo(EP, SourceData, FileNum, CtlVarbs, CtlTypes, CtlVarbsCnt)

        FileClose(FileNum)
    End Sub
    '*
    Private Function PrintFormCtlVarb(ByVal SourceData As SOURCEINFO _
                                            , ByVal CtlVarbs() As String, ByVal CtlTypes() As String) As Integer
        Dim i As Integer
        Dim CtlVarbsCnt As Integer

        ' Scans every slot up to SRCDATAMAX rather than up to cCount. Unused slots have no Name
        ' and are skipped, because in VB a Nothing string compares equal to an empty string.
        For i = 1 To SRCDATAMAX
            With SourceData.CnstVarbData(i)
                If .Name <> "" Then
                    If .Data = SN_VARB Then
                        'TypeForms従ってコントロールに関する変数を作成
                        For ic As Integer = 1 To UBound(gTypeForms)
                            If gTypeForms(ic) = "" Then Exit For
                            If pStrArg1LCmp(UCase(gTypeForms(ic)), UCase(.Type)) = False Then
                                CtlVarbsCnt = CtlVarbsCnt + 1
                                ' CtlVarbs and CtlTypes arrive ByVal, but arrays are references,
                                ' so these writes reach the caller's arrays.
                                CtlVarbs(CtlVarbsCnt) = .Name
                                CtlTypes(CtlVarbsCnt) = pStrIrCpy(pStrIrCpy(.Type, "."), ".")
                            End If
                        Next
                    End If
                End If
            End With
        Next
        Return CtlVarbsCnt
    End Function
    '*
    'コントロールの配置位置情報の出力
    Private Sub PrintFormCtlInfo(ByVal EP As EnvDTE.EditPoint, ByVal SourceData As SOURCEINFO _
                                      , ByVal outFileNum As Short _
                                      , ByVal CtlVarbs() As String, ByVal CtlTypes() As String, ByVal CtlVarbsCnt As Integer)
        Dim fCount As Integer
        Dim InitSubStart As Integer
        Dim InitSubEnd As Integer
        Dim NowLine As String
        Dim InitField(1024) As String
        Dim InitFieldCnt As Integer
        '
        fCount = SourceData.fCount

        'コントロール情報の取得
        For no As Integer = 1 To fCount
            With SourceData.FuncData(no)
                If .Name = S_CTLDEFFUNC Then

                    EP.StartOfDocument()
                    EP.LineDown(.StartLine)
                    '
                    InitSubStart = .StartLine
                    InitSubEnd = .EndLine

                    For lineNo As Integer = 1 To InitSubEnd - InitSubStart
                        NowLine = EP.GetText(EP.LineLength)

                        NowLine = GetExecLine(NowLine, True)
                        '20160501 Form_MAXRESIZE等されるため。
                        If Not (Not gLangVB And pIndex(NowLine, "{") <> 0) Then         'ブレース行は対象外
                            Dim MeP As String = CStr(IIf(gLangVB, S_MEP, S_THISP))
                            ' A kept line must begin with Me. or this. and contain "=", and at
                            ' most 1024 are stored. " += " is rewritten as " = " so handler lines
                            ' split the same way as assignments below, and the Me. or this. prefix
                            ' is cut off.
                            If Not pStrArg1LCmp(MeP, NowLine) And pIndex(NowLine, "=") <> 0 And (1024) > InitFieldCnt Then
                                InitFieldCnt += 1
                                NowLine = pStrSub(NowLine, " += ", " = ")
                                InitField(InitFieldCnt) = pStrIrCpy(NowLine, MeP)
                                If Not gLangVB Then
                                    ' C# statements are cut at ";" through pStrIbCpy when
                                    ' pStrArg1LTCmp reports it.
                                    If Not pStrArg1LTCmp(";", InitField(InitFieldCnt)) Then InitField(InitFieldCnt) = Trim(pStrIbCpy(InitField(InitFieldCnt), ";"))
                                End If
                            End If
                        End If
                        EP.LineDown(1)  '1行移動
                    Next
                End If
            End With
        Next
        'コントロールの配置位置情報の生成
        For VarbNo As Integer = 1 To CtlVarbsCnt
            Dim MeP As String = ""
            Dim CtlText As String = ""
            Dim CtlPoint As String = ""
            Dim CtlSize As String = ""
            Dim CtlTabIndex As String = ""
            Dim EventAdd As String = ""
            For InitFieldNo As Integer = 1 To InitFieldCnt
                MeP = InitField(InitFieldNo)
                ' Text matches only a quoted literal. Location and Size keep what pStrIbrCpy
                ' returns after Point( or Size(, with "(" put back in front.
                If Not pStrArg1LCmp(CtlVarbs(VarbNo) & ".Text = " & Chr(&H22), MeP) Then
                    CtlText = Trim(pStrIrCpy(MeP, "="))
                ElseIf Not pStrArg1LCmp(CtlVarbs(VarbNo) & ".Location = ", MeP) Then
                    CtlPoint = "(" & pStrIbrCpy(MeP, "Point(")
                ElseIf Not pStrArg1LCmp(CtlVarbs(VarbNo) & ".Size = ", MeP) Then
                    CtlSize = "(" & pStrIbrCpy(MeP, "Size(")
                ElseIf Not pStrArg1LCmp(CtlVarbs(VarbNo) & ".TabIndex = ", MeP) Then
                    CtlTabIndex = Trim(pStrIbrCpy(MeP, "="))
                End If

                ' Every line starting with the control name adds one EventAdd line, including
                ' Text, Location and Size: the part after the first "." with " = " turned into a
                ' tab. A line for Button10 also starts with Button1, but its remainder begins with
                ' 0 rather than ".", so it is not added.
                If Not pStrArg1LCmp(CtlVarbs(VarbNo), MeP) Then
                    Dim eB As String = Trim(pStrIrCpy(MeP, CtlVarbs(VarbNo)))
                    If Not pStrArg1LCmp(".", eB) Then
                        eB = pStrIrCpy(eB, ".")
                        EventAdd = EventAdd & Trim(pStrSub(eB, " = ", vbTab)) & vbCrLf
                    End If
                End If
            Next

            'kind,name,count
            Print(outFileNum, C_VIN & CtlVarbs(VarbNo) & vbTab & CtlTypes(VarbNo) & vbTab & SetDigit(CtlSize) & vbTab & _
                SetDigit(CtlPoint) & vbTab & SetDigit(CtlTabIndex) & vbTab & _
                CtlText & vbCrLf & EventAdd)
        Next
    End Sub
    '*
    Private Function SetDigit(ByVal DigitData As String) As String
        Dim i As Integer
        Dim cntSetDigit As String

        ' The input is returned unchanged only when nothing is left after removing parentheses,
        ' commas, digits, dots and what pStrSpaCut removes. "(12,34)" loses every character and
        ' comes back unchanged, while "(X,3)" leaves X and gives "".
        cntSetDigit = DigitData
        DigitData = pStrSub(pStrSub(DigitData, "(", ""), ")", "")
        DigitData = pStrSub(DigitData, ",", "")

        For i = 0 To 9
            DigitData = pStrgSub(DigitData, CStr(i), "")
        Next i
        DigitData = pStrSpaCut(pStrgSub(DigitData, ".", "")) '20110214Up
        If DigitData = "" Then SetDigit = cntSetDigit Else SetDigit = ""
    End Function
    '*
    Private Function PrintSource(ByVal EP As EnvDTE.EditPoint, ByVal FileName As String _
                                        , ByVal SourceData As SOURCEINFO, ByVal FormType As Boolean) As Boolean

        Dim LineNo As Integer
        Dim buf As String
        Dim TailComment As String

        Dim FileNum As Short = FreeFile()
        ' On open failure the name and error number are shown through ePutExBoxOK, and False tells
        ' SourceToTextMain nothing was written.
        If sOpenOutput(mPrjTmpDirName & SourceData.ClassName & "," & FileName & "." & CStr(IIf(FormType, "FRM", "BAS")), FileNum) Then
            ePutExBoxOK("E_TMPFILEOPEN", mPrjTmpDirName & SourceData.ClassName & "," & FileName & "." & CStr(IIf(FormType, "FRM", "BAS")), CStr(Err.Number))
            PrintSource = False
            Exit Function
        End If
        EP.StartOfDocument()
        If SourceData.ClassName <> "" Then
            PrintLine(FileNum, S_ATT_VB_NAME & Chr(&H22) & SourceData.ClassName & Chr(&H22))
        End If

        ' The line count comes from the end point of the text document behind the EditPoint, so
        ' every line of the file is visited, not only class ranges.
        Dim lcnt As Integer = EP.Parent.EndPoint.Line
        Dim bBracket As Boolean         '20170117Add
        Dim binBracket As Boolean         '20170123Add
        '
        For LineNo = 1 To lcnt
            Dim nSrcData As String = ""
            Dim CodeComment As String = ""
            buf = EP.GetText(EP.LineLength)

            ' nSrcData and CodeComment are passed in empty and tested afterwards; the final True
            ' differs from PrintClassInfo's call.
            Dim devdata1 As String = SetAttData(LineNo, SourceData, nSrcData, CodeComment, True)        '2011 Webclass 20110927Up
            ' When IsProgHotCat is set, the line is written as read with only devdata1 and
            ' CodeComment added. No preprocessor rewrite, trailing record or bracket handling is
            ' applied.
            If Not IsProgHotCat() Then
                buf = SetPrepro(buf)
                Dim ExecLine As String = GetExecLine(buf)
                If nSrcData <> "" Then
                    ' A procedure record is printed in front of the line, on the same output line,
                    ' unless the line carries a DllImport attribute; spaces are removed before
                    ' that search. Other records become a trailing comment, but only on lines
                    ' without a comment marker already.
                    If SetDevData(devdata1, SNN_DATA) = SN_PROC And pIndex(pStrSpaCut(ExecLine), S_DLLIMPORT) = 0 Then  '20120803Up SetDevData(devdataPub, 1)->devdata
                        Print(FileNum, nSrcData)
                    Else
                        If (SetDevData(devdata1, SNN_DATA) <> SN_PROC) And (pIndex(buf, C_COMMENT) = 0) Then
                            TailComment = " " & C_COMMENT2 & nSrcData
                        End If
                    End If
                End If
                If gLangVB = False Then
                    '******************************************************ブレース判定始まり******************************************************
                    If devdata1 <> "" And Not pStrArg1LCmp("[", ExecLine) And pIndex(ExecLine, "]") = 0 Then
                        Print(FileNum, devdata1 & buf)
                        bBracket = True
                        GoTo cont_PrintSource
                    ElseIf bBracket Then
                        If pIndex(ExecLine, "]") = 0 Then GoTo cont_PrintSource
                        Print(FileNum, buf)
                        bBracket = False
                        GoTo cont_PrintSource
                    ElseIf devdata1 <> "" And (IsBlacet(buf)) Then           '20170123Add
                        Print(FileNum, devdata1 & buf)
                        binBracket = True
                        GoTo cont_PrintSource
                    ElseIf binBracket Then
                        If (IsBlacet(buf)) Or (ExecLine = "") Then GoTo cont_PrintSource
                        If pIndex(SetDevData(devdata1, SNN_DATA), SN_END) <> 0 Then
                            binBracket = False
                            PrintLine(FileNum, buf & C_CRLF & devdata1)
                            GoTo cont_PrintSource
                        End If

                    End If
                    If Trim(buf) <> "" Then binBracket = False
                    '******************************************************ブレース判定終わり******************************************************
                End If
            End If
            ' Print writes without ending the line, so text printed earlier for this source line
            ' and this PrintLine share one output line. TailComment is cleared only here, so a line
            ' that jumps to cont_PrintSource carries it to the next line written.
            PrintLine(FileNum, devdata1 & buf & TailComment & IIf(CodeComment <> "", vbCrLf & CodeComment, ""))
            TailComment = ""
cont_PrintSource:
            ' Every path reaches this step, so the EditPoint advances one line per loop and stays
            ' in step with LineNo for SetAttData.
            EP.LineDown(1)  '1行移動
        Next
        FileClose(FileNum)
        PrintSource = True
    End Function
    '
    Private Function IsBlacet(ByVal LineData As String) As Boolean
        ' Without both brackets the function returns its default False. Text between double quotes
        ' goes through pStrWBtNull and comments are stripped before the test, which is True for a
        ' line that begins with "[" and ends with "]".
        If pIndex(LineData, "[") = 0 Or pIndex(LineData, "]") = 0 Then GoTo Exit_IsBlacet
        LineData = pStrWBtNull(LineData, Chr(&H22), Chr(&H22))
        LineData = GetExecLine(LineData, True)

        Return (Not pStrArg1LCmp("[", LineData) And Not pStrArg1LTCmp("]", LineData))

Exit_IsBlacet:
    End Function

    Private Function SetPreproExpr(ByVal LineData As String, ByVal Prepro As String) As String
        ' Parentheses and the Prepro text are removed; a bare True or False, compared with
        ' pStrCmpUCase, is then rewritten as a comparison. With Prepro "#If ", the line "#If
        ' (False)" leaves "False" and gives "#If False = True". "#If (False) Then" leaves "False
        ' Then" and comes back unchanged.
        Dim OrgLineData As String = LineData

        LineData = pStrgSub(LineData, "(", "")
        LineData = pStrgSub(LineData, ")", "")
        LineData = pStrgSub(LineData, Prepro, "")
        LineData = Trim(LineData)

        If pStrCmpUCase(LineData, S_P_TRUE) Then
            Return Prepro & "True = True"
        ElseIf pStrCmpUCase(LineData, S_P_FALSE) Then
            Return Prepro & "False = True"
        Else
            Return OrgLineData
        End If

    End Function
    'Let LineData be removed comment line.
    Private Function GetExecLine(ByVal LineData As String, Optional ByVal StartComment As Boolean = False) As String
        Dim ExecLine As String
        ' pExpand(LineData, 4) runs before trimming. The comment is cut only when IsComment
        ' accepts the trimmed line or StartComment is True; otherwise the line is only trimmed.
        ExecLine = Trim(pExpand(LineData, 4))
        If IsComment(ExecLine) Or StartComment Then ExecLine = pStrCutComment(ExecLine)
        GetExecLine = Trim(ExecLine)
    End Function
    '*
    Private Sub aInitSourceData(ByRef SourceData As SOURCEINFO)
        ' Must run before SetSourceData. It resets every counter, reallocates the arrays and sizes
        ' the nested Args or MemberData of elements 1 to SRCDATAMAX; element 0 is left without
        ' them.
        SourceData.fCount = 0
        SourceData.sCount = 0
        SourceData.cCount = 0
        SourceData.eCount = 0
        SourceData.iCount = 0
        SourceData.dCount = 0
        SourceData.vCount = 0
        SourceData.nCount = 0
        SourceData.lCount = 0
        SourceData.tCount = 0
        SourceData.Initialize()
        For int As Short = 1 To SRCDATAMAX
            SourceData.FuncData(int).Initialize()
            SourceData.StructData(int).Initialize()
            SourceData.EnumData(int).Initialize()
            SourceData.InterfaceData(int).Initialize()
            SourceData.DelegateData(int).Initialize()
            SourceData.EventData(int).Initialize()
        Next
        ' mIsDeclareEvent is True unless the DeclareEvent setting reads exactly True (S_P_TRUE).
        mIsDeclareEvent = iGetHdIniFile("DeclareEvent") <> S_P_TRUE
    End Sub
    ''' <summary>
    ''' Set by aInitSourceData and read by SetSourceDataSub. When True, Declare statements are
    ''' recorded as functions and events go into EventData.
    ''' </summary>
    Private mIsDeclareEvent As Boolean


End Module
