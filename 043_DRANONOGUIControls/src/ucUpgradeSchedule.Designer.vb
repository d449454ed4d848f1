<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucUpgradeSchedule
    Inherits ucViewManaged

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucUpgradeSchedule))
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.tsbPrintChart = New System.Windows.Forms.ToolStripButton
        Me.tsbCopyChart = New System.Windows.Forms.ToolStripButton
        Me.tsbPrintPreview = New System.Windows.Forms.ToolStripButton
        Me.pdMain = New System.Drawing.Printing.PrintDocument
        Me.ppdMain = New System.Windows.Forms.PrintPreviewDialog
        Me.gntSchedule = New C1Common.Chart.ExtendedGanttChart
        Me.tsMain.SuspendLayout()
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPrintChart, Me.tsbCopyChart, Me.tsbPrintPreview})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(891, 25)
        Me.tsMain.TabIndex = 2
        Me.tsMain.Text = "ToolStrip1"
        '
        'tsbPrintChart
        '
        Me.tsbPrintChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintChart.Name = "tsbPrintChart"
        Me.tsbPrintChart.Size = New System.Drawing.Size(34, 20)
        Me.tsbPrintChart.ToolTipText = "Print Chart"
        '
        'tsbCopyChart
        '
        Me.tsbCopyChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopyChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopyChart.Name = "tsbCopyChart"
        Me.tsbCopyChart.Size = New System.Drawing.Size(34, 20)
        Me.tsbCopyChart.ToolTipText = "Copy Chart to Clipboard"
        '
        'tsbPrintPreview
        '
        Me.tsbPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintPreview.Name = "tsbPrintPreview"
        Me.tsbPrintPreview.Size = New System.Drawing.Size(34, 20)
        Me.tsbPrintPreview.ToolTipText = "Print Preview"
        '
        'ppdMain
        '
        Me.ppdMain.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.ppdMain.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.ppdMain.ClientSize = New System.Drawing.Size(400, 300)
        Me.ppdMain.Enabled = True
        Me.ppdMain.Icon = CType(resources.GetObject("ppdMain.Icon"), System.Drawing.Icon)
        Me.ppdMain.Name = "ppdMain"
        Me.ppdMain.ShowIcon = False
        Me.ppdMain.UseAntiAlias = True
        Me.ppdMain.Visible = False
        '
        'gntSchedule
        '
        Me.gntSchedule.BackColor = System.Drawing.Color.LightBlue
        Me.gntSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gntSchedule.Location = New System.Drawing.Point(0, 25)
        Me.gntSchedule.Name = "gntSchedule"
        Me.gntSchedule.PropBag = resources.GetString("gntSchedule.PropBag")
        Me.gntSchedule.Size = New System.Drawing.Size(891, 518)
        Me.gntSchedule.TabIndex = 3
        '
        'ucUpgradeSchedule
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.gntSchedule)
        Me.Controls.Add(Me.tsMain)
        Me.Name = "ucUpgradeSchedule"
        Me.Size = New System.Drawing.Size(891, 543)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.gntSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbCopyChart As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbPrintChart As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents pdMain As System.Drawing.Printing.PrintDocument
    Protected Friend WithEvents ppdMain As System.Windows.Forms.PrintPreviewDialog
    Protected Friend WithEvents tsbPrintPreview As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents gntSchedule As C1Common.Chart.ExtendedGanttChart

End Class
