<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFeasibilityIndication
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
        Me.ucFeasIndicator = New DRANONO.GUI.Controls.ucAllFeasibilityIndicators()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 467)
        Me.panFormBtns.Size = New System.Drawing.Size(842, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 496)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 496)
        Me.tspBottom.Size = New System.Drawing.Size(842, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(842, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 496)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(842, 49)
        '
        'ucFeasIndicator
        '
        Me.ucFeasIndicator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucFeasIndicator.Location = New System.Drawing.Point(0, 49)
        Me.ucFeasIndicator.Name = "ucFeasIndicator"
        Me.ucFeasIndicator.RefreshRate = 2000
        Me.ucFeasIndicator.Size = New System.Drawing.Size(842, 418)
        Me.ucFeasIndicator.TabIndex = 4
        Me.ucFeasIndicator.ViewManager = Nothing
        '
        'frmFeasibilityIndication
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 518)
        Me.Controls.Add(Me.ucFeasIndicator)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmFeasibilityIndication"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucFeasIndicator, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucFeasIndicator As DRANONO.GUI.Controls.ucAllFeasibilityIndicators
End Class
