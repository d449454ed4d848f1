<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDesignOptions
	Inherits MDTMicrogridForm

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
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
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		ucEditDesOpts = New ucEditMGDesignOptions()
		SuspendLayout()
		' 
		' ucEditDesOpts
		' 
		ucEditDesOpts.Dock = DockStyle.Fill
		ucEditDesOpts.Location = New Point(0, 66)
		ucEditDesOpts.Margin = New Padding(9, 12, 9, 12)
		ucEditDesOpts.Microgrid = Nothing
		ucEditDesOpts.Name = "ucEditDesOpts"
		ucEditDesOpts.NeedsErrorCheck = True
		ucEditDesOpts.Size = New Size(1436, 1100)
		ucEditDesOpts.SubformUtilities = Nothing
		ucEditDesOpts.TabIndex = 4
		' 
		' frmDesignOptions
		' 
		AutoScaleDimensions = New SizeF(9F, 20F)
		AutoScaleMode = AutoScaleMode.Font
		ClientSize = New Size(1436, 1188)
		Controls.Add(ucEditDesOpts)
		Margin = New Padding(32, 43, 32, 43)
		Name = "frmDesignOptions"
		Text = "Edit Microgrid Design Options"
		Controls.SetChildIndex(tspLeft, 0)
		Controls.SetChildIndex(tspBottom, 0)
		Controls.SetChildIndex(tspRight, 0)
		Controls.SetChildIndex(tspTop, 0)
		Controls.SetChildIndex(ucEditDesOpts, 0)
		ResumeLayout(False)
		PerformLayout()
	End Sub
    Friend WithEvents ucEditDesOpts As ucEditMGDesignOptions
End Class
