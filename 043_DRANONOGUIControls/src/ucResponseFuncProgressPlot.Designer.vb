<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseFuncProgressPlot
    Inherits DRANONO.GUI.Controls.ucResponseProgressPlot

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comboDateRange = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboRespType = New System.Windows.Forms.ComboBox()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'cdtpControls
        '
        Me.cdtpControls.Controls.Add(Me.Label1)
        Me.cdtpControls.Controls.Add(Me.comboDateRange)
        Me.cdtpControls.Controls.Add(Me.Label2)
        Me.cdtpControls.Controls.Add(Me.comboRespType)
        Me.cdtpControls.Controls.SetChildIndex(Me.txtLastShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.labFirstShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.txtFirstShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.labLastShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.comboRespType, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.Label2, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.comboDateRange, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.Label1, 0)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 123)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Date Range"
        '
        'comboDateRange
        '
        Me.comboDateRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboDateRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDateRange.FormattingEnabled = True
        Me.comboDateRange.Location = New System.Drawing.Point(103, 120)
        Me.comboDateRange.Name = "comboDateRange"
        Me.comboDateRange.Size = New System.Drawing.Size(191, 21)
        Me.comboDateRange.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 87)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Response Type"
        '
        'comboRespType
        '
        Me.comboRespType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboRespType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboRespType.FormattingEnabled = True
        Me.comboRespType.Location = New System.Drawing.Point(103, 84)
        Me.comboRespType.Name = "comboRespType"
        Me.comboRespType.Size = New System.Drawing.Size(191, 21)
        Me.comboRespType.TabIndex = 12
        '
        'ucResponseFuncProgressPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Name = "ucResponseFuncProgressPlot"
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents Label1 As System.Windows.Forms.Label
    Protected Friend WithEvents comboDateRange As System.Windows.Forms.ComboBox
    Protected Friend WithEvents Label2 As System.Windows.Forms.Label
    Protected Friend WithEvents comboRespType As System.Windows.Forms.ComboBox

End Class
