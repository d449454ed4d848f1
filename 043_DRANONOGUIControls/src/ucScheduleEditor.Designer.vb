<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucScheduleEditor
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucScheduleEditor))
        Me.gntSchedule = New C1Common.Chart.ExtendedGanttChart
        Me.cmsEditSchedule = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.labNoEdits = New System.Windows.Forms.Label
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gntSchedule
        '
        Me.gntSchedule.BackColor = System.Drawing.Color.LightBlue
        Me.gntSchedule.ContextMenuStrip = Me.cmsEditSchedule
        Me.gntSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gntSchedule.Location = New System.Drawing.Point(0, 0)
        Me.gntSchedule.Name = "gntSchedule"
        Me.gntSchedule.Size = New System.Drawing.Size(643, 455)
        Me.gntSchedule.TabIndex = 5
        Me.gntSchedule.ToolTip.Enabled = True
        '
        'cmsEditSchedule
        '
        Me.cmsEditSchedule.Name = "cmsChooseSubopt"
        Me.cmsEditSchedule.ShowItemToolTips = True
        Me.cmsEditSchedule.Size = New System.Drawing.Size(61, 4)
        '
        'labNoEdits
        '
        Me.labNoEdits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labNoEdits.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNoEdits.Location = New System.Drawing.Point(0, 0)
        Me.labNoEdits.Name = "labNoEdits"
        Me.labNoEdits.Size = New System.Drawing.Size(643, 455)
        Me.labNoEdits.TabIndex = 6
        Me.labNoEdits.Text = "No Variable Technologies to Edit"
        Me.labNoEdits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.labNoEdits.Visible = False
        '
        'ucScheduleEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.labNoEdits)
        Me.Controls.Add(Me.gntSchedule)
        Me.Name = "ucScheduleEditor"
        Me.Size = New System.Drawing.Size(643, 455)
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gntSchedule As C1Common.Chart.ExtendedGanttChart
    Protected Friend WithEvents cmsEditSchedule As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents labNoEdits As System.Windows.Forms.Label

End Class
