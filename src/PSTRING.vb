' String and path helpers that work on 1-based String arrays and on separator positions found with
' InStr. The split, join, tab-expansion, path and URL functions are built from a small set of cut
' functions (pStrICpy, pStrIrCpy, pStrIbCpy, pStrIbrCpy and their K variants), so a change to one
' of those changes many callers. The module holds no mutable state; its only constants are
' strings. Several comparison helpers follow the C convention and return False when the strings
' match, so read each one's sense before negating it.
Option Strict Off
Option Explicit On

Imports System.Text

Module PSTRING
    Const W_KANA = "０１２３４５６７８９アイウエオカキクケコサシスセソタチツテトナニヌネノハヒフヘホマミムメモヤイユエヨラリルレロワイウエヲンャュョー"
    Const KANA = "0123456789ｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔｲﾕｴﾖﾗﾘﾙﾚﾛﾜｲｳｴｦﾝｬｭｮｰ"
    Const W_DKANA = "ガギグゲゴザジズゼゾダヂヅデドバビブベボパピプペポ"
    Const DKANA = "ｶﾞｷﾞｸﾞｹﾞｺﾞｻﾞｼﾞｽﾞｾﾞｿﾞﾀﾞﾁﾞﾂﾞﾃﾞﾄﾞﾊﾞﾋﾞﾌﾞﾍﾞﾎﾞﾊﾟﾋﾟﾌﾟﾍﾟﾎﾟ"
    Const ALPHA = "abcdefghijklmnopqrstuvwxyz"

    'ƒ\[ƒgŠÖ”
    Public Sub pStrCrKeySortVB5(ByRef TarStr() As String, ByRef n As Short)
        ' Bubble sort over TarStr(1) to TarStr(n) using case-insensitive text comparison; passes
        ' repeat until one makes no swap, so a sorted array costs a single pass and n of 1 or less
        ' does nothing.
        Dim datBuf As String
        Dim i As Short
        Dim flag As Boolean

        flag = True
        Do While (flag = True)
            flag = False
            For i = 1 To n - 1
                If StrComp(TarStr(i), TarStr(i + 1), CompareMethod.Text) > 0 Then
                    datBuf = TarStr(i)
                    TarStr(i) = TarStr(i + 1)
                    TarStr(i + 1) = datBuf
                    flag = True
                End If
            Next
        Loop
    End Sub

    '2êi’ŒŸõ
    Public Function pStrBSearch(ByRef tList() As String, ByVal tStr As String, ByVal tLow As Short, ByVal tHigh As Short) As Boolean
        ' Recursive binary search over tList(tLow..tHigh) using binary (ordinal) comparison, so
        ' the range must already be ascending in that order. The Short assignment rounds the
        ' Double midpoint half to even: (1+4)/2=2.5 gives 2, while (2+5)/2=3.5 gives 4.
        Dim tMid As Short

        If tLow > tHigh Then
            pStrBSearch = False
        Else
            tMid = (tLow + tHigh) / 2
            If StrComp(tList(tMid), tStr, CompareMethod.Binary) = 0 Then
                pStrBSearch = True
            ElseIf StrComp(tList(tMid), tStr, CompareMethod.Binary) > 0 Then
                pStrBSearch = pStrBSearch(tList, tStr, tLow, tMid - 1)
            Else
                pStrBSearch = pStrBSearch(tList, tStr, tMid + 1, tHigh)
            End If
        End If
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pExpand(ByVal TargetStr As String, Optional ByVal Tabstop As Short = 4) As String
        ' Replaces the first tab on each pass, padding to the next multiple of Tabstop. For "ab" &
        ' tab & "c" with Tabstop 4, the tab is at 3, so 4-(2 Mod 4)=2 spaces are inserted and "c"
        ' lands in column 5. A Tabstop of 0 makes the Mod divide by zero.
        Dim IndexPosi As Short

        While (pIndex(TargetStr, Chr(9)) <> 0)
            IndexPosi = InStr(TargetStr, Chr(9))
            TargetStr = pStrSub(TargetStr, Chr(9), Space(Tabstop - ((IndexPosi - 1) Mod Tabstop)))
        End While
        pExpand = TargetStr
    End Function

    ''' <summary>
    ''' Expands tabs line by line so tab stops restart at each SepStr; text with no SepStr is
    ''' returned unchanged without expansion.
    ''' </summary>
    Public Function pExpandCrLf(ByVal TargetStr As String, ByVal SepStr As String, Optional ByVal Tabstop As Short = 4) As String
        Dim i As Integer
        Dim LineCnt As Integer
        Dim StrArr() As String

        LineCnt = pIndex(TargetStr, SepStr)
        If LineCnt = 0 Then
            pExpandCrLf = TargetStr
            Exit Function
        End If
        ' There are LineCnt+1 pieces, and the extra slots keep pSplit's UBound limit from merging
        ' the last pieces.
        ReDim StrArr(LineCnt + 3)
        LineCnt = pSplit(TargetStr, SepStr, StrArr)

        For i = 1 To LineCnt
            StrArr(i) = pExpand(StrArr(i), Tabstop)
        Next i
        pExpandCrLf = pStrCArrToString(StrArr, LineCnt, SepStr)
    End Function

    ''' <summary>
    ''' Longest character length among Arr(1..UBound); element 0 is skipped, and an array whose
    ''' upper bound is 0 gives 0.
    ''' </summary>
    Public Function pGetArrMaxLenB(ByRef Arr() As String) As Short
        Dim i As Short
        Dim retLen As Short

        For i = 1 To UBound(Arr)
            If retLen < pUniLen(Arr(i)) Then retLen = pUniLen(Arr(i))
        Next i

        pGetArrMaxLenB = retLen
    End Function

    '16i
    Public Function pIndex(ByVal TargetStr As String, ByVal Index As String) As Integer
        ' Counts occurrences by restarting one character after each match start, so overlapping
        ' matches count: "aaa" with "aa" gives 2.
        Dim CntPos As Integer
        Dim RetCnt As Integer

        CntPos = 1
        While (InStr(CntPos, TargetStr, Index) <> 0)
            CntPos = InStr(CntPos, TargetStr, Index) + 1
            RetCnt = RetCnt + 1
        End While
        pIndex = RetCnt
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pIndexL(ByVal TargetStr As String, ByVal Index As String) As Short
        ' Counts how many times Index repeats back to back at the very start of TargetStr,
        ' stepping by its length and stopping at the first mismatch: "--ab" with "-" gives 2.
        Dim i As Short

        Dim TargetLen As Short
        Dim Ret As Short

        Dim LoopLen As Short
        Dim SubStr As String

        TargetLen = Len(TargetStr)
        LoopLen = Len(Index)
        For i = 1 To TargetLen Step LoopLen
            SubStr = pStrGetChr(TargetStr, i, Len(Index))
            If (Index = SubStr) Then
                Ret = Ret + 1
            Else
                pIndexL = Ret
                Exit Function
            End If
        Next i
        pIndexL = Ret
    End Function

    '16i
    Public Function pIsDigit(ByRef str1 As String) As Boolean
        ' Tests only the first character against ASCII 0 to 9; Asc raises an error on an empty
        ' string.
        If Asc(str1) >= Asc("0") And Asc(str1) <= Asc("9") Then
            pIsDigit = True
        Else
            pIsDigit = False
        End If
    End Function

    '16i
    '\‘¢‘Ì‚Ì“TŠJ
    Public Function pSplit(ByVal TargetStr As String, ByVal Sep As String, ByRef Arr() As String) As Short
        ' Fills Arr from index 1 and returns the count filled. Once i reaches UBound(Arr), the
        ' unsplit rest goes into that last slot: "a,b,c" with UBound 2 gives Arr(1)="a",
        ' Arr(2)="b,c" and returns 2.
        Dim i As Short

        i = 1
        While (InStr(TargetStr, Sep) <> 0)
            If (UBound(Arr) = i) Then
                Exit While
            End If
            Arr(i) = Left(TargetStr, InStr(TargetStr, Sep) - 1)
            ' Keeps only the text after the separator: for "a,b,c", 5-2-1+1=3 characters, giving
            ' "b,c".
            TargetStr = Right(TargetStr, Len(TargetStr) - InStr(TargetStr, Sep) - Len(Sep) + 1)
            i = i + 1
        End While
        Arr(i) = TargetStr
        pSplit = i
    End Function

    'Split
    ' pSplitCount 1`
    Public Sub pSplitCount(ByVal TargetStr As String, ByVal Sep As String, ByRef Arr() As String, ByRef SepCount As Short)
        ' Stores at most SepCount pieces from Arr(1), each being text that was followed by a
        ' separator; no count is returned.
        Dim i As Short

        i = 1
        While (InStr(TargetStr, Sep) <> 0)
            Arr(i) = Left(TargetStr, InStr(TargetStr, Sep) - 1)
            TargetStr = Right(TargetStr, Len(TargetStr) - InStr(TargetStr, Sep) - Len(Sep) + 1)
            i = i + 1
            If SepCount < i Then
                Exit Sub    '”‚ðŒÀ’è
            End If
        End While
    End Sub


    'pSplitCount ‹ó”’Ž‚Î‚µ
    Public Sub pSplitCountNone(ByVal TargetStr As String, ByVal Sep As String, ByRef Arr() As String, ByRef SepCount As Short)
        ' Like pSplitCount but skips empty pieces without advancing i; when the SepCount-th slot
        ' is reached, all remaining text is stored there. "a,,b,c" with SepCount 2 gives
        ' Arr(1)="a", Arr(2)="b,c".
        Dim i As Short
        Dim StrBuf As String

        i = 1
        While (InStr(TargetStr, Sep) <> 0)
            StrBuf = Left(TargetStr, InStr(TargetStr, Sep) - 1)
            If (StrBuf <> "") Then
                If SepCount > i Then
                    Arr(i) = StrBuf
                Else
                    '”‚ÆˆÙ‚È‚èŽc‚è‚ÍAÅŒã‚Ì“ü—Í
                    Arr(i) = TargetStr
                    Exit Sub
                End If
                i = i + 1
            End If
            TargetStr = Right(TargetStr, Len(TargetStr) - InStr(TargetStr, Sep) - Len(Sep) + 1)
        End While
        Arr(i) = TargetStr
    End Sub

    '16i
    Public Function pStr3Cmp(ByVal TargetStr As String, ByVal CmpStr1 As String, ByVal CmpStr2 As String) As String
        ' Returns whichever candidate equals TargetStr, CmpStr1 first if both do, and "" for an
        ' empty target or no match.
        If (Len(TargetStr) = 0) Then
            pStr3Cmp = ""
        ElseIf (TargetStr = CmpStr1) Then
            pStr3Cmp = CmpStr1
        ElseIf (TargetStr = CmpStr2) Then
            pStr3Cmp = CmpStr2
        Else
            pStr3Cmp = ""
        End If
    End Function

    '16i
    Public Function pStrAlphaUcase(ByVal TargetStr As String) As String
        ' Upper-cases only the 26 ASCII letters in ALPHA, replacing every occurrence of each one
        ' present through pStrgSub; other characters are untouched.
        Dim i As Short
        Dim TargetChr As String

        For i = 1 To Len(ALPHA)
            TargetChr = pStrGetChr(ALPHA, i, 1)
            If (InStr(TargetStr, TargetChr) <> 0) Then
                TargetStr = pStrgSub(TargetStr, TargetChr, UCase(TargetChr))
            End If
        Next i
        pStrAlphaUcase = TargetStr
    End Function

    '16i
    Public Function pStrArg1LCmp(ByVal CmpStr1 As String, ByVal CmpStr2 As String) As Boolean
        ' Returns False when CmpStr2 starts with CmpStr1: ("ab","abc") gives False. An empty
        ' CmpStr1 always gives False.
        Dim StrAll As Short

        StrAll = Len(CmpStr1)
        If Left(CmpStr1, StrAll) = Left(CmpStr2, StrAll) Then
            pStrArg1LCmp = False
        Else
            pStrArg1LCmp = True
        End If
    End Function

    '16i
    Public Function pStrArg1LTCmp(ByVal CmpStr1 As String, ByVal CmpStr2 As String) As Boolean
        ' Suffix form of pStrArg1LCmp: False when CmpStr2 ends with CmpStr1, for example
        ' ("/","a/b/").
        Dim StrAll As Short

        StrAll = Len(CmpStr1)
        If Left(CmpStr1, StrAll) = Right(CmpStr2, StrAll) Then
            pStrArg1LTCmp = False
        Else
            pStrArg1LTCmp = True
        End If
    End Function

    '16i
    Public Sub pStrArrCls(ByRef ClsData() As String)
        ' Empties elements 1 through UBound; element 0 keeps its value.
        Dim i As Short

        For i = 1 To UBound(ClsData)
            ClsData(i) = ""
        Next i
    End Sub

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pStrBtNull(ByVal TargetStr As String, ByVal IndexL As String, ByVal IndexR As String) As String
        ' Removes the text between each IndexL and the next IndexR while keeping both markers.
        ' "a(xy)b(z)c" with "(" and ")" becomes "a()b(z)c", then "a()b()c".
        Dim IndexLPosi As Short
        Dim IndexRPosi As Short

        If ((InStr(TargetStr, IndexL) = 0) Or (InStr(TargetStr, IndexR) = 0)) Then
            pStrBtNull = TargetStr
            Exit Function
        End If

        ' Starting at -1 makes the first search begin at position -1+2=1.
        IndexLPosi = -1

        While (1)
            ' The next search starts two past the last IndexL, just beyond a kept pair of
            ' one-character markers.
            IndexLPosi = InStr(IndexLPosi + 2, TargetStr, IndexL)
            IndexRPosi = InStr(IndexLPosi + Len(IndexL), TargetStr, IndexR)

            If ((IndexLPosi = 0) Or (IndexRPosi = 0)) Then
                pStrBtNull = TargetStr
                Exit Function
            Else
                TargetStr = Left(TargetStr, IndexLPosi + Len(IndexL) - 1) & Right(TargetStr, Len(TargetStr) - IndexRPosi + 1)
            End If
        End While

    End Function

    'Œ•—ñ‚Ì‚Ü‚Ü‚ÌŒŸõ
    Public Function pStrWBtNull(ByVal TargetStr As String, ByVal IndexL As String, ByVal IndexR As String) As String

        ' When both markers exist and the first IndexL precedes the first IndexR, returns the text
        ' before the first IndexL joined to the text after the last IndexR, dropping both markers:
        ' "a(x)b(y)c" gives "ac". Otherwise the input is returned.
        If pIndex(TargetStr, IndexL) = 0 Or pIndex(TargetStr, IndexR) = 0 Then
            pStrWBtNull = TargetStr
            Exit Function
        End If

        'IndexL‚Æ..’†...‚ÆIndexR‚ð‚ÆB‚è‚­B‚ñ‚éB
        'Œ•—ñ‚Ì‚Ü‚Ü‚ÌŒŸõ->‹¤’elib‚Ö
        If InStr(TargetStr, IndexL) > InStr(TargetStr, IndexR) Then
            pStrWBtNull = TargetStr
            Exit Function
        End If

        'IndexL~..’†...<-IndexR~‚ð‚ÆB‚Á‚Ä‹ó”’‚ð‚·‚¿B‚Á‚Ä–ß‚·
        pStrWBtNull = pStrICpy(TargetStr, IndexL) & pStrIbrCpy(TargetStr, IndexR)
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pStrBtStr(ByVal TargetStr As String, ByVal IndexL As String, ByVal IndexR As String) As String

        If ((InStr(TargetStr, IndexL) = 0) Or (InStr(TargetStr, IndexR) = 0)) Then
            pStrBtStr = TargetStr
            Exit Function
        End If

        ' Takes the text after the first IndexL, then cuts it at the first IndexR in that
        ' remainder: "k=[v1][v2]" gives "v1". If no IndexR follows, the remainder is returned
        ' whole.
        pStrBtStr = pStrICpy(pStrIrCpy(TargetStr, IndexL), IndexR)
    End Function

    '16i
    Public Sub pStrCKeySort(ByRef DataSort() As String, ByVal n As Short)
        ' Bubble sort of DataSort(1..n) by the part after the last backslash; each outer pass
        ' moves the smallest remaining entry down to position i.
        Dim i As Short
        Dim j As Short
        Dim k As String

        Dim Cmp1 As Integer
        Dim Cmp2 As Integer


        'Loop
        For i = 1 To n
            For j = n To i + 1 Step -1
                'VB6‘Î‰ž
                Cmp1 = Asc(pStrFileName(DataSort(j - 1)))
                Cmp2 = Asc(pStrFileName(DataSort(j)))
                ' When both first characters have negative Asc codes, only those codes are
                ' compared, so entries sharing a first character keep their order. Otherwise the
                ' whole file names are compared, and an entry ending in a backslash gives an empty
                ' name that Asc rejects.
                If Cmp1 < 0 And Cmp2 < 0 Then
                    'JISY“B‚Ãê‡
                    If Cmp1 > Cmp2 Then
                        '“Á’iB
                        k = DataSort(j)
                        DataSort(j) = DataSort(j - 1)
                        DataSort(j - 1) = k
                    End If
                Else
                    '‚»‚êˆÈŠO‚ÌŽž
                    If (pStrFileName(DataSort(j - 1)) > pStrFileName(DataSort(j))) Then
                        k = DataSort(j)
                        DataSort(j) = DataSort(j - 1)
                        DataSort(j - 1) = k
                    End If
                End If
            Next j
        Next i
    End Sub

    '16i
    Public Sub pStrSort(ByRef DataSort() As String, ByVal n As Short)
        ' Same bubble sort as pStrCKeySort, comparing whole strings with the > operator.
        Dim i As Short
        Dim j As Short
        Dim k As String

        'Loop
        For i = 1 To n
            For j = n To i + 1 Step -1
                If (DataSort(j - 1) > DataSort(j)) Then
                    k = DataSort(j)
                    DataSort(j) = DataSort(j - 1)
                    DataSort(j - 1) = k
                End If
            Next j
        Next i
    End Sub

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pStrDirName(ByVal PathName As String) As String
        ' Text before the last backslash, or the whole path if there is none: "C:\a\b.txt" gives
        ' "C:\a".
        pStrDirName = pStrIbCpy(PathName, "\")
    End Function

    'ñ•¶Žš‰»
    Public Function pStrEgSub(ByVal CutData As String, ByVal sStr As String, ByVal dStr As String) As String
        ' Replaces left to right over the unscanned remainder, so inserted text is never
        ' rescanned: ("aaa","a","aa") gives "aaaaaa", where pStrgSub would never finish.
        Dim RetStr As String

        RetStr = ""

        While (InStr(CutData, sStr) <> 0)
            RetStr = RetStr & Left(CutData, InStr(CutData, sStr) - 1) & dStr
            CutData = Right(CutData, Len(CutData) - (InStr(CutData, sStr) - 1 + Len(sStr)))
        End While

        pStrEgSub = RetStr & CutData
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    'FileName‚ðŽæ‚èo‚·
    Public Function pStrFileName(ByVal PathName As String) As String
        ' Text after the last backslash, or the whole path if there is none.
        pStrFileName = pStrIbrCpy(PathName, "\")
    End Function
    'URL‚ÌFileName‚ðŽæ‚èo‚·
    Private Function pStrFileNameS(ByVal PathName As String) As String
        ' pStrArg1LCmp ‚Ì”½“]—p
        If pStrArg1LTCmp("/", PathName) = False Then
            PathName = pStrIbCpy(PathName, "/")
        End If
        pStrFileNameS = pStrIbrCpy(PathName, "/")
    End Function
    'URI‚Ì‹@ŠíV‘æ
    Public Function pStrURLtoBaseName(ByVal PathName As String) As String
        ' Backslash handling runs first; a URL without backslashes passes through it unchanged.
        pStrURLtoBaseName = pStrFileNameS(pStrDirBaseName(PathName))
    End Function

    'ŠgŒW‚Ì¬“_ˆÊ’u‚ðŽæ‚èo‚·
    Public Function pStrFileNameIndex(ByVal PathName As String) As String
        ' Text after the last dot, or the whole name if there is none, so "README" returns
        ' "README": "a.tar.gz" gives "gz".
        pStrFileNameIndex = pStrIbrCpy(PathName, ".")
    End Function

    'ŠgŒW‚Ì¬“_ˆÊ’u‚ðŽæ‚èo‚·
    Public Function pStrFileNameNonIndex(ByVal PathName As String) As String
        ' Text before the last dot: "a.tar.gz" gives "a.tar".
        pStrFileNameNonIndex = pStrIbCpy(PathName, ".")
    End Function

    ''' <summary>
    ''' Takes the file name before dropping the extension, so dots in directory names are ignored:
    ''' "C:\d.x\a.txt" gives "a".
    ''' </summary>
    Public Function pStrFileBaseName(ByVal PathName As String) As String
        pStrFileBaseName = pStrFileNameNonIndex(pStrFileName(PathName))
    End Function

    ''' <summary>
    ''' Name of the innermost directory: "C:\d\e\f.txt" gives "e".
    ''' </summary>
    Public Function pStrDirBaseName(ByVal PathName As String) As String
        pStrDirBaseName = pStrFileName(pStrDirName(PathName))
    End Function

    '16i
    Public Function pStrGetChr(ByVal TargetStr As String, ByVal n As Short, ByVal Count As Short) As String
        ' Substring from 1-based position n of Count characters: ("abcdef",3,2) gives "cd". An n
        ' beyond Len+1 makes Right's length negative, which raises an error.
        pStrGetChr = Left(Right(TargetStr, Len(TargetStr) - n + 1), Count)
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pStrgSub(ByVal CutData As String, ByVal sStr As String, ByVal dStr As String) As String

        ' Rescans from the start after each replacement, so newly formed matches are replaced too:
        ' ("aab","ab","b") gives "ab", then "b". A dStr containing sStr never terminates.
        While (InStr(CutData, sStr) <> 0)
            CutData = Left(CutData, InStr(CutData, sStr) - 1) & dStr & Right(CutData, Len(CutData) - (InStr(CutData, sStr) - 1 + Len(sStr)))
        End While
        pStrgSub = CutData
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;;  0101
    Public Function pStrIbCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        ' Scans from the right end; i is the distance from the end where Sep starts, so "a.b.c"
        ' with "." matches at i=2 and returns Left(5-2)="a.b".
        Dim i As Integer

        If (InStr(TargetStr, Sep) = 0) Then
            pStrIbCpy = TargetStr
            Exit Function
        End If

        For i = 1 To Len(TargetStr)
            If (Sep = Left(Right(TargetStr, i), Len(Sep))) Then
                pStrIbCpy = Left(TargetStr, Len(TargetStr) - i)
                Exit Function
            End If
        Next i

    End Function


    ' SepA‚ðŽæ‚èœ‚¢‚½’·‚³
    Public Function pStrIbrCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        ' Same right-to-left scan as pStrIbCpy but keeps the text after the last Sep: "a::b" with
        ' "::" matches at i=3 and returns Right(3-2)="b".
        Dim i As Integer
        If (InStr(TargetStr, Sep) = 0) Then
            pStrIbrCpy = TargetStr
            Exit Function
        End If
        For i = 1 To Len(TargetStr)
            If (Sep = Left(Right(TargetStr, i), Len(Sep))) Then
                pStrIbrCpy = Right(TargetStr, i - Len(Sep))
                Exit Function
            End If
        Next i
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;; ì¬“ú:2000/01/17
    Public Function pStrICpy(ByVal TargetStr As String, ByVal Sep As String) As String

        ' Text before the first Sep, or the whole string if Sep is absent.
        If (InStr(TargetStr, Sep) = 0) Then
            pStrICpy = TargetStr
        Else
            pStrICpy = Left(TargetStr, InStr(TargetStr, Sep) - 1)
        End If
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;; ì¬“ú:2000/01/17
    Public Function pStrInbStr(ByVal TargetStr As String, ByVal Index As String) As Short
        ' 1-based position of the last Index, or 0 if absent: "a.b.c" with "." gives 5-2+1=4.
        If (InStr(TargetStr, Index) = 0) Then
            pStrInbStr = 0
        Else
            Dim i As Short
            For i = 1 To Len(TargetStr)
                If (Index = Left(Right(TargetStr, i), Len(Index))) Then
                    pStrInbStr = Len(TargetStr) - i + 1
                    Exit Function
                End If
            Next i
        End If
    End Function

    '16iƒ\
    ' ;;;‚P`, 
    ' ;;;ì¬“ú:2000/01/17
    Public Function pStrIrCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        ' Text after the first Sep, or the whole string if absent: "a.b.c" gives "b.c".
        If (InStr(TargetStr, Sep) = 0) Then
            pStrIrCpy = TargetStr
        Else
            pStrIrCpy = Right(TargetStr, Len(TargetStr) - InStr(TargetStr, Sep) - Len(Sep) + 1)
        End If
    End Function

    Public Function pStrKbCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        Dim i As Integer
        If (InStr(TargetStr, Sep) = 0) Then
            pStrKbCpy = ""
            Exit Function
        End If
        For i = 1 To Len(TargetStr)
            If (Sep = Left(Right(TargetStr, i), Len(Sep))) Then
                pStrKbCpy = Left(TargetStr, Len(TargetStr) - i)
                Exit Function
            End If
        Next i
    End Function

    Public Function pStrKbrCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        Dim i As Integer
        If InStr(TargetStr, Sep) = 0 Then
            pStrKbrCpy = ""
            Exit Function
        End If
        For i = 1 To Len(TargetStr)
            If (Sep = Left(Right(TargetStr, i), Len(Sep))) Then
                pStrKbrCpy = Right(TargetStr, i - Len(Sep))
                Exit Function
            End If
        Next i
    End Function

    Public Function pStrKCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        If (InStr(TargetStr, Sep) = 0) Then
            pStrKCpy = ""
        Else
            pStrKCpy = Left(TargetStr, InStr(TargetStr, Sep) - 1)
        End If
    End Function

    '16iƒ\
    ' ;;; ‚P`, 
    ' ;;; ì¬“ú:2000/01/20
    Public Function pStrKrCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        If (InStr(TargetStr, Sep) = 0) Then
            pStrKrCpy = ""
        Else
            pStrKrCpy = Right(TargetStr, Len(TargetStr) - InStr(TargetStr, Sep) - Len(Sep) + 1)
        End If
    End Function

    ''' <summary>
    ''' Compares only the shorter length: False when one string is a prefix of the other, and True
    ''' when they differ or either is empty.
    ''' </summary>
    Public Function pStrlCmp(ByVal CmpStr1 As String, ByVal CmpStr2 As String) As Boolean
        Dim db_Len As Short

        If Len(CmpStr1) < Len(CmpStr2) Then
            db_Len = Len(CmpStr1)
        Else
            db_Len = Len(CmpStr2)
        End If
        If db_Len = 0 Then
            pStrlCmp = True
        ElseIf Left(CmpStr1, db_Len) = Left(CmpStr2, db_Len) Then
            pStrlCmp = False
        Else
            pStrlCmp = True
        End If
    End Function

    ''' <summary>
    ''' False when the first Length characters match; Length is ByRef but not changed.
    ''' </summary>
    Public Function pStrnCmp(ByRef CmpStr1 As String, ByRef CmpStr2 As String, ByRef Length As Short) As Boolean
        If Left(CmpStr1, Length) = Left(CmpStr2, Length) Then
            pStrnCmp = False
        Else
            pStrnCmp = True
        End If
    End Function

    Public Function pStrnCpy(ByRef TargetStr As String, ByRef Length As Short) As String
        pStrnCpy = Left(TargetStr, Length)
    End Function

    ''' <summary>
    ''' Drops the first Length characters, returning the input if it is shorter: ("abc",3) gives ""
    ''' and ("abc",5) gives "abc".
    ''' </summary>
    Public Function pStrnrCpy(ByRef TargetStr As String, ByRef Length As Short) As String
        If Len(TargetStr) < Length Then
            pStrnrCpy = TargetStr
        Else
            pStrnrCpy = Right(TargetStr, Len(TargetStr) - Length)
        End If
    End Function

    ''' <summary>
    ''' Count of zero or less leaves RetStr unassigned, so Nothing is returned.
    ''' </summary>
    Public Function pStrSetFill(ByVal TargetStr As String, ByVal Count As Short) As String
        Dim i As Short
        Dim RetStr As String

        For i = 1 To Count
            RetStr = RetStr & TargetStr
        Next i
        pStrSetFill = RetStr
    End Function

    ''' <summary>
    ''' After trimming, removes each inner U+0020 space one at a time: " a b  c " gives "abc".
    ''' </summary>
    Public Function pStrSpaCut(ByVal TargetStr As String) As String
        Dim RetStr As String

        RetStr = Trim(TargetStr)
        While (InStr(RetStr, Space(1)) <> 0)
            RetStr = Left(RetStr, InStr(RetStr, Space(1)) - 1) & Right(RetStr, Len(RetStr) - InStr(RetStr, Space(1)))
        End While
        pStrSpaCut = RetStr
    End Function

    ''' <summary>
    ''' Replaces only the first occurrence; pExpand relies on this to handle one tab per pass.
    ''' </summary>
    Public Function pStrSub(ByVal TargetStr As String, ByRef sStr As String, ByRef dStr As String) As String
        Dim RetStr As String

        RetStr = TargetStr
        If (InStr(RetStr, sStr) <> 0) Then

            RetStr = Left(RetStr, InStr(RetStr, sStr) - 1) & dStr & Right(RetStr, Len(RetStr) - (InStr(RetStr, sStr) - 1 + Len(sStr)))

        End If
        pStrSub = RetStr
    End Function

    ''' <summary>
    ''' Collapses runs of Index into one: "a,,,b" with "," gives "a,b". TargetStr is ByRef and
    ''' reassigned, so the caller's variable changes too.
    ''' </summary>
    Public Function pStrTin(ByRef TargetStr As String, ByRef Index As String) As String
        Dim Ind_Ind As String

        Ind_Ind = Index & Index
        While (InStr(TargetStr, Ind_Ind) <> 0)
            TargetStr = pStrgSub(TargetStr, Ind_Ind, Index)
        End While
        pStrTin = TargetStr
    End Function

    '8bit‚Å‚ÌŠm•Û
    '2000/08/25
    Public Function pUniLeft(ByVal str1 As String, ByVal n As Short) As String
        ' These wrappers count UTF-16 characters, not bytes.
        pUniLeft = Left(str1, n)
    End Function

    Public Function pUniLen(ByVal str1 As String) As Integer
        pUniLen = Len(str1)
    End Function

    Public Function pUniMidB(ByVal str1 As String, ByVal Start As Short, ByVal Length As Short) As String
        pUniMidB = Mid(str1, Start, Length)
    End Function

    Public Function pUniRight(ByVal str1 As String, ByVal n As Short) As String
        pUniRight = Right(str1, n)
    End Function

    ''' <summary>
    ''' Byte count in Encoding.Default, which is the system ANSI code page on .NET Framework and
    ''' UTF-8 on .NET Core.
    ''' </summary>
    Public Function pStrConvLenB(ByVal TargetStr As String) As Integer
        Return System.Text.Encoding.Default.GetByteCount(TargetStr)
    End Function

    ''' <summary>
    ''' Linear search of Arr(1..ArrCount) stopping at the first exact match; an ArrCount of 0 gives
    ''' False.
    ''' </summary>
    Public Function pArrExist(ByVal Arr() As String, ByVal ArrCount As Integer, ByVal SearchStr As String) As Boolean
        Dim i As Integer
        Dim Ret As Boolean
        Ret = False
        For i = 1 To ArrCount
            If Arr(i) = SearchStr Then
                Ret = True
                Exit For
            End If
        Next
        pArrExist = Ret
    End Function

    Public Function pStrCutComment(ByVal buf As String) As String
        ' Text before the first C_COMMENT, or the whole line if it has none.
        pStrCutComment = pStrICpy(buf, C_COMMENT)
    End Function
    Public Function IsComment(ByVal buf As String) As Boolean
        ' True only when buf starts with C_COMMENT; leading blanks make it False.
        IsComment = Not pStrArg1LCmp(C_COMMENT, buf)
    End Function
    Public Function pStrCmpUCase(ByVal CmpStr1 As String, ByVal CmpStr2 As String) As Boolean
        ' Case-insensitive equality by upper-casing both strings; pStriCmp does the same.
        pStrCmpUCase = (UCase$(CmpStr1) = UCase$(CmpStr2))
    End Function

    Public Function pStrAddHyp(ByVal TargetStr As String) As String
        ' Blank or space-only input is returned as given, spaces kept.
        If Trim(TargetStr) = "" Then
            pStrAddHyp = TargetStr
        Else
            pStrAddHyp = " - " & TargetStr
        End If
    End Function

    Public Function pStrLrCpy(ByVal TargetStr As String, ByVal Sep As String) As String
        Dim idx As Integer
        Dim sepLen As Short

        ' Strips every leading repeat of Sep: "--ab" with "-" gives idx 2, drops 2 characters and
        ' returns "ab".
        idx = pIndexL(TargetStr, Sep)
        If idx = 0 Then
            pStrLrCpy = TargetStr
        Else
            sepLen = idx * Len(Sep)
            pStrLrCpy = pStrnrCpy(TargetStr, sepLen)
        End If
    End Function

    ''' <summary>
    ''' No return type is declared, so under Option Strict Off it returns Object.
    ''' </summary>
    Public Function pStrCArrToString(ByVal Arr() As String, ByVal Count As Integer, Optional ByVal Sep As String = vbCrLf)
        Dim i As Integer
        Dim RetStr As String
        For i = 1 To Count
            RetStr = RetStr & Arr(i) & Sep
        Next i
        ' Each element is followed by Sep, and the last Sep is cut here: Arr("a","b") with ","
        ' builds "a,b," and returns "a,b".
        pStrCArrToString = pStrIbCpy(RetStr, Sep)
    End Function
    Public Function pStriCmp(ByVal s1 As String, ByVal s2 As String) As Boolean
        pStriCmp = UCase$(s1) = UCase$(s2)
    End Function
End Module
