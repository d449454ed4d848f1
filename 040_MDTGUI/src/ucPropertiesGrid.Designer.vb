<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPropertiesGrid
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPropertiesGrid))
        Me.cslDesc = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.btnExpandAll = New System.Windows.Forms.ToolStripButton()
        Me.btnCollapseAll = New System.Windows.Forms.ToolStripButton()
        Me.tsTxtPropFilter = New System.Windows.Forms.ToolStripTextBox()
        Me.btnClearFilter = New System.Windows.Forms.ToolStripButton()
        Me.tsbAdvancedFilter = New System.Windows.Forms.ToolStripButton()
        Me.tssbCopyData = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmiCopyFullPths = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopyFullPathVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopyFlat = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopyFlatVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.PropertyEntryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridProps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopySelFullPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCopySelFlat = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssExpansions = New System.Windows.Forms.ToolStripSeparator()
        Me.tsMenuItemExpandNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuItemCollapseNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.tsMain.SuspendLayout()
        CType(Me.PropertyEntryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridProps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cslDesc
        '
        Me.cslDesc.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cslDesc.Location = New System.Drawing.Point(0, 478)
        Me.cslDesc.MinimumSize = New System.Drawing.Size(0, 60)
        Me.cslDesc.Name = "cslDesc"
        Me.cslDesc.Size = New System.Drawing.Size(451, 60)
        Me.cslDesc.TabIndex = 1
        Me.cslDesc.Text = "<b>Description:</b>"
        Me.cslDesc.UseMnemonic = True
        '
        'tsMain
        '
        Me.tsMain.AllowMerge = False
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.btnRefresh, Me.btnExpandAll, Me.btnCollapseAll, Me.tsTxtPropFilter, Me.btnClearFilter, Me.tsbAdvancedFilter, Me.tssbCopyData})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.tsMain.Size = New System.Drawing.Size(451, 31)
        Me.tsMain.TabIndex = 0
        Me.tsMain.Text = "ToolStrip1"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Image = Global.MDT.GUI.My.Resources.Resources.RepeatHS
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(29, 28)
        Me.btnRefresh.ToolTipText = """Reset the Grid"""
        '
        'btnExpandAll
        '
        Me.btnExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExpandAll.Image = Global.MDT.GUI.My.Resources.Resources.TreeExpandAll
        Me.btnExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExpandAll.Name = "btnExpandAll"
        Me.btnExpandAll.Size = New System.Drawing.Size(29, 28)
        Me.btnExpandAll.ToolTipText = """Expand All Property Sections"""
        '
        'btnCollapseAll
        '
        Me.btnCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCollapseAll.Image = Global.MDT.GUI.My.Resources.Resources.TreeCollapseAll
        Me.btnCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCollapseAll.Name = "btnCollapseAll"
        Me.btnCollapseAll.Size = New System.Drawing.Size(29, 28)
        Me.btnCollapseAll.Text = "btnCollapseAll"
        Me.btnCollapseAll.ToolTipText = """Collapse All Property Sections"""
        '
        'tsTxtPropFilter
        '
        Me.tsTxtPropFilter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tsTxtPropFilter.Name = "tsTxtPropFilter"
        Me.tsTxtPropFilter.Size = New System.Drawing.Size(200, 31)
        '
        'btnClearFilter
        '
        Me.btnClearFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClearFilter.Image = CType(resources.GetObject("btnClearFilter.Image"), System.Drawing.Image)
        Me.btnClearFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearFilter.Name = "btnClearFilter"
        Me.btnClearFilter.Size = New System.Drawing.Size(29, 28)
        '
        'tsbAdvancedFilter
        '
        Me.tsbAdvancedFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAdvancedFilter.Image = CType(resources.GetObject("tsbAdvancedFilter.Image"), System.Drawing.Image)
        Me.tsbAdvancedFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdvancedFilter.Name = "tsbAdvancedFilter"
        Me.tsbAdvancedFilter.Size = New System.Drawing.Size(29, 28)
        Me.tsbAdvancedFilter.ToolTipText = "Advanced Filter"
        '
        'tssbCopyData
        '
        Me.tssbCopyData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tssbCopyData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopyFullPths, Me.tsmiCopyFullPathVisible, Me.tsmiCopyFlat, Me.tsmiCopyFlatVisible})
        Me.tssbCopyData.Image = CType(resources.GetObject("tssbCopyData.Image"), System.Drawing.Image)
        Me.tssbCopyData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tssbCopyData.Name = "tssbCopyData"
        Me.tssbCopyData.Size = New System.Drawing.Size(43, 28)
        '
        'tsmiCopyFullPths
        '
        Me.tsmiCopyFullPths.Name = "tsmiCopyFullPths"
        Me.tsmiCopyFullPths.Size = New System.Drawing.Size(304, 26)
        Me.tsmiCopyFullPths.Text = "Copy w/ Full Paths"
        '
        'tsmiCopyFullPathVisible
        '
        Me.tsmiCopyFullPathVisible.Name = "tsmiCopyFullPathVisible"
        Me.tsmiCopyFullPathVisible.Size = New System.Drawing.Size(304, 26)
        Me.tsmiCopyFullPathVisible.Text = "Copy w/ Full Paths (Visible Only)"
        '
        'tsmiCopyFlat
        '
        Me.tsmiCopyFlat.Name = "tsmiCopyFlat"
        Me.tsmiCopyFlat.Size = New System.Drawing.Size(304, 26)
        Me.tsmiCopyFlat.Text = "Copy Flat"
        '
        'tsmiCopyFlatVisible
        '
        Me.tsmiCopyFlatVisible.Name = "tsmiCopyFlatVisible"
        Me.tsmiCopyFlatVisible.Size = New System.Drawing.Size(304, 26)
        Me.tsmiCopyFlatVisible.Text = "Copy Flat (Visible Only)"
        '
        'PropertyEntryBindingSource
        '
        Me.PropertyEntryBindingSource.DataSource = GetType(PropertyEntry)
        '
        'gridProps
        '
        Me.gridProps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridProps.AllowEditing = False
        Me.gridProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridProps.AutoClipboard = True
        Me.gridProps.AutoGenerateColumns = False
        Me.gridProps.ColumnInfo = resources.GetString("gridProps.ColumnInfo")
        Me.gridProps.ContextMenuStrip = Me.cmsMain
        Me.gridProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridProps.ExtendLastCol = True
        Me.gridProps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridProps.Location = New System.Drawing.Point(0, 31)
        Me.gridProps.Name = "gridProps"
        Me.gridProps.Rows.Count = 1
        Me.gridProps.Rows.DefaultSize = 19
        Me.gridProps.ShowCellLabels = True
        Me.gridProps.Size = New System.Drawing.Size(451, 447)
        Me.gridProps.StyleInfo = resources.GetString("gridProps.StyleInfo")
        Me.gridProps.TabIndex = 2
        Me.gridProps.Tree.Column = 0
        '
        'cmsMain
        '
        Me.cmsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopySelFullPath, Me.cmsCopySelFlat, Me.tssExpansions, Me.tsMenuItemExpandNode, Me.tsMenuItemCollapseNode})
        Me.cmsMain.Name = "cmsMain"
        Me.cmsMain.Size = New System.Drawing.Size(264, 106)
        '
        'cmsItemCopySelFullPath
        '
        Me.cmsItemCopySelFullPath.Name = "cmsItemCopySelFullPath"
        Me.cmsItemCopySelFullPath.Size = New System.Drawing.Size(263, 24)
        Me.cmsItemCopySelFullPath.Text = "Copy Selection w/ Full Paths"
        '
        'cmsCopySelFlat
        '
        Me.cmsCopySelFlat.Name = "cmsCopySelFlat"
        Me.cmsCopySelFlat.Size = New System.Drawing.Size(263, 24)
        Me.cmsCopySelFlat.Text = "Copy Selection Flat"
        '
        'tssExpansions
        '
        Me.tssExpansions.Name = "tssExpansions"
        Me.tssExpansions.Size = New System.Drawing.Size(260, 6)
        '
        'tsMenuItemExpandNode
        '
        Me.tsMenuItemExpandNode.Name = "tsMenuItemExpandNode"
        Me.tsMenuItemExpandNode.Size = New System.Drawing.Size(263, 24)
        Me.tsMenuItemExpandNode.Text = "Expand this Node"
        '
        'tsMenuItemCollapseNode
        '
        Me.tsMenuItemCollapseNode.Name = "tsMenuItemCollapseNode"
        Me.tsMenuItemCollapseNode.Size = New System.Drawing.Size(263, 24)
        Me.tsMenuItemCollapseNode.Text = "Collapse this Node"
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucPropertiesGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridProps)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.cslDesc)
        Me.Name = "ucPropertiesGrid"
        Me.Size = New System.Drawing.Size(451, 538)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.PropertyEntryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridProps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents PropertyEntryBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents btnExpandAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents btnCollapseAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents gridProps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cslDesc As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents tsTxtPropFilter As ToolStripTextBox
    Protected Friend WithEvents btnClearFilter As ToolStripButton
    Protected Friend WithEvents tssbCopyData As ToolStripSplitButton
    Protected Friend WithEvents tsmiCopyFullPths As ToolStripMenuItem
    Protected Friend WithEvents tsmiCopyFlat As ToolStripMenuItem
    Protected Friend WithEvents tsmiCopyFullPathVisible As ToolStripMenuItem
    Protected Friend WithEvents tsmiCopyFlatVisible As ToolStripMenuItem
    Protected Friend WithEvents cmsMain As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopySelFullPath As ToolStripMenuItem
    Protected Friend WithEvents cmsCopySelFlat As ToolStripMenuItem
    Protected Friend WithEvents tsbAdvancedFilter As ToolStripButton
    Friend WithEvents tssExpansions As ToolStripSeparator
    Friend WithEvents tsMenuItemExpandNode As ToolStripMenuItem
    Friend WithEvents tsMenuItemCollapseNode As ToolStripMenuItem
End Class
