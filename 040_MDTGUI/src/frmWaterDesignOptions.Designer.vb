<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaterDesignOptions
    Inherits MDT.GUI.MDTWaterNetForm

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
        Me.ucEditDesOpts = New MDT.GUI.ucEditWNDesignOptions()
        Me.SuspendLayout()
        '
        'ucEditDesOpts
        '
        Me.ucEditDesOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucEditDesOpts.Location = New System.Drawing.Point(0, 51)
        Me.ucEditDesOpts.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ucEditDesOpts.Name = "ucEditDesOpts"
        Me.ucEditDesOpts.NeedsErrorCheck = True
        Me.ucEditDesOpts.NeedsSaveCheck = True
        Me.ucEditDesOpts.NeedsTaskCheck = True
        Me.ucEditDesOpts.Size = New System.Drawing.Size(957, 699)
        Me.ucEditDesOpts.SubformUtilities = Nothing
        Me.ucEditDesOpts.TabIndex = 5
        Me.ucEditDesOpts.WaterNetwork = Nothing
        '
        'frmWaterDesignOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.ucEditDesOpts)
        Me.Name = "frmWaterDesignOptions"
        Me.Text = "Water Network Complex Design Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ucEditDesOpts, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ucEditDesOpts As MDT.GUI.ucEditWNDesignOptions
End Class
