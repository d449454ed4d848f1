<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSCInvestmentOutput
    Inherits DRANONO.GUI.TMOForm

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
        Me.ucInvestOutput = New ucMSCInvestmentOutput()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 554)
        Me.panFormBtns.Size = New System.Drawing.Size(622, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 583)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 583)
        Me.tspBottom.Size = New System.Drawing.Size(622, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(622, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 583)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(622, 49)
        '
        'ucInvestOutput
        '
        Me.ucInvestOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucInvestOutput.Location = New System.Drawing.Point(0, 49)
        Me.ucInvestOutput.Name = "ucInvestOutput"
        Me.ucInvestOutput.RefreshRate = 2000
        Me.ucInvestOutput.Size = New System.Drawing.Size(622, 505)
        Me.ucInvestOutput.TabIndex = 0
        Me.ucInvestOutput.ViewManager = Nothing
        '
        'frmMSCInvestmentOutput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 605)
        Me.Controls.Add(Me.ucInvestOutput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmMSCBaselineOutput"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Current Solution Info"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucInvestOutput, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region " Controls "

    Protected Friend WithEvents ucInvestOutput As ucMSCInvestmentOutput

#End Region

End Class
