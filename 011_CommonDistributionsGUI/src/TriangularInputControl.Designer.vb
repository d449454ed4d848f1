<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class TriangularInputControl
    Inherits DistributionInputControl

    ''' <inheritdoc/>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myTriDist = Nothing
    End Sub

    Private components As ComponentModel.IContainer 'Required By Designer

    ''' <inheritdoc/>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container
        Me.txtUppLim = New TextBox
        Me.TriangularBindingSource = New BindingSource(Me.components)
        Me.txtMode = New TextBox
        Me.txtLowLim = New TextBox
        Me.labMode = New Label
        Me.labUppLim = New Label
        Me.labLowLim = New Label
        CType(Me.TriangularBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtUppLim
        '
        Me.txtUppLim.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.txtUppLim.DataBindings.Add(New Binding("Text", Me.TriangularBindingSource, "Upper", True))
        Me.txtUppLim.Location = New Point(229, 131)
        Me.txtUppLim.Margin = New Padding(4, 5, 4, 5)
        Me.txtUppLim.Name = "txtUppLim"
        Me.txtUppLim.Size = New Size(92, 26)
        Me.txtUppLim.TabIndex = 2
        '
        'TriangularBindingSource
        '
        Me.TriangularBindingSource.DataSource = GetType(Triangular)
        '
        'txtMode
        '
        Me.txtMode.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.txtMode.DataBindings.Add(New Binding("Text", Me.TriangularBindingSource, "Mode", True))
        Me.txtMode.Location = New Point(229, 75)
        Me.txtMode.Margin = New Padding(4, 5, 4, 5)
        Me.txtMode.Name = "txtMode"
        Me.txtMode.Size = New Size(92, 26)
        Me.txtMode.TabIndex = 1
        '
        'txtLowLim
        '
        Me.txtLowLim.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.txtLowLim.DataBindings.Add(New Binding("Text", Me.TriangularBindingSource, "Lower", True))
        Me.txtLowLim.Location = New Point(229, 18)
        Me.txtLowLim.Margin = New Padding(4, 5, 4, 5)
        Me.txtLowLim.Name = "txtLowLim"
        Me.txtLowLim.Size = New Size(92, 26)
        Me.txtLowLim.TabIndex = 0
        '
        'labMode
        '
        Me.labMode.AutoSize = True
        Me.labMode.Location = New Point(6, 80)
        Me.labMode.Margin = New Padding(4, 0, 4, 0)
        Me.labMode.Name = "labMode"
        Me.labMode.Size = New Size(49, 20)
        Me.labMode.TabIndex = 6
        Me.labMode.Text = "Mode"
        '
        'labUppLim
        '
        Me.labUppLim.AutoSize = True
        Me.labUppLim.Location = New Point(6, 135)
        Me.labUppLim.Margin = New Padding(4, 0, 4, 0)
        Me.labUppLim.Name = "labUppLim"
        Me.labUppLim.Size = New Size(90, 20)
        Me.labUppLim.TabIndex = 5
        Me.labUppLim.Text = "Upper Limit"
        '
        'labLowLim
        '
        Me.labLowLim.AutoSize = True
        Me.labLowLim.Location = New Point(6, 23)
        Me.labLowLim.Margin = New Padding(4, 0, 4, 0)
        Me.labLowLim.Name = "labLowLim"
        Me.labLowLim.Size = New Size(89, 20)
        Me.labLowLim.TabIndex = 4
        Me.labLowLim.Text = "Lower Limit"
        '
        'TriangularInputControl
        '
        Me.AutoScaleDimensions = New SizeF(9.0!, 20.0!)
        Me.Controls.Add(Me.txtUppLim)
        Me.Controls.Add(Me.txtMode)
        Me.Controls.Add(Me.txtLowLim)
        Me.Controls.Add(Me.labMode)
        Me.Controls.Add(Me.labUppLim)
        Me.Controls.Add(Me.labLowLim)
        Me.Margin = New Padding(6, 8, 6, 8)
        Me.Name = "TriangularInputControl"
        Me.Size = New Size(366, 180)
        CType(Me.TriangularBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtUppLim As TextBox
    Friend WithEvents txtMode As TextBox
    Friend WithEvents txtLowLim As TextBox
    Friend WithEvents labMode As Label
    Friend WithEvents labUppLim As Label
    Friend WithEvents labLowLim As Label
    Friend WithEvents TriangularBindingSource As BindingSource

End Class
