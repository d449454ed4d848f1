<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAllScheduleEditor
    Inherits ucViewManaged

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            _manualSolver.Dispose()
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
        Me.btnCreateRS = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnEvaluate = New System.Windows.Forms.Button()
        Me.ccdSchedules = New C1.Win.C1Command.C1CommandDock()
        Me.cdtSchedules = New C1.Win.C1Command.C1DockingTab()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.labNumEvalsInProg = New System.Windows.Forms.Label()
        Me.labNoStructs = New System.Windows.Forms.Label()
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdSchedules.SuspendLayout()
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCreateRS
        '
        Me.btnCreateRS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreateRS.Location = New System.Drawing.Point(119, 4)
        Me.btnCreateRS.Name = "btnCreateRS"
        Me.btnCreateRS.Size = New System.Drawing.Size(130, 23)
        Me.btnCreateRS.TabIndex = 9
        Me.btnCreateRS.Text = "Create New Record Set"
        Me.btnCreateRS.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(798, 4)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 8
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnEvaluate
        '
        Me.btnEvaluate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEvaluate.Location = New System.Drawing.Point(3, 4)
        Me.btnEvaluate.Name = "btnEvaluate"
        Me.btnEvaluate.Size = New System.Drawing.Size(110, 23)
        Me.btnEvaluate.TabIndex = 7
        Me.btnEvaluate.Text = "Evaluate && Record"
        Me.btnEvaluate.UseVisualStyleBackColor = True
        '
        'ccdSchedules
        '
        Me.ccdSchedules.Controls.Add(Me.cdtSchedules)
        Me.ccdSchedules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdSchedules.Id = 1
        Me.ccdSchedules.Location = New System.Drawing.Point(0, 0)
        Me.ccdSchedules.Name = "ccdSchedules"
        Me.ccdSchedules.Size = New System.Drawing.Size(876, 575)
        '
        'cdtSchedules
        '
        Me.cdtSchedules.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtSchedules.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtSchedules.CanAutoHide = True
        Me.cdtSchedules.CanCloseTabs = True
        Me.cdtSchedules.CanMoveTabs = True
        Me.cdtSchedules.Location = New System.Drawing.Point(0, 0)
        Me.cdtSchedules.Name = "cdtSchedules"
        Me.cdtSchedules.ShowCaption = True
        Me.cdtSchedules.Size = New System.Drawing.Size(876, 575)
        Me.cdtSchedules.TabIndex = 1
        Me.cdtSchedules.TabsSpacing = 0
        Me.cdtSchedules.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.labNumEvalsInProg)
        Me.Panel1.Controls.Add(Me.btnCreateRS)
        Me.Panel1.Controls.Add(Me.btnEvaluate)
        Me.Panel1.Controls.Add(Me.btnReset)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 575)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(876, 30)
        Me.Panel1.TabIndex = 11
        '
        'labNumEvalsInProg
        '
        Me.labNumEvalsInProg.AutoSize = True
        Me.labNumEvalsInProg.Location = New System.Drawing.Point(255, 9)
        Me.labNumEvalsInProg.Name = "labNumEvalsInProg"
        Me.labNumEvalsInProg.Size = New System.Drawing.Size(16, 13)
        Me.labNumEvalsInProg.TabIndex = 10
        Me.labNumEvalsInProg.Text = "..."
        '
        'labNoStructs
        '
        Me.labNoStructs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labNoStructs.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNoStructs.Location = New System.Drawing.Point(3, 0)
        Me.labNoStructs.Name = "labNoStructs"
        Me.labNoStructs.Size = New System.Drawing.Size(870, 602)
        Me.labNoStructs.TabIndex = 2
        Me.labNoStructs.Text = "No Editable Structures"
        Me.labNoStructs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.labNoStructs.Visible = False
        '
        'ucAllScheduleEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.labNoStructs)
        Me.Controls.Add(Me.ccdSchedules)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucAllScheduleEditor"
        Me.Size = New System.Drawing.Size(876, 605)
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdSchedules.ResumeLayout(False)
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents btnCreateRS As Button
    Protected Friend WithEvents btnReset As Button
    Protected Friend WithEvents btnEvaluate As Button
    Protected Friend WithEvents ccdSchedules As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents Panel1 As Panel
    Protected Friend WithEvents cdtSchedules As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents labNumEvalsInProg As Label
    Protected Friend WithEvents labNoStructs As Label
End Class
