<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditText
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtEditText = New System.Windows.Forms.TextBox()
        Me.labInstructions = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtEditText
        '
        Me.txtEditText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEditText.Location = New System.Drawing.Point(4, 48)
        Me.txtEditText.Multiline = True
        Me.txtEditText.Name = "txtEditText"
        Me.txtEditText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtEditText.Size = New System.Drawing.Size(333, 265)
        Me.txtEditText.TabIndex = 1
        '
        'labInstructions
        '
        Me.labInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labInstructions.BackColor = System.Drawing.Color.Transparent
        Me.labInstructions.Location = New System.Drawing.Point(4, 0)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(333, 45)
        Me.labInstructions.TabIndex = 2
        Me.labInstructions.Text = "Make changes to the following text:"
        Me.labInstructions.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ucEditText
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.labInstructions)
        Me.Controls.Add(Me.txtEditText)
        Me.Name = "ucEditText"
        Me.Size = New System.Drawing.Size(340, 316)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents txtEditText As System.Windows.Forms.TextBox
    Protected Friend WithEvents labInstructions As System.Windows.Forms.Label

End Class
