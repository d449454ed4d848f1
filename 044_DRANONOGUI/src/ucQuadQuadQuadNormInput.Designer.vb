<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucQuadQuadQuadNormInput

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.tcParams.SuspendLayout()
		Me.tpByType.SuspendLayout()
		Me.tpByInstance.SuspendLayout()
		CType(Me.gridByType, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.gridByInst, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.NormalizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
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
		Me.gridByInst.Tree.Column = 1
		'
		'ucQuadQuadQuadNormInput
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Name = "ucQuadQuadQuadNormInput"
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
