Imports C1.Win.C1FlexGrid
Imports OSF = TMO.SystemOfSystems.ReliabilityMeasurePrototype
Imports Common.GUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSFunctionRelMeasures
    Inherits TMOSOSForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSFunctionRelMeasures))
        Me.btnAddNewSOSFunc = New System.Windows.Forms.Button()
        Me.gridFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsFuncs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemFuncCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemFuncCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVisMOPEffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemFuncShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SOSFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.gridRelMeas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsRelMeas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemDelRelMeas = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemEditRespData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemRelMeasCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemRelMeasCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemRelMeasShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SOSReliabilityMeasureBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnEditRespData = New System.Windows.Forms.Button()
        Me.btnDelRelMeass = New System.Windows.Forms.Button()
        Me.btnAddRelMeas = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFuncs = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspRelMeas = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFuncs.SuspendLayout()
        CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRelMeas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsRelMeas.SuspendLayout()
        CType(Me.SOSReliabilityMeasureBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspFuncs.SuspendLayout()
        Me.cspRelMeas.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 465)
        Me.panFormBtns.Size = New System.Drawing.Size(792, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 494)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 494)
        Me.tspBottom.Size = New System.Drawing.Size(792, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(792, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 494)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(792, 49)
        '
        'btnAddNewSOSFunc
        '
        Me.btnAddNewSOSFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewSOSFunc.Location = New System.Drawing.Point(747, 159)
        Me.btnAddNewSOSFunc.Name = "btnAddNewSOSFunc"
        Me.btnAddNewSOSFunc.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewSOSFunc.TabIndex = 1
        Me.btnAddNewSOSFunc.Text = "Add"
        Me.btnAddNewSOSFunc.UseVisualStyleBackColor = True
        '
        'gridFuncs
        '
        Me.gridFuncs.AllowDelete = True
        Me.gridFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFuncs.AllowFiltering = True
        Me.gridFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridFuncs.AutoClipboard = True
        Me.gridFuncs.AutoGenerateColumns = False
        Me.gridFuncs.ColumnInfo = resources.GetString("gridFuncs.ColumnInfo")
        Me.gridFuncs.ContextMenuStrip = Me.cmsFuncs
        Me.gridFuncs.DataSource = Me.SOSFunctionBindingSource
        Me.gridFuncs.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridFuncs.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
        Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
        Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
        Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
        Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridFuncs.ExtendLastCol = True
        Me.gridFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridFuncs.Location = New System.Drawing.Point(3, 3)
        Me.gridFuncs.Name = "gridFuncs"
        Me.gridFuncs.Rows.Count = 1
        Me.gridFuncs.Rows.DefaultSize = 17
        Me.gridFuncs.ShowCellLabels = True
        Me.gridFuncs.Size = New System.Drawing.Size(789, 152)
        Me.gridFuncs.StyleInfo = resources.GetString("gridFuncs.StyleInfo")
        Me.gridFuncs.TabIndex = 4
        Me.gridFuncs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsFuncs
        '
        Me.cmsFuncs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddFunc, Me.cmsItemDelFunc, Me.cmsItemCopyFunc, Me.ToolStripSeparator3, Me.cmsItemFuncCopyWithHead, Me.cmsItemFuncCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemVisMOPEffects, Me.ToolStripMenuItem2, Me.cmsItemFuncShowAllMsgs})
        Me.cmsFuncs.Name = "cmsFuncs"
        Me.cmsFuncs.Size = New System.Drawing.Size(264, 176)
        '
        'cmsItemAddFunc
        '
        Me.cmsItemAddFunc.Name = "cmsItemAddFunc"
        Me.cmsItemAddFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddFunc.Text = "Add Function"
        '
        'cmsItemDelFunc
        '
        Me.cmsItemDelFunc.Image = CType(resources.GetObject("cmsItemDelFunc.Image"), System.Drawing.Image)
        Me.cmsItemDelFunc.Name = "cmsItemDelFunc"
        Me.cmsItemDelFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelFunc.Text = "Delete Function"
        '
        'cmsItemCopyFunc
        '
        Me.cmsItemCopyFunc.Name = "cmsItemCopyFunc"
        Me.cmsItemCopyFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyFunc.Text = "Copy Function"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemFuncCopyWithHead
        '
        Me.cmsItemFuncCopyWithHead.Name = "cmsItemFuncCopyWithHead"
        Me.cmsItemFuncCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemFuncCopyWithoutHead
        '
        Me.cmsItemFuncCopyWithoutHead.Name = "cmsItemFuncCopyWithoutHead"
        Me.cmsItemFuncCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemFuncCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVisMOPEffects
        '
        Me.cmsItemVisMOPEffects.Image = CType(resources.GetObject("cmsItemVisMOPEffects.Image"), System.Drawing.Image)
        Me.cmsItemVisMOPEffects.Name = "cmsItemVisMOPEffects"
        Me.cmsItemVisMOPEffects.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVisMOPEffects.Text = "Visualize All Effects"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemFuncShowAllMsgs
        '
        Me.cmsItemFuncShowAllMsgs.Name = "cmsItemFuncShowAllMsgs"
        Me.cmsItemFuncShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncShowAllMsgs.Text = "Show All Messages"
        '
        'SOSFunctionBindingSource
        '
        Me.SOSFunctionBindingSource.DataSource = GetType(SOSFunction)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(695, 161)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(46, 20)
        Me.txtNum2Add.TabIndex = 7
        '
        'gridRelMeas
        '
        Me.gridRelMeas.AllowDelete = True
        Me.gridRelMeas.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRelMeas.AllowFiltering = True
        Me.gridRelMeas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRelMeas.AutoClipboard = True
        Me.gridRelMeas.AutoGenerateColumns = False
        Me.gridRelMeas.ColumnInfo = resources.GetString("gridRelMeas.ColumnInfo")
        Me.gridRelMeas.ContextMenuStrip = Me.cmsRelMeas
        Me.gridRelMeas.DataSource = Me.SOSReliabilityMeasureBindingSource
        Me.gridRelMeas.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridRelMeas.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
        Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
        Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
        Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
        Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor), C1.Win.C1FlexGrid.EditFlags)
        Me.gridRelMeas.ExtendLastCol = True
        Me.gridRelMeas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridRelMeas.Location = New System.Drawing.Point(0, 3)
        Me.gridRelMeas.Name = "gridRelMeas"
        Me.gridRelMeas.Rows.Count = 1
        Me.gridRelMeas.Rows.DefaultSize = 17
        Me.gridRelMeas.ShowCellLabels = True
        Me.gridRelMeas.Size = New System.Drawing.Size(792, 153)
        Me.gridRelMeas.StyleInfo = resources.GetString("gridRelMeas.StyleInfo")
        Me.gridRelMeas.TabIndex = 5
        Me.gridRelMeas.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsRelMeas
        '
        Me.cmsRelMeas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemDelRelMeas, Me.cmsItemEditRespData, Me.ToolStripSeparator4, Me.cmsItemRelMeasCopyWithHead, Me.cmsItemRelMeasCopyWithoutHead, Me.ToolStripMenuItem3, Me.cmsItemRelMeasShowAllMsgs})
        Me.cmsRelMeas.Name = "cmsFuncs"
        Me.cmsRelMeas.Size = New System.Drawing.Size(264, 126)
        '
        'cmsItemDelRelMeas
        '
        Me.cmsItemDelRelMeas.Image = CType(resources.GetObject("cmsItemDelRelMeas.Image"), System.Drawing.Image)
        Me.cmsItemDelRelMeas.Name = "cmsItemDelRelMeas"
        Me.cmsItemDelRelMeas.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelRelMeas.Text = "Delete Reliability Measure"
        '
        'cmsItemEditRespData
        '
        Me.cmsItemEditRespData.Name = "cmsItemEditRespData"
        Me.cmsItemEditRespData.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditRespData.Text = "Edit Response Data"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemRelMeasCopyWithHead
        '
        Me.cmsItemRelMeasCopyWithHead.Name = "cmsItemRelMeasCopyWithHead"
        Me.cmsItemRelMeasCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRelMeasCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemRelMeasCopyWithoutHead
        '
        Me.cmsItemRelMeasCopyWithoutHead.Name = "cmsItemRelMeasCopyWithoutHead"
        Me.cmsItemRelMeasCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemRelMeasCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRelMeasCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemRelMeasShowAllMsgs
        '
        Me.cmsItemRelMeasShowAllMsgs.Name = "cmsItemRelMeasShowAllMsgs"
        Me.cmsItemRelMeasShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRelMeasShowAllMsgs.Text = "Show All Messages"
        '
        'SOSReliabilityMeasureBindingSource
        '
        Me.SOSReliabilityMeasureBindingSource.DataSource = GetType(SOSReliabilityMeasure)
        '
        'btnEditRespData
        '
        Me.btnEditRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditRespData.Location = New System.Drawing.Point(524, 162)
        Me.btnEditRespData.Name = "btnEditRespData"
        Me.btnEditRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditRespData.TabIndex = 21
        Me.btnEditRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditRespData, "Edit the response data of the currently selected reliability measure")
        Me.btnEditRespData.UseVisualStyleBackColor = True
        '
        'btnDelRelMeass
        '
        Me.btnDelRelMeass.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelRelMeass.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelRelMeass.Location = New System.Drawing.Point(676, 162)
        Me.btnDelRelMeass.Name = "btnDelRelMeass"
        Me.btnDelRelMeass.Size = New System.Drawing.Size(56, 23)
        Me.btnDelRelMeass.TabIndex = 20
        Me.btnDelRelMeass.Text = "Delete"
        Me.btnDelRelMeass.UseVisualStyleBackColor = True
        '
        'btnAddRelMeas
        '
        Me.btnAddRelMeas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddRelMeas.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddRelMeas.ImageIndex = 0
        Me.btnAddRelMeas.ImageList = Me.ilAddBtnImages
        Me.btnAddRelMeas.Location = New System.Drawing.Point(738, 162)
        Me.btnAddRelMeas.Name = "btnAddRelMeas"
        Me.btnAddRelMeas.Size = New System.Drawing.Size(54, 23)
        Me.btnAddRelMeas.TabIndex = 19
        Me.btnAddRelMeas.Text = "Add"
        Me.btnAddRelMeas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddRelMeas.UseVisualStyleBackColor = True
        '
        'ilAddBtnImages
        '
        Me.ilAddBtnImages.ImageStream = CType(resources.GetObject("ilAddBtnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilAddBtnImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ilAddBtnImages.Images.SetKeyName(0, "Expand_small.bmp")
        '
        'btnDelFuncs
        '
        Me.btnDelFuncs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFuncs.Location = New System.Drawing.Point(633, 159)
        Me.btnDelFuncs.Name = "btnDelFuncs"
        Me.btnDelFuncs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelFuncs.TabIndex = 18
        Me.btnDelFuncs.Text = "Delete"
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'cmAddBtnItems
        '
        Me.cmAddBtnItems.Name = "cmAddBtnItems"
        Me.cmAddBtnItems.Size = New System.Drawing.Size(61, 4)
        '
        'cscMain
        '
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspFuncs)
        Me.cscMain.Panels.Add(Me.cspRelMeas)
        Me.cscMain.Size = New System.Drawing.Size(792, 416)
        Me.cscMain.TabIndex = 15
        '
        'cspFuncs
        '
        Me.cspFuncs.Controls.Add(Me.btnDelFuncs)
        Me.cspFuncs.Controls.Add(Me.gridFuncs)
        Me.cspFuncs.Controls.Add(Me.txtNum2Add)
        Me.cspFuncs.Controls.Add(Me.btnAddNewSOSFunc)
        Me.cspFuncs.Height = 206
        Me.cspFuncs.Location = New System.Drawing.Point(0, 21)
        Me.cspFuncs.Name = "cspFuncs"
        Me.cspFuncs.Size = New System.Drawing.Size(792, 185)
        Me.cspFuncs.TabIndex = 0
        Me.cspFuncs.Text = "Functions"
        '
        'cspRelMeas
        '
        Me.cspRelMeas.Controls.Add(Me.btnEditRespData)
        Me.cspRelMeas.Controls.Add(Me.gridRelMeas)
        Me.cspRelMeas.Controls.Add(Me.btnDelRelMeass)
        Me.cspRelMeas.Controls.Add(Me.btnAddRelMeas)
        Me.cspRelMeas.Height = 100
        Me.cspRelMeas.Location = New System.Drawing.Point(0, 231)
        Me.cspRelMeas.Name = "cspRelMeas"
        Me.cspRelMeas.Size = New System.Drawing.Size(792, 185)
        Me.cspRelMeas.TabIndex = 1
        Me.cspRelMeas.Text = "Reliability Measures"
        '
        'frmEditSOSFunctionRelMeasures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 516)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditSOSFunctionRelMeasures"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit System of Systems Function Reliability Measures"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFuncs.ResumeLayout(False)
        CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRelMeas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsRelMeas.ResumeLayout(False)
        CType(Me.SOSReliabilityMeasureBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspFuncs.ResumeLayout(False)
        Me.cspFuncs.PerformLayout()
        Me.cspRelMeas.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnAddNewSOSFunc As System.Windows.Forms.Button
    Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridRelMeas As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents SOSFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SOSReliabilityMeasureBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddRelMeas As System.Windows.Forms.Button
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents btnDelRelMeass As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelFuncs As System.Windows.Forms.Button
    Protected Friend WithEvents btnEditRespData As System.Windows.Forms.Button
    Protected Friend WithEvents cmsFuncs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemFuncCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemFuncCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVisMOPEffects As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemFuncShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsRelMeas As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelRelMeas As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemRelMeasCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRelMeasCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemRelMeasShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFuncs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspRelMeas As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
