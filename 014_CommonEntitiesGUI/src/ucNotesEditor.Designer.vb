<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucNotesEditor
    Inherits System.Windows.Forms.UserControl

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
        Me.components = New System.ComponentModel.Container()
        Me.rtbNotes = New System.Windows.Forms.RichTextBox()
        Me.EntityBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.EntityBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rtbNotes
        '
        Me.rtbNotes.AcceptsTab = True
        Me.rtbNotes.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EntityBindingSource, "Notes", True))
        Me.rtbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotes.Location = New System.Drawing.Point(0, 0)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.Size = New System.Drawing.Size(517, 338)
        Me.rtbNotes.TabIndex = 0
        Me.rtbNotes.Text = ""
        '
        'EntityBindingSource
        '
        Me.EntityBindingSource.DataSource = GetType(Entity)
        '
        'ucNotesEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rtbNotes)
        Me.Name = "ucNotesEditor"
        Me.Size = New System.Drawing.Size(517, 338)
        CType(Me.EntityBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtbNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents EntityBindingSource As System.Windows.Forms.BindingSource

End Class
