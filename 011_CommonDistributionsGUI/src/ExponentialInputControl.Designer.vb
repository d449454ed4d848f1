<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExponentialInputControl
  Inherits DistributionInputControl

#Region "Windows Form Designer generated code"

  '''<summary>Clean up any resources being used.</summary>
  <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then components.Dispose()
    MyBase.Dispose(disposing)

    myExpDist = Nothing
  End Sub

  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.txtLocation = New System.Windows.Forms.TextBox()
    Me.ExponentialBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.txtLambda = New System.Windows.Forms.TextBox()
    Me.labLocation = New System.Windows.Forms.Label()
    Me.labLambda = New System.Windows.Forms.Label()
    CType(Me.ExponentialBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'txtLocation
    '
    Me.txtLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtLocation.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ExponentialBindingSource, "Location", True))
    Me.txtLocation.Location = New System.Drawing.Point(226, 72)
    Me.txtLocation.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.txtLocation.Name = "txtLocation"
    Me.txtLocation.Size = New System.Drawing.Size(83, 26)
    Me.txtLocation.TabIndex = 1
    '
    'ExponentialBindingSource
    '
    Me.ExponentialBindingSource.DataSource = GetType(Common.Distributions.Exponential)
    '
    'txtLambda
    '
    Me.txtLambda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtLambda.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ExponentialBindingSource, "Lambda", True))
    Me.txtLambda.Location = New System.Drawing.Point(226, 20)
    Me.txtLambda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.txtLambda.Name = "txtLambda"
    Me.txtLambda.Size = New System.Drawing.Size(83, 26)
    Me.txtLambda.TabIndex = 0
    '
    'labLocation
    '
    Me.labLocation.AutoSize = True
    Me.labLocation.Location = New System.Drawing.Point(3, 77)
    Me.labLocation.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
    Me.labLocation.Name = "labLocation"
    Me.labLocation.Size = New System.Drawing.Size(70, 20)
    Me.labLocation.TabIndex = 5
    Me.labLocation.Text = "Location"
    '
    'labLambda
    '
    Me.labLambda.AutoSize = True
    Me.labLambda.Location = New System.Drawing.Point(3, 25)
    Me.labLambda.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
    Me.labLambda.Name = "labLambda"
    Me.labLambda.Size = New System.Drawing.Size(67, 20)
    Me.labLambda.TabIndex = 4
    Me.labLambda.Text = "Lambda"
    '
    'ExponentialInputControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
    Me.Controls.Add(Me.txtLambda)
    Me.Controls.Add(Me.labLambda)
    Me.Controls.Add(Me.txtLocation)
    Me.Controls.Add(Me.labLocation)
    Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
    Me.Name = "ExponentialInputControl"
    Me.Size = New System.Drawing.Size(366, 114)
    CType(Me.ExponentialBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents txtLocation As TextBox
  Friend WithEvents txtLambda As TextBox
  Friend WithEvents labLocation As Label
  Friend WithEvents labLambda As Label
  Friend WithEvents ExponentialBindingSource As BindingSource

#End Region 'Windows Form Designer generated code

End Class
