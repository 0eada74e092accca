' Turns a Visual Studio project's automation properties into tab-separated text files. aPutVbpInfo
' fills the mValueArr table, turns each project property that yields both a value and a label into
' a line, and writes them to the given file. PutWebData walks the project's web-reference folder
' and writes one line per reference and one per child item to WebRefer.txt under mPrjTmpDirName.
' It also collects generated file paths into the caller's array. SetIndexToValue reads mValueArr,
' so SetmValueArr must run before it; aPutVbpInfo does this first.
Imports EnvDTE
Imports EnvDTE80
Imports EnvDTE90
Imports System
Imports VSLangProj
Imports VSLangProj80

Module PropToText
    ''' <summary>
    ''' Prefix put before a property name to build its lookup key, so OutputType becomes
    ''' PFX_OutputType, the form stored in mValueArr.
    ''' </summary>
    Private Const FX_PFX = "PFX_"
    ''' <summary>
    ''' Has 129 slots (0 to 128). SetmValueArr fills slots 1 to 14, so slot 0 and slots 15 onward
    ''' stay Nothing, yet SetIndexToValue scans slots 1 to 128.
    ''' </summary>
    Private mValueArr(128) As String
    ''' <summary>
    ''' Returns True as soon as pStrInbStr reports a position above zero for any keyword; an empty
    ''' keyword array returns False.
    ''' </summary>
    Private Function ChkXamarin(ByVal sName As String, ByVal KeyWord() As String) As Boolean
        Dim I As Integer
        For I = 0 To KeyWord.Length - 1
            If pStrInbStr(sName, KeyWord(I)) > 0 Then ChkXamarin = True : Exit Function
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds one output line as label, TAB, value, CRLF, with the label looked up by
    ''' iGetLgIniFileNerr(Title). An empty value or an empty label returns "", so that property is
    ''' dropped rather than written half-filled.
    ''' </summary>
    Private Function SetNonLineData(ByVal Title As String, ByVal LineData As String) As String
        Dim s As String
        If LineData = "" Then Return ""
        s = iGetLgIniFileNerr(Title)
        If s = "" Then
            Return ""
        End If
        Return s & vbTab & LineData & vbCrLf
    End Function

    '   プロパティから持っているプロパティをテキストにする
    '   WebReferences用
    Private Sub SetPropertyData(ByVal nProperties As Properties, ByRef s As String)
        On Error Resume Next
        Dim PropValue As String
        Dim nProperty As EnvDTE.Property
        For Each nProperty In nProperties
            ' This reset is required: under On Error Resume Next, a property whose Value or
            ' ToString raises skips the assignment. Without the reset, the previous property's
            ' value would be written under this property's name.
            PropValue = Nothing
            PropValue = nProperty.Value.ToString
            If PropValue IsNot Nothing Then
                PropValue = SetIndexToValue(FX_PFX & nProperty.Name, PropValue)
                s = s & SetNonLineData(FX_PFX & nProperty.Name, PropValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans mValueArr from slot 1 and stops at the first slot for which pStrArg1LCmp(name, slot)
    ''' is False. For that slot it returns the iGetLgIniFileNerr lookup of the slot text joined to
    ''' the raw value. If no slot stops the scan, the raw value comes back unchanged.
    ''' </summary>
    Private Function SetIndexToValue(ByVal nPropertyName As String, ByVal Value As String) As String
        Dim P As Integer
        For P = 1 To UBound(mValueArr)
            If Not pStrArg1LCmp(nPropertyName, mValueArr(P)) Then
                ' For example, if the scan stops at slot 1 with value "2", the lookup key is
                ' "PFX_OutputType2".
                Value = iGetLgIniFileNerr(mValueArr(P) & Value)
                Return Value
            End If
        Next
        Return Value
    End Function
    ''' <summary>
    ''' Slots 1 to 14 are filled in this order. SetIndexToValue returns at the first slot that
    ''' passes, so the order can decide which key is used.
    ''' </summary>
    Private Sub SetmValueArr()
        Dim P As Integer = 1
        mValueArr(P) = "PFX_OutputType" : P = P + 1
        mValueArr(P) = "PFX_WebAccessMethod" : P = P + 1
        mValueArr(P) = "PFX_DefaultClientScript" : P = P + 1
        mValueArr(P) = "PFX_DefaultTargetSchema" : P = P + 1
        mValueArr(P) = "PFX_DefaultHTMLPageLayout" : P = P + 1
        mValueArr(P) = "PFX_OptionStrict" : P = P + 1
        mValueArr(P) = "PFX_OptionExplicit" : P = P + 1
        mValueArr(P) = "PFX_OptionCompare" : P = P + 1
        mValueArr(P) = "PFX_ProjectType" : P = P + 1
        mValueArr(P) = "PFX_PreferredLanguage" : P = P + 1
        mValueArr(P) = "PFX_OnStartUp" : P = P + 1
        mValueArr(P) = "PFX_ViewSourceIn" : P = P + 1
        mValueArr(P) = "PFX_IndentStyle" : P = P + 1
        mValueArr(P) = "PFX_UrlBehavior" : P = P + 1
    End Sub

    ''' <summary>
    ''' Writes the project's properties to the .VNF file, one "label TAB value" line each. With
    ''' EXECSTAT digit 22 the debug report is written too. False when the file can't be opened.
    ''' </summary>
    Public Function aPutVbpInfo(ByVal applicationObject As DTE, ByVal nProject As Project, ByVal VnfFileName As String) As Boolean
        Dim s As String = ""
        Dim fno As Short
        Call SetmValueArr()
        Call SetPropertyData(nProject.Properties, s)
        fno = FreeFile()
        ' A True result from sOpenOutput is treated as failure. The text already built in s is
        ' then discarded.
        If sOpenOutput(VnfFileName, fno) Then
            Call ePutExBoxOK("E_TMPFILEOPEN", VnfFileName, Err.Number)
            Return False
        End If
        Print(fno, s)
        FileClose(fno)
        If mCheckExecStat(X_ADDINPUTTEST) Then Call TestPut(applicationObject, nProject, VnfFileName)
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when the project has no web-reference folder or WebRefer.txt cannot be
    ''' opened. Otherwise it returns the number of paths stored in WebClassFName.
    ''' </summary>
    Public Function PutWebData(ByVal nProject As Project, ByVal WebClassFName() As String) As Object
        Dim PathCount As Integer
        Dim s As String
        Dim vBehavior As String
        Dim p As VSProject
        Dim objItem As ProjectItem
        Dim WebRefFolder As ProjectItem
        Dim WebRefItem As ProjectItem
        Dim fno As Short
        If IsWebProject2005(nProject) Then
            ' A project without App_WebReferences leaves WebRefFolder as Nothing instead of raising.
            On Error Resume Next
            WebRefFolder = nProject.ProjectItems.Item("App_WebReferences")
        Else
            ' For projects that are not 2005 web projects, the folder comes from the VSProject
            ' object rather than from a named project item.
            p = nProject.Object
            WebRefFolder = p.WebReferencesFolder
        End If
        If WebRefFolder Is Nothing Then
            Return Nothing
        End If
        fno = FreeFile()
        If sOpenOutput(mPrjTmpDirName & "WebRefer.txt", fno) <> NORMAL_CODE Then Return Nothing
        For Each WebRefItem In WebRefFolder.ProjectItems
            If IsWebProject2005(nProject) Then ''2005
                ' Both layouts start with C_VIN and list seven fields. They differ in the middle
                ' fields, so a reader of the file must know which layout was written.
                s = C_VIN _
                & GetProp(WebRefItem.Properties, "FileName") & vbTab _
                & GetProp(WebRefItem.Properties, "MergeInProgress") & vbTab _
                & GetProp(WebRefItem.Properties, "CodeLanguage") & vbTab _
                & GetProp(WebRefItem.Properties, "RelativeURL") & vbTab _
                & GetProp(WebRefItem.Properties, "URL") & vbTab _
                & GetProp(WebRefItem.Properties, "FolderType") & vbTab _
                & GetProp(WebRefItem.Properties, "FullPath")
            Else
                ' mValueArr is filled only by SetmValueArr, so the UrlBehavior text here depends
                ' on aPutVbpInfo having run earlier.
                vBehavior = SetIndexToValue("PFX_UrlBehavior", GetProp(WebRefItem.Properties, "UrlBehavior"))
                s = C_VIN _
                & GetProp(WebRefItem.Properties, "FileName") & vbTab _
                & vBehavior & vbTab _
                & GetProp(WebRefItem.Properties, "WebReference") & vbTab _
                & GetProp(WebRefItem.Properties, "LocalPath") & vbTab _
                & GetProp(WebRefItem.Properties, "URL") & vbTab _
                & GetProp(WebRefItem.Properties, "DefaultNamespace") & vbTab _
                & GetProp(WebRefItem.Properties, "FullPath")
            End If
            PrintLine(fno, s)

            For Each objItem In WebRefItem.ProjectItems
                Dim FullPath As String = GetProp(objItem.Properties, "FullPath")
                Dim ToolOutput As String = GetProp(objItem.Properties, "CustomToolOutput")
                ' And evaluates all three operands, so CheckTargetFile is called even when
                ' ToolOutput is empty.
                If FullPath <> "" And ToolOutput <> "" And CheckTargetFile(ToolOutput) Then
                    ' When the array is full, Exit For leaves only this child loop. The remaining
                    ' children of this reference are then not written, but later references still
                    ' get their own lines.
                    If UBound(WebClassFName) = PathCount Then
                        Exit For
                    End If
                    PathCount = PathCount + 1
                    ' Slot 0 is never filled: entries start at index 1, and PathCount ends as the
                    ' count of paths stored.
                    WebClassFName(PathCount) = pStrDirName(FullPath) & "\" & ToolOutput
                End If
                ' Written for every child, whether or not its path was stored. The field order
                ' must match whatever reads WebRefer.txt.
                s = GetProp(objItem.Properties, "FileName") & vbTab _
                & GetProp(objItem.Properties, "CustomTool") & vbTab _
                & GetProp(objItem.Properties, "CustomToolNamespace") & vbTab _
                & ToolOutput & vbTab _
                & FullPath & vbTab _
                & GetProp(objItem.Properties, "Extension") & vbTab _
                & GetProp(objItem.Properties, "Filesize") & vbTab _
                & GetProp(objItem.Properties, "LocalPath") & vbTab _
                & GetProp(objItem.Properties, "URL") & vbTab _
                & GetProp(objItem.Properties, "HTMLTitle") & vbTab _
                & GetProp(objItem.Properties, "Author") & vbTab _
                & GetProp(objItem.Properties, "DateCreated") & vbTab _
                & GetProp(objItem.Properties, "DateModified") & vbTab _
                & GetProp(objItem.Properties, "ModifiedBy") & vbTab _
                & GetProp(objItem.Properties, "SubType") & vbTab _
                & GetProp(objItem.Properties, "IsCustomToolOutput") & vbTab _
                & GetProp(objItem.Properties, "IsDependentFile") & vbTab _
                & GetProp(objItem.Properties, "IsLink") & vbTab _
                & GetProp(objItem.Properties, "IsDesignTimeBuildInput")
                PrintLine(fno, s)
            Next
        Next
        FileClose(fno)
        Return PathCount
    End Function

    ''' <summary>
    ''' A property whose value is Nothing becomes "". This lets callers join fields with vbTab and
    ''' keep the column count fixed.
    ''' </summary>
    Private Function GetProp(ByVal nProperties As Properties, ByVal PropertyName As String) As String
        On Error Resume Next
        If nProperties.Item(PropertyName).Value Is Nothing Then
            Return ""
        End If
        Return nProperties.Item(PropertyName).Value.ToString
    End Function
End Module
