' A list-box dialog lets the user choose which of a set of project file paths to keep.
' SelectVbpFile copies the caller's 1-based array into the form, preselects every entry, and shows
' the shared DefInstance topmost. When mCheckExecStat(X_SELECTION) is nonzero it skips the dialog
' instead. The button handlers set mSelProjReturn and mProjectFileCheck, which SelectVbpFile reads
' afterwards to blank the unchosen entries.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class SelProj
	Inherits System.Windows.Forms.Form
	
#Region "アップグレード ウィザードのサポート コード "
	Private Shared m_vb6FormDefInstance As SelProj
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As SelProj
		Get
			' A new form is built when none exists or the last one was disposed.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New SelProj()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	Private mSelProjReturn As Integer
	Private mProjectFileCount As Short
	Private mProjectFileList() As String
	Private mProjectFileCheck() As Boolean
	
	Private Sub cmdAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll.Click
		Dim i As Short
		
		For i = 1 To lstProject.Items.Count
			lstProject.SetSelected(i - 1, True)
		Next 
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		mSelProjReturn = IDCANCEL
		Me.Close()
	End Sub
	
	Private Sub cmdNothing_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNothing.Click
		Dim i As Short
		
		For i = 1 To lstProject.Items.Count
			lstProject.SetSelected(i - 1, False)
		Next 
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim i As Short
		Dim SelFlg As Boolean
		
		mSelProjReturn = IDOK
		SelFlg = False
		
		For i = 1 To lstProject.Items.Count
			' Check flags are 1-based while list indices are 0-based, hence i - 1.
			mProjectFileCheck(i) = lstProject.GetSelected(i - 1)
			If lstProject.GetSelected(i - 1) = True Then
				SelFlg = True
			End If
		Next 
		' With nothing selected the dialog stays open, although the check flags have already been
		' overwritten; closing it then from its title bar is a cancel.
		If SelFlg = True Then Me.Close() Else mSelProjReturn = IDCANCEL
	End Sub
	
	Private Sub SelProj_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		SetFrmLabel(Me, "SelProj")
		SetCtlLabel(lblSelectDoc, "lblSelectDoc")
	End Sub
	
	Public Function SelectVbpFile(ByVal ProjectFileCount As Short, ByRef ProjectFileList() As String) As Short
		Dim i As Short
		
		mProjectFileCount = ProjectFileCount
		' Closing the dialog from its title bar, with neither OK nor Cancel, is a cancel.
		mSelProjReturn = IDCANCEL
		' Sized count+1 so indices 1 to count are valid; with 3 files, indices 0 to 4 exist and 0
		' and 4 go unused.
		ReDim mProjectFileList(mProjectFileCount + 1)
		ReDim mProjectFileCheck(mProjectFileCount + 1)
		
		For i = 1 To mProjectFileCount
			mProjectFileList(i) = ProjectFileList(i)
			mProjectFileCheck(i) = True
		Next 
		
		lstProject.Items.Clear()
		
		For i = 1 To mProjectFileCount
			lstProject.Items.Add(mProjectFileList(i))
			lstProject.SetSelected(i - 1, True)
		Next 
		lstProject.SelectedIndex = 0
		
		Call SetWindowPos(DefInstance.Handle.ToInt32, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
		
		' A nonzero state skips the dialog and counts as OK, so every file is kept, as all flags
		' were set true above.
		If mCheckExecStat(X_SELECTION) = 0 Then
			DefInstance.ShowDialog()
		Else 
			mSelProjReturn = IDOK
		End If
		
		If mSelProjReturn = IDOK Then
			For i = 1 To mProjectFileCount
				' Unchosen entries are blanked, not removed, so the caller's indices stay fixed;
				' with three files and the second unchecked, only ProjectFileList(2) becomes "".
				If mProjectFileCheck(i) = False Then ProjectFileList(i) = ""
			Next 
		End If
		
		' On cancel the caller's list is left unchanged.
		SelectVbpFile = mSelProjReturn
	End Function
End Class
