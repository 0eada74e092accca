' Exports selected projects of the open solution for an external program, driving the host through
' EnvDTE. aPutVbpDataInit relies on state that SetGlobalData and SetExecData set: language, temp
' folder, window captions and tab sizes. It checks the host version, lets the user pick projects
' (aSelectVbp), stops if a picked project has unsaved source files, and then runs aPutVbpData.
' aPutVbpData writes a .VBP list of Form= and Module= lines and a _Doc.BNF list of designer
' bitmaps into a temp folder for each picked project. It passes control to the external program
' through ini keys, then polls a status key. The arrays mtProject, mSelectVBC and mtSourceFiles,
' all used from index 1, carry the project list, the user's choice and the current project's
' source files between these steps.
Option Strict Off
Option Explicit On
Imports EnvDTE
Module Module1
	

	''' <summary>
	''' Line prefixes for the temporary files. PrintProjLine writes Form= or Module= once per source
	''' file into a project's .VBP file, and aSelectVbp writes Project= once per picked project into
	''' the .VBG group file.
	''' </summary>
	Const S_FORM_EQ As String = "Form="
	Const S_MODULE_EQ As String = "Module="
	Const S_PROJECT_EQ As String = "Project="

	''' <summary>
	''' Root temp folder, used as a plain prefix for every path built here. SetGlobalData takes it
	''' from TMPDIR_VB with a backslash appended, or from the system temp path. mPrjTmpDirName is
	''' the subfolder of the project being exported.
	''' </summary>
	Public gTmpDirName As String
	Public mPrjTmpDirName As String
	''' <summary>
	''' Array capacities. Element 0 stays unused because indexing starts at 1, and SetSourceFiles
	''' stops adding at MAX_VBCOUNT - 1 files per project.
	''' </summary>
	Const MAX_VBCOUNT As Short = 2048
	Const MAX_VBPCOUNT As Short = 1024
	Const MAX_SLNCOUNT As Short = 1024
	Private mGroupFileName As String
    ''' <summary>
    ''' Project names at the same positions as the sorted iProjFName in aSelectVbp. An empty entry
    ''' marks a project that was not picked or was a duplicate. Sorting reorders this array but not
    ''' mtProject, so later code finds a project by searching for its name, never by its index.
    ''' </summary>
    Private mSelectVBC(MAX_VBPCOUNT) As String
    ''' <summary>
    ''' Projects collected by SetnProjectMain at 1..mtProjectCount. aPutVbpDataInit sets them to
    ''' Nothing and resets the count when a run ends.
    ''' </summary>
    Private mtProject(MAX_VBPCOUNT) As EnvDTE.Project
    Private mtProjectCount As Integer
    ''' <summary>
    ''' Source files of one project at a time. Callers set mtSourceFilesCount to 0 before calling
    ''' SetSourceFiles and release each entry after use.
    ''' </summary>
    Private mtSourceFiles(MAX_VBCOUNT) As ProjectItem
    Private mtSourceFilesCount As Integer

    Public gAppExeName As String
    Public Const EXECNAME As String = "HOTDOC"
    Public Const HCEXECNAME As String = "HOTCAT"
    Public Const HPEXECNAME As String = "HOTPLATE"

    ''' <summary>
    ''' Editor tab and indent sizes, read by SetTabSize and written to the ini as TABSTOP and
    ''' INDENTSIZE once aPutVbpData has exported all projects.
    ''' </summary>
    Public gTabSize, gIndentSize As Integer

    ''' <summary>
    ''' Second VBOPT field, passed to ssleep after each project and when the progress window is
    ''' closed or skipped.
    ''' </summary>
    Private gVbIniDataSleepTime As Short
    Public gAddInExitTime As Short 'ア ド イ ン の 終 了 待 ち 時 間
    ''' <summary>
    ''' When it equals 1, CheckTargetFile rejects file names that contain ".DESIGNER.".
    ''' </summary>
    Private gFormDesigner As Short
    ''' <summary>
    ''' ADDINLAYOUTSTAT. Nonzero enables closing tool windows for the run and capturing form
    ''' designers.
    ''' </summary>
    Private gLayOutStat As Short
    ''' <summary>
    ''' Host display mode saved at the start, so that in MDI mode the designer window can be
    ''' maximized before capture.
    ''' </summary>
    Private mDisplayModel As Integer

    Public gPutXml As Boolean

    Public gDocDir As String

    Public gLangVB As Boolean
    Public gLblProg As String

    Public Const HWND_TOPMOST As Short = -1
    Public Const SWP_NOACTIVATE As Short = &H10S
    Public Const SWP_SHOWWINDOW As Short = &H40S
    Public Const SWP_NOMOVE As Short = 2
    Public Const SWP_NOSIZE As Short = 1


#Region "環 境 表 示 VBPプ ロ ジ ェ ク ト 　デ ー タ"

    Public mProgTypes As ProgTypes

    Public Structure ProgTypes
        Dim VisualBasicEd As Integer
        Dim VisualCsEd As Integer
    End Structure

    ''' <summary>
    ''' Runs one export and returns aPutVbpData's result. It returns False early when the host
    ''' version is not listed, when selection fails or is cancelled, or when unsaved files are
    ''' found. After the export it reactivates the tool windows it closed, hides the progress window
    ''' and empties mtProject.
    ''' </summary>
    Public Function aPutVbpDataInit(ByVal applicationObject As EnvDTE.DTE) As Boolean
        Dim i As Integer
        ' Reused for the VBOPT and the VBVERSION split. pSplit's return is used as the field
        ' count, and fields are read from index 1.
        Dim nVBVERSION(12) As String
        Dim vToolWindow As Window

        gLayOutStat = Val(iGetHdIniFile("ADDINLAYOUTSTAT"))
        gFormDesigner = Val(iGetHdIniFile("FORMDESIGNER"))
        gAddInExitTime = Val(iGetHdIniFile("ADDINEXITTIME"))
        ' Only the value 1 enables XML output. An empty or non-numeric MAKEXML gives Val 0, so it
        ' is off.
        gPutXml = IIf(Val(iGetHdIniFile("MAKEXML")) = 1, True, False)

        ' Only the field at index 1 of the space-separated VBOPT value is used, as the sleep time.
        If iGetHdIniFile("VBOPT") <> "" Then
            Call PSTRING.pSplit(iGetHdIniFile("VBOPT"), " ", nVBVERSION)
            gVbIniDataSleepTime = Val(nVBVERSION(1))
        End If

        Dim iCtlOK As Boolean
        ' The host version must match one of the tab-separated VBVERSION entries as an exact
        ' string. If none matches, E_VBVERERR shows the actual version and nothing else runs.
        Dim iVerNum As Integer = PSTRING.pSplit(iGetHdIniFile("VBVERSION"), vbTab, nVBVERSION)
        For i = 1 To iVerNum
            If applicationObject.Version = nVBVERSION(i) Then
                iCtlOK = True
                Exit For
            End If
        Next
        If Not iCtlOK Then
            Call ePutExBoxOK("E_VBVERERR", applicationObject.Version, "")
            Return (False)
        End If

        ' Selection must come first: aCheckSaved checks only projects whose names are still in
        ' mSelectVBC.
        If Not aSelectVbp(applicationObject) Then Return (False)
        If Not aCheckSaved(applicationObject) Then Return (False)

        SetFuncCommentInit()

        Dim vClosedWindow(128) As Window
        Dim vWinIdx As Integer

        mDisplayModel = applicationObject.DisplayMode         '環 境 初 期 値 の 設 定

        ' The main window is maximized only on a visible run, when the X_DARK status is zero.
        If mCheckExecStat(X_DARK) = 0 Then applicationObject.MainWindow.WindowState = vsWindowState.vsWindowStateMaximize
        Call aExecInfoShow(True) '　ア ド イ ン 実 行 中 　表 示
        Call ssleep(6)   'Mrを 消 す た め の 時 間 待 ち

        ' Matching tool windows are closed before the export and kept in vClosedWindow, up to 128 of
        ' them, so they can be activated again afterwards.
        If gLayOutStat Then
            For i = 1 To UBound(gCloseWinCaption)
                If gCloseWinCaption(i) = "" Then Exit For
                If aCheckWindowVisible(applicationObject.Windows, vToolWindow, gCloseWinCaption(i)) Then
                    vWinIdx = vWinIdx + 1
                    vClosedWindow(vWinIdx) = vToolWindow
                    vToolWindow.Close(vsSaveChanges.vsSaveChangesNo)
                End If
            Next
        End If

        ' The export runs while the matched tool windows are closed. Its result becomes the return
        ' value, but the cleanup below runs whether it succeeded or not.
        aPutVbpDataInit = aPutVbpData(applicationObject)

        For i = 1 To vWinIdx      'ア ク ト に さ せ て お く
            vClosedWindow(i).Activate()
        Next

        Call aExecInfoShow(False) '　ア ド イ ン 実 行 中 　表 示 消 す
        ' Releasing the projects and zeroing the count lets the next run start from an empty list.
        For i = 1 To mtProjectCount
            mtProject(i) = Nothing
        Next i
        mtProjectCount = 0
        Call aPutVbpDataEnd()
    End Function

    ''' <summary>
    ''' Returns True for the first visible tool window for which pStrArg1LCmp(Caption, window
    ''' caption) is false, and leaves that window in nWindow for the caller to close. When it
    ''' returns False, nWindow is not used.
    ''' </summary>
    Private Function aCheckWindowVisible(ByVal nWindows As EnvDTE.Windows, ByRef nWindow As EnvDTE.Window, ByVal Caption As String) As Boolean
        For Each nWindow In nWindows
            If nWindow.Visible And nWindow.Kind = "Tool" And Not pStrArg1LCmp(Caption, nWindow.Caption) Then Return (True)
        Next
        Return (False)
    End Function

    ''' <summary>
    ''' For each collected project whose URL base name is among the picked names, gathers its source
    ''' files and returns False at the first file with unsaved changes. E_NOTSAVEDFILES names the
    ''' project and the file. Returns True when no picked file is dirty, including when nothing
    ''' matches.
    ''' </summary>
    Private Function aCheckSaved(ByVal applicationObject As EnvDTE.DTE) As Boolean
        Dim i, ii As Integer
        Dim iFindIt As Boolean '見 つ か っ た？
        Dim iBaseName As String

        For i = 1 To mtProjectCount
            With mtProject(i)
                iFindIt = False
                iBaseName = pStrURLtoBaseName(.Name)
                For ii = 1 To UBound(mSelectVBC)
                    If iBaseName = mSelectVBC(ii) Then
                        iFindIt = True
                        Exit For
                    End If
                Next
                If iFindIt Then
                    mtSourceFilesCount = 0
                    Call SetSourceFiles(.ProjectItems)
                    For ii = 1 To mtSourceFilesCount
                        With mtSourceFiles(ii)
                            If .IsDirty Then
                                Call ePutExBoxOK("E_NOTSAVEDFILES", mtProject(i).Name, .Name)
                                Return (False)
                            End If
                        End With
                        mtSourceFiles(ii) = Nothing
                    Next ii
                    Call sDoEvents()
                End If
            End With
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' Upper-cased pStrFileNameIndex of the project's full name. Callers compare it with VBPROJ,
    ''' VBDPROJ, CSPROJ, CSDPROJ and ETP.
    ''' </summary>
    Private Function nProjectIndex(ProjectName As Project)
        Return (UCase(pStrFileNameIndex(eProjectFullName(ProjectName))))
    End Function

    ''' <summary>
    ''' Only target projects of the current language are collected, up to MAX_VBPCOUNT.
    ''' </summary>
    Private Sub SetnProjectMain(ByVal applicationObject As EnvDTE.DTE)
        mtProjectCount = 0
        Dim ii As Integer
        Dim nProject As EnvDTE.Project
        For Each nProject In applicationObject.Solution.Projects
            ' A project that IsTargerPrj accepts is added directly, once the list holds fewer than
            ' MAX_VBPCOUNT entries. An ETP project is handed to SetmtProject, which adds its
            ' target sub-projects.
            If IsTargerPrj(nProject) And mtProjectCount < MAX_VBPCOUNT Then
                mtProjectCount = mtProjectCount + 1
                mtProject(mtProjectCount) = nProject
            ElseIf nProjectIndex(nProject) = "ETP" Then
                For ii = 1 To 128
                    If SetmtProject(nProject) Is Nothing Then
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    Private Function IsTargerPrj(ProjectName As Project) As Boolean
        ' Projects that IsWebProject2005 detects count for either language, whatever the extension
        ' of their project file.
        If IsWebProject2005(ProjectName) Then
            Return (True)
        End If
        Dim Index As String = nProjectIndex(ProjectName)
        If gLangVB Then
            ' For example, a .vbdproj project is a target on a VB run and is rejected on a C# run.
            IsTargerPrj = (Index = "VBPROJ" Or Index = "VBDPROJ")
        Else
            IsTargerPrj = (Index = "CSPROJ" Or Index = "CSDPROJ")
        End If
    End Function

    Private Function IsTargerDPrj(Index As String) As Integer
        Return (Index = "VBDPROJ" Or Index = "CSDPROJ")
    End Function

    ''' <summary>
    ''' A project that is not ETP is returned as it is. For an ETP project, each item's sub-project
    ''' is passed through recursively, so nested ETP projects are walked too. Each sub-project that
    ''' IsTargerPrj accepts is appended to mtProject while the list holds fewer than MAX_VBPCOUNT
    ''' entries.
    ''' </summary>
    Private Function SetmtProject(ByVal nProject As EnvDTE.Project) As EnvDTE.Project
        Dim rProject As EnvDTE.Project
        Dim nProjectItems As EnvDTE.ProjectItem

        If nProjectIndex(nProject) <> "ETP" Then
            Return nProject
        End If

        For Each nProjectItems In nProject.ProjectItems
            If Not (nProjectItems.SubProject Is Nothing) Then
                rProject = SetmtProject(nProjectItems.SubProject)
                If IsTargerPrj(rProject) And mtProjectCount < MAX_VBPCOUNT Then
                    mtProjectCount = mtProjectCount + 1
                    mtProject(mtProjectCount) = rProject
                End If
            End If
        Next
    End Function

    '///ソ リ ュ ー シ ョ ン(対 象 ＊．S L N フ ァ イ ル 選 択)―――――――――――――――――――
    Private Function aSelectVbp(ByVal applicationObject As EnvDTE.DTE) As Boolean
        ' Builds the name and file lists of the target projects, sorts them, and shows the
        ' selection dialog. It then clears unpicked and duplicate names, and writes the .VBG group
        ' file that lists one Project= line per picked project. Returns False for an empty
        ' solution, no target project, a cancelled dialog or a temp file that cannot be opened.
        Dim i, ii As Short
        Dim iTargetFile(MAX_VBPCOUNT) As String
        Dim iProjFName(MAX_VBPCOUNT) As String
        Dim iCNT As Short
        mGroupFileName = ""

        ' Solution.Count is the number of projects in the solution. Zero means nothing to export.
        iCNT = applicationObject.Solution.Count
        If iCNT = 0 Then
            Call ePutExBoxOK("E_NOTTARGETVBP", "", "")
            Return (False)
        End If
        SetnProjectMain(applicationObject)
        For i = 1 To mtProjectCount
            If IsWebProject2005(mtProject(i)) Then
                ' A web project's file and display name both come from the URL base name. On host
                ' version 11 or later it is taken from Name, on earlier versions from FullName.
                If miVSVersion >= 11 Then
                    iProjFName(i) = pStrURLtoBaseName(mtProject(i).Name)
                Else
                    iProjFName(i) = pStrURLtoBaseName(mtProject(i).FullName)
                End If
                mSelectVBC(i) = iProjFName(i)
            Else
                ' For an ordinary project, iProjFName holds the project file name and mSelectVBC
                ' the project Name.
                iProjFName(i) = pStrFileName(mtProject(i).FullName)
                mSelectVBC(i) = mtProject(i).Name
            End If
        Next

        If mtProjectCount = 0 Then
            Call ePutExBoxOK("E_NOTARGETVBPFILE" & gLblProg, Err.Number, "")
            Return (False)
        End If

        iCNT = mtProjectCount
        ' SortProjName swaps both arrays together, so each name stays paired with its file name.
        Call SortProjName(iCNT, iProjFName, mSelectVBC)

        For i = 1 To iCNT
            ' Dialog entries read Name(FileName). For example, project App with file App.vbproj is
            ' listed as App(App.vbproj).
            iTargetFile(i) = mSelectVBC(i) & "(" & iProjFName(i) & ")"
        Next
        ' Once the dialog closes, an emptied iTargetFile entry is treated as not picked.
        If SelProj.DefInstance.SelectVbpFile(iCNT, iTargetFile) = IDCANCEL Then
            Return (False)
        End If

        ' With one project, the group file is not written and mGroupFileName stays empty.
        ' aPutVbpData then hands over that project's .VBP file with VBFILETYPE 1.
        If iCNT = 1 Then
            Return (True)
        Else
            For i = 1 To iCNT
                If iTargetFile(i) = "" Then
                    mSelectVBC(i) = ""
                End If
            Next

            Dim nCurrFName As String
            ' Projects with the same file name, compared case-insensitively, keep only the first
            ' selected one; later duplicates are cleared.
            For i = 1 To iCNT
                nCurrFName = UCase(iProjFName(i))
                For ii = i + 1 To iCNT
                    If nCurrFName = UCase(iProjFName(ii)) And mSelectVBC(i) <> "" Then
                        mSelectVBC(ii) = ""
                    End If
                Next
            Next
        End If

        Dim FileNum As Integer
        ' The group file is placed in the temp root and named after the solution's base name with
        ' a .VBG extension.
        mGroupFileName = gTmpDirName & pStrFileBaseName(applicationObject.Solution.FullName) & ".VBG"

        Err.Clear()
        FileNum = FreeFile()
        ' sOpenOutput returning True is treated as a failure to open the file.
        If sOpenOutput(mGroupFileName, FileNum) Then
            Call ePutExBoxOK("E_TMPFILEOPEN", mGroupFileName, Err.Number)
            Return (False)
        End If
        For i = 1 To iCNT
            If mSelectVBC(i) <> "" Then
                Dim iIndex As String = UCase(pStrFileNameIndex(iProjFName(i)))
                Dim iVbpBaseName As String
                ' From host version 10, a file name without one of the four project extensions,
                ' such as a web project's, is used whole. Otherwise pStrFileNameNonIndex of the
                ' name is used.
                If miVSVersion >= 10 And _
                                (iIndex <> "VBPROJ") And _
                                (iIndex <> "VBDPROJ") And _
                                (iIndex <> "CSPROJ") And _
                                (iIndex <> "CSDPROJ") Then
                    iVbpBaseName = iProjFName(i)
                Else
                    iVbpBaseName = pStrFileNameNonIndex(iProjFName(i))
                End If
                ' Each line points into the per-project temp subfolder named after the project,
                ' the same folder that aPutVbpData later fills with that project's .VBP file.
                PrintLine(FileNum, S_PROJECT_EQ & mSelectVBC(i) & "\" & iVbpBaseName & ".VBP")
            End If
        Next i
        FileClose(FileNum)
        Call sDoEvents()
        aSelectVbp = True
    End Function

#End Region

#Region "里 プ ロ ジ ェ ク ト ソ ー ス の テ キ ス ト 変 換"
    ''' <summary>
    ''' For each picked project, writes the temp files: .VBP, _Doc.BNF and VNF data, plus optional
    ''' XML. It opens and converts every source file, and for forms it has the external program
    ''' capture the designer. At the end it writes the ini keys that tell the external program which
    ''' file to read. Any failure to open a file or convert a source returns False at once, after
    ''' closing the files already open.
    ''' </summary>
    Private Function aPutVbpData(ByVal applicationObject As EnvDTE.DTE) As Boolean
        Dim i As Short
        Dim ii As Short
        Dim iProjNum As Short
        Dim iVbpFile As String
        Dim iVbpNum As Short
        Dim iBNFfile As String
        Dim iVNFfile As String
        Dim iSelectFlg As Boolean '選 択 さ れ て い る?
        Dim iClassName As String '実 行
        Dim iWINFile As String
        ' Becomes True once any Windows Form is seen and is never reset, so it carries over to
        ' later projects. The WINFORM value depends on it.
        Dim iSaveStat As Boolean
        Dim iCVMDFLG As Boolean
        Dim iWinForm As Boolean
        Dim iWebForm As Integer = 0

        Dim i_BNF As Short

        ' Filled by PutWebData for each project and passed to SourceToTextMain with its result.
        Dim WebPaths(2048) As String


        '******************************
        '   Set foreach Project
        '******************************
        iSaveStat = False
        For iProjNum = 1 To mtProjectCount
            Dim iProjName As String
            With mtProject(iProjNum)
                iSelectFlg = False

                If IsWebProject2005(mtProject(iProjNum)) Then
                    iProjName = pStrURLtoBaseName(.Name)
                Else
                    iProjName = .Name
                End If

                ' Sorting reordered mSelectVBC relative to mtProject, so the name is searched. A
                ' cleared entry never matches a project name, so unpicked projects are skipped.
                For i = 1 To UBound(mSelectVBC)
                    If iProjName = mSelectVBC(i) Then
                        iSelectFlg = True
                        Exit For
                    End If
                Next
                If Not iSelectFlg Then Continue For

                ' For example, temp root C:\Temp\ and project App give C:\Temp\App\.
                mPrjTmpDirName = gTmpDirName & iProjName & "\"

                Call sMkDir(mPrjTmpDirName)
                Err.Clear()
                Dim iBaseName As String
                If miVSVersion >= 11 Then
                    iBaseName = IIf(IsWebProject2005(mtProject(iProjNum)), pStrURLtoBaseName(.Name), pStrFileBaseName(.FileName))
                Else
                    iBaseName = IIf(IsWebProject2005(mtProject(iProjNum)), pStrURLtoBaseName(.FileName), pStrFileBaseName(.FileName))
                End If
                iVbpFile = mPrjTmpDirName & iBaseName & ".VBP"
                iVbpNum = FreeFile()
                ' The .VBP file is opened first, so a failure on the BNF file closes it before
                ' returning.
                If sOpenOutput(iVbpFile, iVbpNum) Then
                    Call ePutExBoxOK("E_TMPFILEOPEN", iVbpFile, Err.Number)
                    Return (False)
                End If

                iBNFfile = mPrjTmpDirName & iBaseName & "_Doc.BNF"
                i_BNF = FreeFile()
                If sOpenOutput(iBNFfile, i_BNF) Then
                    Call ePutExBoxOK("E_TMPFILEOPEN", iBNFfile, Err.Number)
                    FileClose(iVbpNum)
                    Return (False)
                End If


                Dim DocTab As Window
                ' When the ini value WebDocClose is True, every visible document window is closed
                ' before a web project is processed, and the user is asked about saving changes.
                If iGetHdIniFile("WebDocClose") = "True" AndAlso IsWebProject2005(mtProject(iProjNum)) Then
                    For Each DocTab In applicationObject.Windows
                        If DocTab.Visible And DocTab.Type = vsWindowType.vsWindowTypeDocument Then
                            DocTab.Close(vsSaveChanges.vsSaveChangesPrompt)
                        End If
                    Next
                End If

                iVNFfile = mPrjTmpDirName & iBaseName & ".VNF"

                ' The VNF data is written before any source is converted. On failure, both open
                ' files are closed.
                If Not aPutVbpInfo(applicationObject, mtProject(iProjNum), iVNFfile) Then
                    FileClose(i_BNF)
                    FileClose(iVbpNum)
                    Return (False)
                End If

                iWebForm = PutWebData(mtProject(iProjNum), WebPaths)


                If gPutXml Then Call PrintXMLFile(applicationObject, mtProject(iProjNum))

                ' The count is reset so that this project's files replace the previous project's
                ' files.
                mtSourceFilesCount = 0
                Call SetSourceFiles(mtProject(iProjNum).ProjectItems)
                For ii = 1 To mtSourceFilesCount

                    Dim mACts As Boolean

                    iClassName = ""

                    ' iCVMDFLG selects a Form= or a Module= line and whether the designer is
                    ' captured. iWinForm reports a Windows Form.
                    iCVMDFLG = CheckFormType(mtSourceFiles(ii), iWinForm)
                    If Not iSaveStat Then iSaveStat = iWinForm

                    ' Records whether the file had no open document beforehand, so that only
                    ' documents opened here are closed afterwards.
                    mACts = (mtSourceFiles(ii).Document Is Nothing)

                    ' This check and the ones below jump to NEXT_SOURCEFILE. That skips the
                    ' conversion and the project line for the file but still runs its cleanup.
                    If Not eProjectItemActivate(mtSourceFiles(ii)) Then GoTo NEXT_SOURCEFILE

                    If mtSourceFiles(ii).Document Is Nothing Then
                        If Not eExecuteViewCode(applicationObject, mtSourceFiles(ii)) Then
                            GoTo NEXT_SOURCEFILE
                        End If
                    End If

                    ' A document without a selection gets a second View Code attempt before it is
                    ' skipped.
                    If mtSourceFiles(ii).Document.Selection Is Nothing Then
                        If Not eExecuteViewCode(applicationObject, mtSourceFiles(ii)) Then
                            GoTo NEXT_SOURCEFILE
                        End If
                    End If

                    If mtSourceFiles(ii).Document.ProjectItem.FileCodeModel Is Nothing Then
                        GoTo NEXT_SOURCEFILE
                    End If

                    ' For form files the progress window is left as it is, because the layout step
                    ' below closes it before showing the designer.
                    If Not iCVMDFLG Then Call aExecInfoShow(True) '　ア ド イ ン 実 行 中 　表 示
                    ' When X_ADDINPUTTEST is set, the file's properties are logged before
                    ' conversion.
                    If mCheckExecStat(X_ADDINPUTTEST) Then
                        Dim iPropText As String = ""
                        zzDebug.zPrintProperty(mtSourceFiles(ii).Properties, iPropText)
                        zzDebug.PutLog("●", iPropText)
                    End If

                    ' SourceToTextMain fills iClassName, which the bitmap name and the project
                    ' line use. A failed conversion stops the whole export.
                    If Not SourceToTextMain(mtSourceFiles(ii), iCVMDFLG, iClassName, iWebForm, WebPaths) Then
                        FileClose(i_BNF)
                        FileClose(iVbpNum)
                        Return (False)
                    End If

                    '**********************************
                    '   HotDocument Layout Settings
                    '**********************************

                    If gLayOutStat And iCVMDFLG Then

                        ' The progress window is closed before the designer is shown for capture.
                        Call aExecInfoShow(False)

                        '　フ ォ ー ム ビ ュ ー 表 示
                        If Not ExecViewDesigner(applicationObject, iWinForm) Then
                            ' A designer that cannot be shown skips the external capture and the
                            ' BNF line, but the file still gets its project line.
                            GoTo SKIP_EXECVIEWDESIGN
                        End If

                        Dim iWindow As Window
                        ' The window whose caption matches TASKWINCAPTION is closed before
                        ' capture.
                        If aCheckWindowVisible(applicationObject.Windows, iWindow, gTaskWinCaption) Then
                            iWindow.Close(vsSaveChanges.vsSaveChangesNo)
                            Call sDoEvents()
                        End If
                        If mDisplayModel = vsDisplay.vsDisplayMDI Then
                            applicationObject.ActiveWindow.WindowState = vsWindowState.vsWindowStateMaximize
                            Call sDoEvents()
                        End If
                        ' For example, folder C:\Temp\App\ with class Form1 and pStrFileName(...)
                        ' = Form1 gives C:\Temp\App\Form1,Form1.BMP.
                        iWINFile = mPrjTmpDirName & iClassName & "," & pStrFileName(mtSourceFiles(ii).Name) & ".BMP"

                        Call iWriteHdIniFile("BMPFILENAME", iWINFile)
                        Call iWriteHdIniFile("DISPLAY_MODEL", mDisplayModel)
                        ' The value adds 0 or 2 for Windows Forms and 1 for a VBDPROJ or CSDPROJ
                        ' project. For example, no Windows Form seen yet in a VBDPROJ gives 2 + 1
                        ' = 3, and a Windows Form in a VBPROJ gives 0. IsTargerDPrj gives -1 or 0,
                        ' and any nonzero value counts as 1.
                        Call iWriteHdIniFile("WINFORM", IIf(iSaveStat, 0, 2) + IIf(IsTargerDPrj(nProjectIndex(mtProject(iProjNum))), 1, 0))
                        Call iWriteHdIniFile("VSMINORVER", "2")

                        ' Handshake: the status key is set to 4, and the wait ends when the
                        ' external program sets it to 1 or ADDINEXITTIME seconds pass. The result
                        ' of the wait is not checked, so the bitmap name is added to the BNF file
                        ' either way.
                        Call iWriteHdIniFile(ADDINEXECSTAT, 4)
                        Call aWaitAddIn2HotDoc(1, 1, 1)  '　待 つ
                        '*******************
                        '　コ マ ン ド の 実 行 終 了 　 一 連 の ま と め
                        PrintLine(i_BNF, iWINFile)

SKIP_EXECVIEWDESIGN:
                    End If

                    ' Gives, for example, Form=Form1,Form1.vb.FRM|C:\src\Form1.vb for a form whose
                    ' class is Form1.
                    Call PrintProjLine(iVbpNum, iCVMDFLG, iClassName, mtSourceFiles(ii).Name, mtSourceFiles(ii).Document.FullName) 'フ ォ ー ム の 場 合 は FRM 行 　そ の 他 は BAS 行

' A skipped file's document is closed too when it was opened here.
NEXT_SOURCEFILE:
                    If mACts AndAlso mtSourceFiles(ii).Document IsNot Nothing Then
                        Call mtSourceFiles(ii).Document.Close(vsSaveChanges.vsSaveChangesNo)
                    End If

                    ' Releases the item reference as soon as the file is done.
                    mtSourceFiles(ii) = Nothing
                Next

                ' Both files are closed after the last source file. The XML end file is named
                ' after the project file's base name with _DTE.xml.
                FileClose(i_BNF)
                FileClose(iVbpNum)
                If gPutXml Then
                    PrintXMLFileEnd(pStrURLtoBaseName(pStrFileBaseName(.FileName)) & "_DTE.xml")
                End If

                ' Pauses for the VBOPT sleep time after each project.
                Call ssleep(gVbIniDataSleepTime) 'Mｓ 間 待 つ
            End With
        Next
        '///アドイン に 渡 す た め の 　PROJECT　一 連 　ファイル の 　保 存―――――――――――――――――――

        If mGroupFileName = "" Then
            ' Without a group file, the last written .VBP path is handed over with VBFILETYPE 1.
            ' With a group file, the .VBG is handed over with 0. The gLblProg suffix gives C# runs
            ' their own key.
            Call iWriteHdIniFile("ADDIN2HOTDOC" & gLblProg, iVbpFile)
            Call iWriteHdIniFile("VBFILETYPE", "1")
        Else
            Call iWriteHdIniFile("ADDIN2HOTDOC" & gLblProg, mGroupFileName)
            Call iWriteHdIniFile("VBFILETYPE", "0")
        End If
        Call iWriteHdIniFile("TABSTOP", gTabSize)
        Call iWriteHdIniFile("INDENTSIZE", gIndentSize)


        Return (True)
    End Function

    ''' <summary>
    ''' Opens the designer of the active file. On host version 10 or later, for a designer that is
    ''' not a Windows Form, it switches to markup and back, with several DoEvents between, unless
    ''' VS2010_Check1 is set. Errors from the commands are suppressed, and the result is True only
    ''' when no error occurred.
    ''' </summary>
    Private Function ExecViewDesigner(ByVal applicationObject As EnvDTE.DTE, ByVal WinForm As Boolean) As Boolean
        On Error Resume Next
        Call applicationObject.ExecuteCommand("View.ViewDesigner", "")
        Call sDoEvents()

        If miVSVersion >= 10 And Not WinForm And (Trim(iGetHdIniFile("VS2010_Check1")) = "") Then
            Call applicationObject.ExecuteCommand("View.ViewMarkup", "")
            Call sDoEvents()
            Call sDoEvents()
            Call sDoEvents()
            Call applicationObject.ExecuteCommand("View.ViewDesigner", "")
            Call sDoEvents()
            Call sDoEvents()
            Call sDoEvents()
        End If

        Return (IIf(Err.Number = 0, True, False))
    End Function

    ''' <summary>
    ''' Web project: on host version 10 or later, a SubType of ASPXCodeBehind counts as a form
    ''' unless VS2010_Check2 is set. Failing that, the file counts as a form when
    ''' pStrFileNameNonIndex of its name equals the name of any item in its collection. WinForm is
    ''' always False here. Other projects: SubType Form counts as a form and sets WinForm, and
    ''' ASPXCodeBehind counts as a form without it.
    ''' </summary>
    Private Function CheckFormType(ByVal nProjectItems As EnvDTE.ProjectItem, ByRef WinForm As Boolean) As Boolean   '選 ん で い る フ ァ イ ル が フ ォ ー ム の 場 合 　True　そ の 他 　False 　WebFormの Design Form は 無 視
        Dim FLen As Integer
        Dim FType As String
        Dim PType As String

        If IsWebProject2005(nProjectItems.ContainingProject) Then
            On Error Resume Next
            If miVSVersion >= 10 And (Trim(iGetHdIniFile("VS2010_Check2")) = "") Then
                PType = nProjectItems.Properties.Item("SubType").Value.ToString()
                If UCase(PType) = UCase("ASPXCodeBehind") Then
                    WinForm = False
                    Return True
                End If
            End If

            For FLen = 1 To nProjectItems.Collection.Count
                If pStrFileNameNonIndex(nProjectItems.Name) = nProjectItems.Collection.Item(FLen).Name Then
                    WinForm = False
                    Return (True)
                End If
            Next
            WinForm = False
            Return (False)
        End If

        FType = nProjectItems.Properties.Item("SubType").Value
        WinForm = (FType = "Form")
        Return ((FType = "Form") Or (FType = "ASPXCodeBehind"))
    End Function

    ''' <summary>
    ''' Returns the item itself when it is a source file. Otherwise it returns its first child that
    ''' is one, with True. When neither is a source file, it returns False and nProjectItems keeps
    ''' the item.
    ''' </summary>
    Private Function SetNProjectItems(ByVal lProjectItems As EnvDTE.ProjectItem, ByRef nProjectItems As EnvDTE.ProjectItem) As Boolean
        Dim i As Integer
        nProjectItems = lProjectItems
        If Not CheckTargetFile(lProjectItems.Name) And Not lProjectItems.ProjectItems.Count = 0 Then
            For i = 1 To lProjectItems.ProjectItems.Count
                If CheckTargetFile(lProjectItems.ProjectItems.Item(i).Name) Then
                    nProjectItems = lProjectItems.ProjectItems.Item(i)
                    Exit For
                End If
            Next
        End If
        If CheckTargetFile(nProjectItems.Name) Then
            Return (True)
        End If
        Return (False)
    End Function

    ''' <summary>
    ''' Depth-first walk: an item and its nested children, such as files grouped under a form, are
    ''' both checked and appended to mtSourceFiles. Adding stops once the count reaches MAX_VBCOUNT
    ''' - 1, and each recursion level then leaves at its next item.
    ''' </summary>
    Private Sub SetSourceFiles(ByVal ProjectItems As EnvDTE.ProjectItems)
        Dim nProjectItems As EnvDTE.ProjectItem
        For Each nProjectItems In ProjectItems
            If mtSourceFilesCount = UBound(mtSourceFiles) - 1 Then Exit Sub
            If CheckTargetFile(nProjectItems.Name) Then
                mtSourceFilesCount = mtSourceFilesCount + 1
                mtSourceFiles(mtSourceFilesCount) = nProjectItems
            End If
            If Not nProjectItems.ProjectItems Is Nothing Then
                If Not nProjectItems.ProjectItems.Count = 0 Then
                    Call SetSourceFiles(nProjectItems.ProjectItems)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' ClassName and Name are joined with a comma, and the full path follows after a bar. The .FRM
    ''' or .BAS suffix is appended to the whole file name, extension included.
    ''' </summary>
    Private Sub PrintProjLine(ByVal ProjFileNum As Integer, ByVal FormType As Boolean, ByVal ClassName As String, ByVal Name As String, ByVal FullPath As String)
        Dim iPrintLine As String
        If FormType Then
            iPrintLine = S_FORM_EQ & ClassName & "," & Name & ".FRM" & "|" & FullPath
        Else
            iPrintLine = S_MODULE_EQ & ClassName & "," & Name & ".BAS" & "|" & FullPath
        End If
        PrintLine(ProjFileNum, iPrintLine)
    End Sub

    ''' <summary>
    ''' A name without a dot is rejected. When FORMDESIGNER is 1, a name containing .DESIGNER. is
    ''' rejected in any letter case. Otherwise the upper-cased pStrFileNameIndex must be VB on a VB
    ''' run or CS on a C# run. For example, Form1.Designer.vb is rejected when FORMDESIGNER is 1,
    ''' and Module1.vb passes on a VB run.
    ''' </summary>
    Function CheckTargetFile(ByVal FileName As String) As Boolean
        Dim iSrcFileIndex As String

        If pIndex(FileName, ".") = 0 Then Return (False)
        FileName = UCase(FileName)
        If (gFormDesigner = 1) And pIndex(FileName, ".DESIGNER.") Then Return (False)
        iSrcFileIndex = pStrFileNameIndex(FileName)
        If gLangVB Then
            Return (iSrcFileIndex = "VB")
        Else
            Return (iSrcFileIndex = "CS")
        End If

    End Function

    Sub SetGlobalData(applicationObject As EnvDTE.DTE, ProgType As Integer)
        ' The ini name is built from ProgType, so ProgType 9 gives HotDocV9.Ini. It is set before
        ' the ini reads below.
        LPSZFILENAME = "HotDocV" & ProgType & ".Ini"
        ' An empty or non-numeric NETLANG gives Val 0, which selects VB.
        gLangVB = IIf(Val(iGetHdIniFile("NETLANG")) = 0, True, False)
        If gLangVB Then
            gLblProg = ""
        Else
            gLblProg = "_CS"
        End If
        ' The status key carries the language suffix, for example ADDINEXECSTAT_CS on a C# run.
        ADDINEXECSTAT = "ADDINEXECSTAT" & gLblProg
        C_CRLF = vbNewLine
        C_VIN = iGetLgIniFile("C_VIN")

        If gLangVB Then
            C_COMMENT = "'"
            C_COMMENT2 = "''"
        Else
            C_COMMENT = "//"
            C_COMMENT2 = "///"
        End If

        Call pSplit(iGetHdIniFile("TYPE_FORMS"), vbTab, gTypeForms)

        gExecStat = iGetHdIniFile("EXECSTAT")

        Dim iTmpDir As String = iGetHdIniFile("TMPDIR_VB")
        ' Without TMPDIR_VB, GetTempPath fills a buffer of 256 null characters, and pStrICpy takes
        ' the text up to the first null.
        If iTmpDir = "" Then
            iTmpDir = New String(CChar(Chr(0)), 256)
            GetTempPath(256, iTmpDir)
            gTmpDirName = pStrICpy(iTmpDir, vbNullChar)
        Else
            gTmpDirName = iTmpDir & "\"
        End If
        Call pSplit(iGetHdIniFile("CLOSEWINCAPTION"), vbTab, gCloseWinCaption)
        gTaskWinCaption = iGetHdIniFile("TASKWINCAPTION")

    End Sub

    ''' <summary>
    ''' Reads the editor sizes, then loads DisBuf and hides it at once.
    ''' </summary>
    Sub SetExecData(applicationObject As EnvDTE.DTE)
        SetTabSize(applicationObject)
        DisBuf.DefInstance.Show()
        DisBuf.DefInstance.Visible = False
    End Sub


#End Region

#Region "SubroutineOrFunction"
    Private Sub aPutVbpDataEnd()

    End Sub

    ''' <summary>
    ''' Takes the tab and indent sizes from the host's text editor options for the language.
    ''' </summary>
    Private Sub SetTabSize(ByVal applicationObject As EnvDTE.DTE)
        Dim iProps As EnvDTE.Properties
        ' Reads the TextEditor options page for Basic or CSharp, matching gLangVB.
        iProps = applicationObject.Properties("TextEditor", IIf(gLangVB, "Basic", "CSharp"))
        gTabSize = iProps.Item("TabSize").Value
        gIndentSize = iProps.Item("IndentSize").Value
    End Sub

    ''' <summary>
    ''' Waits for the HotDocument program: reads the status key (ADDINEXECSTAT) until it shows
    ''' ExitStat, waiting ssleep(SleepTime) between reads. ReadCount is the number of reads in a row
    ''' that must show ExitStat before the wait ends (1: the first such read). Gives up after
    ''' ADDINEXITTIME seconds and then returns False.
    ''' </summary>
    Private Function aWaitAddIn2HotDoc(ByVal ExitStat As Short, ByVal SleepTime As Short, ByVal ReadCount As Integer) As Boolean
        Dim iSeen As Integer
        ' The deadline is fixed once before the first read. For example, with ADDINEXITTIME 30,
        ' the first check made after 30 seconds returns False.
        Dim iLimit As Date = Now.AddSeconds(gAddInExitTime)
        Do
            If Val(iGetHdIniFile(ADDINEXECSTAT)) = ExitStat Then
                iSeen = iSeen + 1
                If iSeen >= ReadCount Then Return (True)
            Else
                iSeen = 0
            End If
            ' The deadline is checked only after the status read, so a status that already equals
            ' ExitStat returns True even when ADDINEXITTIME is 0.
            If Now > iLimit Then Return (False)
            Call ssleep(SleepTime)
        Loop
    End Function

    ''' <summary>
    ''' Exchange sort on the project names with case-insensitive StrComp, swapping the file names
    ''' alongside. For example, names b and A end up as A and b. Only indices 1..tProjNum are
    ''' touched.
    ''' </summary>
    Private Sub SortProjName(ByVal tProjNum As Short, ByRef tProjFName() As String, ByRef tProjPName() As String)
        Dim ix, jx As Short
        Dim tStoreBuf As String
        For ix = 1 To tProjNum - 1
            For jx = ix + 1 To tProjNum
                If StrComp(tProjPName(ix), tProjPName(jx), CompareMethod.Text) > 0 Then
                    tStoreBuf = tProjFName(ix)
                    tProjFName(ix) = tProjFName(jx)
                    tProjFName(jx) = tStoreBuf
                    tStoreBuf = tProjPName(ix)
                    tProjPName(ix) = tProjPName(jx)
                    tProjPName(jx) = tStoreBuf
                End If
            Next
        Next
    End Sub
    Private mExecInfoShow As Boolean
    ''' <summary>
    ''' mExecInfoShow prevents showing or closing the window twice. When mCheckExecStat(X_DARK) is
    ''' nonzero, no window is used and only the wait runs.
    ''' </summary>
    Private Sub aExecInfoShow(ByRef ShowStat As Boolean)
        ' In this mode even a show request only sleeps, and mExecInfoShow stays unchanged.
        If mCheckExecStat(X_DARK) Then
            Call ssleep(gVbIniDataSleepTime)
            Exit Sub
        End If
        If ShowStat And Not mExecInfoShow Then
            Call ExecInfo.DefInstance.Show()  '　ア ド イ ン 実 行 中 　表 示
            Call sDoEvents()
            mExecInfoShow = True
        ElseIf Not ShowStat And mExecInfoShow Then
            Call ExecInfo.DefInstance.Close()
            Call sDoEvents()
            Call ssleep(gVbIniDataSleepTime)
            mExecInfoShow = False
        End If
    End Sub

    Function IsWebProject2005(nProject As EnvDTE.Project) As Boolean
        ' A non-empty WebProject2005 ini value decides for every project: True gives True, and
        ' anything else gives False. When it is empty, detection reads the web server port
        ' properties with errors suppressed, so a project lacking them leaves iRtn empty and
        ' counts as not web.
        Dim val As String = Trim(iGetHdIniFile("WebProject2005"))

        If val = "" Then
            On Error Resume Next
            Dim iRtn As String
            iRtn = nProject.Properties.Item("VsWebServerPort").Value.ToString()
            ' From host version 10, the development server port is appended too, unless
            ' VS2010_Check3 is set.
            If miVSVersion >= 10 And (Trim(iGetHdIniFile("VS2010_Check3")) = "") Then
                iRtn = iRtn & nProject.Properties.Item("WebApplication.DevelopmentServerPort").Value.ToString()
            End If

            If iRtn <> "" Then
                IsWebProject2005 = True
            Else
                IsWebProject2005 = False
            End If
        Else
            IsWebProject2005 = IIf(val = "True", True, False)
        End If
    End Function
#End Region
End Module
