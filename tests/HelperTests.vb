''' <summary>
''' Checks the profile-string replacements and the string helpers the output relies on, each by
''' direct calls on fixed input. The ini cases show that section and key lookups ignore case, that
''' rewriting a key keeps the section's first spelling but takes the key's latest, that a buffer
''' size of 4 yields three characters, that ';' lines are skipped, and that writing beneath the ini
''' file itself returns 0. The string cases trace each cut: pSplit leaves the remainder in its last
''' slot, pStrIbCpy drops the last segment, and pExpand pads tabs to four-column stops.
''' </summary>
Public Class HelperTests
    <Fact>
    Public Sub IniReplacementReadsAndWritesWindowsStyleFiles()
        Dim IniFile As String = Path.Combine(AddInHost.NewDir("ini"), "Test.Ini")
        Dim Value As String = Nothing
        Assert.Equal(4, GetPrivateProfileString("HOTDOC", "KEY", "none", Value, 1024, IniFile))
        Assert.Equal("none", Value)
        Assert.NotEqual(0, WritePrivateProfileString("HOTDOC", "Key", "一", IniFile))
        Assert.NotEqual(0, WritePrivateProfileString("LANG", "Other", "x", IniFile))
        Assert.NotEqual(0, WritePrivateProfileString("hotdoc", "KEY", "二", IniFile))
        Assert.Equal({"[HOTDOC]", "KEY=二", "[LANG]", "Other=x"}, File.ReadAllLines(IniFile))
        Assert.Equal(1, GetPrivateProfileString("Hotdoc", "key", "", Value, 1024, IniFile))
        Assert.Equal("二", Value)
        File.WriteAllLines(IniFile, {"; Other=y", "[LANG]", "Long=abcdef"})
        Assert.Equal(0, GetPrivateProfileString("LANG", "Missing", "", Value, 1024, IniFile))
        Assert.Equal(3, GetPrivateProfileString("LANG", "Long", "", Value, 4, IniFile))
        Assert.Equal("abc", Value)
        Assert.Equal(0, WritePrivateProfileString("HOTDOC", "Key", "x", Path.Combine(IniFile, "sub", "No.Ini")))
    End Sub

    <Fact>
    Public Sub StringHelpersCutAndSplitAsTheOutputNeeds()
        Dim Arr(2) As String
        Assert.Equal(2S, pSplit("a,b,c", ",", Arr))
        Assert.Equal({"a", "b,c"}, Arr.Skip(1))
        Dim Fields(6) As String
        pSplitCount("Const○Public○X○]]", "○", Fields, 6S)
        Assert.Equal({"Const", "Public", "X", Nothing}, Fields.Skip(1).Take(4))
        Assert.Equal("NS.Outer", pStrIbCpy("NS.Outer.Inner", "."))
        Assert.Equal("NS", pStrIbCpy("NS", "."))
        Assert.Equal("b = c", pStrIrCpy("a = b = c", "= "))
        Assert.Equal("v", pStrBtStr("k=[v]w", "[", "]"))
        Assert.Equal("no marks", pStrBtStr("no marks", "[", "]"))
        Assert.Equal("a/**/b/**/", pStrBtNull("a/*x*/b/*/y*/", "/*", "*/"))
        Assert.Equal("ab  c", pExpand("ab" & vbTab & "c", 4))
        Assert.Equal("    x", pExpand(vbTab & "x", 4))
    End Sub
End Class
