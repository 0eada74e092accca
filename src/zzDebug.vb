' Debugging helpers for the Visual Studio automation model. Some show project, selection,
' command-window and document data in message boxes. Others write code-model elements, globals,
' properties and option pages to a per-project text log. The log path is held in mLogFile:
' PutLogInit sets it and empties the file, and each later PutLog appends one entry, so PutLogInit
' must run first. zPrintProperty turns a Properties collection into "name : [value]" lines and
' appends them to a string passed ByRef.
Imports EnvDTE
Imports EnvDTE80

Partial Module zzDebug
    Const mLogStat As Integer = 1
    ''' <summary>
    ''' Full path of the current log file. It is empty until PutLogInit has run, and PutLog writes
    ''' to whatever path it holds.
    ''' </summary>
    Private mLogFile As String

    Public Sub PromptToSaveExample(ByVal DTE As DTE)
        ' Opens a fixed file in the editor, using the view kind given by the GUID as the second
        ' argument.
        DTE.ItemOperations.OpenFile("C:\Tmp\ocgen.log", "{7651A703-06E5-11D1-8EBD-00A0C90F26EA}")
    End Sub

    Public Sub ListProperties(ByVal DTE As DTE)
        Dim props As Properties
        Dim prop As [Property]
        Dim objReturn As String

        ' This shows one message box per project. Only properties whose value text is not
        ' empty are listed, as name, value and type separated by tabs; a property whose value is
        ' Nothing or can't be read is left out.
        On Error Resume Next
        For Each proj As EnvDTE.Project In DTE.Solution.Projects
            props = proj.Properties

            objReturn = proj.UniqueName & vbCrLf

            For Each prop In props
                If prop.Value.ToString <> "" Then
                    objReturn = objReturn & prop.Name & vbTab & prop.Value.ToString & vbTab & prop.Value.GetType().ToString & vbCrLf
                End If
            Next
            MsgBox(objReturn)
        Next
    End Sub


    Public Sub TestAspx(ByVal nProjectItem As ProjectItem)
        If pStrFileNameIndex(nProjectItem.Name) <> "aspx" Then Exit Sub
        Dim buf As String

        ' Assumes the item's document is already open, because its active window's object is cast
        ' to an HTML editor window.
        Dim win As EnvDTE.HTMLWindow = nProjectItem.Document.ActiveWindow.Object
        Dim nCurrentTab As EnvDTE.vsHTMLTabs = win.CurrentTab
        ' The text is read through the source tab's window. The tab saved just above is put back
        ' at the end, so the user's view is unchanged.
        win.CurrentTab = EnvDTE.vsHTMLTabs.vsHTMLTabsSource

        Dim objTextWindow As TextWindow = win.CurrentTabObject
        Dim e As EditPoint = objTextWindow.ActivePane.StartPoint.CreateEditPoint
        e.StartOfDocument()
        ' Loops once for each line in the document, taking the count from the end point of the
        ' text. For example, a three-line page gives three iterations and a buffer of three
        ' CR-prefixed lines.
        For i As Integer = 1 To e.Parent.EndPoint.Line
            ' GetText with the line length reads from the edit point to the end of the line. Each
            ' line is prefixed with a CR, so the buffer starts with one.
            buf &= ControlChars.Cr & e.GetText(e.LineLength)
            e.LineDown()
        Next
        MsgBox(buf)
        win.CurrentTab = nCurrentTab
    End Sub

    Public Sub TestAspx2(ByVal nProjectItem As ProjectItem)
        If pStrFileNameIndex(nProjectItem.Name) <> "aspx" Then Exit Sub
        ' Code-model elements are read by 1-based index. Each name gets its own message box, so a
        ' large project shows many dialogs.
        For i As Integer = 1 To nProjectItem.Document.ActiveWindow.Project.CodeModel.CodeElements.Count
            MsgBox(nProjectItem.Document.ActiveWindow.Project.CodeModel.CodeElements.Item(i).Name)
        Next
        Dim buf As String
        zPrintProperty(nProjectItem.Properties, buf)

    End Sub
    '========================================================================================
    ' Macro that demonstrates how to:
    ' - Retrieve an object of type CommandWindow
    ' - Send the command window an input string "nav http://www.microsoft.com"
    ' - Output a string "This URL takes you to the main Microsoft website."
    ' - Clear the command window
    '========================================================================================
    Public Sub CommandWinExample(ByVal DTE As DTE)
        Dim objCW As CommandWindow

        ' The command window is looked up by its fixed window GUID key, and its Object is used as
        ' a CommandWindow.
        objCW = DTE.Windows.Item("{28836128-FC2C-11D2-A433-00C04F72D18A}").Object

        ' Passing False places the text in the command window without executing it.
        objCW.SendInput("nav http://www.microsoft.com", False)
        objCW.OutputString("This URL takes you to the main Microsoft website.")

        MsgBox("Clearing the Command window...")
        objCW.Clear()
    End Sub

    Sub PutGlobalsLog(ByVal nGlobals As EnvDTE.Globals)
        Call PutLogInit("TEST")
        On Error Resume Next
        For k As Integer = 1 To 30
            ' The index is kept as a string because PutLog takes strings ByRef and writes it as
            ' the first bracketed field.
            Dim i As String = k
            Dim t As String = nGlobals.VariableNames(k) & " : " & nGlobals(nGlobals.VariableNames(k))
            ' An index whose lookup failed is not logged.
            If Err.Number = 0 Then Call PutLog(i, t)
            Err.Clear()
        Next
        Exit Sub
    End Sub
    '========================================================================================
    ' Macro illustrating properties and methods of the SelectedItems object.
    '========================================================================================
    Public Sub SelectedItemsExample(ByVal DTE As DTE)
        Dim Selection As SelectedItems = DTE.SelectedItems

        If Selection.MultiSelect = True Then
            MsgBox("You have " & Selection.Count & " items selected in Solution Explorer.")
        End If

        ' Item(1) is the first selected entry. Its Collection is the whole selection, which the
        ' loop below walks, so at least one item must be selected.
        Dim objSelection As SelectedItem = Selection.Item(1)

        Dim strReturn As String

        ' Iterate through the collection of selected projects and projectitems

        Dim sItem As SelectedItem
        For Each sItem In objSelection.Collection
            strReturn = strReturn + sItem.Name

            ' The Project check comes first, so a selected project is reported as a project. An
            ' entry that is neither a project nor a project item adds only its name, with no line
            ' break.
            If TypeOf (sItem.Project) Is Project Then
                strReturn = strReturn & " Project-" & sItem.Project.Name & vbCrLf
            ElseIf TypeOf (sItem.ProjectItem) Is ProjectItem Then
                strReturn = strReturn & sItem.ProjectItem.Name & vbCrLf
            End If
        Next
        MsgBox("You selected: " & strReturn)
    End Sub

    '========================================================================================
    Public Sub GlobalsExample(ByVal DTE As DTE)
        Dim Globals As Globals = DTE.Globals
        Call PutLogInit("TEST")
        On Error Resume Next
        ' This reads the same fixed 30 indexes as PutGlobalsLog, with errors resumed rather than
        ' raised.
        For i As Integer = 1 To 30
            Dim s1 As String = i
            Dim s2 As String = Globals.VariableNames(i) & " ■ " & Globals(Globals.VariableNames(i))
            If Err.Number = 0 Then Call PutLog(s1, s2)
            Err.Clear()
        Next

    End Sub

    Public Sub DebugPrintClass(ByVal nCodeClass As CodeClass)

        ' Resume Next lets each group below be skipped when the class doesn't support that
        ' collection, while the remaining groups are still logged.
        On Error Resume Next
        Dim CE As CodeElement
        Dim ExtenderName As Object
        Dim i As Integer

        ' Each group is logged with its own tag in the second field, so entries can be told apart
        ' in the log: interfaces, bases, children, derived types, extender names and attributes.
        For Each CE In nCodeClass.ImplementedInterfaces
            Call PutLog(nCodeClass.FullName & " : " & CE.Name, "要素1")
        Next

        For Each CE In nCodeClass.Bases 'VB.NETでは継承できるのは1つ
            Call PutLog(nCodeClass.FullName & " : " & CE.Name, "要素2")
        Next

        ' Children are read by 1-based index rather than For Each, and each child's name is
        ' logged.
        For i = 1 To nCodeClass.Children.Count
            Call PutLog(nCodeClass.FullName & " : " & nCodeClass.Children.Item(i).Name, "要素3")
        Next

        For Each CE In nCodeClass.DerivedTypes
            Call PutLog(nCodeClass.FullName & " : " & CE.Name, "要素4")
        Next

        For Each ExtenderName In nCodeClass.ExtenderNames
            Call PutLog(nCodeClass.FullName & " : " & ExtenderName, "要素5")
        Next

        For Each CE In nCodeClass.Attributes
            Call PutLog(nCodeClass.FullName & " : " & CE.Name, "要素6-1")
        Next
    End Sub

    Public Sub DebugPrint(ByVal nCodeElement As CodeElement)
        ' Logs only elements whose kind is none of the nine listed kinds. Structs, enums,
        ' delegates, classes, variables, properties, functions, namespaces and interfaces produce
        ' no entry.
        If Not nCodeElement.Kind = vsCMElement.vsCMElementStruct And Not nCodeElement.Kind = vsCMElement.vsCMElementEnum And Not nCodeElement.Kind = vsCMElement.vsCMElementDelegate And Not nCodeElement.Kind = vsCMElement.vsCMElementClass And Not nCodeElement.Kind = vsCMElement.vsCMElementVariable And Not nCodeElement.Kind = vsCMElement.vsCMElementProperty And Not nCodeElement.Kind = vsCMElement.vsCMElementFunction And Not nCodeElement.Kind = vsCMElement.vsCMElementNamespace And Not nCodeElement.Kind = vsCMElement.vsCMElementInterface Then
            Call PutLog(nCodeElement.Kind.ToString & " : " & nCodeElement.FullName, "要素")
        End If

    End Sub
    '========================================================================================
    Public Sub TestPut(ByVal applicationObject As DTE, ByVal nProject As Project, ByVal VnfFileName As String)
        ' The whole dump is built up in this string and written at the end as a single log entry.
        Dim s As String = vbCrLf

        Call PutLogInit(nProject.Name)

        ' With Resume Next, a section that fails part way is skipped and the next section heading
        ' is still appended.
        On Error Resume Next
        s = s & "# 0 ################################################################" & vbCrLf
        zPrintProperty(nProject.Properties, s)
        s = s & "# 1 ################################################################" & vbCrLf
        zPrintProperty(applicationObject.Solution.Properties, s)

        s = s & "# 2 ################################################################" & vbCrLf
        Dim pc As Configuration
        For Each pc In nProject.ConfigurationManager
            ' The DefineConstants value of each configuration is added as its own line before that
            ' configuration's full property list.
            s = s + "DefineConstants : " + pc.Properties.Item("DefineConstants").Value + vbCrLf
            zPrintProperty(pc.Properties, s)
        Next

        s = s & "# 3 ################################################################" & vbCrLf
        Dim i As Integer
        For i = 1 To nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Count
            s = s & nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Item(i).CanonicalName & vbCrLf
            s = s & nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Item(i).Description & vbCrLf
            s = s & nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Item(i).DisplayName & vbCrLf
            ' Only the first file name and first URL of each output group are added.
            s = s + nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Item(i).FileNames(0) + vbCrLf
            s = s + nProject.ConfigurationManager.ActiveConfiguration.OutputGroups.Item(i).FileURLs(0) + vbCrLf
        Next

        s = s & "# 4 ################################################################" & vbCrLf
        TestPutProp(applicationObject, "Environment", "General", s)
        TestPutProp(applicationObject, "Environment", "Documents", s)
        TestPutProp(applicationObject, "Environment", "Help", s)
        TestPutProp(applicationObject, "Environment", "Keyboard", s)
        TestPutProp(applicationObject, "Environment", "ProjectsAndSolution", s)
        TestPutProp(applicationObject, "Environment", "TaskList", s)
        TestPutProp(applicationObject, "Environment", "WebBrowser", s)
        TestPutProp(applicationObject, "TextEditor", "General", s)
        TestPutProp(applicationObject, "TextEditor", "PlainText", s)
        TestPutProp(applicationObject, "FontsAndColors", "TextEditor", s)

        s = s & "# 5 ################################################################" & vbCrLf
        ' Sections 5 and 6 need the project's Object to be a VSLangProj project, because its
        ' imports and web references folder are read.
        Dim vsp As VSLangProj.VSProject = CType(nProject.Object, VSLangProj.VSProject)
        Dim oImports As VSLangProj.Imports = vsp.Imports
        For i = 1 To oImports.Count
            s = s & oImports.Item(i).ToString & vbCrLf
        Next

        s = s & "# 6 ################################################################" & vbCrLf
        Dim oItems As ProjectItem
        oItems = vsp.WebReferencesFolder
        Dim item1 As ProjectItem
        Dim item2 As ProjectItem

        ' Heading is the folder name and its file count in brackets. Below it come the folder's
        ' items, then their children indented by one space with their properties.
        s = s & "[" & oItems.Name & ":" & oItems.FileCount & "]" & vbCrLf
        For Each item1 In oItems.ProjectItems
            s = s & item1.Name & vbCrLf
            For Each item2 In item1.ProjectItems
                s = s & " " & item2.Name & vbCrLf
                zPrintProperty(item2.Properties, s)
            Next
            s = s & vbCrLf
        Next

        Dim buf As String = ""
        ' The whole dump goes in the first field and the second field is empty, so the file gets
        ' one entry of the form " [dump][]".
        Call PutLog(s, buf)

        Exit Sub
    End Sub

    ''' <summary>
    ''' Appends a heading naming Category and Page, then that option page's properties. A page the
    ''' host lacks raises before anything more is added.
    ''' </summary>
    Public Sub TestPutProp(ByVal applicationObject As DTE, ByVal Category As String, ByVal Page As String, ByRef s As String)
        s = s & "[" & Category & " : " & Page & "]" & vbCrLf
        zPrintProperty(applicationObject.Properties(Category, Page), s)
    End Sub

    Public Sub PutLogInit(ByVal ProjName As String)
        ' The log goes in the directory returned by iGetHdIniFile for the PUTTEXTDOCDIR key, named
        ' after the project, so each project has its own file.
        mLogFile = Lib_Renamed.iGetHdIniFile("PUTTEXTDOCDIR") & "\" & ProjName & "_LOG.TXT"
        Dim i As Integer = FreeFile()
        ' Opening in Output mode and closing at once creates the file, or cuts an existing one to
        ' zero length, so each run starts an empty log.
        FileOpen(i, mLogFile, OpenMode.Output)
        FileClose(i)
    End Sub

    Public Sub PutLog(ByRef str1 As String, ByRef str2 As String)
        Dim FileNum As Short = FreeFile()
        ' Any nonzero result from sOpenAppend takes the error branch: a message box shows the path
        ' and nothing is written.
        If sOpenAppend(mLogFile, FileNum) Then
            MsgBox("オープンエラー:" & mLogFile)
            Exit Sub
        End If
        ' Each entry is one line with both arguments in brackets, for example " [3][name :
        ' value]". The file is closed after each line, so no handle is held between calls.
        PrintLine(FileNum, " [" & str1 & "][" & str2 & "]")
        FileClose(FileNum)

    End Sub
    '========================================================================================
    Public Function sOpenAppend(ByVal FileName As String, ByRef FileNum As Short) As Short

        On Error Resume Next

        ' Resume Next turns an open failure into an Err value instead of an exception, and the
        ' check below maps it to a return code.
        FileOpen(FileNum, FileName, OpenMode.Append)

        If Err.Number Then
            sOpenAppend = ERR_CODE

        Else
            sOpenAppend = NORMAL_CODE
        End If

    End Function
    Public Sub zPrintProperty(ByVal nProperties As Properties, ByRef s As String)
        On Error Resume Next
        Dim str1 As String
        Dim P As [Property]
        For Each P In nProperties
            If P.Value Is Nothing Then
                str1 = "Nothing"
            Else
                str1 = P.Value.ToString
            End If
            ' A property whose value is Nothing is written as the literal text Nothing in
            ' brackets, which is kept apart from an empty value shown as [].
            s = s & P.Name & " : [" & str1 & "]" & C_CRLF
        Next
        Exit Sub
    End Sub
End Module
