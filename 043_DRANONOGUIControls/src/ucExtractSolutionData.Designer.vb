<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucExtractSolutionData
    Inherits ucViewManaged

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucExtractSolutionData))
        Me.txtNumSols = New System.Windows.Forms.TextBox()
        Me.ckbShowConfigNum = New System.Windows.Forms.CheckBox()
        Me.gridResps2Show = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.rbShowAll = New System.Windows.Forms.RadioButton()
        Me.ckbShowImpType = New System.Windows.Forms.CheckBox()
        Me.rbSelOnly = New System.Windows.Forms.RadioButton()
        Me.ckbShowSVR = New System.Windows.Forms.CheckBox()
        Me.rbVisOnly = New System.Windows.Forms.RadioButton()
        Me.ckbShowCumulative = New System.Windows.Forms.CheckBox()
        Me.ckbShowRoadmaps = New System.Windows.Forms.CheckBox()
        Me.ckbShowPerPeriod = New System.Windows.Forms.CheckBox()
        Me.btnCollapseAll = New System.Windows.Forms.Button()
        Me.ilTree = New System.Windows.Forms.ImageList(Me.components)
        Me.btnExpandAll = New System.Windows.Forms.Button()
        Me.gridData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsGridOps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopySel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopySelWHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCopyAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyAllWHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspDatSelControls = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.splitDatSels = New System.Windows.Forms.Splitter()
        Me.panFixedChecks = New System.Windows.Forms.Panel()
        Me.rbCurrOnly = New System.Windows.Forms.RadioButton()
        Me.ckbShowStructures = New System.Windows.Forms.CheckBox()
        Me.btnAutosizeCols = New System.Windows.Forms.Button()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.gridResps2Show, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsGridOps.SuspendLayout()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspDatSelControls.SuspendLayout()
        Me.panFixedChecks.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtNumSols
        '
        Me.txtNumSols.BackColor = System.Drawing.SystemColors.Info
        Me.txtNumSols.Location = New System.Drawing.Point(130, 261)
        Me.txtNumSols.Name = "txtNumSols"
        Me.txtNumSols.ReadOnly = True
        Me.txtNumSols.Size = New System.Drawing.Size(44, 20)
        Me.txtNumSols.TabIndex = 6
        Me.txtNumSols.Text = "0"
        Me.txtNumSols.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ckbShowConfigNum
        '
        Me.ckbShowConfigNum.AutoSize = True
        Me.ckbShowConfigNum.Location = New System.Drawing.Point(3, 5)
        Me.ckbShowConfigNum.Name = "ckbShowConfigNum"
        Me.ckbShowConfigNum.Size = New System.Drawing.Size(163, 17)
        Me.ckbShowConfigNum.TabIndex = 0
        Me.ckbShowConfigNum.Text = "Show Configuration Numbers"
        Me.ckbShowConfigNum.UseVisualStyleBackColor = True
        '
        'gridResps2Show
        '
        Me.gridResps2Show.ColumnInfo = "3,1,0,0,0,95,Columns:1{Name:""Show"";Caption:""Show"";Style:""DataType:System.Boolean;Te" & _
            "xtAlign:LeftCenter;ImageAlign:CenterCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""RespFunc"";Caption:""Response"";Allow" & _
            "Editing:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridResps2Show.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridResps2Show.ExtendLastCol = True
        Me.gridResps2Show.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridResps2Show.Location = New System.Drawing.Point(201, 0)
        Me.gridResps2Show.Name = "gridResps2Show"
        Me.gridResps2Show.Rows.Count = 1
        Me.gridResps2Show.Rows.DefaultSize = 19
        Me.gridResps2Show.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridResps2Show.Size = New System.Drawing.Size(745, 284)
        Me.gridResps2Show.StyleInfo = resources.GetString("gridResps2Show.StyleInfo")
        Me.gridResps2Show.TabIndex = 2
        Me.gridResps2Show.Tree.Column = 1
        Me.gridResps2Show.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'rbShowAll
        '
        Me.rbShowAll.AutoSize = True
        Me.rbShowAll.Location = New System.Drawing.Point(3, 167)
        Me.rbShowAll.Name = "rbShowAll"
        Me.rbShowAll.Size = New System.Drawing.Size(112, 17)
        Me.rbShowAll.TabIndex = 5
        Me.rbShowAll.TabStop = True
        Me.rbShowAll.Text = "Show All Solutions"
        Me.rbShowAll.UseVisualStyleBackColor = True
        '
        'ckbShowImpType
        '
        Me.ckbShowImpType.AutoSize = True
        Me.ckbShowImpType.Location = New System.Drawing.Point(3, 28)
        Me.ckbShowImpType.Name = "ckbShowImpType"
        Me.ckbShowImpType.Size = New System.Drawing.Size(149, 17)
        Me.ckbShowImpType.TabIndex = 1
        Me.ckbShowImpType.Text = "Show Improvement Types"
        Me.ckbShowImpType.UseVisualStyleBackColor = True
        '
        'rbSelOnly
        '
        Me.rbSelOnly.AutoSize = True
        Me.rbSelOnly.Location = New System.Drawing.Point(3, 190)
        Me.rbSelOnly.Name = "rbSelOnly"
        Me.rbSelOnly.Size = New System.Drawing.Size(121, 17)
        Me.rbSelOnly.TabIndex = 5
        Me.rbSelOnly.TabStop = True
        Me.rbSelOnly.Text = "Show Selected Only"
        Me.rbSelOnly.UseVisualStyleBackColor = True
        '
        'ckbShowSVR
        '
        Me.ckbShowSVR.AutoSize = True
        Me.ckbShowSVR.Location = New System.Drawing.Point(3, 51)
        Me.ckbShowSVR.Name = "ckbShowSVR"
        Me.ckbShowSVR.Size = New System.Drawing.Size(171, 17)
        Me.ckbShowSVR.TabIndex = 1
        Me.ckbShowSVR.Text = "Show Single Value Responses"
        Me.ckbShowSVR.UseVisualStyleBackColor = True
        '
        'rbVisOnly
        '
        Me.rbVisOnly.AutoSize = True
        Me.rbVisOnly.Location = New System.Drawing.Point(3, 213)
        Me.rbVisOnly.Name = "rbVisOnly"
        Me.rbVisOnly.Size = New System.Drawing.Size(109, 17)
        Me.rbVisOnly.TabIndex = 5
        Me.rbVisOnly.TabStop = True
        Me.rbVisOnly.Text = "Show Visible Only"
        Me.rbVisOnly.UseVisualStyleBackColor = True
        '
        'ckbShowCumulative
        '
        Me.ckbShowCumulative.AutoSize = True
        Me.ckbShowCumulative.Location = New System.Drawing.Point(3, 74)
        Me.ckbShowCumulative.Name = "ckbShowCumulative"
        Me.ckbShowCumulative.Size = New System.Drawing.Size(164, 17)
        Me.ckbShowCumulative.TabIndex = 1
        Me.ckbShowCumulative.Text = "Show Cumulative Responses"
        Me.ckbShowCumulative.UseVisualStyleBackColor = True
        '
        'ckbShowRoadmaps
        '
        Me.ckbShowRoadmaps.AutoSize = True
        Me.ckbShowRoadmaps.Location = New System.Drawing.Point(3, 120)
        Me.ckbShowRoadmaps.Name = "ckbShowRoadmaps"
        Me.ckbShowRoadmaps.Size = New System.Drawing.Size(107, 17)
        Me.ckbShowRoadmaps.TabIndex = 4
        Me.ckbShowRoadmaps.Text = "Show Roadmaps"
        Me.ckbShowRoadmaps.UseVisualStyleBackColor = True
        '
        'ckbShowPerPeriod
        '
        Me.ckbShowPerPeriod.AutoSize = True
        Me.ckbShowPerPeriod.Location = New System.Drawing.Point(3, 97)
        Me.ckbShowPerPeriod.Name = "ckbShowPerPeriod"
        Me.ckbShowPerPeriod.Size = New System.Drawing.Size(161, 17)
        Me.ckbShowPerPeriod.TabIndex = 1
        Me.ckbShowPerPeriod.Text = "Show Per-Period Responses"
        Me.ckbShowPerPeriod.UseVisualStyleBackColor = True
        '
        'btnCollapseAll
        '
        Me.btnCollapseAll.ImageIndex = 1
        Me.btnCollapseAll.ImageList = Me.ilTree
        Me.btnCollapseAll.Location = New System.Drawing.Point(33, 259)
        Me.btnCollapseAll.Name = "btnCollapseAll"
        Me.btnCollapseAll.Size = New System.Drawing.Size(27, 23)
        Me.btnCollapseAll.TabIndex = 3
        Me.btnCollapseAll.UseVisualStyleBackColor = True
        '
        'ilTree
        '
        Me.ilTree.ImageStream = CType(resources.GetObject("ilTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTree.TransparentColor = System.Drawing.Color.Magenta
        Me.ilTree.Images.SetKeyName(0, "TreeExpandAll.bmp")
        Me.ilTree.Images.SetKeyName(1, "TreeCollapseAll.bmp")
        '
        'btnExpandAll
        '
        Me.btnExpandAll.ImageIndex = 0
        Me.btnExpandAll.ImageList = Me.ilTree
        Me.btnExpandAll.Location = New System.Drawing.Point(0, 259)
        Me.btnExpandAll.Name = "btnExpandAll"
        Me.btnExpandAll.Size = New System.Drawing.Size(27, 23)
        Me.btnExpandAll.TabIndex = 3
        Me.btnExpandAll.UseVisualStyleBackColor = True
        '
        'gridData
        '
        Me.gridData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridData.AllowEditing = False
        Me.gridData.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.gridData.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
        Me.gridData.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridData.AutoClipboard = True
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.AutoResize = True
        Me.gridData.ColumnInfo = resources.GetString("gridData.ColumnInfo")
        Me.gridData.ContextMenuStrip = Me.cmsGridOps
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridData.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridData.Location = New System.Drawing.Point(0, 0)
        Me.gridData.Name = "gridData"
        Me.gridData.Rows.Count = 1
        Me.gridData.Rows.DefaultSize = 19
        Me.gridData.Size = New System.Drawing.Size(946, 508)
        Me.gridData.StyleInfo = resources.GetString("gridData.StyleInfo")
        Me.gridData.TabIndex = 0
        Me.gridData.Tree.Column = 1
        Me.gridData.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cmsGridOps
        '
        Me.cmsGridOps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopySel, Me.cmsItemCopySelWHead, Me.ToolStripMenuItem1, Me.cmsItemCopyAll, Me.cmsItemCopyAllWHead})
        Me.cmsGridOps.Name = "cmsGridOps"
        Me.cmsGridOps.Size = New System.Drawing.Size(251, 98)
        '
        'cmsItemCopySel
        '
        Me.cmsItemCopySel.Image = My.Resources.Resources.CopyHS
        Me.cmsItemCopySel.Name = "cmsItemCopySel"
        Me.cmsItemCopySel.Size = New System.Drawing.Size(250, 22)
        Me.cmsItemCopySel.Text = "Copy Selected Data"
        '
        'cmsItemCopySelWHead
        '
        Me.cmsItemCopySelWHead.Name = "cmsItemCopySelWHead"
        Me.cmsItemCopySelWHead.Size = New System.Drawing.Size(250, 22)
        Me.cmsItemCopySelWHead.Text = "Copy Selected Data With Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(247, 6)
        '
        'cmsItemCopyAll
        '
        Me.cmsItemCopyAll.Image = My.Resources.Resources.CopyHS
        Me.cmsItemCopyAll.Name = "cmsItemCopyAll"
        Me.cmsItemCopyAll.Size = New System.Drawing.Size(250, 22)
        Me.cmsItemCopyAll.Text = "Copy All Data"
        '
        'cmsItemCopyAllWHead
        '
        Me.cmsItemCopyAllWHead.Name = "cmsItemCopyAllWHead"
        Me.cmsItemCopyAllWHead.Size = New System.Drawing.Size(250, 22)
        Me.cmsItemCopyAllWHead.Text = "Copy All Data With Headers"
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspDatSelControls)
        Me.C1SplitContainer1.Panels.Add(Me.cspData)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(946, 845)
        Me.C1SplitContainer1.TabIndex = 1
        '
        'cspDatSelControls
        '
        Me.cspDatSelControls.Collapsible = True
        Me.cspDatSelControls.Controls.Add(Me.gridResps2Show)
        Me.cspDatSelControls.Controls.Add(Me.splitDatSels)
        Me.cspDatSelControls.Controls.Add(Me.panFixedChecks)
        Me.cspDatSelControls.Height = 312
        Me.cspDatSelControls.Location = New System.Drawing.Point(0, 21)
        Me.cspDatSelControls.Name = "cspDatSelControls"
        Me.cspDatSelControls.Size = New System.Drawing.Size(946, 284)
        Me.cspDatSelControls.SizeRatio = 37.099
        Me.cspDatSelControls.TabIndex = 0
        Me.cspDatSelControls.Text = "Data Selection Controls"
        '
        'splitDatSels
        '
        Me.splitDatSels.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitDatSels.Location = New System.Drawing.Point(198, 0)
        Me.splitDatSels.Name = "splitDatSels"
        Me.splitDatSels.Size = New System.Drawing.Size(3, 284)
        Me.splitDatSels.TabIndex = 8
        Me.splitDatSels.TabStop = False
        '
        'panFixedChecks
        '
        Me.panFixedChecks.AutoScroll = True
        Me.panFixedChecks.Controls.Add(Me.ckbShowSVR)
        Me.panFixedChecks.Controls.Add(Me.txtNumSols)
        Me.panFixedChecks.Controls.Add(Me.rbCurrOnly)
        Me.panFixedChecks.Controls.Add(Me.rbVisOnly)
        Me.panFixedChecks.Controls.Add(Me.ckbShowConfigNum)
        Me.panFixedChecks.Controls.Add(Me.ckbShowCumulative)
        Me.panFixedChecks.Controls.Add(Me.ckbShowStructures)
        Me.panFixedChecks.Controls.Add(Me.ckbShowRoadmaps)
        Me.panFixedChecks.Controls.Add(Me.btnExpandAll)
        Me.panFixedChecks.Controls.Add(Me.rbSelOnly)
        Me.panFixedChecks.Controls.Add(Me.rbShowAll)
        Me.panFixedChecks.Controls.Add(Me.ckbShowPerPeriod)
        Me.panFixedChecks.Controls.Add(Me.btnAutosizeCols)
        Me.panFixedChecks.Controls.Add(Me.btnCollapseAll)
        Me.panFixedChecks.Controls.Add(Me.ckbShowImpType)
        Me.panFixedChecks.Dock = System.Windows.Forms.DockStyle.Left
        Me.panFixedChecks.Location = New System.Drawing.Point(0, 0)
        Me.panFixedChecks.Name = "panFixedChecks"
        Me.panFixedChecks.Size = New System.Drawing.Size(198, 284)
        Me.panFixedChecks.TabIndex = 7
        '
        'rbCurrOnly
        '
        Me.rbCurrOnly.AutoSize = True
        Me.rbCurrOnly.Location = New System.Drawing.Point(3, 236)
        Me.rbCurrOnly.Name = "rbCurrOnly"
        Me.rbCurrOnly.Size = New System.Drawing.Size(113, 17)
        Me.rbCurrOnly.TabIndex = 5
        Me.rbCurrOnly.TabStop = True
        Me.rbCurrOnly.Text = "Show Current Only"
        Me.rbCurrOnly.UseVisualStyleBackColor = True
        '
        'ckbShowStructures
        '
        Me.ckbShowStructures.AutoSize = True
        Me.ckbShowStructures.Location = New System.Drawing.Point(3, 143)
        Me.ckbShowStructures.Name = "ckbShowStructures"
        Me.ckbShowStructures.Size = New System.Drawing.Size(104, 17)
        Me.ckbShowStructures.TabIndex = 4
        Me.ckbShowStructures.Text = "Show Structures"
        Me.ckbShowStructures.UseVisualStyleBackColor = True
        '
        'btnAutosizeCols
        '
        Me.btnAutosizeCols.Image = CType(resources.GetObject("btnAutosizeCols.Image"), System.Drawing.Image)
        Me.btnAutosizeCols.Location = New System.Drawing.Point(66, 259)
        Me.btnAutosizeCols.Name = "btnAutosizeCols"
        Me.btnAutosizeCols.Size = New System.Drawing.Size(27, 23)
        Me.btnAutosizeCols.TabIndex = 3
        Me.btnAutosizeCols.UseVisualStyleBackColor = True
        '
        'cspData
        '
        Me.cspData.Controls.Add(Me.gridData)
        Me.cspData.Height = 529
        Me.cspData.Location = New System.Drawing.Point(0, 337)
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(946, 508)
        Me.cspData.TabIndex = 1
        Me.cspData.Text = "Data"
        '
        'ucExtractSolutionData
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "ucExtractSolutionData"
        Me.Size = New System.Drawing.Size(946, 845)
        CType(Me.gridResps2Show, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsGridOps.ResumeLayout(False)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspDatSelControls.ResumeLayout(False)
        Me.panFixedChecks.ResumeLayout(False)
        Me.panFixedChecks.PerformLayout()
        Me.cspData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridData As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ckbShowPerPeriod As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowCumulative As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowSVR As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowImpType As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowConfigNum As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gridResps2Show As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnCollapseAll As System.Windows.Forms.Button
    Protected Friend WithEvents btnExpandAll As System.Windows.Forms.Button
    Protected Friend WithEvents ilTree As System.Windows.Forms.ImageList
    Protected Friend WithEvents ckbShowRoadmaps As System.Windows.Forms.CheckBox
    Protected Friend WithEvents rbSelOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbVisOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbShowAll As System.Windows.Forms.RadioButton
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspDatSelControls As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtNumSols As System.Windows.Forms.TextBox
    Protected Friend WithEvents cmsGridOps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopySel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopySelWHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCopyAll As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyAllWHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents panFixedChecks As System.Windows.Forms.Panel
    Protected Friend WithEvents rbCurrOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ckbShowStructures As System.Windows.Forms.CheckBox
    Protected Friend WithEvents splitDatSels As System.Windows.Forms.Splitter
    Protected Friend WithEvents btnAutosizeCols As System.Windows.Forms.Button
End Class
