#Region " Windows FormsOld Designer generated code "

Imports Common.Events

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogNormalInputControl
	Inherits DistributionInputControl


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        Me.myLogNormDist = Nothing
    End Sub

    'Required by the Windows FormsOld Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows FormsOld Designer
    'It can be modified using the Windows FormsOld Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Me.txtStdDev = New System.Windows.Forms.TextBox()
        Me.LogNormalBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.txtMean = New System.Windows.Forms.TextBox()
		Me.labScale = New System.Windows.Forms.Label()
		Me.labLoc = New System.Windows.Forms.Label()
		CType(Me.LogNormalBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
        'txtStdDev
        '
        Me.txtStdDev.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top), System.Windows.Forms.AnchorStyles)
        Me.txtStdDev.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LogNormalBindingSource, "Scale", True))
        Me.txtStdDev.Location = New System.Drawing.Point(235, 74)
        Me.txtStdDev.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtStdDev.Name = "txtStdDev"
        Me.txtStdDev.Size = New System.Drawing.Size(83, 26)
        Me.txtStdDev.TabIndex = 1
		'
		'LogNormalBindingSource
		'
        Me.LogNormalBindingSource.DataSource = GetType(Common.Distributions.LogNormal)
		'
		'txtMean
		'
        Me.txtMean.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top), System.Windows.Forms.AnchorStyles)
        Me.txtMean.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LogNormalBindingSource, "Location", True))
        Me.txtMean.Location = New System.Drawing.Point(235, 20)
        Me.txtMean.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.Size = New System.Drawing.Size(83, 26)
        Me.txtMean.TabIndex = 0
        '
        'labScale
        '
        Me.labScale.AutoSize = True
        Me.labScale.Location = New System.Drawing.Point(4, 78)
        Me.labScale.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.labScale.Name = "labScale"
		Me.labScale.Size = New System.Drawing.Size(49, 20)
		Me.labScale.TabIndex = 9
		Me.labScale.Text = "Scale"
		'
		'labLoc
		'
		Me.labLoc.AutoSize = True
		Me.labLoc.Location = New System.Drawing.Point(4, 25)
		Me.labLoc.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.labLoc.Name = "labLoc"
		Me.labLoc.Size = New System.Drawing.Size(70, 20)
		Me.labLoc.TabIndex = 8
		Me.labLoc.Text = "Location"
		'
		'LogNormalInputControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
		Me.Controls.Add(Me.txtStdDev)
		Me.Controls.Add(Me.txtMean)
		Me.Controls.Add(Me.labScale)
		Me.Controls.Add(Me.labLoc)
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "LogNormalInputControl"
        Me.Size = New System.Drawing.Size(369, 120)
		CType(Me.LogNormalBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

    Friend WithEvents txtStdDev As TextBox
    Friend WithEvents txtMean As TextBox
    Friend WithEvents labScale As Label
    Friend WithEvents labLoc As Label
    Friend WithEvents LogNormalBindingSource As BindingSource

End Class
#End Region
