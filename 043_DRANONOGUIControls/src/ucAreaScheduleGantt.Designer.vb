Imports C1.Win.C1FlexGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAreaScheduleGantt
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucAreaScheduleGantt))
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbExpandAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseAll = New System.Windows.Forms.ToolStripButton()
        Me.tssExpandCollapse = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbFit2Width = New System.Windows.Forms.ToolStripButton()
        Me.tssFitWidthFromCopyPrint = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCopySched = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrintSched = New System.Windows.Forms.ToolStripButton()
        Me.tsLabForcedChoice = New System.Windows.Forms.ToolStripLabel()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspControls = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspGantt = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ccdSchedules = New C1.Win.C1Command.C1CommandDock()
        Me.cdtSchedules = New C1.Win.C1Command.C1DockingTab()
        Me.tsMain.SuspendLayout()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspControls.SuspendLayout()
        Me.cspGantt.SuspendLayout()
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdSchedules.SuspendLayout()
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandAll, Me.tsbCollapseAll, Me.tssExpandCollapse, Me.tsbFit2Width, Me.tssFitWidthFromCopyPrint, Me.tsbCopySched, Me.tsbPrintSched, Me.tsLabForcedChoice})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(961, 25)
        Me.tsMain.TabIndex = 1
        '
        'tsbExpandAll
        '
        Me.tsbExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandAll.Image = CType(resources.GetObject("tsbExpandAll.Image"), System.Drawing.Image)
        Me.tsbExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandAll.Name = "tsbExpandAll"
        Me.tsbExpandAll.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandAll.Text = "Expand Entire Tree"
        '
        'tsbCollapseAll
        '
        Me.tsbCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseAll.Image = CType(resources.GetObject("tsbCollapseAll.Image"), System.Drawing.Image)
        Me.tsbCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseAll.Name = "tsbCollapseAll"
        Me.tsbCollapseAll.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseAll.Text = "Collapse Entire Tree"
        '
        'tssExpandCollapse
        '
        Me.tssExpandCollapse.Name = "tssExpandCollapse"
        Me.tssExpandCollapse.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFit2Width
        '
        Me.tsbFit2Width.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFit2Width.Image = CType(resources.GetObject("tsbFit2Width.Image"), System.Drawing.Image)
        Me.tsbFit2Width.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFit2Width.Name = "tsbFit2Width"
        Me.tsbFit2Width.Size = New System.Drawing.Size(23, 22)
        Me.tsbFit2Width.Text = "Fit Contents to Width"
        '
        'tssFitWidthFromCopyPrint
        '
        Me.tssFitWidthFromCopyPrint.Name = "tssFitWidthFromCopyPrint"
        Me.tssFitWidthFromCopyPrint.Size = New System.Drawing.Size(6, 25)
        '
        'tsbCopySched
        '
        Me.tsbCopySched.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopySched.Image = CType(resources.GetObject("tsbCopySched.Image"), System.Drawing.Image)
        Me.tsbCopySched.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopySched.Name = "tsbCopySched"
        Me.tsbCopySched.Size = New System.Drawing.Size(23, 22)
        Me.tsbCopySched.Text = "Copy Grid Image to Clipboard"
        '
        'tsbPrintSched
        '
        Me.tsbPrintSched.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintSched.Image = CType(resources.GetObject("tsbPrintSched.Image"), System.Drawing.Image)
        Me.tsbPrintSched.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintSched.Name = "tsbPrintSched"
        Me.tsbPrintSched.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrintSched.Text = "Print Grid Image to Printer (With Setup and Preview)"
        '
        'tsLabForcedChoice
        '
        Me.tsLabForcedChoice.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsLabForcedChoice.Image = CType(resources.GetObject("tsLabForcedChoice.Image"), System.Drawing.Image)
        Me.tsLabForcedChoice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsLabForcedChoice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsLabForcedChoice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsLabForcedChoice.Name = "tsLabForcedChoice"
        Me.tsLabForcedChoice.Size = New System.Drawing.Size(132, 22)
        Me.tsLabForcedChoice.Text = " = Forced Choice"
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'cspMain
        '
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspControls)
        Me.cspMain.Panels.Add(Me.cspGantt)
        Me.cspMain.Size = New System.Drawing.Size(961, 485)
        Me.cspMain.TabIndex = 5
        '
        'cspControls
        '
        Me.cspControls.Collapsible = True
        Me.cspControls.Controls.Add(Me.tsMain)
        Me.cspControls.Height = 51
        Me.cspControls.KeepRelativeSize = False
        Me.cspControls.Location = New System.Drawing.Point(0, 21)
        Me.cspControls.Name = "cspControls"
        Me.cspControls.Size = New System.Drawing.Size(961, 23)
        Me.cspControls.SizeRatio = 10.603R
        Me.cspControls.TabIndex = 0
        Me.cspControls.Text = "Controls"
        '
        'cspGantt
        '
        Me.cspGantt.Controls.Add(Me.ccdSchedules)
        Me.cspGantt.Height = 100
        Me.cspGantt.Location = New System.Drawing.Point(0, 76)
        Me.cspGantt.Name = "cspGantt"
        Me.cspGantt.Size = New System.Drawing.Size(961, 409)
        Me.cspGantt.TabIndex = 1
        Me.cspGantt.Text = "Schedules"
        '
        'ccdSchedules
        '
        Me.ccdSchedules.AllowFloat = True
        Me.ccdSchedules.Controls.Add(Me.cdtSchedules)
        Me.ccdSchedules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdSchedules.DockingStyle = C1.Win.C1Command.DockingStyle.Sticky
        Me.ccdSchedules.Id = 1
        Me.ccdSchedules.Location = New System.Drawing.Point(0, 0)
        Me.ccdSchedules.Name = "ccdSchedules"
        Me.ccdSchedules.Size = New System.Drawing.Size(961, 409)
        '
        'cdtSchedules
        '
        Me.cdtSchedules.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtSchedules.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtSchedules.CanAutoHide = True
        Me.cdtSchedules.CanCloseTabs = False
        Me.cdtSchedules.CanMoveTabs = True
        Me.cdtSchedules.Location = New System.Drawing.Point(0, 0)
        Me.cdtSchedules.Name = "cdtSchedules"
        Me.cdtSchedules.ShowCaption = True
        Me.cdtSchedules.ShowSingleTab = False
        Me.cdtSchedules.ShowTabList = True
        Me.cdtSchedules.Size = New System.Drawing.Size(961, 409)
        Me.cdtSchedules.TabIndex = 0
        Me.cdtSchedules.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fit
        Me.cdtSchedules.TabsSpacing = 0
        Me.cdtSchedules.TabStyle = C1.Win.C1Command.TabStyleEnum.Classic
        Me.cdtSchedules.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cdtSchedules.VisualStyleBase = C1.Win.C1Command.VisualStyle.System
        '
        'ucAreaScheduleGantt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cspMain)
        Me.Name = "ucAreaScheduleGantt"
        Me.Size = New System.Drawing.Size(961, 485)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspControls.ResumeLayout(False)
        Me.cspControls.PerformLayout()
        Me.cspGantt.ResumeLayout(False)
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdSchedules.ResumeLayout(False)
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbExpandAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tssExpandCollapse As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsbFit2Width As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents tssFitWidthFromCopyPrint As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsbCopySched As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbPrintSched As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspControls As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspGantt As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents tsLabForcedChoice As System.Windows.Forms.ToolStripLabel
    Protected Friend WithEvents ccdSchedules As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtSchedules As C1.Win.C1Command.C1DockingTab

End Class
