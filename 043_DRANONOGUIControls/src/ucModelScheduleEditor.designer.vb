<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
 Partial Class ucModelScheduleEditor
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'Required designer variable.
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            If Me._manualSolver IsNot Nothing Then Me._manualSolver.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucModelScheduleEditor))
        Me.cmsEditSchedule = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.gntSchedule = New C1Common.Chart.ExtendedGanttChart()
        Me.btnEvaluate = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnCreateRS = New System.Windows.Forms.Button()
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmsEditSchedule
        '
        Me.cmsEditSchedule.Name = "cmsChooseSubopt"
        Me.cmsEditSchedule.Size = New System.Drawing.Size(61, 4)
        '
        'gntSchedule
        '
        Me.gntSchedule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.gntSchedule.BackColor = System.Drawing.Color.LightBlue
        Me.gntSchedule.ContextMenuStrip = Me.cmsEditSchedule
        Me.gntSchedule.Location = New System.Drawing.Point(0, 0)
        Me.gntSchedule.Name = "gntSchedule"
        Me.gntSchedule.Size = New System.Drawing.Size(616, 479)
        Me.gntSchedule.TabIndex = 4
        Me.gntSchedule.ToolTip.Enabled = True
        '
        'btnEvaluate
        '
        Me.btnEvaluate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEvaluate.Location = New System.Drawing.Point(3, 485)
        Me.btnEvaluate.Name = "btnEvaluate"
        Me.btnEvaluate.Size = New System.Drawing.Size(110, 23)
        Me.btnEvaluate.TabIndex = 5
        Me.btnEvaluate.Text = "Evaluate && Record"
        Me.btnEvaluate.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(538, 485)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 5
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnCreateRS
        '
        Me.btnCreateRS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreateRS.Location = New System.Drawing.Point(119, 485)
        Me.btnCreateRS.Name = "btnCreateRS"
        Me.btnCreateRS.Size = New System.Drawing.Size(130, 23)
        Me.btnCreateRS.TabIndex = 6
        Me.btnCreateRS.Text = "Create New Record Set"
        Me.btnCreateRS.UseVisualStyleBackColor = True
        '
        'ucModelScheduleEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.btnCreateRS)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnEvaluate)
        Me.Controls.Add(Me.gntSchedule)
        Me.Name = "ucModelScheduleEditor"
        Me.Size = New System.Drawing.Size(616, 512)
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents cmsEditSchedule As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents gntSchedule As C1Common.Chart.ExtendedGanttChart
    Protected Friend WithEvents btnEvaluate As System.Windows.Forms.Button
    Protected Friend WithEvents btnReset As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreateRS As System.Windows.Forms.Button
End Class
