<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UniformInputControl
    Inherits DistributionInputControl

    ''' <inheritdoc/>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myUniDist = Nothing
    End Sub

    Private components As ComponentModel.IContainer 'Required By Designer

    ''' <inheritdoc/>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container
        Me.txtUppBnd = New TextBox
        Me.UniformBindingSource = New BindingSource(Me.components)
        Me.txtLowBnd = New TextBox
        Me.labUppBnd = New Label
        Me.labLowBnd = New Label
        CType(Me.UniformBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtUppBnd
        '
        Me.txtUppBnd.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.txtUppBnd.DataBindings.Add(New Binding("Text", Me.UniformBindingSource, "Upper", True))
        Me.txtUppBnd.Location = New Point(233, 75)
        Me.txtUppBnd.Margin = New Padding(4, 5, 4, 5)
        Me.txtUppBnd.Name = "txtUppBnd"
        Me.txtUppBnd.Size = New Size(85, 26)
        Me.txtUppBnd.TabIndex = 1
        '
        'UniformBindingSource
        '
        Me.UniformBindingSource.DataSource = GetType(Uniform)
        '
        'txtLowBnd
        '
        Me.txtLowBnd.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.txtLowBnd.DataBindings.Add(New Binding("Text", Me.UniformBindingSource, "Lower", True))
        Me.txtLowBnd.Location = New Point(233, 18)
        Me.txtLowBnd.Margin = New Padding(4, 5, 4, 5)
        Me.txtLowBnd.Name = "txtLowBnd"
        Me.txtLowBnd.Size = New Size(85, 26)
        Me.txtLowBnd.TabIndex = 0
        '
        'labUppBnd
        '
        Me.labUppBnd.AutoSize = True
        Me.labUppBnd.Location = New Point(4, 80)
        Me.labUppBnd.Margin = New Padding(4, 0, 4, 0)
        Me.labUppBnd.Name = "labUppBnd"
        Me.labUppBnd.Size = New Size(104, 20)
        Me.labUppBnd.TabIndex = 5
        Me.labUppBnd.Text = "Upper Bound"
        '
        'labLowBnd
        '
        Me.labLowBnd.AutoSize = True
        Me.labLowBnd.Location = New Point(4, 23)
        Me.labLowBnd.Margin = New Padding(4, 0, 4, 0)
        Me.labLowBnd.Name = "labLowBnd"
        Me.labLowBnd.Size = New Size(103, 20)
        Me.labLowBnd.TabIndex = 4
        Me.labLowBnd.Text = "Lower Bound"
        '
        'UniformInputControl
        '
        Me.AutoScaleDimensions = New SizeF(9.0!, 20.0!)
        Me.Controls.Add(Me.txtUppBnd)
        Me.Controls.Add(Me.txtLowBnd)
        Me.Controls.Add(Me.labUppBnd)
        Me.Controls.Add(Me.labLowBnd)
        Me.Margin = New Padding(6, 8, 6, 8)
        Me.Name = "UniformInputControl"
        Me.Size = New Size(372, 128)
        CType(Me.UniformBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>The bound <see cref="TextBox"/> for setting the upper limit</summary>
    Friend WithEvents txtUppBnd As TextBox
    ''' <summary>The bound <see cref="TextBox"/> for setting the lower limit</summary>
    Friend WithEvents txtLowBnd As TextBox
    ''' <summary>The <see cref="Label"/> for the <see cref="txtUppBnd"/></summary>
    Friend WithEvents labUppBnd As Label
    ''' <summary>The <see cref="Label"/> for the <see cref="txtLowBnd"/></summary>
    Friend WithEvents labLowBnd As Label
    ''' <summary>
    ''' The <see cref="BindingSource"/> for creating bindings between this 
    ''' <see cref="UniformInputControl"/>'s <see cref="txtLowBnd"/> and the control's 
    ''' <see cref="Distribution"/>.<see cref="Uniform.Lower"/>,
    ''' and between this <see cref="UniformInputControl"/>'s <see cref="txtUppBnd"/> and the control's 
    ''' <see cref="Distribution"/>.<see cref="Uniform.Upper"/>
    ''' </summary>
    Friend WithEvents UniformBindingSource As BindingSource

End Class
