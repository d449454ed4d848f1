<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TMOForm
    Inherits Common.Application.GUI.frmSubForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TMOForm))
        Me.components = New System.ComponentModel.Container
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MMInputCheckFailedBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.hpMain = New System.Windows.Forms.HelpProvider
        Me.sslStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslStatusDat = New System.Windows.Forms.ToolStripStatusLabel
        Me.sspbProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnFinish = New System.Windows.Forms.Button
        Me.panFormBtns = New System.Windows.Forms.Panel
        Me.tmrStatusVisible = New System.Windows.Forms.Timer(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 378)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 378)
        Me.tspBottom.Size = New System.Drawing.Size(500, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(500, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 378)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(500, 49)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'MMInputCheckFailedBindingSource
        '
        '
        'hpMain
        '
        '
        'sslStatus
        '
        Me.sslStatus.Name = "sslStatus"
        Me.sslStatus.Size = New System.Drawing.Size(42, 17)
        Me.sslStatus.Text = "Status:"
        '
        'sslStatusDat
        '
        Me.sslStatusDat.AutoSize = False
        Me.sslStatusDat.Name = "sslStatusDat"
        Me.sslStatusDat.Size = New System.Drawing.Size(75, 17)
        '
        'sspbProgress
        '
        Me.sspbProgress.Name = "sspbProgress"
        Me.sspbProgress.Size = New System.Drawing.Size(100, 16)
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.Location = New System.Drawing.Point(253, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnFinish.Location = New System.Drawing.Point(172, 3)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(75, 23)
        Me.btnFinish.TabIndex = 1
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'panFormBtns
        '
        Me.panFormBtns.Controls.Add(Me.btnFinish)
        Me.panFormBtns.Controls.Add(Me.btnCancel)
        Me.panFormBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panFormBtns.Location = New System.Drawing.Point(0, 349)
        Me.panFormBtns.Name = "panFormBtns"
        Me.panFormBtns.Size = New System.Drawing.Size(500, 29)
        Me.panFormBtns.TabIndex = 4
        '
        'TMOForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(500, 400)
        Me.Controls.Add(Me.panFormBtns)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.Name = "TMOForm"
        Me.Text = "TMOForm"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents MMInputCheckFailedBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents hpMain As System.Windows.Forms.HelpProvider
    Protected Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents sslStatus As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslStatusDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sspbProgress As System.Windows.Forms.ToolStripProgressBar
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnFinish As System.Windows.Forms.Button
    Protected Friend WithEvents panFormBtns As System.Windows.Forms.Panel
    Protected Friend WithEvents tmrStatusVisible As System.Windows.Forms.Timer

End Class
