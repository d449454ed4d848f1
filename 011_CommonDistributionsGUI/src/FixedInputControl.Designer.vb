#Region " Windows FormsOld Designer generated code "

Imports Common.Events

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FixedInputControl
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
        Me.myFixedDist = Nothing
    End Sub

    'Required by the Windows FormsOld Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows FormsOld Designer
    'It can be modified using the Windows FormsOld Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Me.txtFixed = New System.Windows.Forms.TextBox()
        Me.FixedBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.labFixed = New System.Windows.Forms.Label()
		CType(Me.FixedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
        'txtFixed
        '
        Me.txtFixed.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top), System.Windows.Forms.AnchorStyles)
        Me.txtFixed.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FixedBindingSource, "FixedValue", True))
        Me.txtFixed.Location = New System.Drawing.Point(227, 20)
        Me.txtFixed.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtFixed.Name = "txtFixed"
        Me.txtFixed.Size = New System.Drawing.Size(87, 26)
        Me.txtFixed.TabIndex = 0
		'
		'FixedBindingSource
		'
		Me.FixedBindingSource.DataSource = GetType(Common.Distributions.Fixed)
		'
		'labFixed
		'
		Me.labFixed.AutoSize = True
		Me.labFixed.Location = New System.Drawing.Point(4, 25)
		Me.labFixed.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.labFixed.Name = "labFixed"
		Me.labFixed.Size = New System.Drawing.Size(88, 20)
		Me.labFixed.TabIndex = 4
		Me.labFixed.Text = "FixedValue"
		'
		'FixedInputControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
		Me.Controls.Add(Me.txtFixed)
		Me.Controls.Add(Me.labFixed)
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "FixedInputControl"
        Me.Size = New System.Drawing.Size(366, 71)
		CType(Me.FixedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents txtFixed As TextBox
    Friend WithEvents labFixed As Label
    Friend WithEvents FixedBindingSource As BindingSource
End Class
#End Region
