Namespace GUI.Util
Partial Class GraphicalMessageManager

	Partial Class Dialog
		Inherits System.Windows.Forms.Form

		Private components As System.ComponentModel.IContainer
		Protected Friend WithEvents btnAbortNo As System.Windows.Forms.Button
		Protected Friend WithEvents btnYesToAll As System.Windows.Forms.Button
		Protected Friend WithEvents btnNoToAll As System.Windows.Forms.Button
		Protected Friend WithEvents btnCancelIgnore As System.Windows.Forms.Button
		Protected Friend WithEvents btnOkRetryYes As System.Windows.Forms.Button
		Protected Friend WithEvents picNotifyIcon As System.Windows.Forms.PictureBox
		Protected Friend WithEvents panMessage As System.Windows.Forms.Panel
		Protected Friend WithEvents chkDontShowAnymore As System.Windows.Forms.CheckBox

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso Not components Is Nothing Then components.Dispose()
			MyBase.Dispose(disposing)
		End Sub

		<Global.System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.picNotifyIcon = New System.Windows.Forms.PictureBox
			Me.btnOkRetryYes = New System.Windows.Forms.Button
			Me.chkDontShowAnymore = New System.Windows.Forms.CheckBox
			Me.panMessage = New System.Windows.Forms.Panel
			Me.btnAbortNo = New System.Windows.Forms.Button
			Me.btnYesToAll = New System.Windows.Forms.Button
			Me.btnNoToAll = New System.Windows.Forms.Button
			Me.btnCancelIgnore = New System.Windows.Forms.Button
			CType(Me.picNotifyIcon, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'picNotifyIcon
			'
			Me.picNotifyIcon.Location = New System.Drawing.Point(12, 26)
			Me.picNotifyIcon.Name = "picNotifyIcon"
			Me.picNotifyIcon.Size = New System.Drawing.Size(57, 49)
			Me.picNotifyIcon.Anchor = System.Windows.Forms.AnchorStyles.Left
			Me.picNotifyIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
			Me.picNotifyIcon.TabIndex = 1
			Me.picNotifyIcon.TabStop = False
			'
			'btnOkRetryYes
			'
			Me.btnOkRetryYes.Anchor = System.Windows.Forms.AnchorStyles.Bottom
			Me.btnOkRetryYes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.btnOkRetryYes.Location = New System.Drawing.Point(12, 111)
			Me.btnOkRetryYes.Name = "btnOkRetryYes"
			Me.btnOkRetryYes.Size = New System.Drawing.Size(75, 23)
			Me.btnOkRetryYes.TabIndex = 0
			Me.btnOkRetryYes.Text = "Retry"
			'
			'chkDontShowAnymore
			'
			Me.chkDontShowAnymore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
			Me.chkDontShowAnymore.Location = New System.Drawing.Point(86, 84)
			Me.chkDontShowAnymore.Name = "chkDontShowAnymore"
			Me.chkDontShowAnymore.Size = New System.Drawing.Size(149, 24)
			Me.chkDontShowAnymore.TabIndex = 5
			Me.chkDontShowAnymore.Text = "Don't show me this again"
			'
			'panMessage
			'
			Me.panMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
							Or System.Windows.Forms.AnchorStyles.Left) _
							Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.panMessage.Location = New System.Drawing.Point(86, 12)
			Me.panMessage.Name = "panMessage"
			Me.panMessage.Size = New System.Drawing.Size(325, 63)
			Me.panMessage.TabIndex = 0
			'
			'btnAbortNo
			'
			Me.btnAbortNo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
			Me.btnAbortNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.btnAbortNo.Location = New System.Drawing.Point(93, 111)
			Me.btnAbortNo.Name = "btnAbortNo"
			Me.btnAbortNo.Size = New System.Drawing.Size(75, 23)
			Me.btnAbortNo.TabIndex = 1
			Me.btnAbortNo.Text = "Abort"
			'
			'btnYesToAll
			'
			Me.btnYesToAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
			Me.btnYesToAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.btnYesToAll.Location = New System.Drawing.Point(174, 111)
			Me.btnYesToAll.Name = "btnYesToAll"
			Me.btnYesToAll.Size = New System.Drawing.Size(75, 23)
			Me.btnYesToAll.TabIndex = 2
			Me.btnYesToAll.Text = "Yes To All"
			'
			'btnNoToAll
			'
			Me.btnNoToAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
			Me.btnNoToAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.btnNoToAll.Location = New System.Drawing.Point(255, 111)
			Me.btnNoToAll.Name = "btnNoToAll"
			Me.btnNoToAll.Size = New System.Drawing.Size(75, 23)
			Me.btnNoToAll.TabIndex = 3
			Me.btnNoToAll.Text = "No To All"
			'
			'btnCancelIgnore
			'
			Me.btnCancelIgnore.Anchor = System.Windows.Forms.AnchorStyles.Bottom
			Me.btnCancelIgnore.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.btnCancelIgnore.Location = New System.Drawing.Point(336, 111)
			Me.btnCancelIgnore.Name = "btnCancelIgnore"
			Me.btnCancelIgnore.Size = New System.Drawing.Size(75, 23)
			Me.btnCancelIgnore.TabIndex = 4
			Me.btnCancelIgnore.Text = "Cancel"
			'
			'Dialog
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(422, 137)
			Me.Controls.Add(Me.panMessage)
			Me.Controls.Add(Me.chkDontShowAnymore)
			Me.Controls.Add(Me.btnCancelIgnore)
			Me.Controls.Add(Me.btnNoToAll)
			Me.Controls.Add(Me.btnYesToAll)
			Me.Controls.Add(Me.btnAbortNo)
			Me.Controls.Add(Me.btnOkRetryYes)
			Me.Controls.Add(Me.picNotifyIcon)
			Me.MinimumSize = New System.Drawing.Size(356, 125)
			Me.Name = "Dialog"
			Me.Text = "Message"
			CType(Me.picNotifyIcon, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub
	End Class
End Class
End Namespace
