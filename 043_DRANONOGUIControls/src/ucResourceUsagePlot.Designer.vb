Partial Class ucResourceUsagePlot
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
        Dim ChartFXGradientBackground1 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground
        Me.chrtResLevels = New ChartFX.WinForms.Chart
        Me.rbArea = New System.Windows.Forms.RadioButton
        Me.rbLine = New System.Windows.Forms.RadioButton
        Me.ckbLimits = New System.Windows.Forms.CheckBox
        Me.ckbUsage = New System.Windows.Forms.CheckBox
        Me.ckbObjectives = New System.Windows.Forms.CheckBox
        CType(Me.chrtResLevels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtResLevels
        '
        Me.chrtResLevels.AllSeries.Gallery = ChartFX.WinForms.Gallery.Area
        Me.chrtResLevels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ChartFXGradientBackground1.ColorFrom = System.Drawing.SystemColors.Control
        Me.chrtResLevels.Background = ChartFXGradientBackground1
        Me.chrtResLevels.Location = New System.Drawing.Point(3, 3)
        Me.chrtResLevels.Name = "chrtResLevels"
        Me.chrtResLevels.RandomData.Series = 2
        Me.chrtResLevels.Size = New System.Drawing.Size(800, 393)
        Me.chrtResLevels.TabIndex = 0
        '
        'rbArea
        '
        Me.rbArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbArea.AutoSize = True
        Me.rbArea.BackColor = System.Drawing.Color.Transparent
        Me.rbArea.Location = New System.Drawing.Point(742, 320)
        Me.rbArea.Name = "rbArea"
        Me.rbArea.Size = New System.Drawing.Size(47, 17)
        Me.rbArea.TabIndex = 3
        Me.rbArea.TabStop = True
        Me.rbArea.Text = "Area"
        Me.rbArea.UseVisualStyleBackColor = False
        '
        'rbLine
        '
        Me.rbLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbLine.AutoSize = True
        Me.rbLine.BackColor = System.Drawing.Color.Transparent
        Me.rbLine.Location = New System.Drawing.Point(742, 343)
        Me.rbLine.Name = "rbLine"
        Me.rbLine.Size = New System.Drawing.Size(45, 17)
        Me.rbLine.TabIndex = 2
        Me.rbLine.TabStop = True
        Me.rbLine.Text = "Line"
        Me.rbLine.UseVisualStyleBackColor = False
        '
        'ckbLimits
        '
        Me.ckbLimits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbLimits.AutoSize = True
        Me.ckbLimits.BackColor = System.Drawing.Color.Transparent
        Me.ckbLimits.Location = New System.Drawing.Point(718, 14)
        Me.ckbLimits.Name = "ckbLimits"
        Me.ckbLimits.Size = New System.Drawing.Size(52, 17)
        Me.ckbLimits.TabIndex = 4
        Me.ckbLimits.Text = "Limits"
        Me.ckbLimits.UseVisualStyleBackColor = False
        '
        'ckbUsage
        '
        Me.ckbUsage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbUsage.AutoSize = True
        Me.ckbUsage.BackColor = System.Drawing.Color.Transparent
        Me.ckbUsage.Location = New System.Drawing.Point(718, 60)
        Me.ckbUsage.Name = "ckbUsage"
        Me.ckbUsage.Size = New System.Drawing.Size(57, 17)
        Me.ckbUsage.TabIndex = 4
        Me.ckbUsage.Text = "Usage"
        Me.ckbUsage.UseVisualStyleBackColor = False
        '
        'ckbObjectives
        '
        Me.ckbObjectives.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbObjectives.AutoSize = True
        Me.ckbObjectives.BackColor = System.Drawing.Color.Transparent
        Me.ckbObjectives.Location = New System.Drawing.Point(718, 37)
        Me.ckbObjectives.Name = "ckbObjectives"
        Me.ckbObjectives.Size = New System.Drawing.Size(76, 17)
        Me.ckbObjectives.TabIndex = 4
        Me.ckbObjectives.Text = "Objectives"
        Me.ckbObjectives.UseVisualStyleBackColor = False
        '
        'ucResourceUsagePlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ckbObjectives)
        Me.Controls.Add(Me.ckbUsage)
        Me.Controls.Add(Me.ckbLimits)
        Me.Controls.Add(Me.rbArea)
        Me.Controls.Add(Me.rbLine)
        Me.Controls.Add(Me.chrtResLevels)
        Me.Name = "ucResourceUsagePlot"
        Me.Size = New System.Drawing.Size(803, 396)
        CType(Me.chrtResLevels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents chrtResLevels As ChartFX.WinForms.Chart
    Protected Friend WithEvents rbArea As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbLine As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ckbLimits As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbUsage As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbObjectives As System.Windows.Forms.CheckBox

End Class
