Partial Class SelProj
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdNothing As System.Windows.Forms.Button
	Public WithEvents cmdAll As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lstProject As System.Windows.Forms.ListBox
	Public WithEvents lblSelectDoc As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないで下さい。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblSelectDoc = New System.Windows.Forms.Label()
        Me.lstProject = New System.Windows.Forms.ListBox()
        Me.cmdNothing = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Location = New System.Drawing.Point(368, 16)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(105, 25)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'lblSelectDoc
        '
        Me.lblSelectDoc.AutoSize = True
        Me.lblSelectDoc.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDoc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDoc.Location = New System.Drawing.Point(8, 16)
        Me.lblSelectDoc.Name = "lblSelectDoc"
        Me.lblSelectDoc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDoc.Size = New System.Drawing.Size(287, 12)
        Me.lblSelectDoc.TabIndex = 1
        Me.lblSelectDoc.Text = "ﾄﾞｷｭﾒﾝﾄの対象とするﾌﾟﾛｼﾞｪｸﾄﾌｧｲﾙ名を選択して下さい。"
        '
        'lstProject
        '
        Me.lstProject.BackColor = System.Drawing.SystemColors.Window
        Me.lstProject.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstProject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstProject.ItemHeight = 12
        Me.lstProject.Location = New System.Drawing.Point(8, 40)
        Me.lstProject.Name = "lstProject"
        Me.lstProject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstProject.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstProject.Size = New System.Drawing.Size(345, 172)
        Me.lstProject.TabIndex = 0
        '
        'cmdNothing
        '
        Me.cmdNothing.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNothing.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNothing.Location = New System.Drawing.Point(368, 80)
        Me.cmdNothing.Name = "cmdNothing"
        Me.cmdNothing.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNothing.Size = New System.Drawing.Size(105, 25)
        Me.cmdNothing.TabIndex = 4
        Me.cmdNothing.Text = "全てを非選択"
        '
        'cmdAll
        '
        Me.cmdAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAll.Location = New System.Drawing.Point(368, 48)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAll.Size = New System.Drawing.Size(105, 25)
        Me.cmdAll.TabIndex = 3
        Me.cmdAll.Text = "全てを選択"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(368, 112)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(105, 25)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'SelProj
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(505, 218)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdNothing, Me.cmdAll, Me.cmdOK, Me.lstProject, Me.lblSelectDoc})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(35, 64)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelProj"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ﾌﾟﾛｼﾞｪｸﾄ選択ﾀﾞｲｱﾛｸﾞ"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
