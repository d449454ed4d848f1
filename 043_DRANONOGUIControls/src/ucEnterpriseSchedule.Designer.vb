Imports C1Common.Chart

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEnterpriseSchedule
    Inherits ucEnterpriseTechOptControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEnterpriseSchedule))
        Me.gntSchedule = New C1Common.Chart.ExtendedGanttChart()
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gntSchedule
        '
        Me.gntSchedule.BackColor = System.Drawing.SystemColors.Control
        Me.gntSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gntSchedule.Location = New System.Drawing.Point(449, 0)
        Me.gntSchedule.Name = "gntSchedule"
        Me.gntSchedule.PropBag = resources.GetString("gntSchedule.PropBag")
        Me.gntSchedule.Size = New System.Drawing.Size(507, 613)
        Me.gntSchedule.TabIndex = 2
        Me.gntSchedule.ToolTip.Enabled = True
        '
        'ucEnterpriseSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gntSchedule)
        Me.Name = "ucEnterpriseSchedule"
        Me.Size = New System.Drawing.Size(956, 613)
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gntSchedule As ExtendedGanttChart
End Class
