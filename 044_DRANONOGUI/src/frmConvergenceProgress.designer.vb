<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConvergenceProgress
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
        Me.ucConvProgress = New DRANONO.GUI.Controls.ucConvergenceProgress()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 494)
        Me.panFormBtns.Size = New System.Drawing.Size(773, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 523)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 523)
        Me.tspBottom.Size = New System.Drawing.Size(773, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(773, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 523)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(773, 49)
        '
        'ucConvProgress
        '
        Me.ucConvProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucConvProgress.FirstShownIteration = -1
        Me.ucConvProgress.LastShownIteration = -1
        Me.ucConvProgress.Location = New System.Drawing.Point(0, 49)
        Me.ucConvProgress.Name = "ucConvProgress"
        Me.ucConvProgress.RefreshRate = 2000
        Me.ucConvProgress.Size = New System.Drawing.Size(773, 445)
        Me.ucConvProgress.TabIndex = 4
        '
        'frmConvergenceProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 545)
        Me.Controls.Add(Me.ucConvProgress)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmConvergenceProgress"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucConvProgress, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucConvProgress As Controls.ucConvergenceProgress
End Class
