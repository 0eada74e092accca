Partial Class ExecInfo
#Region "Windows フォーム デザイナで生成されたコード "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
	End Sub
	'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public WithEvents lblExecInfo As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないで下さい。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblExecInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblExecInfo
        '
        Me.lblExecInfo.AutoSize = True
        Me.lblExecInfo.Location = New System.Drawing.Point(16, 16)
        Me.lblExecInfo.Name = "lblExecInfo"
        Me.lblExecInfo.Size = New System.Drawing.Size(200, 12)
        Me.lblExecInfo.TabIndex = 0
        Me.lblExecInfo.Text = "実行中"
        '
        'ExecInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(360, 90)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblExecInfo})
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExecInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ExecInfo"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
