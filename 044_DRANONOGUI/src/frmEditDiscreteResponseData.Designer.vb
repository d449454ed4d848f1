<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditDiscreteResponseData
    Inherits DRANONO.GUI.TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditDiscreteResponseData))
        Me.gridPerRespData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPerGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyPerDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPerCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPerCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResponseDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.BasicStringIdentifiedBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ResponseFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridSingVal = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gridCumRespData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCumGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyCumDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyCumDownLinear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCumCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCumCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnViewPerNormCurve = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.gbRespFunc = New System.Windows.Forms.GroupBox()
        Me.gridRespFunc = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnPrev = New System.Windows.Forms.Button()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSingleValue = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspCumulative = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspPerPeriod = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnViewCumNormCurve = New System.Windows.Forms.Button()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridPerRespData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPerGrid.SuspendLayout()
        CType(Me.ResponseDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BasicStringIdentifiedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSingVal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridCumRespData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCumGrid.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.gbRespFunc.SuspendLayout()
        CType(Me.gridRespFunc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspSingleValue.SuspendLayout()
        Me.cspCumulative.SuspendLayout()
        Me.cspPerPeriod.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Controls.Add(Me.btnNext)
        Me.panFormBtns.Controls.Add(Me.btnPrev)
        Me.panFormBtns.Location = New System.Drawing.Point(0, 666)
        Me.panFormBtns.Size = New System.Drawing.Size(1062, 29)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnPrev, 0)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnNext, 0)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnFinish, 0)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 695)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 695)
        Me.tspBottom.Size = New System.Drawing.Size(1062, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1062, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 695)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1062, 49)
        '
        'gridPerRespData
        '
        Me.gridPerRespData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPerRespData.AllowFiltering = True
        Me.gridPerRespData.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridPerRespData.AutoClipboard = True
        Me.gridPerRespData.AutoGenerateColumns = False
        Me.gridPerRespData.ColumnInfo = resources.GetString("gridPerRespData.ColumnInfo")
        Me.gridPerRespData.ContextMenuStrip = Me.cmsPerGrid
        Me.gridPerRespData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPerRespData.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
            Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridPerRespData.ExtendLastCol = True
        Me.gridPerRespData.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPerRespData.Location = New System.Drawing.Point(0, 0)
        Me.gridPerRespData.Name = "gridPerRespData"
        Me.gridPerRespData.Rows.Count = 1
        Me.gridPerRespData.Rows.DefaultSize = 17
        Me.gridPerRespData.ShowCellLabels = True
        Me.gridPerRespData.Size = New System.Drawing.Size(529, 353)
        Me.gridPerRespData.TabIndex = 0
        Me.gridPerRespData.Tree.Column = 0
        Me.gridPerRespData.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPerGrid
        '
        Me.cmsPerGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyPerDown, Me.ToolStripSeparator3, Me.cmsItemPerCopyWithHead, Me.cmsItemPerCopyWithoutHead})
        Me.cmsPerGrid.Name = "cmsPerGrid"
        Me.cmsPerGrid.Size = New System.Drawing.Size(264, 76)
        '
        'cmsItemCopyPerDown
        '
        Me.cmsItemCopyPerDown.Name = "cmsItemCopyPerDown"
        Me.cmsItemCopyPerDown.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyPerDown.Text = "Copy Down"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPerCopyWithHead
        '
        Me.cmsItemPerCopyWithHead.Name = "cmsItemPerCopyWithHead"
        Me.cmsItemPerCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPerCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPerCopyWithoutHead
        '
        Me.cmsItemPerCopyWithoutHead.Name = "cmsItemPerCopyWithoutHead"
        Me.cmsItemPerCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPerCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPerCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ResponseDataBindingSource
        '
        Me.ResponseDataBindingSource.DataSource = GetType(ResponseData)
        '
        'BasicStringIdentifiedBindingSource
        '
        Me.BasicStringIdentifiedBindingSource.DataSource = GetType(Common.Identified.BasicStringIdentified)
        '
        'ResponseFunctionBindingSource
        '
        Me.ResponseFunctionBindingSource.DataSource = GetType(ResponseFunction)
        '
        'gridSingVal
        '
        Me.gridSingVal.AllowAddNew = True
        Me.gridSingVal.AllowDelete = True
        Me.gridSingVal.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSingVal.AllowFiltering = True
        Me.gridSingVal.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridSingVal.AutoClipboard = True
        Me.gridSingVal.AutoGenerateColumns = False
        Me.gridSingVal.ColumnInfo = resources.GetString("gridSingVal.ColumnInfo")
        Me.gridSingVal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSingVal.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
            Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridSingVal.ExtendLastCol = True
        Me.gridSingVal.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSingVal.Location = New System.Drawing.Point(0, 0)
        Me.gridSingVal.Name = "gridSingVal"
        Me.gridSingVal.Rows.Count = 1
        Me.gridSingVal.Rows.DefaultSize = 17
        Me.gridSingVal.ShowCellLabels = True
        Me.gridSingVal.Size = New System.Drawing.Size(1062, 101)
        Me.gridSingVal.TabIndex = 0
        Me.gridSingVal.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'gridCumRespData
        '
        Me.gridCumRespData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCumRespData.AllowFiltering = True
        Me.gridCumRespData.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridCumRespData.AutoClipboard = True
        Me.gridCumRespData.AutoGenerateColumns = False
        Me.gridCumRespData.ColumnInfo = resources.GetString("gridCumRespData.ColumnInfo")
        Me.gridCumRespData.ContextMenuStrip = Me.cmsCumGrid
        Me.gridCumRespData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCumRespData.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
            Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridCumRespData.ExtendLastCol = True
        Me.gridCumRespData.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCumRespData.Location = New System.Drawing.Point(0, 0)
        Me.gridCumRespData.Name = "gridCumRespData"
        Me.gridCumRespData.Rows.Count = 1
        Me.gridCumRespData.Rows.DefaultSize = 17
        Me.gridCumRespData.ShowCellLabels = True
        Me.gridCumRespData.Size = New System.Drawing.Size(522, 353)
        Me.gridCumRespData.TabIndex = 0
        Me.gridCumRespData.Tree.Column = 0
        Me.gridCumRespData.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsCumGrid
        '
        Me.cmsCumGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyCumDown, Me.cmsItemCopyCumDownLinear, Me.ToolStripSeparator4, Me.cmsItemCumCopyWithHead, Me.cmsItemCumCopyWithoutHead})
        Me.cmsCumGrid.Name = "cmsCumGrid"
        Me.cmsCumGrid.Size = New System.Drawing.Size(264, 98)
        '
        'cmsItemCopyCumDown
        '
        Me.cmsItemCopyCumDown.Name = "cmsItemCopyCumDown"
        Me.cmsItemCopyCumDown.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyCumDown.Text = "Copy Down"
        '
        'cmsItemCopyCumDownLinear
        '
        Me.cmsItemCopyCumDownLinear.Name = "cmsItemCopyCumDownLinear"
        Me.cmsItemCopyCumDownLinear.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyCumDownLinear.Text = "Copy Down Linear"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCumCopyWithHead
        '
        Me.cmsItemCumCopyWithHead.Name = "cmsItemCumCopyWithHead"
        Me.cmsItemCumCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCumCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCumCopyWithoutHead
        '
        Me.cmsItemCumCopyWithoutHead.Name = "cmsItemCumCopyWithoutHead"
        Me.cmsItemCumCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCumCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCumCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'btnViewPerNormCurve
        '
        Me.btnViewPerNormCurve.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnViewPerNormCurve.Location = New System.Drawing.Point(0, 353)
        Me.btnViewPerNormCurve.Name = "btnViewPerNormCurve"
        Me.btnViewPerNormCurve.Size = New System.Drawing.Size(529, 23)
        Me.btnViewPerNormCurve.TabIndex = 1
        Me.btnViewPerNormCurve.Text = "View Normalizer Curve"
        Me.btnViewPerNormCurve.UseVisualStyleBackColor = True
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.C1SplitContainer1)
        Me.panMain.Controls.Add(Me.gbRespFunc)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1062, 617)
        Me.panMain.TabIndex = 16
        '
        'gbRespFunc
        '
        Me.gbRespFunc.Controls.Add(Me.gridRespFunc)
        Me.gbRespFunc.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbRespFunc.Location = New System.Drawing.Point(0, 0)
        Me.gbRespFunc.Name = "gbRespFunc"
        Me.gbRespFunc.Size = New System.Drawing.Size(1062, 87)
        Me.gbRespFunc.TabIndex = 16
        Me.gbRespFunc.TabStop = False
        Me.gbRespFunc.Text = "Response Function Data"
        '
        'gridRespFunc
        '
        Me.gridRespFunc.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRespFunc.AllowFiltering = True
        Me.gridRespFunc.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridRespFunc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRespFunc.AutoClipboard = True
        Me.gridRespFunc.AutoGenerateColumns = False
        Me.gridRespFunc.ColumnInfo = resources.GetString("gridRespFunc.ColumnInfo")
        Me.gridRespFunc.DataSource = Me.ResponseFunctionBindingSource
        Me.gridRespFunc.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
            Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridRespFunc.ExtendLastCol = True
        Me.gridRespFunc.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRespFunc.Location = New System.Drawing.Point(6, 19)
        Me.gridRespFunc.Name = "gridRespFunc"
        Me.gridRespFunc.Rows.Count = 1
        Me.gridRespFunc.Rows.DefaultSize = 17
        Me.gridRespFunc.ShowCellLabels = True
        Me.gridRespFunc.Size = New System.Drawing.Size(1049, 62)
        Me.gridRespFunc.TabIndex = 0
        Me.gridRespFunc.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNext.Location = New System.Drawing.Point(944, 3)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(113, 23)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "Next"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnPrev
        '
        Me.btnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrev.Location = New System.Drawing.Point(827, 3)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(113, 23)
        Me.btnPrev.TabIndex = 3
        Me.btnPrev.Text = "Previous"
        Me.btnPrev.UseVisualStyleBackColor = True
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 87)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspSingleValue)
        Me.C1SplitContainer1.Panels.Add(Me.cspCumulative)
        Me.C1SplitContainer1.Panels.Add(Me.cspPerPeriod)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(1062, 530)
        Me.C1SplitContainer1.TabIndex = 17
        '
        'cspSingleValue
        '
        Me.cspSingleValue.Collapsible = True
        Me.cspSingleValue.Controls.Add(Me.gridSingVal)
        Me.cspSingleValue.Height = 129
        Me.cspSingleValue.Location = New System.Drawing.Point(0, 21)
        Me.cspSingleValue.Name = "cspSingleValue"
        Me.cspSingleValue.Size = New System.Drawing.Size(1062, 101)
        Me.cspSingleValue.SizeRatio = 24.444R
        Me.cspSingleValue.TabIndex = 0
        Me.cspSingleValue.Text = "Single Value Response Data"
        '
        'cspCumulative
        '
        Me.cspCumulative.Collapsible = True
        Me.cspCumulative.Controls.Add(Me.gridCumRespData)
        Me.cspCumulative.Controls.Add(Me.btnViewCumNormCurve)
        Me.cspCumulative.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspCumulative.Location = New System.Drawing.Point(540, 154)
        Me.cspCumulative.Name = "cspCumulative"
        Me.cspCumulative.Size = New System.Drawing.Size(522, 376)
        Me.cspCumulative.TabIndex = 1
        Me.cspCumulative.Text = "Cumulative Response Data"
        Me.cspCumulative.Width = 529
        '
        'cspPerPeriod
        '
        Me.cspPerPeriod.Controls.Add(Me.gridPerRespData)
        Me.cspPerPeriod.Controls.Add(Me.btnViewPerNormCurve)
        Me.cspPerPeriod.Height = 100
        Me.cspPerPeriod.Location = New System.Drawing.Point(0, 154)
        Me.cspPerPeriod.Name = "cspPerPeriod"
        Me.cspPerPeriod.Size = New System.Drawing.Size(529, 376)
        Me.cspPerPeriod.TabIndex = 2
        Me.cspPerPeriod.Text = "Per-Period Response Data"
        '
        'btnViewCumNormCurve
        '
        Me.btnViewCumNormCurve.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnViewCumNormCurve.Location = New System.Drawing.Point(0, 353)
        Me.btnViewCumNormCurve.Name = "btnViewCumNormCurve"
        Me.btnViewCumNormCurve.Size = New System.Drawing.Size(522, 23)
        Me.btnViewCumNormCurve.TabIndex = 2
        Me.btnViewCumNormCurve.Text = "View Normalizer Curve"
        Me.btnViewCumNormCurve.UseVisualStyleBackColor = True
        '
        'frmEditDiscreteResponseData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1062, 717)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditDiscreteResponseData"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Response Function Response Data"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridPerRespData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPerGrid.ResumeLayout(False)
        CType(Me.ResponseDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BasicStringIdentifiedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSingVal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridCumRespData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCumGrid.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.gbRespFunc.ResumeLayout(False)
        CType(Me.gridRespFunc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspSingleValue.ResumeLayout(False)
        Me.cspCumulative.ResumeLayout(False)
        Me.cspPerPeriod.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridPerRespData As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridSingVal As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ResponseDataBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ResponseFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridCumRespData As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents BasicStringIdentifiedBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsPerGrid As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsCumGrid As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyPerDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyCumDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents gbRespFunc As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridRespFunc As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnViewPerNormCurve As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemCopyCumDownLinear As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPerCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPerCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCumCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCumCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnNext As System.Windows.Forms.Button
    Protected Friend WithEvents btnPrev As System.Windows.Forms.Button
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSingleValue As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspCumulative As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPerPeriod As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents btnViewCumNormCurve As System.Windows.Forms.Button
End Class
