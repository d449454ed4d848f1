<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucNameAndNotes
    Inherits MDTUserControl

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
        Me.labName = New System.Windows.Forms.Label()
        Me.labNotes = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labName.Location = New System.Drawing.Point(12, 10)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(43, 13)
        Me.labName.TabIndex = 0
        Me.labName.Text = "Name:"
        '
        'labNotes
        '
        Me.labNotes.AutoSize = True
        Me.labNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNotes.Location = New System.Drawing.Point(12, 38)
        Me.labNotes.Name = "labNotes"
        Me.labNotes.Size = New System.Drawing.Size(44, 13)
        Me.labNotes.TabIndex = 1
        Me.labNotes.Text = "Notes:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(64, 7)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(321, 20)
        Me.txtName.TabIndex = 0
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.AllowDrop = True
        Me.txtNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(10, 60)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(375, 173)
        Me.txtNotes.TabIndex = 1
        '
        'ucNameAndNotes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.labNotes)
        Me.Controls.Add(Me.labName)
        Me.Name = "ucNameAndNotes"
        Me.Size = New System.Drawing.Size(398, 250)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents labNotes As System.Windows.Forms.Label
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtNotes As System.Windows.Forms.TextBox

End Class
