<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FixedCDFInputControl
    Inherits Common.Distributions.GUI.DistributionInputControl 'System.Windows.Forms.UserControl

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
    Me.txtFixed = New System.Windows.Forms.TextBox()
    Me.labFixed = New System.Windows.Forms.Label()
    Me.FixedCDFDistBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    CType(Me.FixedCDFDistBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'txtFixed
    '
    Me.txtFixed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtFixed.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FixedCDFDistBindingSource, "FixedValue", True))
    Me.txtFixed.Location = New System.Drawing.Point(187, 15)
    Me.txtFixed.Name = "txtFixed"
    Me.txtFixed.Size = New System.Drawing.Size(59, 20)
    Me.txtFixed.TabIndex = 5
    '
    'labFixed
    '
    Me.labFixed.AutoSize = True
    Me.labFixed.Location = New System.Drawing.Point(13, 15)
    Me.labFixed.Name = "labFixed"
    Me.labFixed.Size = New System.Drawing.Size(68, 15)
    Me.labFixed.TabIndex = 6
    Me.labFixed.Text = "FixedValue"
    '
    'FixedCDFDistBindingSource
    '
    Me.FixedCDFDistBindingSource.DataSource = GetType(FixedCDFDist)
    '
    'FixedCDFInputControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.txtFixed)
    Me.Controls.Add(Me.labFixed)
    Me.Name = "FixedCDFInputControl"
    Me.Size = New System.Drawing.Size(275, 48)
    CType(Me.FixedCDFDistBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents txtFixed As System.Windows.Forms.TextBox
  Friend WithEvents labFixed As System.Windows.Forms.Label
  Friend WithEvents FixedCDFDistBindingSource As System.Windows.Forms.BindingSource

End Class
