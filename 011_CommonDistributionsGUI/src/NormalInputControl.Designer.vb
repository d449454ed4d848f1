<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NormalInputControl
    Inherits Common.Distributions.GUI.DistributionInputControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        'Needed to allow garbage collection to happen (don't want circular references even if they are still out of "scope")...
        myNormDist = Nothing
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtStdDev = New System.Windows.Forms.TextBox()
        Me.NormalBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtMean = New System.Windows.Forms.TextBox()
        Me.labStdDev = New System.Windows.Forms.Label()
        Me.labMean = New System.Windows.Forms.Label()
        CType(Me.NormalBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtStdDev
        '
        Me.txtStdDev.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStdDev.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.NormalBindingSource, "StandardDeviation", True))
        Me.txtStdDev.Location = New System.Drawing.Point(241, 69)
        Me.txtStdDev.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtStdDev.Name = "txtStdDev"
        Me.txtStdDev.Size = New System.Drawing.Size(79, 26)
        Me.txtStdDev.TabIndex = 1
        '
        'NormalBindingSource
        '
        Me.NormalBindingSource.DataSource = GetType(Common.Distributions.Normal)
        '
        'txtMean
        '
        Me.txtMean.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMean.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.NormalBindingSource, "Mean", True))
        Me.txtMean.Location = New System.Drawing.Point(241, 15)
        Me.txtMean.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.Size = New System.Drawing.Size(79, 26)
        Me.txtMean.TabIndex = 0
        '
        'labStdDev
        '
        Me.labStdDev.AutoSize = True
        Me.labStdDev.Location = New System.Drawing.Point(6, 74)
        Me.labStdDev.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labStdDev.Name = "labStdDev"
        Me.labStdDev.Size = New System.Drawing.Size(145, 20)
        Me.labStdDev.TabIndex = 9
        Me.labStdDev.Text = "Standard Deviation"
        '
        'labMean
        '
        Me.labMean.AutoSize = True
        Me.labMean.Location = New System.Drawing.Point(6, 20)
        Me.labMean.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labMean.Name = "labMean"
        Me.labMean.Size = New System.Drawing.Size(49, 20)
        Me.labMean.TabIndex = 8
        Me.labMean.Text = "Mean"
        '
        'NormalInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.Controls.Add(Me.txtStdDev)
        Me.Controls.Add(Me.txtMean)
        Me.Controls.Add(Me.labStdDev)
        Me.Controls.Add(Me.labMean)
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "NormalInputControl"
        Me.Size = New System.Drawing.Size(369, 120)
        CType(Me.NormalBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtStdDev As System.Windows.Forms.TextBox
    Friend WithEvents txtMean As System.Windows.Forms.TextBox
    Friend WithEvents labStdDev As System.Windows.Forms.Label
    Friend WithEvents labMean As System.Windows.Forms.Label
    Friend WithEvents NormalBindingSource As System.Windows.Forms.BindingSource

End Class
