' Loads localized message text, control captions and settings from INI files kept in a per-user
' folder, and shows message boxes built from that text. iSetmIniPath must run before any read or
' write. It records the Visual Studio version, picks the editor type range, and sets mWinDir and
' mIniPath. It then calls iCopyIniFile, which seeds the user folder from the Windows directory and
' leaves LPSZFILENAME set. The J, M and X file names are derived from LPSZFILENAME, so every
' reader depends on that state. A second module wraps EnvDTE calls with error trapping and reports
' failures only when a gExecStat flag is set.
Option Strict Off
Option Explicit On

Module Lib_Renamed
	''' <summary>
	''' Name of the V settings file. iCopyIniFile sets it on each pass, so it ends as the name built
	''' from the last type in the range, e.g. "HotDocV54.Ini" for version "8.0".
	''' </summary>
	Public LPSZFILENAME As String
	''' <summary>
	''' Folder prefix joined to every INI file name. It becomes mWinDir when copying the M file
	''' fails, so later reads use the Windows directory copies.
	''' </summary>
	Private mIniPath As String
	Private mWinDir As String
	Public mVSVersion As String
    ''' <summary>
    ''' Whole-number form of mVSVersion; Val("16.0") gives 16.
    ''' </summary>
    Public miVSVersion As Integer
	':*:./ADDIN/STRTBL.KEY ==================================:Gettext:*:
    '********* iniファイルを取り扱う為の定数定義**********************
    Private Const LPSZSECTION As String = "HOTDOC"
    Private Const LPLANGSZSECTION As String = "LANG"
    Public Const LPSZLGFILENAME As String = "HotDocV"
    Private Const LPSZJAPAN As String = "HotDocJ"
    Private Const LPSZMDATA As String = "HotDocM"
    Private Const LPSZXDATA As String = "HotDocX"
    Private Const LANG_ERR_MSG As String = "ERRPR:Lang message file information"
    '********* HOTCATGRY.Iniファイルを取り扱う為の定数定義
    Public Enum IniFileTypes
		VIniFileType
		JIniFileType
		MIniFileType
	End Enum

	Public Const HOTDOCINSDIR_ENTRY As String = "HOTDOCINSDIR"
	Public Const VBFILETYPE_ENTRY As String = "VBFILETYPE"
	Public Const ADDINEXECSTAT_ENTRY As String = "ADDINEXECSTAT"
	Public Const ADDIN2HOTDOC_ENTRY As String = "ADDIN2HOTDOC"
	Public ADDINEXECSTAT As String

    '********* Environment を取り扱う為の定数定義**********************
    Private Const FN_ININUM As String = "02"
    '************** 参照マークを設定する為の定数定義*******************
    Public gCloseWinCaption(128) As String
    Public gTypeForms(128) As String
    ''' <summary>
    ''' String of flag characters; mCheckExecStat reads one digit at a given position.
    ''' </summary>
    Public gExecStat As String '実行時の動作モードの設定
    '********** 上書き、Fig 又は関数名確認 Msgの為の定数定義*****************
    Public Const X_A_ONERRMSG As Integer = 18
    Public Const X_DARK As Integer = 20         'Dark Theme flag
    Public Const X_SELECTION As Integer = 21    '領域のテキスト取込
    Public Const X_ADDINPUTTEST As Integer = 22 'ADDIN テストコントロール
    Public Const X_ADDINSETSRCERR As Integer = 27 'ADDIN TEST時、ソース挿入にエラーがあったか
    '*********** 文字定数定義********************************
    Public C_CRLF As String
    Public C_VIN As String
    Public Const C_NULL As String = ""
    Public Const C_TAB As Char = vbTab
    Public Const C_SPACE As String = " "
    Public Const C_UBAR As String = "_"
    Public Const C_PARL As String = "("
    Public Const C_PARR As String = ")"
    Public Const C_PARLR As String = "()"
    Public Const C_COM As String = ","
    Public Const C_COL As String = ":"
    Public Const C_SCOL As String = ";"
    Public Const C_EQ As String = "="
    Public Const C_PLATH As String = "+"
    Public Const C_VBAR As String = "|"
    Public Const C_MPARL As String = "["
    Public Const C_MPARR As String = "]"
    Public Const C_CPARL As String = "{"
    Public Const C_CPARR As String = "}"
    Public Const C_HYP As String = "-"
    Public Const C_PER As String = "%"
    Public Const C_SHARP As String = "#"
    Public Const C_SLA As String = "/"
    Public Const C_SLA2 As String = "//"
    Public Const C_VBCMT As String = "'"
    Public Const C_VBCMT2 As String = "''"
    Public Const C_SQU As String = "'"
    Public Const C_DSQU As String = Chr(34)
    Public Const C_SPACE2 As String = "  "
    Public Const C_SPACE3 As String = "   "
    Public Const C_DSCRPT_RPLC As String = "･･"
    Public Const C_PERIOD As String = "."
    Public Const C_BSLA As String = "\"
    Public Const C_QSTN As String = "?"
    Public C_COMMENT As String
    Public C_COMMENT2 As String
    '***********ファイルタイプ定数定義********************************
    Public Const FN_BAS As String = "BAS"
    Public Const FN_FRM As String = "FRM"
    Public Const FN_VBP As String = "VBP"
    Public Const FN_VBG As String = "VBG"
    Public Const FN_BMP As String = "BMP"
    Public Const FN_BNF As String = "BNF"
    Public Const FN_VNF As String = "VNF"
    Public Const FN_PNF As String = "PNF"
    Public Const FN_FNF As String = "FNF"
    Public Const FN_LNF As String = "LNF"
    Public Const FN_MNF As String = "MNF"
    Public Const FN_WNF As String = "WNF"
    Public Const FN_TXT As String = "TXT"
    Public Const FN_INI As String = "Ini"
    Public Const FN_XML As String = "xml"
    Public Const FN_VB As String = "VB"
    Public Const FN_CS As String = "CS"
    Public Const FN_VBPROJ As String = "VBPROJ"
    Public Const FN_VBDPROJ As String = "VBDPROJ"
    Public Const FN_CSPROJ As String = "CSPROJ"
    Public Const FN_CSDPROJ As String = "CSDPROJ"
    Public Const FN_ETP As String = "ETP"
    Public Const FN_UDOC As String = "_Doc"
    Public Const FN_UDTE As String = "_DTE"
    Public Const FN_UIMG As String = "_Img"
    Public Const FN_DIRECTORY As String = "\"
    Public Const FN_PERIOD As String = "."
    Public Const FN_EXE As String = "EXE"
    Public Const FN_LOGTXT As String = "LOG.TXT"
    Private Const REG_HOTDOCUMENT_CONNECT As String = "HotDocument.Connect"

    Public gTaskWinCaption As String
    '************* RichEdiの改行を表す文字定数定義
    Private Const FX_ARG1 As String = "%1s"
    Private Const FX_ARG2 As String = "%2s"
    ''' <summary>
    ''' Token in INI text that is turned into C_CRLF in messages and label captions.
    ''' </summary>
    Public Const FX_CRLF As String = "CRLF"
    '************ エラーメッセージのダイアログボックスの表題定数定義********************
    Private Const ERROR_DIALOG As String = "Error Dialog "
    Private Const INFORMATION_DIALOG As String = "Information Dialog "

    '************* メッセージタイプの定数定義********************************
    Public Const E_SETPROPDATA As String = "E_SETPROPDATA"
    Public Const E_TMPFILEOPEN As String = "E_TMPFILEOPEN"
    Public Const E_PICTUREBOX As String = "E_PICTUREBOX"
    Public Const E_GETWINDOWHD_VB As String = "E_GETWINDOWHD_VB"
    Public Const E_VBVERERR As String = "E_VBVERERR"
    Public Const E_NOTSAVED As String = "E_NOTSAVED"
    Public Const E_NOTSAVEDFILES As String = "E_NOTSAVEDFILES"
    Public Const E_NOTTARGETVBP As String = "E_NOTTARGETVBP"
    Public Const E_NOTSAVEDINIT As String = "E_NOTSAVEDINIT"
    Public Const E_NOVBPFILE As String = "E_NOVBPFILE"
    Public Const E_NOTARGETVBPFILE As String = "E_NOTARGETVBPFILE"
    Public Const E_ONERROR_SETDATA As String = "E_ONERROR_SETDATA"
    Public Const I_FILEOUTPUT As String = "I_FILEOUTPUT"

    '********************************************************************************
    Public MB_OK As MsgBoxStyle = MsgBoxStyle.OkOnly
    Public MB_OKCANCEL As MsgBoxStyle = MsgBoxStyle.OkCancel
    Public MB_YESNOCANCEL As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public MB_ICONQUESTION As MsgBoxStyle = MsgBoxStyle.Question
    Public MB_ICONEXCLAMATION As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public MB_ICONINFORMATION As MsgBoxStyle = MsgBoxStyle.Information
    Public IDOK As MsgBoxResult = MsgBoxResult.Ok
    Public IDCANCEL As MsgBoxResult = MsgBoxResult.Cancel
    '********************************************************************************
	Public Sub ePutExBoxOK(ByVal MsgString As String, ByVal arg1 As String, ByVal arg2 As String)
        Beep()
        MsgBox(pStrgSub(pStrSub(pStrSub(iGetLgIniFile(MsgString), FX_ARG1, arg1), FX_ARG2, arg2), FX_CRLF, C_CRLF), MB_ICONEXCLAMATION, ERROR_DIALOG)
    End Sub
	''' <summary>
	''' Same text building as ePutExBoxOK, but returns the button pressed as a Short, to be compared
	''' with IDOK or IDCANCEL.
	''' </summary>
	Public Function ePutExBoxOKCancel(ByVal MsgString As String, ByVal arg1 As String, ByVal arg2 As String) As Short
        Beep()
        ePutExBoxOKCancel = MsgBox(pStrgSub(pStrSub(pStrSub(iGetLgIniFile(MsgString), FX_ARG1, arg1), FX_ARG2, arg2), FX_CRLF, C_CRLF), MB_ICONEXCLAMATION + MB_OKCANCEL, ERROR_DIALOG)
    End Function
	''' <summary>
	''' Same text building as ePutExBoxOK, shown with the information icon and title.
	''' </summary>
	Public Sub ePutIfBoxOK(ByVal MsgString As String, ByVal arg1 As String, ByVal arg2 As String)
        Beep()
        MsgBox(pStrgSub(pStrSub(pStrSub(iGetLgIniFile(MsgString), FX_ARG1, arg1), FX_ARG2, arg2), FX_CRLF, C_CRLF), MB_ICONINFORMATION, INFORMATION_DIALOG)
    End Sub

	''' <summary>
	''' Reads from the HOTDOC section of the V file under mIniPath. It returns "" for a missing
	''' entry, with no error box.
	''' </summary>
	Public Function iGetHdIniFile(ByVal Entry As String) As String
		iGetHdIniFile = iReadIniFile(LPSZFILENAME, LPSZSECTION, Entry)
	End Function
	''' <summary>
	''' Writes to the same file iGetHdIniFile reads, so it needs mIniPath and LPSZFILENAME set by
	''' iSetmIniPath.
	''' </summary>
	Public Sub iWriteHdIniFile(ByVal Entry As String, ByVal Value As String)
		WritePrivateProfileString(LPSZSECTION, Entry, Value, mIniPath & LPSZFILENAME)
	End Sub
	''' <summary>
	''' Example: "8.0" sets the range 53 to 54, so iCopyIniFile handles HotDocV53.Ini and
	''' HotDocV54.Ini. A version not listed leaves mProgTypes as it was. "7.10" gives Val 7.1,
	''' stored as 7.
	''' </summary>
	Public Sub iSetmIniPath(ByVal Version As String)
		mVSVersion = Version
        miVSVersion = Val(mVSVersion)
        Select Case Version
            Case "7.00", "7.10"
                mProgTypes.VisualBasicEd = 48
                mProgTypes.VisualCsEd = 49
            Case "8.0"
                mProgTypes.VisualBasicEd = 53
                mProgTypes.VisualCsEd = 54
            Case "9.0"
                mProgTypes.VisualBasicEd = 59
                mProgTypes.VisualCsEd = 60
            Case "10.0"
                mProgTypes.VisualBasicEd = 64
                mProgTypes.VisualCsEd = 65
            Case "11.0"
                mProgTypes.VisualBasicEd = 69
                mProgTypes.VisualCsEd = 70
            Case "12.0"
                mProgTypes.VisualBasicEd = 101
                mProgTypes.VisualCsEd = 102
            Case "14.0"
                mProgTypes.VisualBasicEd = 104
                mProgTypes.VisualCsEd = 105
            Case "15.0"
                mProgTypes.VisualBasicEd = 107 ' VB 2017
                mProgTypes.VisualCsEd = 108 ' C# 2017
            Case "16.0"
                mProgTypes.VisualBasicEd = 110
                mProgTypes.VisualCsEd = 111
            Case "17.0"
                mProgTypes.VisualBasicEd = 113
                mProgTypes.VisualCsEd = 114
            Case "18.0"
                mProgTypes.VisualBasicEd = 116
                mProgTypes.VisualCsEd = 117
            Case "19.0"
                mProgTypes.VisualBasicEd = 119
                mProgTypes.VisualCsEd = 120
        End Select
        mWinDir = sGetEnv("windir") & "\"
        ' Per-user folder that every INI read uses once the copy step succeeds.
        mIniPath = sGetEnv("APPDATA") & "\HotDocument\Ini" & FN_ININUM & "\"
        ' Runs last, because it needs mProgTypes, mWinDir and mIniPath already set.
        iCopyIniFile(mWinDir)
    End Sub
	''' <summary>
	''' Shared reader behind every lookup. GetPrivateProfileString returns how many characters it
	''' copied into the 1024-character buffer. With an empty default, both a missing entry and an
	''' empty value return 0 and so yield "". Longer values are cut to fit the buffer.
	''' </summary>
	Private Function iReadIniFile(ByVal INIFile As String, ByVal Section As String, ByVal Entry As String) As String
        Dim ReturnString As String
        Dim DefaultString As String
        Dim Size As Integer
        Dim ININAME As String
        ReturnString = New String(vbNullChar, 1024)
        DefaultString = New String(vbNullChar, 0)
        Size = 1024
		ININAME = mIniPath & INIFile
		If GetPrivateProfileString(Section, Entry, DefaultString, ReturnString, Size, ININAME) <> 0 Then
            ' The buffer is still padded with nulls after the text, so it is cut at vbNullChar.
            iReadIniFile = pStrICpy(ReturnString, vbNullChar)
        Else
            iReadIniFile = ""
        End If
    End Function
	''' <summary>
	''' Reads the LANG section of the M file. On "" it returns LANG_ERR_MSG and shows an OK/Cancel
	''' box whose answer is ignored, so both buttons go on the same way.
	''' </summary>
	Public Function iGetMdIniFile(ByVal Entry As String) As String
		iGetMdIniFile = iReadIniFile(iSetmIniFileName, LPLANGSZSECTION, Entry)
		If iGetMdIniFile = "" Then
            iGetMdIniFile = LANG_ERR_MSG
            If MsgBox(LANG_ERR_MSG & "(" & Entry & ")", MB_ICONEXCLAMATION + MB_OKCANCEL, Nothing) = IDCANCEL Then
            End If
        End If
    End Function
	''' <summary>
	''' Same as iGetMdIniFile but for the J file. Callers such as iGetLgLIniFile test for
	''' LANG_ERR_MSG to detect a missing entry.
	''' </summary>
	Public Function iGetLgIniFile(ByVal Entry As String) As String
		iGetLgIniFile = iReadIniFile(iSetLgIniFileName, LPLANGSZSECTION, Entry)
		If iGetLgIniFile = "" Then
            iGetLgIniFile = LANG_ERR_MSG
            If MsgBox(LANG_ERR_MSG & "(" & Entry & ")", MB_ICONEXCLAMATION + MB_OKCANCEL, Nothing) = IDCANCEL Then
            End If
        End If
    End Function
	''' <summary>
	''' Silent variant: returns "" for a missing entry and shows no box.
	''' </summary>
	Public Function iGetLgIniFileNerr(ByVal Entry As String) As String
		iGetLgIniFileNerr = iReadIniFile(iSetLgIniFileName, LPLANGSZSECTION, Entry)
    End Function
    Public Function iSetLgIniFileName() As String
        ' Swaps the V prefix for the J one, e.g. "HotDocV54.Ini" to "HotDocJ54.Ini". IsInsPrg uses
        ' the same naming.
        iSetLgIniFileName = pStrSub(LPSZFILENAME, LPSZLGFILENAME, LPSZJAPAN)
    End Function
    Public Function iSetmIniFileName() As String
        iSetmIniFileName = pStrSub(LPSZFILENAME, LPSZLGFILENAME, LPSZMDATA)
    End Function
    Public Function iSetxIniFileName() As String
        iSetxIniFileName = pStrSub(LPSZFILENAME, LPSZLGFILENAME, LPSZXDATA)
    End Function

    ''' <summary>
    ''' The entry holds three bracketed fields, caption, font name and size, such as
    ''' "[Open][System][9]". It is split on "]", elements 1 to 3 have "[" removed, and the size text
    ''' is converted to Double under Option Strict Off, so a non-numeric size throws. A missing
    ''' entry gives an empty caption, font "System" and size 1.
    ''' </summary>
    Public Sub iGetLgLIniFile(ByVal Entry As String, ByRef Caption As String, ByRef FontName As String, ByRef FontSize As Double)
        Dim lReturn As String
        Dim iCounter As Short
        Dim NumberArr(12) As String
        lReturn = iGetLgIniFile(Entry)
        If lReturn = LANG_ERR_MSG Then
            Caption = ""
            FontName = "System"
            FontSize = 1
            Exit Sub
        End If
        pSplit(lReturn, "]", NumberArr)
        For iCounter = 1 To 3
            NumberArr(iCounter) = pStrSub(NumberArr(iCounter), "[", "")
        Next
        Caption = NumberArr(1)
        FontName = NumberArr(2)
        FontSize = NumberArr(3)
    End Sub
    ''' <summary>
    ''' Fills elements 1 to UBound from entries named Key(1), Key(2) and so on; element 0 is not
    ''' touched. With Key "COL" and UBound 3 it reads COL(1), COL(2) and COL(3). The array is passed
    ''' ByVal but still refers to the caller's elements, so the caller sees the values. Missing
    ''' entries give LANG_ERR_MSG plus a box for M and J, and "" for V.
    ''' </summary>
    Public Sub SetDocFixDataArr(ByVal DataArr() As String, ByVal Key As String, Optional ByVal IniFileType As IniFileTypes = IniFileTypes.MIniFileType)
        Dim Counter, Npos As Integer
        Dim EntryKey As String
        Npos = UBound(DataArr)
        For Counter = 1 To Npos
            EntryKey = Key & "(" & CStr(Counter) & ")"
            If IniFileType = IniFileTypes.MIniFileType Then
                DataArr(Counter) = iGetMdIniFile(EntryKey)
            ElseIf IniFileType = IniFileTypes.JIniFileType Then
                DataArr(Counter) = iGetLgIniFile(EntryKey)
            ElseIf IniFileType = IniFileTypes.VIniFileType Then
                DataArr(Counter) = iGetHdIniFile(EntryKey)
            End If
        Next Counter
    End Sub
    ''' <summary>
    ''' Unlike SetCtlLabel, the form caption keeps any "CRLF" token as plain text.
    ''' </summary>
    Public Sub SetFrmLabel(ByRef FormName As Form, ByRef ControlLable As String)
        Dim C_Caption As String
        Dim C_FontName As String
        Dim C_FontSize As Double

        Call iGetLgLIniFile(ControlLable, C_Caption, C_FontName, C_FontSize)
        FormName.Text = C_Caption
        FormName.Font = New System.Drawing.Font(C_FontName, C_FontSize)
    End Sub

    ''' <summary>
    ''' Caption "CRLF" tokens become line breaks, so one INI value can hold a multi-line label.
    ''' </summary>
    Public Sub SetCtlLabel(ByRef ControlName As Label, ByRef ControlLable As String)
        Dim C_Caption As String
        Dim C_FontName As String
        Dim C_FontSize As Double

        Call iGetLgLIniFile(ControlLable, C_Caption, C_FontName, C_FontSize)
        ControlName.Text = pStrgSub(C_Caption, FX_CRLF, C_CRLF)
        ControlName.Font = New System.Drawing.Font(C_FontName, C_FontSize)
    End Sub
    ''' <summary>
    ''' Sets HotDocument.Connect to 1 under the 7.0 and 7.1 PreloadAddinState keys. Element 0 is
    ''' unused and the loop covers 1 to 2. A key that cannot be opened or written is skipped by the
    ''' empty Catch, and the loop moves on to the next one.
    ''' </summary>
    Public Sub SetRegPreloadAddinState()
        Dim iPos As Integer
        Dim VerArr(2) As String
        Dim MSReg As Microsoft.Win32.RegistryKey
        iPos = 1
        VerArr(iPos) = "Software\Microsoft\VisualStudio\7.0\PreloadAddinState"
        iPos = iPos + 1
        VerArr(iPos) = "Software\Microsoft\VisualStudio\7.1\PreloadAddinState"
        iPos = iPos + 1
        For iPos = 1 To UBound(VerArr)
            Try
                MSReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(VerArr(iPos), True)
                MSReg.SetValue(REG_HOTDOCUMENT_CONNECT, 1)
                MSReg.Close()
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Opens the PreloadAddinStateManaged key for mVSVersion, creating it if it is absent. It sets
    ''' to DWORD 1 every value whose name, cut at ";", equals HotDocument.Connect. No value is added
    ''' when none matches, and On Error Resume Next carries on past failures.
    ''' </summary>
    Public Sub SetRegVisualStudio80Add()
        On Error Resume Next
        Dim MSReg As Microsoft.Win32.RegistryKey
        Dim ValueName As String
        Dim ValueNames() As String
        MSReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\VisualStudio\" & mVSVersion & "\PreloadAddinStateManaged")
        ValueNames = MSReg.GetValueNames()
        For Each ValueName In ValueNames
            If pStrICpy(ValueName, C_SCOL) = REG_HOTDOCUMENT_CONNECT Then
                MSReg.SetValue(ValueName, 1, Microsoft.Win32.RegistryValueKind.DWord)
            End If
        Next ValueName
        MSReg.Close()
    End Sub
	Public Function mCheckExecStat(ByVal StatName As Integer) As Integer
		'**************************************************************
		'      :予備情報としての実行判定
		'
		'      書式:mCheckExecStat( ( 1.実行判定文字 ,2.予備情報)
		'                  1.予備情報の位置番号
		'                  2.予備情報
		'                      19.予備情報領域全体
		'                      20.Darkテーマ判定
		'                      21.テキスト取込有効
		'  (01~17:PPCD_EVNTフォーム対応分 定数定義ファイルPPCD_CNST)
		'                  上書き確認メッセージon/off ..01
		' mExecStat =._ "1"   Fig파일명(FigFilNam) 확인 ..02
		'           .+ Str$(Len(  関数名   ) <> 0 )....03
		'**************************************************************
		mCheckExecStat = Val(pStrGetChr(gExecStat, StatName, 1))
	End Function
	Public Function IsProgHotCat() As Boolean
		IsProgHotCat = IIf(gAppExeName = "HOTCAT", True, False)
	End Function
	Public Function IsProgHotPlate() As Boolean
		IsProgHotPlate = IIf(gAppExeName = "HOTPLATE", True, False)
	End Function
	''' <summary>
	''' Returns a Boolean boxed as Object. It is true only when sFileAccess reports ATTR_NORMAL for
	''' the J file of that type in the Windows directory, e.g. HotDocJ54.Ini.
	''' </summary>
	Public Function IsInsPrg(ByVal ProgType As Integer) As Object
		IsInsPrg = IIf(sFileAccess(mWinDir & LPSZJAPAN & CStr(ProgType) & ".Ini") = ATTR_NORMAL, True, False)
	End Function
    ''' <summary>
    ''' For each type in the range, copying happens only when the user copy is absent and the
    ''' Windows copy exists, so existing user files are never overwritten. The V, J and X files are
    ''' copied first. The M copy decides the outcome: failure points mIniPath at WinDir for all
    ''' later passes and reads, and success records My Documents as PUTTEXTDOCDIR in the new V file.
    ''' </summary>
    Private Sub iCopyIniFile(ByVal WinDir As String)
        Dim i As Integer
        For i = mProgTypes.VisualBasicEd To mProgTypes.VisualCsEd
            LPSZFILENAME = LPSZLGFILENAME & CStr(i) & ".Ini"
            If sFileAccess(mIniPath & LPSZFILENAME) <> ATTR_NORMAL Then
                If sFileAccess(WinDir & LPSZFILENAME) = ATTR_NORMAL Then
                    ' Creates the parent folder before mIniPath itself.
                    sMkDir(pStrDirName(pStrDirName(mIniPath)))
                    sMkDir(mIniPath)
                    'ファイルオープン情報をコピー
                    Dim sLg As String = iSetLgIniFileName()
                    Dim sMd As String = iSetmIniFileName()
                    Dim sXd As String = iSetxIniFileName()
                    sFileCopy(WinDir & LPSZFILENAME, mIniPath & LPSZFILENAME)
                    sFileCopy(WinDir & sLg, mIniPath & sLg)
                    sFileCopy(WinDir & sXd, mIniPath & sXd)
                    If sFileCopy(WinDir & sMd, mIniPath & sMd) = False Then
                        mIniPath = WinDir
                    Else
                        iWriteHdIniFile("PUTTEXTDOCDIR", System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments))
                    End If
                End If
            End If
        Next
    End Sub
End Module
'************************* Error発生checkその他　エラ－発生のルーティングにかかわらず呼ばれる場所
Module OnErrData
	''' <summary>
	''' Returns the project's FullName. On error it returns the default value and shows a box only
	''' when flag 18 is nonzero. Under Option Strict Off the flag is combined bitwise with True
	''' (-1), so flag 1 gives 1 And -1 = 1, a box, and flag 0 gives 0.
	''' </summary>
	Public Function eProjectFullName(ByVal nProject As EnvDTE.Project) As String
		On Error Resume Next
		eProjectFullName = nProject.FullName
		If mCheckExecStat(X_A_ONERRMSG) And ( Err().Number <> 0 ) Then
			Call ePutExBoxOK( "E_ONERROR_SETDATA", CStr( Err().Number ), Err().Description )
		End If
	End Function
	''' <summary>
	''' True when opening and activating the item raised no error. The message shows the item name
	''' where eProjectFullName shows the error number.
	''' </summary>
	Public Function eProjectItemActivate( ByVal nProjectItem As EnvDTE.ProjectItem) As Boolean
		On Error Resume Next
		nProjectItem.Open().Activate()
		eProjectItemActivate = (Err().Number = 0)
		If mCheckExecStat(X_A_ONERRMSG) And ( Err().Number <> 0 ) Then
			Call ePutExBoxOK( "E_ONERROR_SETDATA", nProjectItem.Name, Err().Description )
		End If
	End Function
    ''' <summary>
    ''' Runs View.ViewCode on the currently active item; nProjectItem is used only for its name in
    ''' the error message. sDoEvents runs whether or not the command failed.
    ''' </summary>
    Public Function eExecuteViewCode(ByVal applicationObject As EnvDTE.DTE, ByVal nProjectItem As EnvDTE.ProjectItem) As Boolean
        On Error Resume Next
        applicationObject.ExecuteCommand("View.ViewCode")
        eExecuteViewCode = (Err().Number = 0)
        If mCheckExecStat(X_A_ONERRMSG) And (Err().Number <> 0) Then
            Call ePutExBoxOK("E_ONERROR_SETDATA", nProjectItem.Name, Err().Description)
        End If
        sDoEvents()
    End Function
End Module
