Option Explicit On
Partial Module SourceToText

    ''' <summary>
    ''' Labels of the function comment lines, from HotDocM FUNCCMT(n): 1 param, 2 returns, 3
    ''' remarks. Slot 0 is unused.
    ''' </summary>
    Private mFuncCmtLabel(3) As String
    Private Const S_SUMMARY As String = "summary"
    Private Const S_RETURNS As String = "returns"
    Private Const S_REMARKS As String = "remarks"
    Private Const S_PARAM As String = "<param "
    Private Const S_PARAM_END As String = "</param>"

    ''' <summary>
    ''' Reads the labels of the function comment lines once per export.
    ''' </summary>
    Public Sub SetFuncCommentInit()
        Call SetDocFixDataArr(mFuncCmtLabel, "FUNCCMT")
    End Sub

    ''' <summary>
    ''' The annotations of the code elements that begin or end on LineNo, one after another, ""
    ''' where none does. ToolTip gets the first summary of an element beginning here; CodeComment,
    ''' when IsSource, the function comment lines of a procedure or property beginning here.
    ''' </summary>
    Private Function SetAttData(ByVal LineNo As Integer, ByVal SourceData As SOURCEINFO, ByRef ToolTip As String, ByRef CodeComment As String, ByVal IsSource As Boolean) As String
        Dim i As Integer
        Dim AttData As String = ""
        ToolTip = ""
        CodeComment = ""
        With SourceData
            For i = 1 To .nCount
                With .NamespaceData(i)
                    AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, "", .Name, .MemberCount, .FullName, "")
                End With
            Next
            For i = 1 To .lCount
                With .ClassData(i)
                    AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, .MemberCount, .FullName, "")
                    Call SetAttToolTip(LineNo, .StartLine, .DocComment, ToolTip)
                End With
            Next
            AttData &= SetAttStruct(LineNo, .StructData, .sCount, ToolTip)
            AttData &= SetAttStruct(LineNo, .EnumData, .eCount, ToolTip)
            AttData &= SetAttStruct(LineNo, .InterfaceData, .iCount, ToolTip)
            For i = 1 To .dCount
                With .DelegateData(i)
                    AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, CStr(.ArgCount), .FullName, "")
                    Call SetAttToolTip(LineNo, .StartLine, .DocComment, ToolTip)
                End With
            Next
            If gLangVB Then
                For i = 1 To .vCount
                    With .EventData(i)
                        AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, "", .FullName, "")
                    End With
                Next
            Else
                For i = 1 To .tCount
                    With .EventCsData(i)
                        AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, "", .Name, "", .FullName, "")
                    End With
                Next
            End If
            For i = 1 To .fCount
                With .FuncData(i)
                    If pStrArg1LCmp("vsCMFunction", .Data) Then
                        AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, "", .FullName, "")
                    Else
                        AttData &= SetAttLine(LineNo, .StartLine, .EndLine, SN_PROC, SN_END, .Access, .Name, CStr(.ArgCount), .FullName, .Data)
                    End If
                    Call SetAttToolTip(LineNo, .StartLine, .DocComment, ToolTip)
                    If IsSource And LineNo = .StartLine And CodeComment = "" Then CodeComment = SetFuncComment(.DocComment)
                End With
            Next
            For i = 1 To .cCount
                With .CnstVarbData(i)
                    AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, "", .FullName, "")
                    Call SetAttToolTip(LineNo, .StartLine, .DocComment, ToolTip)
                End With
            Next
        End With
        Return AttData
    End Function

    ''' <summary>
    ''' Structures, enums and interfaces, each followed by the member lines of those members that
    ''' carry lines.
    ''' </summary>
    Private Function SetAttStruct(ByVal LineNo As Integer, ByVal StructData() As STRUCTINFO, ByVal Count As Integer, ByRef ToolTip As String) As String
        Dim AttData As String = ""
        Dim ParentName As String
        For i As Integer = 1 To Count
            With StructData(i)
                AttData &= SetAttLine(LineNo, .StartLine, .EndLine, .Data, SN_END, .Access, .Name, CStr(.MemberCount), .FullName, "")
                Call SetAttToolTip(LineNo, .StartLine, .DocComment, ToolTip)
                ParentName = .FullName
                For m As Integer = 1 To .MemberCount
                    AttData &= SetAttLine(LineNo, .MemberData(m).StartLine, .MemberData(m).EndLine, SN_MEMSUB, SN_MEMSUBEND, "", .MemberData(m).Name, "", ParentName & C_PERIOD & .MemberData(m).Name, "")
                Next
            End With
        Next
        Return AttData
    End Function

    ''' <summary>
    ''' One annotation: Data on the element's first line, EndData on its last line when it spans
    ''' lines, "" on any other line. Each field is followed by SN_SEP, as SetDevData reads them.
    ''' </summary>
    Private Function SetAttLine(ByVal LineNo As Integer, ByVal StartLine As Integer, ByVal EndLine As Integer, ByVal Data As String, ByVal EndData As String _
                                , ByVal Access As String, ByVal Name As String, ByVal Count As String, ByVal FullName As String, ByVal FuncType As String) As String
        If LineNo = StartLine Then
        ElseIf LineNo = EndLine Then
            Data = EndData
        Else
            Return ""
        End If
        Return SN_SYSDATA & Data & SN_SEP & Access & SN_SEP & Name & SN_SEP & Count & SN_SEP & FullName & SN_SEP & FuncType & SN_SEP & SN_MPARR2
    End Function

    ''' <summary>
    ''' Sets ToolTip, while still empty, to the summary of an element beginning on LineNo.
    ''' </summary>
    Private Sub SetAttToolTip(ByVal LineNo As Integer, ByVal StartLine As Integer, ByVal DocComment As String, ByRef ToolTip As String)
        If ToolTip <> "" Or LineNo <> StartLine Then Exit Sub
        Dim Summary As String = GetDocTag(DocComment, S_SUMMARY)
        If Summary <> "" Then ToolTip = SN_XMLCMT & Summary & SN_CPARR2
    End Sub

    ''' <summary>
    ''' The text of a DocComment tag on one line, "" when the tag is absent.
    ''' </summary>
    Private Function GetDocTag(ByVal DocComment As String, ByVal Tag As String) As String
        If pIndex(DocComment, "<" & Tag & ">") = 0 Then Return ""
        Return SetOneLine(pStrBtStr(DocComment, "<" & Tag & ">", "</" & Tag & ">"))
    End Function

    Private Function SetOneLine(ByVal Text As String) As String
        Text = pStrgSub(pStrgSub(Text, vbCr, C_SPACE), vbLf, C_SPACE)
        Return Trim(pStrTin(Text, C_SPACE))
    End Function

    ''' <summary>
    ''' The function comment lines: each param, returns and remarks of the DocComment as
    ''' C_COMMENT, label and text, joined by C_CRLF; "" when there is nothing to write.
    ''' </summary>
    Private Function SetFuncComment(ByVal DocComment As String) As String
        Dim CmtLines As String = ""
        Dim Rest As String = DocComment
        Dim Param As String
        Do While pIndex(Rest, S_PARAM) <> 0
            Rest = pStrIrCpy(Rest, S_PARAM)
            Param = pStrICpy(Rest, S_PARAM_END)
            Call AddFuncComment(CmtLines, mFuncCmtLabel(1), pStrBtStr(Param, Chr(&H22), Chr(&H22)) & C_SPACE & SetOneLine(pStrIrCpy(Param, ">")))
        Loop
        Call AddFuncComment(CmtLines, mFuncCmtLabel(2), GetDocTag(DocComment, S_RETURNS))
        Call AddFuncComment(CmtLines, mFuncCmtLabel(3), GetDocTag(DocComment, S_REMARKS))
        Return CmtLines
    End Function

    Private Sub AddFuncComment(ByRef CmtLines As String, ByVal Label As String, ByVal Text As String)
        If Trim(Text) = "" Then Exit Sub
        If CmtLines <> "" Then CmtLines &= C_CRLF
        CmtLines &= C_COMMENT & Label & C_SPACE & Trim(Text)
    End Sub

    ''' <summary>
    ''' Rewrites a preprocessor condition line whose condition is a bare True or False ("#If (True)
    ''' Then") through SetPreproExpr, keeping its Then; every other line comes back unchanged.
    ''' </summary>
    Private Function SetPrepro(ByVal LineData As String) As String
        Dim Expr As String = Trim(LineData)
        If pStrArg1LCmp(S_P_IF, Expr) Or pStrArg1LTCmp(S_P_THEN, Expr) Then Return LineData
        Expr = Trim(pStrIbCpy(Expr, S_P_THEN))
        Dim NewExpr As String = SetPreproExpr(Expr, S_P_IF)
        If NewExpr = Expr Then Return LineData
        Return Left(LineData, Len(LineData) - Len(LTrim(LineData))) & NewExpr & C_SPACE & S_P_THEN
    End Function

End Module
