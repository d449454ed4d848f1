<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucNotesEditorDropDown
    Inherits C1.Win.C1Input.DropDownForm

    'DropDownForm overrides dispose to clean up the component list.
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
        Me.ucEditor = New Common.Entities.GUI.ucNotesEditor()
        Me.SuspendLayout()
        '
        'ucEditor
        '
        Me.ucEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucEditor.Entity = Nothing
        Me.ucEditor.Location = New System.Drawing.Point(0, 0)
        Me.ucEditor.Name = "ucEditor"
        Me.ucEditor.Size = New System.Drawing.Size(450, 300)
        Me.ucEditor.TabIndex = 0
        '
        'ucNotesEditorDropDown
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(450, 300)
        Me.Controls.Add(Me.ucEditor)
        Me.Name = "ucNotesEditorDropDown"
        Me.Options = CType(39, C1.Win.C1Input.DropDownFormOptionsFlags)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ucEditor As ucNotesEditor
End Class
