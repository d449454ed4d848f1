<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuboptFilterChecks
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
    Me.ucFilterChecks = New DRANONO.GUI.Controls.ucSuboptFilterChecks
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
    Me.panFormBtns.Location = New System.Drawing.Point(0, 394)
    Me.panFormBtns.Size = New System.Drawing.Size(996, 29)
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 423)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 423)
    Me.tspBottom.Size = New System.Drawing.Size(996, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(996, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 423)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(996, 49)
    '
    'ucFilterChecks
    '
    Me.ucFilterChecks.AutoScroll = True
    Me.ucFilterChecks.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucFilterChecks.Location = New System.Drawing.Point(0, 49)
    Me.ucFilterChecks.Name = "ucFilterChecks"
    Me.ucFilterChecks.RefreshRate = 2000
    Me.ucFilterChecks.Size = New System.Drawing.Size(996, 345)
    Me.ucFilterChecks.TabIndex = 6
    Me.ucFilterChecks.ViewManager = Nothing
    '
    'frmSuboptFilterChecks
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(996, 445)
    Me.Controls.Add(Me.ucFilterChecks)
    Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
    Me.MinimumSize = New System.Drawing.Size(100, 100)
    Me.Name = "frmSuboptFilterChecks"
    Me.hpMain.SetShowHelp(Me, True)
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.panFormBtns, 0)
    Me.Controls.SetChildIndex(Me.ucFilterChecks, 0)
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.panFormBtns.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Protected Friend WithEvents ucFilterChecks As DRANONO.GUI.Controls.ucSuboptFilterChecks
End Class
