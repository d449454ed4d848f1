<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDependencyAnalyses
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
        Me.ucDepAnalyses = New DRANONO.GUI.Controls.ucDependencyAnalyses()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(327, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(246, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 481)
        Me.panFormBtns.Size = New System.Drawing.Size(649, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 510)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 510)
        Me.tspBottom.Size = New System.Drawing.Size(649, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(649, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 510)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(649, 49)
        '
        'ucDepAnalyses
        '
        Me.ucDepAnalyses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucDepAnalyses.Location = New System.Drawing.Point(0, 49)
        Me.ucDepAnalyses.Name = "ucDepAnalyses"
        Me.ucDepAnalyses.RefreshRate = 2000
        Me.ucDepAnalyses.Size = New System.Drawing.Size(649, 432)
        Me.ucDepAnalyses.TabIndex = 5
        Me.ucDepAnalyses.ViewManager = Nothing
        '
        'frmDependencyAnalyses
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(649, 532)
        Me.Controls.Add(Me.ucDepAnalyses)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmDependencyAnalyses"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucDepAnalyses, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucDepAnalyses As Controls.ucDependencyAnalyses
End Class
