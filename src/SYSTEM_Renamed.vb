''' <summary>
''' Wraps Visual Basic runtime calls for files, directories, processes, environment variables and
''' message pumping so that failures come back as return values instead of exceptions. The file,
''' directory, open and shell helpers run under On Error Resume Next and turn a nonzero Err.Number
''' into ERR_CODE (-1) or False. sFileCopy builds on sFileAccess, and ssleep shares gSleepTime with
''' code that runs while it pumps messages.
''' </summary>
Friend Module SYSTEM_Renamed
	'下記クラスはDtViewから流用
	'Module Name	: System
	'機能	：システムコールを扱う関数   
	'------------------------------------------------------------------------------
	'[ Function ]
	'
	'sDoEvents         フォームへのイベント処理
    'sFileAccess
    'sMkDir            ディレクトリの作成
    'sOpenOutput       ファイルを出力モードでオープン
	'sShell            指定したファイルを実行
    'sSleep            指定した時間待機
    'sGetEnv           環境変数を導入
    'sFileCopy("srcfile","destfile")	 ファイルコピー


	' Declatation 
	' Types 

	Public ATTR_NORMAL As FileAttribute = vbNormal			' 属性値==０ => 通常ファイルを示す
	Public ATTR_VOLUME As FileAttribute = vbVolume			' 属性値==８ => VOLUME LABEL
	Public ATTR_DIRECTORY As FileAttribute = vbDirectory	' 属性値==16 => DIRECTORY

	' OS<ERROR Return Code
	Public Const NORMAL_CODE As Short = 0
	Public Const ERR_CODE As Short = -1

	''' <summary>
	''' This module never increments this field, so ssleep keeps waiting until other code raises it
	''' to the requested count.
	''' </summary>
	Public gSleepTime As Integer		'sSleep用待機時間Working

	'------------------------------
	'フォームへのイベント処理を行う
	'------------------------------
	Public Sub sDoEvents()
		System.Windows.Forms.Application.DoEvents()
	End Sub

	'------------------------------
	'FILE ACCESS
	'------------------------------
	Public Function sFileAccess(ByVal PathName As String) As Short
		On Error Resume Next
		Dim AccessStat As Short
		' A GetAttr failure, such as a missing path, yields ERR_CODE. A value with the volume or
		' directory bit set maps to ATTR_DIRECTORY (16) and anything else to ATTR_NORMAL (0), so
		' attributes 32 give 0 and 48 (16+32) give 16.
		AccessStat = GetAttr(PathName)
		If Err.Number Then
			sFileAccess = ERR_CODE
		ElseIf (AccessStat And ATTR_VOLUME) = 0 And (AccessStat And ATTR_DIRECTORY) = 0 Then
			sFileAccess = ATTR_NORMAL
		Else
			sFileAccess = ATTR_DIRECTORY
		End If

	End Function

	'------------------------------
	'ディレクトリの作成
	'------------------------------
	Public Function sMkDir(ByVal PathName As String) As Short
		On Error Resume Next
		MkDir(PathName)
		If Err.Number Then
			sMkDir = ERR_CODE
		Else
			sMkDir = NORMAL_CODE
		End If
	End Function

	'------------------------------
	'ファイルを出力モードでオープン
	'------------------------------
	Public Function sOpenOutput(ByVal FileName As String, ByRef FileNum As Short) As Short
		On Error Resume Next
		FileOpen(FileNum, FileName, OpenMode.Output)
		If Err.Number Then
			sOpenOutput = ERR_CODE
		Else
			sOpenOutput = NORMAL_CODE
		End If
	End Function

	'------------------------------
	'指定したファイルを実行
    '------------------------------
    Public Function sShell(ByVal CommandStr As String) As Short
        On Error Resume Next
        ' Wait is False, so NORMAL_CODE means only that the process was launched, not that it
        ' finished.
        Shell(CommandStr, AppWinStyle.NormalFocus, False)
        If Err.Number Then
            sShell = ERR_CODE
        Else
            sShell = NORMAL_CODE
        End If

    End Function

    '------------------------------
    '指定した時間実行を止める
    '指定值の単位は0.1秒
    '------------------------------
    Public Sub ssleep(ByRef SleepTime As Short)

        gSleepTime = 1
        ' A SleepTime of 1 or less skips the loop entirely, and a single DoEvents runs.
        Do While gSleepTime < SleepTime
            sDoEvents()
        Loop
        sDoEvents()
        gSleepTime = 0

    End Sub

	'------------------------------
	'環境変数を導入
	'------------------------------
	Public Function sGetEnv(ByVal Env As String) As String

		sGetEnv = Environ(Env)

	End Function

	'------------------------------
	'ファイルコピー(srcへファイル,destへパス)
	'------------------------------
	Public Function sFileCopy(ByVal SrcFileName As String, ByVal DestFileName As String) As Boolean
		On Error Resume Next

		' A missing source (ERR_CODE), a directory or a volume label fails this check, so FileCopy
		' is attempted only for plain files.
		If (sFileAccess(SrcFileName) <> ATTR_NORMAL) Then
            sFileCopy = False
            Exit Function
        End If
        FileCopy(SrcFileName, DestFileName)
        If Err.Number Then
            sFileCopy = False
        Else
            sFileCopy = True
        End If

    End Function

End Module
