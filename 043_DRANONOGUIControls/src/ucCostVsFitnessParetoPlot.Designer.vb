Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCostVsFitnessParetoPlot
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
        Dim gradientBackground1 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground
        Dim titleDockable1 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable
        Me.chrtPareto = New ChartFX.WinForms.Chart
        Me.rbShowFeas = New System.Windows.Forms.RadioButton
        Me.rbShowAll = New System.Windows.Forms.RadioButton
        CType(Me.chrtPareto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtPareto
        '
        Me.chrtPareto.AllSeries.Gallery = ChartFX.WinForms.Gallery.Scatter
        Me.chrtPareto.AxisX.Title.Text = "Performance Fitness"
        Me.chrtPareto.AxisY.Title.Text = "Cost Fitness"
        gradientBackground1.ColorFrom = System.Drawing.SystemColors.Control
        Me.chrtPareto.Background = gradientBackground1
        Me.chrtPareto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtPareto.LegendBox.Visible = False
        Me.chrtPareto.Location = New System.Drawing.Point(0, 0)
        Me.chrtPareto.MainPane.BackColor = System.Drawing.Color.DarkGray
        Me.chrtPareto.Name = "chrtPareto"
        Me.chrtPareto.RandomData.Series = 1
        Me.chrtPareto.Size = New System.Drawing.Size(817, 501)
        Me.chrtPareto.TabIndex = 1
        titleDockable1.Text = "Pareto Optimal Solutions"
        Me.chrtPareto.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {titleDockable1})
        '
        'rbShowFeas
        '
        Me.rbShowFeas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbShowFeas.AutoSize = True
        Me.rbShowFeas.BackColor = System.Drawing.Color.Transparent
        Me.rbShowFeas.Location = New System.Drawing.Point(686, 11)
        Me.rbShowFeas.Name = "rbShowFeas"
        Me.rbShowFeas.Size = New System.Drawing.Size(118, 17)
        Me.rbShowFeas.TabIndex = 2
        Me.rbShowFeas.TabStop = True
        Me.rbShowFeas.Text = "Show Feasible Only"
        Me.rbShowFeas.UseVisualStyleBackColor = False
        '
        'rbShowAll
        '
        Me.rbShowAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbShowAll.AutoSize = True
        Me.rbShowAll.BackColor = System.Drawing.Color.Transparent
        Me.rbShowAll.Location = New System.Drawing.Point(614, 11)
        Me.rbShowAll.Name = "rbShowAll"
        Me.rbShowAll.Size = New System.Drawing.Size(66, 17)
        Me.rbShowAll.TabIndex = 2
        Me.rbShowAll.TabStop = True
        Me.rbShowAll.Text = "Show All"
        Me.rbShowAll.UseVisualStyleBackColor = False
        '
        'ucCostVsFitnessParetoPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.rbShowAll)
        Me.Controls.Add(Me.rbShowFeas)
        Me.Controls.Add(Me.chrtPareto)
        Me.Name = "ucCostVsFitnessParetoPlot"
        Me.Size = New System.Drawing.Size(817, 501)
        CType(Me.chrtPareto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents chrtPareto As ChartFX.WinForms.Chart
    Protected Friend WithEvents rbShowFeas As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbShowAll As System.Windows.Forms.RadioButton

End Class
