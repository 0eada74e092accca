Option Strict Off
Option Explicit On

Friend Class ExecInfo
	Inherits System.Windows.Forms.Form
	
#Region "アップグレード ウィザードのサポート コード "
	Private Shared m_vb6FormDefInstance As ExecInfo
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As ExecInfo
		Get
			' The instance is built on first read and rebuilt whenever the previous one has been
			' disposed; setting the property replaces it directly.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New ExecInfo()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	Private Sub ExecInfo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Runs on every Load, so each instance that DefInstance builds gets its caption and label
		' text again from these two keys.
		SetFrmLabel(Me, "ExecInfo")
		SetCtlLabel(lblExecInfo, "lblExecInfo")
	End Sub
End Class
