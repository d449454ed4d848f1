<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucTextEdit
    Inherits System.Windows.Forms.UserControl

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.labInstructions = New System.Windows.Forms.Label()
        Me.txtEditText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'labInstructions
        '
        Me.labInstructions.BackColor = System.Drawing.Color.Transparent
        Me.labInstructions.Dock = System.Windows.Forms.DockStyle.Top
        Me.labInstructions.Location = New System.Drawing.Point(0, 0)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(420, 45)
        Me.labInstructions.TabIndex = 4
        Me.labInstructions.Text = "Make changes to the following text:"
        Me.labInstructions.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtEditText
        '
        Me.txtEditText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEditText.Location = New System.Drawing.Point(0, 45)
        Me.txtEditText.Multiline = True
        Me.txtEditText.Name = "txtEditText"
        Me.txtEditText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtEditText.Size = New System.Drawing.Size(420, 308)
        Me.txtEditText.TabIndex = 3
        '
        'ucTextEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtEditText)
        Me.Controls.Add(Me.labInstructions)
        Me.Name = "ucTextEdit"
        Me.Size = New System.Drawing.Size(420, 353)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labInstructions As System.Windows.Forms.Label
    Protected Friend WithEvents txtEditText As System.Windows.Forms.TextBox

End Class
