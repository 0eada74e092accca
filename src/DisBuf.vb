Option Strict Off
Option Explicit On

Friend Class DisBuf
	Inherits System.Windows.Forms.Form
	
#Region "アップグレード ウィザードのサポート コード "
	Private Shared m_vb6FormDefInstance As DisBuf
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As DisBuf
		Get
			' A disposed form is replaced on the next read, so after a close callers get a new
			' object rather than the old one.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New DisBuf()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			' Setting Nothing makes the next read build a fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	' Each tick is 0.1 s: ssleep waits until gSleepTime reaches its count.
	Private Sub tmrSleep_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrSleep.Tick
		gSleepTime = gSleepTime + 1
	End Sub
End Class
