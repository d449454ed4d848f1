<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditSOSFunctionPerfMeasures
    Inherits TMOSOSForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSFunctionPerfMeasures))
        Me.SOSFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddNewSOSFunc = New System.Windows.Forms.Button()
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.gridPerfMeas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPerfMeas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemDelPerfMeas = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemEditRespData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPerfMeasCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPerfMeasCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPerfMeasShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SOSPerformanceMeasureBindingSource = New System.Windows.Forms.BindingSource(Me.components)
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
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.btnEditRespData = New System.Windows.Forms.Button()
        Me.btnDelPerfMeass = New System.Windows.Forms.Button()
        Me.btnAddPerfMeas = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFuncs = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspPerfMeas = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPerfMeas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPerfMeas.SuspendLayout()
        CType(Me.SOSPerformanceMeasureBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFuncs.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspFuncs.SuspendLayout()
        Me.cspPerfMeas.SuspendLayout()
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
        'SOSFunctionBindingSource
        '
        Me.SOSFunctionBindingSource.DataSource = GetType(SOSFunction)
        '
        'btnAddNewSOSFunc
        '
        Me.btnAddNewSOSFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewSOSFunc.Location = New System.Drawing.Point(744, 159)
        Me.btnAddNewSOSFunc.Name = "btnAddNewSOSFunc"
        Me.btnAddNewSOSFunc.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewSOSFunc.TabIndex = 1
        Me.btnAddNewSOSFunc.Text = "Add"
        Me.btnAddNewSOSFunc.UseVisualStyleBackColor = True
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(690, 161)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(46, 20)
        Me.txtNum2Add.TabIndex = 7
        '
        'gridPerfMeas
        '
        Me.gridPerfMeas.AllowDelete = True
        Me.gridPerfMeas.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPerfMeas.AllowFiltering = True
        Me.gridPerfMeas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPerfMeas.AutoClipboard = True
        Me.gridPerfMeas.AutoGenerateColumns = False
        Me.gridPerfMeas.ColumnInfo = resources.GetString("gridPerfMeas.ColumnInfo")
        Me.gridPerfMeas.ContextMenuStrip = Me.cmsPerfMeas
        Me.gridPerfMeas.DataSource = Me.SOSPerformanceMeasureBindingSource
        Me.gridPerfMeas.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPerfMeas.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPerfMeas.ExtendLastCol = True
        Me.gridPerfMeas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridPerfMeas.Location = New System.Drawing.Point(3, 3)
        Me.gridPerfMeas.Name = "gridPerfMeas"
        Me.gridPerfMeas.Rows.Count = 1
        Me.gridPerfMeas.Rows.DefaultSize = 17
        Me.gridPerfMeas.ShowCellLabels = True
        Me.gridPerfMeas.Size = New System.Drawing.Size(786, 150)
        Me.gridPerfMeas.StyleInfo = resources.GetString("gridPerfMeas.StyleInfo")
        Me.gridPerfMeas.TabIndex = 5
        Me.gridPerfMeas.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPerfMeas
        '
        Me.cmsPerfMeas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemDelPerfMeas, Me.cmsItemEditRespData, Me.ToolStripSeparator4, Me.cmsItemPerfMeasCopyWithHead, Me.cmsItemPerfMeasCopyWithoutHead, Me.ToolStripMenuItem3, Me.cmsItemPerfMeasShowAllMsgs})
        Me.cmsPerfMeas.Name = "cmsFuncs"
        Me.cmsPerfMeas.Size = New System.Drawing.Size(264, 126)
        '
        'cmsItemDelPerfMeas
        '
        Me.cmsItemDelPerfMeas.Image = CType(resources.GetObject("cmsItemDelPerfMeas.Image"), System.Drawing.Image)
        Me.cmsItemDelPerfMeas.Name = "cmsItemDelPerfMeas"
        Me.cmsItemDelPerfMeas.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelPerfMeas.Text = "Delete Performance Measure"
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
        'cmsItemPerfMeasCopyWithHead
        '
        Me.cmsItemPerfMeasCopyWithHead.Name = "cmsItemPerfMeasCopyWithHead"
        Me.cmsItemPerfMeasCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPerfMeasCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPerfMeasCopyWithoutHead
        '
        Me.cmsItemPerfMeasCopyWithoutHead.Name = "cmsItemPerfMeasCopyWithoutHead"
        Me.cmsItemPerfMeasCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPerfMeasCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPerfMeasCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPerfMeasShowAllMsgs
        '
        Me.cmsItemPerfMeasShowAllMsgs.Name = "cmsItemPerfMeasShowAllMsgs"
        Me.cmsItemPerfMeasShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPerfMeasShowAllMsgs.Text = "Show All Messages"
        '
        'SOSPerformanceMeasureBindingSource
        '
        Me.SOSPerformanceMeasureBindingSource.DataSource = GetType(SOSPerformanceMeasure)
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
        Me.gridFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridFuncs.ExtendLastCol = True
        Me.gridFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFuncs.Location = New System.Drawing.Point(3, 3)
        Me.gridFuncs.Name = "gridFuncs"
        Me.gridFuncs.Rows.Count = 1
        Me.gridFuncs.Rows.DefaultSize = 17
        Me.gridFuncs.ShowCellLabels = True
        Me.gridFuncs.Size = New System.Drawing.Size(786, 150)
        Me.gridFuncs.StyleInfo = resources.GetString("gridFuncs.StyleInfo")
        Me.gridFuncs.TabIndex = 12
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
        'btnDelFuncs
        '
        Me.btnDelFuncs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFuncs.Location = New System.Drawing.Point(628, 159)
        Me.btnDelFuncs.Name = "btnDelFuncs"
        Me.btnDelFuncs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelFuncs.TabIndex = 18
        Me.btnDelFuncs.Text = "Delete"
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'btnEditRespData
        '
        Me.btnEditRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditRespData.Location = New System.Drawing.Point(519, 159)
        Me.btnEditRespData.Name = "btnEditRespData"
        Me.btnEditRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditRespData.TabIndex = 17
        Me.btnEditRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditRespData, "Edit the response data of the currently selected performance measure")
        Me.btnEditRespData.UseVisualStyleBackColor = True
        '
        'btnDelPerfMeass
        '
        Me.btnDelPerfMeass.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPerfMeass.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPerfMeass.Location = New System.Drawing.Point(671, 159)
        Me.btnDelPerfMeass.Name = "btnDelPerfMeass"
        Me.btnDelPerfMeass.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPerfMeass.TabIndex = 19
        Me.btnDelPerfMeass.Text = "Delete"
        Me.btnDelPerfMeass.UseVisualStyleBackColor = True
        '
        'btnAddPerfMeas
        '
        Me.btnAddPerfMeas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPerfMeas.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddPerfMeas.ImageIndex = 0
        Me.btnAddPerfMeas.ImageList = Me.ilAddBtnImages
        Me.btnAddPerfMeas.Location = New System.Drawing.Point(733, 159)
        Me.btnAddPerfMeas.Name = "btnAddPerfMeas"
        Me.btnAddPerfMeas.Size = New System.Drawing.Size(53, 23)
        Me.btnAddPerfMeas.TabIndex = 18
        Me.btnAddPerfMeas.Text = "Add"
        Me.btnAddPerfMeas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddPerfMeas.UseVisualStyleBackColor = True
        '
        'ilAddBtnImages
        '
        Me.ilAddBtnImages.ImageStream = CType(resources.GetObject("ilAddBtnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilAddBtnImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ilAddBtnImages.Images.SetKeyName(0, "Expand_small.bmp")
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
        Me.cscMain.Panels.Add(Me.cspPerfMeas)
        Me.cscMain.Size = New System.Drawing.Size(792, 416)
        Me.cscMain.TabIndex = 17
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
        'cspPerfMeas
        '
        Me.cspPerfMeas.Controls.Add(Me.btnEditRespData)
        Me.cspPerfMeas.Controls.Add(Me.gridPerfMeas)
        Me.cspPerfMeas.Controls.Add(Me.btnDelPerfMeass)
        Me.cspPerfMeas.Controls.Add(Me.btnAddPerfMeas)
        Me.cspPerfMeas.Height = 100
        Me.cspPerfMeas.Location = New System.Drawing.Point(0, 231)
        Me.cspPerfMeas.Name = "cspPerfMeas"
        Me.cspPerfMeas.Size = New System.Drawing.Size(792, 185)
        Me.cspPerfMeas.TabIndex = 1
        Me.cspPerfMeas.Text = "Performance Measures"
        '
        'frmEditSOSFunctionPerfMeasures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 516)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditSOSFunctionPerfMeasures"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit System of Systems Function Performance Measures"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPerfMeas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPerfMeas.ResumeLayout(False)
        CType(Me.SOSPerformanceMeasureBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFuncs.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspFuncs.ResumeLayout(False)
        Me.cspFuncs.PerformLayout()
        Me.cspPerfMeas.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents btnAddNewSOSFunc As System.Windows.Forms.Button
    Protected Friend WithEvents gridPerfMeas As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents SOSFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SOSPerformanceMeasureBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents btnAddPerfMeas As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelFuncs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPerfMeass As System.Windows.Forms.Button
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
    Protected Friend WithEvents cmsPerfMeas As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelPerfMeas As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPerfMeasCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPerfMeasCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPerfMeasShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFuncs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPerfMeas As C1.Win.C1SplitContainer.C1SplitterPanel

End Class
