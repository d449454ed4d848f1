<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSimulationProgress
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'Component overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSimulationProgress))
        Me.gbEvalStatus = New System.Windows.Forms.GroupBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.labTimeProgress = New System.Windows.Forms.Label()
        Me.pbSimProgress = New System.Windows.Forms.ProgressBar()
        Me.gbEvalStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbEvalStatus
        '
        Me.gbEvalStatus.Controls.Add(Me.btnDelete)
        Me.gbEvalStatus.Controls.Add(Me.labTimeProgress)
        Me.gbEvalStatus.Controls.Add(Me.pbSimProgress)
        Me.gbEvalStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbEvalStatus.Location = New System.Drawing.Point(0, 0)
        Me.gbEvalStatus.Margin = New System.Windows.Forms.Padding(2)
        Me.gbEvalStatus.Name = "gbEvalStatus"
        Me.gbEvalStatus.Padding = New System.Windows.Forms.Padding(2)
        Me.gbEvalStatus.Size = New System.Drawing.Size(752, 54)
        Me.gbEvalStatus.TabIndex = 0
        Me.gbEvalStatus.TabStop = False
        Me.gbEvalStatus.Text = "Evaluation {0}"
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(724, 19)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(23, 23)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'labTimeProgress
        '
        Me.labTimeProgress.AutoSize = True
        Me.labTimeProgress.Location = New System.Drawing.Point(14, 25)
        Me.labTimeProgress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labTimeProgress.Name = "labTimeProgress"
        Me.labTimeProgress.Size = New System.Drawing.Size(80, 13)
        Me.labTimeProgress.TabIndex = 1
        Me.labTimeProgress.Text = "{0} of {1} Years"
        '
        'pbSimProgress
        '
        Me.pbSimProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbSimProgress.Location = New System.Drawing.Point(233, 19)
        Me.pbSimProgress.Margin = New System.Windows.Forms.Padding(2)
        Me.pbSimProgress.Name = "pbSimProgress"
        Me.pbSimProgress.Size = New System.Drawing.Size(486, 21)
        Me.pbSimProgress.TabIndex = 0
        '
        'ucSimulationProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbEvalStatus)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ucSimulationProgress"
        Me.Size = New System.Drawing.Size(752, 54)
        Me.gbEvalStatus.ResumeLayout(False)
        Me.gbEvalStatus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbEvalStatus As GroupBox
    Friend WithEvents labTimeProgress As Label
    Friend WithEvents pbSimProgress As ProgressBar
    Friend WithEvents btnDelete As Button
End Class
