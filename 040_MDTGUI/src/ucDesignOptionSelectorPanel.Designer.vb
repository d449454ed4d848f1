<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDesignOptionSelectorPanel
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
        Me.ckbHighlightOpts = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ckbHighlightOpts
        '
        Me.ckbHighlightOpts.AutoSize = True
        Me.ckbHighlightOpts.Dock = System.Windows.Forms.DockStyle.Top
        Me.ckbHighlightOpts.Location = New System.Drawing.Point(0, 0)
        Me.ckbHighlightOpts.Name = "ckbHighlightOpts"
        Me.ckbHighlightOpts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ckbHighlightOpts.Size = New System.Drawing.Size(325, 17)
        Me.ckbHighlightOpts.TabIndex = 0
        Me.ckbHighlightOpts.Text = "Select All for Color Display"
        Me.ckbHighlightOpts.UseVisualStyleBackColor = True
        '
        'ucDesignOptionSelectorPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.ckbHighlightOpts)
        Me.Name = "ucDesignOptionSelectorPanel"
        Me.Size = New System.Drawing.Size(325, 493)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ckbHighlightOpts As System.Windows.Forms.CheckBox

End Class
