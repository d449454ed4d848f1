<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDesignOptRealizations
    Inherits MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDesignOptRealizations))
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspRealizations = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridReals = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MicrogridDesignOptionRealizationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbCheckAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbUncheckAll = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsItemUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemUncheckIncompletePaths = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemUncheckTanklessGenerators = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbHideDeselected = New System.Windows.Forms.ToolStripButton()
        Me.tsbUnhideDeselected = New System.Windows.Forms.ToolStripButton()
        Me.cspRealDetails = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.rtbDetails = New System.Windows.Forms.RichTextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.splitDismissBtns = New System.Windows.Forms.SplitContainer()
        Me.tsItemUnusedTanks = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspRealizations.SuspendLayout()
        CType(Me.gridReals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MicrogridDesignOptionRealizationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.cspRealDetails.SuspendLayout()
        CType(Me.splitDismissBtns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitDismissBtns.Panel1.SuspendLayout()
        Me.splitDismissBtns.Panel2.SuspendLayout()
        Me.splitDismissBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 603)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 603)
        Me.tspBottom.Size = New System.Drawing.Size(884, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(884, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 603)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(884, 66)
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 66)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspRealizations)
        Me.cscMain.Panels.Add(Me.cspRealDetails)
        Me.cscMain.Size = New System.Drawing.Size(884, 505)
        Me.cscMain.TabIndex = 4
        '
        'cspRealizations
        '
        Me.cspRealizations.Collapsible = True
        Me.cspRealizations.Controls.Add(Me.gridReals)
        Me.cspRealizations.Controls.Add(Me.ToolStrip1)
        Me.cspRealizations.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspRealizations.Height = 505
        Me.cspRealizations.KeepRelativeSize = False
        Me.cspRealizations.Location = New System.Drawing.Point(0, 21)
        Me.cspRealizations.Name = "cspRealizations"
        Me.cspRealizations.Size = New System.Drawing.Size(308, 484)
        Me.cspRealizations.SizeRatio = 36.219R
        Me.cspRealizations.TabIndex = 0
        Me.cspRealizations.Text = "Realizations"
        Me.cspRealizations.Width = 318
        '
        'gridReals
        '
        Me.gridReals.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridReals.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridReals.AutoClipboard = True
        Me.gridReals.AutoGenerateColumns = False
        Me.gridReals.ColumnInfo = resources.GetString("gridReals.ColumnInfo")
        Me.gridReals.DataSource = Me.MicrogridDesignOptionRealizationBindingSource
        Me.gridReals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridReals.ExtendLastCol = True
        Me.gridReals.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridReals.Location = New System.Drawing.Point(0, 33)
        Me.gridReals.Name = "gridReals"
        Me.gridReals.Rows.Count = 1
        Me.gridReals.Rows.DefaultSize = 19
        Me.gridReals.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        Me.gridReals.Size = New System.Drawing.Size(308, 451)
        Me.gridReals.TabIndex = 0
        '
        'MicrogridDesignOptionRealizationBindingSource
        '
        Me.MicrogridDesignOptionRealizationBindingSource.DataSource = GetType(MDT.MicrogridDesignOptionRealization)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbCheckAll, Me.tsbUncheckAll, Me.tsbHideDeselected, Me.tsbUnhideDeselected})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(308, 33)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbCheckAll
        '
        Me.tsbCheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCheckAll.Image = CType(resources.GetObject("tsbCheckAll.Image"), System.Drawing.Image)
        Me.tsbCheckAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCheckAll.Name = "tsbCheckAll"
        Me.tsbCheckAll.Size = New System.Drawing.Size(34, 28)
        Me.tsbCheckAll.ToolTipText = "Check all Unchecked Realizations"
        '
        'tsbUncheckAll
        '
        Me.tsbUncheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUncheckAll.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemUncheckAll, Me.tsItemUncheckIncompletePaths, Me.tsItemUncheckTanklessGenerators, Me.tsItemUnusedTanks})
        Me.tsbUncheckAll.Image = CType(resources.GetObject("tsbUncheckAll.Image"), System.Drawing.Image)
        Me.tsbUncheckAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUncheckAll.Name = "tsbUncheckAll"
        Me.tsbUncheckAll.Size = New System.Drawing.Size(42, 28)
        Me.tsbUncheckAll.ToolTipText = "Uncheck Specified Selected Objects"
        '
        'tsItemUncheckAll
        '
        Me.tsItemUncheckAll.Name = "tsItemUncheckAll"
        Me.tsItemUncheckAll.Size = New System.Drawing.Size(270, 34)
        Me.tsItemUncheckAll.Text = "All"
        Me.tsItemUncheckAll.ToolTipText = "Uncheck all Checked Realizations"
        '
        'tsItemUncheckIncompletePaths
        '
        Me.tsItemUncheckIncompletePaths.Name = "tsItemUncheckIncompletePaths"
        Me.tsItemUncheckIncompletePaths.Size = New System.Drawing.Size(270, 34)
        Me.tsItemUncheckIncompletePaths.Text = "Incomplete Paths"
        Me.tsItemUncheckIncompletePaths.ToolTipText = "Uncheck all Checked Realizations With Incomplete Paths or Dangling Assets"
        '
        'tsItemUncheckTanklessGenerators
        '
        Me.tsItemUncheckTanklessGenerators.Name = "tsItemUncheckTanklessGenerators"
        Me.tsItemUncheckTanklessGenerators.Size = New System.Drawing.Size(270, 34)
        Me.tsItemUncheckTanklessGenerators.Text = "Tankless Generators"
        '
        'tsbHideDeselected
        '
        Me.tsbHideDeselected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHideDeselected.Image = CType(resources.GetObject("tsbHideDeselected.Image"), System.Drawing.Image)
        Me.tsbHideDeselected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHideDeselected.Name = "tsbHideDeselected"
        Me.tsbHideDeselected.Size = New System.Drawing.Size(34, 28)
        Me.tsbHideDeselected.ToolTipText = "Filter Out All Unchecked Realizations"
        '
        'tsbUnhideDeselected
        '
        Me.tsbUnhideDeselected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUnhideDeselected.Image = CType(resources.GetObject("tsbUnhideDeselected.Image"), System.Drawing.Image)
        Me.tsbUnhideDeselected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUnhideDeselected.Name = "tsbUnhideDeselected"
        Me.tsbUnhideDeselected.Size = New System.Drawing.Size(34, 28)
        Me.tsbUnhideDeselected.Text = "tsbUnhideDeselected"
        Me.tsbUnhideDeselected.ToolTipText = "Show any previously hidden deselected rows"
        '
        'cspRealDetails
        '
        Me.cspRealDetails.Controls.Add(Me.rtbDetails)
        Me.cspRealDetails.Height = 505
        Me.cspRealDetails.Location = New System.Drawing.Point(322, 21)
        Me.cspRealDetails.Name = "cspRealDetails"
        Me.cspRealDetails.Size = New System.Drawing.Size(562, 484)
        Me.cspRealDetails.TabIndex = 1
        Me.cspRealDetails.Text = "Details"
        Me.cspRealDetails.Width = 562
        '
        'rtbDetails
        '
        Me.rtbDetails.BackColor = System.Drawing.SystemColors.Info
        Me.rtbDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbDetails.Location = New System.Drawing.Point(0, 0)
        Me.rtbDetails.Name = "rtbDetails"
        Me.rtbDetails.ReadOnly = True
        Me.rtbDetails.Size = New System.Drawing.Size(562, 484)
        Me.rtbDetails.TabIndex = 0
        Me.rtbDetails.Text = ""
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(9, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFinish.Location = New System.Drawing.Point(355, 6)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(75, 23)
        Me.btnFinish.TabIndex = 0
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'splitDismissBtns
        '
        Me.splitDismissBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitDismissBtns.Location = New System.Drawing.Point(0, 571)
        Me.splitDismissBtns.Margin = New System.Windows.Forms.Padding(2)
        Me.splitDismissBtns.Name = "splitDismissBtns"
        '
        'splitDismissBtns.Panel1
        '
        Me.splitDismissBtns.Panel1.Controls.Add(Me.btnFinish)
        '
        'splitDismissBtns.Panel2
        '
        Me.splitDismissBtns.Panel2.Controls.Add(Me.btnCancel)
        Me.splitDismissBtns.Size = New System.Drawing.Size(884, 32)
        Me.splitDismissBtns.SplitterDistance = 438
        Me.splitDismissBtns.SplitterWidth = 3
        Me.splitDismissBtns.TabIndex = 6
        '
        'tsItemUnusedTanks
        '
        Me.tsItemUnusedTanks.Name = "tsItemUnusedTanks"
        Me.tsItemUnusedTanks.Size = New System.Drawing.Size(270, 34)
        Me.tsItemUnusedTanks.Text = "Unused Tanks"
        '
        'frmDesignOptRealizations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 625)
        Me.Controls.Add(Me.cscMain)
        Me.Controls.Add(Me.splitDismissBtns)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(21, 28, 21, 28)
        Me.Name = "frmDesignOptRealizations"
        Me.Text = "View Complex Design Option Realizations"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.splitDismissBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspRealizations.ResumeLayout(False)
        Me.cspRealizations.PerformLayout()
        CType(Me.gridReals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MicrogridDesignOptionRealizationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.cspRealDetails.ResumeLayout(False)
        Me.splitDismissBtns.Panel1.ResumeLayout(False)
        Me.splitDismissBtns.Panel2.ResumeLayout(False)
        CType(Me.splitDismissBtns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitDismissBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspRealizations As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspRealDetails As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridReals As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents MicrogridDesignOptionRealizationBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents rtbDetails As System.Windows.Forms.RichTextBox
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnFinish As System.Windows.Forms.Button
    Protected Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbCheckAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHideDeselected As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbUncheckAll As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents tsItemUncheckAll As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsItemUncheckIncompletePaths As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsItemUncheckTanklessGenerators As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents splitDismissBtns As System.Windows.Forms.SplitContainer
    Friend WithEvents tsbUnhideDeselected As ToolStripButton
    Friend WithEvents tsItemUnusedTanks As ToolStripMenuItem
End Class
