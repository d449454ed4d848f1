<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetPercentage
    Inherits TMOForm

    'Form overrides dispose to clean up the component list.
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
        Me.panMain = New System.Windows.Forms.Panel()
        Me.labPct = New System.Windows.Forms.Label()
        Me.txtPct = New System.Windows.Forms.TextBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 80)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 80)
        Me.tspBottom.Size = New System.Drawing.Size(221, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(221, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 80)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(221, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.labPct)
        Me.panMain.Controls.Add(Me.txtPct)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(221, 2)
        Me.panMain.TabIndex = 11
        '
        'labPct
        '
        Me.labPct.AutoSize = True
        Me.labPct.Location = New System.Drawing.Point(155, 10)
        Me.labPct.Name = "labPct"
        Me.labPct.Size = New System.Drawing.Size(15, 13)
        Me.labPct.TabIndex = 1
        Me.labPct.Text = "%"
        '
        'txtPct
        '
        Me.txtPct.Location = New System.Drawing.Point(49, 7)
        Me.txtPct.Name = "txtPct"
        Me.txtPct.Size = New System.Drawing.Size(100, 20)
        Me.txtPct.TabIndex = 0
        '
        'frmGetPercentage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(221, 102)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximumSize = New System.Drawing.Size(300, 200)
        Me.MinimumSize = New System.Drawing.Size(200, 135)
        Me.Name = "frmGetPercentage"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Enter Percentage"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents labPct As System.Windows.Forms.Label
    Protected Friend WithEvents txtPct As System.Windows.Forms.TextBox
End Class
