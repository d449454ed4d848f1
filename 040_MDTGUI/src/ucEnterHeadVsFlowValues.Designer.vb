<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEnterHeadVsFlowValues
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
    Me.labHead = New System.Windows.Forms.Label
    Me.labFlowrate = New System.Windows.Forms.Label
    Me.txtHead = New System.Windows.Forms.TextBox
    Me.txtFlowrate = New System.Windows.Forms.TextBox
    Me.SuspendLayout()
    '
    'labHead
    '
    Me.labHead.AutoSize = True
    Me.labHead.Location = New System.Drawing.Point(17, 18)
    Me.labHead.Name = "labHead"
    Me.labHead.Size = New System.Drawing.Size(48, 20)
    Me.labHead.TabIndex = 0
    Me.labHead.Text = "Head"
    '
    'labFlowrate
    '
    Me.labFlowrate.AutoSize = True
    Me.labFlowrate.Location = New System.Drawing.Point(17, 70)
    Me.labFlowrate.Name = "labFlowrate"
    Me.labFlowrate.Size = New System.Drawing.Size(70, 20)
    Me.labFlowrate.TabIndex = 1
    Me.labFlowrate.Text = "Flow Rate"
    '
    'txtHead
    '
    Me.txtHead.Location = New System.Drawing.Point(137, 15)
    Me.txtHead.Name = "txtHead"
    Me.txtHead.Size = New System.Drawing.Size(236, 26)
    Me.txtHead.TabIndex = 2
    '
    'txtFlowrate
    '
    Me.txtFlowrate.Location = New System.Drawing.Point(137, 67)
    Me.txtFlowrate.Name = "txtFlowrate"
    Me.txtFlowrate.Size = New System.Drawing.Size(236, 26)
    Me.txtFlowrate.TabIndex = 3
    '
    'ucEnterHeadVsFlowValues
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.txtFlowrate)
    Me.Controls.Add(Me.txtHead)
    Me.Controls.Add(Me.labFlowrate)
    Me.Controls.Add(Me.labHead)
    Me.Name = "ucEnterHeadVsFlowValues"
    Me.Size = New System.Drawing.Size(437, 116)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents labHead As System.Windows.Forms.Label
  Friend WithEvents labFlowrate As System.Windows.Forms.Label
  Friend WithEvents txtHead As System.Windows.Forms.TextBox
  Friend WithEvents txtFlowrate As System.Windows.Forms.TextBox

End Class
