<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuadQuadQuadModelNormInput
    Inherits ucQuadQuadQuadNormInput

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
        Me.tcParams.SuspendLayout()
        Me.tpByType.SuspendLayout()
        Me.tpByInstance.SuspendLayout()
        CType(Me.gridByType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridByInst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NormalizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tpByInstance
        '
        Me.tpByInstance.Size = New System.Drawing.Size(942, 358)
        '
        'gridByType
        '
        Me.gridByType.Rows.Count = 3
        Me.gridByType.Rows.DefaultSize = 17
        Me.gridByType.ShowCellLabels = True
        Me.gridByType.Rows.Fixed = 3
        Me.gridByType.Tree.Column = 1
        '
        'gridByInst
        '
        Me.gridByInst.Rows.Count = 3
        Me.gridByInst.Rows.DefaultSize = 17
        Me.gridByInst.ShowCellLabels = True
        Me.gridByInst.Rows.Fixed = 3
        Me.gridByInst.Size = New System.Drawing.Size(936, 327)
        Me.gridByInst.Tree.Column = 1
        '
        'ucQuadQuadQuadModelNormInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucQuadQuadQuadModelNormInput"
        Me.tcParams.ResumeLayout(False)
        Me.tpByType.ResumeLayout(False)
        Me.tpByType.PerformLayout()
        Me.tpByInstance.ResumeLayout(False)
        Me.tpByInstance.PerformLayout()
        CType(Me.gridByType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridByInst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NormalizerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
