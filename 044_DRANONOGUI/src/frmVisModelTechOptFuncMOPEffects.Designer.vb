<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisModelTechOptFuncMOPEffects
    Inherits frmVisModelTechOptEffects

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
        CType(Me.gridEffects, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridEffects
        '
        Me.gridEffects.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gridEffects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEffects.Location = New System.Drawing.Point(0, 49)
        Me.gridEffects.Rows.Count = 1
        Me.gridEffects.Rows.DefaultSize = 17
        Me.gridEffects.ShowCellLabels = True
        Me.gridEffects.Size = New System.Drawing.Size(1127, 708)
        Me.gridEffects.Tree.Column = 0
        '
        'frmVisModelTechOptFuncMOPEffects
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1127, 808)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmVisModelTechOptFuncMOPEffects"
        Me.hpMain.SetShowHelp(Me, True)
        CType(Me.gridEffects, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
