' Stand-in for Visual Studio: the DTE object, its windows, option pages, commands and the add-in
' registration, over the solution that DevEnvMain opens.
Imports EnvDTE

''' <summary>An EnvDTE collection: Count, Item by 1-based number or by name, For Each, Parent.</summary>
Public Class VsCollection
    Inherits StandIn
    Public ReadOnly Items As New List(Of StandIn)
    Public Parent As Object

    Public Sub New(ByVal FaceType As Type, Optional ByVal Owner As Object = Nothing)
        MyBase.New(FaceType)
        Parent = Owner
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Object) As Object
        If TypeOf Index Is String Then
            For Each Entry As Object In Items
                If String.Equals(CStr(Entry.Name), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return Entry
            Next
            Throw New ArgumentException("The parameter is incorrect: " & CStr(Index))
        End If
        Return Items(CInt(Index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

Public Class VsProperty
    Inherits StandIn
    Public Name As String
    Public Value As Object

    Public Sub New(ByVal PropName As String, ByVal PropValue As Object)
        MyBase.New(GetType(EnvDTE.Property))
        Name = PropName
        Value = PropValue
    End Sub
End Class

Public Class VsProperties
    Inherits VsCollection

    Public Sub New(Optional ByVal Owner As Object = Nothing)
        MyBase.New(GetType(EnvDTE.Properties), Owner)
    End Sub

    Public Sub Add(ByVal Name As String, ByVal Value As Object)
        Items.Add(New VsProperty(Name, Value))
    End Sub

    ''' <summary>The value of the first property of that name as text, Nothing when there is none.</summary>
    Public Function Value(ByVal Name As String) As String
        Return CStr(Items.Cast(Of VsProperty)().Where(Function(P) P.Name = Name).Select(Function(P) P.Value).FirstOrDefault())
    End Function
End Class

Public Class VsWindow
    Inherits StandIn
    Private ReadOnly mDte As VsDte
    Public Caption As String
    Public Kind As String
    Public Type As vsWindowType
    Public Visible As Boolean = True
    Public WindowState As vsWindowState = vsWindowState.vsWindowStateNormal
    Public Document As VsDocument
    Public IsDesigner As Boolean

    Public Sub New(ByVal Dte As VsDte, ByVal WinCaption As String, ByVal WinKind As String, ByVal WinType As vsWindowType)
        MyBase.New(GetType(EnvDTE.Window))
        mDte = Dte
        Caption = WinCaption
        Kind = WinKind
        Type = WinType
    End Sub

    Public Sub Activate()
        Visible = True
        mDte.ActiveWindow = Me
    End Sub

    ''' <summary>Hides the window; the last window of a document closes the document.</summary>
    Public Sub Close(Optional ByVal SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo)
        ' SaveChanges is ignored and nothing is saved, unlike Visual Studio, which saves the
        ' document when given vsSaveChangesYes.
        Visible = False
        If Document Is Nothing Then Exit Sub
        mDte.Windows.Items.Remove(Me)
        If mDte.ActiveWindow Is Me Then mDte.ActiveWindow = mDte.MainWindow
        If Not mDte.Windows.Items.Cast(Of VsWindow)().Any(Function(W) W.Document Is Document) Then Document.Item.Document = Nothing
    End Sub
End Class

Public Class VsAddIn
    Inherits StandIn
    Public ProgID As String
    Public Name As String

    Public Sub New(ByVal AddInProgID As String)
        MyBase.New(GetType(EnvDTE.AddIn))
        ProgID = AddInProgID
        Name = AddInProgID
    End Sub
End Class

Public Class VsCommand
    Inherits StandIn
    Public Name As String

    Public Sub New(ByVal CommandName As String)
        MyBase.New(GetType(EnvDTE.Command))
        Name = CommandName
    End Sub
End Class

''' <summary>Records the commands that add-ins register, as ProgID.Name.</summary>
Public Class VsCommands
    Inherits VsCollection

    Public Sub New()
        MyBase.New(GetType(EnvDTE80.Commands2))
    End Sub

    ''' <summary>
    ''' The arguments in Rest, such as button text, tooltip and bitmap, are ignored, unlike Visual
    ''' Studio, which uses them to show the command.
    ''' </summary>
    Public Function AddNamedCommand2(ByVal AddInInstance As Object, ByVal Name As String, ByVal ParamArray Rest() As Object) As Object
        Dim FullName As String = CType(AddInInstance, VsAddIn).ProgID & "." & Name
        If Items.Cast(Of VsCommand)().Any(Function(C) C.Name = FullName) Then Throw New ArgumentException("Command already exists: " & FullName)
        Dim NewCommand As New VsCommand(FullName)
        Items.Add(NewCommand)
        Return NewCommand
    End Function
End Class

Public Class VsDte
    Inherits StandIn
    ''' <summary>
    ''' Fixed, whatever Visual Studio is installed, unlike DTE.Version, which reports the running
    ''' release.
    ''' </summary>
    Public ReadOnly Version As String = "17.0"
    Public Solution As VsSolution
    Public ReadOnly Windows As New VsCollection(GetType(EnvDTE.Windows))
    Public ActiveWindow As VsWindow
    Public MainWindow As VsWindow
    Public ReadOnly DisplayMode As vsDisplay = vsDisplay.vsDisplayMDITabs
    Public ReadOnly Commands As New VsCommands()

    ''' <summary>Opens the solution, or none when SlnPath is "".</summary>
    Public Sub New(ByVal SlnPath As String)
        MyBase.New(GetType(EnvDTE80.DTE2))
        MainWindow = New VsWindow(Me, "Microsoft Visual Studio", "Tool", vsWindowType.vsWindowTypeMainWindow)
        ActiveWindow = MainWindow
        For Each ToolCaption As String In New String() {"ソリューション エクスプローラー", "プロパティ", "タスク一覧", "出力"}
            Windows.Items.Add(New VsWindow(Me, ToolCaption, "Tool", vsWindowType.vsWindowTypeToolWindow))
        Next
        Solution = New VsSolution(Me, SlnPath)
    End Sub

    ''' <summary>The option pages of Tools/Options that the stand-in has; any other raises.</summary>
    Public Function Properties(ByVal Category As String, ByVal Page As String) As Object
        If Category = "TextEditor" AndAlso (Page = "Basic" OrElse Page = "CSharp") Then
            ' The page holds just TabSize and IndentSize, both fixed at 4, unlike Visual Studio,
            ' whose page carries every editor option with the user's own values.
            Dim Options As New VsProperties()
            Options.Add("TabSize", 4)
            Options.Add("IndentSize", 4)
            Return Options
        End If
        Throw New System.Runtime.InteropServices.COMException("Invalid option page: " & Category & "/" & Page)
    End Function

    ''' <summary>The view commands act on the active document; any other command raises.</summary>
    Public Sub ExecuteCommand(ByVal CommandName As String, Optional ByVal CommandArgs As String = "")
        Dim Doc As VsDocument = If(ActiveWindow Is Nothing, Nothing, ActiveWindow.Document)
        Select Case CommandName
            Case "View.ViewCode"
                If Doc Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Command ""View.ViewCode"" is not available.")
                Doc.Item.ShowWindow(False).Activate()
            Case "View.ViewDesigner", "View.ViewMarkup"
                If Doc Is Nothing OrElse Not Doc.Item.HasDesigner Then Throw New System.Runtime.InteropServices.COMException("Command """ & CommandName & """ is not available.")
                Doc.Item.ShowWindow(True).Activate()
            Case Else
                Throw New System.Runtime.InteropServices.COMException("Command """ & CommandName & """ is not valid.")
        End Select
    End Sub
End Class
