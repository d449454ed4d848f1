Imports DRANONO.GUI.Controls
Imports C1.Win.C1FlexGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEchelonFunctionRelMeasures
    Inherits TMOEchelonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEchelonFunctionRelMeasures))
        Me.btnAddNewEchFunc = New System.Windows.Forms.Button()
        Me.gridEchFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsFuncs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemVisMOPEffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemAddFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.EchelonFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.gridRelMeas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsRelMeas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemDelRelMeas = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemEditRespData = New System.Windows.Forms.ToolStripMenuItem()
        Me.EchelonReliabilityMeasureBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.btnEditRespData = New System.Windows.Forms.Button()
        Me.btnDelRelMeass = New System.Windows.Forms.Button()
        Me.btnAddRelMeas = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFuncs = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspRelMeas = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFuncs.SuspendLayout()
        CType(Me.EchelonFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRelMeas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsRelMeas.SuspendLayout()
        CType(Me.EchelonReliabilityMeasureBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspFuncs.SuspendLayout()
        Me.cspRelMeas.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 464)
        Me.panFormBtns.Size = New System.Drawing.Size(805, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 493)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 493)
        Me.tspBottom.Size = New System.Drawing.Size(805, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(805, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 493)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(805, 49)
        '
        'btnAddNewEchFunc
        '
        Me.btnAddNewEchFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewEchFunc.Location = New System.Drawing.Point(757, 155)
        Me.btnAddNewEchFunc.Name = "btnAddNewEchFunc"
        Me.btnAddNewEchFunc.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewEchFunc.TabIndex = 1
        Me.btnAddNewEchFunc.Text = "Add"
        Me.btnAddNewEchFunc.UseVisualStyleBackColor = True
        '
        'gridEchFuncs
        '
        Me.gridEchFuncs.AllowDelete = True
        Me.gridEchFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEchFuncs.AllowFiltering = True
        Me.gridEchFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridEchFuncs.AutoClipboard = True
        Me.gridEchFuncs.AutoGenerateColumns = False
        Me.gridEchFuncs.ColumnInfo = "3,1,1,0,0,85,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:395;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAli" &
    "gn:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Notes"";Caption:""Notes"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridEchFuncs.ContextMenuStrip = Me.cmsFuncs
        Me.gridEchFuncs.DataSource = Me.EchelonFunctionBindingSource
        Me.gridEchFuncs.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridEchFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridEchFuncs.ExtendLastCol = True
        Me.gridEchFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridEchFuncs.Location = New System.Drawing.Point(3, 3)
        Me.gridEchFuncs.Name = "gridEchFuncs"
        Me.gridEchFuncs.Rows.Count = 1
        Me.gridEchFuncs.Rows.DefaultSize = 17
        Me.gridEchFuncs.ShowCellLabels = True
        Me.gridEchFuncs.Size = New System.Drawing.Size(799, 146)
        Me.gridEchFuncs.StyleInfo = resources.GetString("gridEchFuncs.StyleInfo")
        Me.gridEchFuncs.TabIndex = 4
        Me.gridEchFuncs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsFuncs
        '
        Me.cmsFuncs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemVisMOPEffects, Me.cmsItemDelFunc, Me.cmsItemAddFunc})
        Me.cmsFuncs.Name = "cmsFuncs"
        Me.cmsFuncs.Size = New System.Drawing.Size(175, 70)
        '
        'cmsItemVisMOPEffects
        '
        Me.cmsItemVisMOPEffects.Image = CType(resources.GetObject("cmsItemVisMOPEffects.Image"), System.Drawing.Image)
        Me.cmsItemVisMOPEffects.Name = "cmsItemVisMOPEffects"
        Me.cmsItemVisMOPEffects.Size = New System.Drawing.Size(174, 22)
        Me.cmsItemVisMOPEffects.Text = "Visualize All Effects"
        '
        'cmsItemDelFunc
        '
        Me.cmsItemDelFunc.Image = CType(resources.GetObject("cmsItemDelFunc.Image"), System.Drawing.Image)
        Me.cmsItemDelFunc.Name = "cmsItemDelFunc"
        Me.cmsItemDelFunc.Size = New System.Drawing.Size(174, 22)
        Me.cmsItemDelFunc.Text = "Delete Function"
        '
        'cmsItemAddFunc
        '
        Me.cmsItemAddFunc.Name = "cmsItemAddFunc"
        Me.cmsItemAddFunc.Size = New System.Drawing.Size(174, 22)
        Me.cmsItemAddFunc.Text = "Add Function"
        '
        'EchelonFunctionBindingSource
        '
        Me.EchelonFunctionBindingSource.DataSource = GetType(EchelonFunction)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(705, 157)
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
        Me.gridRelMeas.DataSource = Me.EchelonReliabilityMeasureBindingSource
        Me.gridRelMeas.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridRelMeas.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridRelMeas.ExtendLastCol = True
        Me.gridRelMeas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridRelMeas.Location = New System.Drawing.Point(3, 0)
        Me.gridRelMeas.Name = "gridRelMeas"
        Me.gridRelMeas.Rows.Count = 1
        Me.gridRelMeas.Rows.DefaultSize = 17
        Me.gridRelMeas.ShowCellLabels = True
        Me.gridRelMeas.Size = New System.Drawing.Size(799, 149)
        Me.gridRelMeas.StyleInfo = resources.GetString("gridRelMeas.StyleInfo")
        Me.gridRelMeas.TabIndex = 5
        Me.gridRelMeas.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsRelMeas
        '
        Me.cmsRelMeas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemDelRelMeas, Me.cmsItemEditRespData})
        Me.cmsRelMeas.Name = "cmsFuncs"
        Me.cmsRelMeas.Size = New System.Drawing.Size(210, 48)
        '
        'cmsItemDelRelMeas
        '
        Me.cmsItemDelRelMeas.Image = CType(resources.GetObject("cmsItemDelRelMeas.Image"), System.Drawing.Image)
        Me.cmsItemDelRelMeas.Name = "cmsItemDelRelMeas"
        Me.cmsItemDelRelMeas.Size = New System.Drawing.Size(209, 22)
        Me.cmsItemDelRelMeas.Text = "Delete Reliability Measure"
        '
        'cmsItemEditRespData
        '
        Me.cmsItemEditRespData.Name = "cmsItemEditRespData"
        Me.cmsItemEditRespData.Size = New System.Drawing.Size(209, 22)
        Me.cmsItemEditRespData.Text = "Edit Response Data"
        '
        'EchelonReliabilityMeasureBindingSource
        '
        Me.EchelonReliabilityMeasureBindingSource.DataSource = GetType(EchelonReliabilityMeasure)
        '
        'btnDelFuncs
        '
        Me.btnDelFuncs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFuncs.Location = New System.Drawing.Point(643, 155)
        Me.btnDelFuncs.Name = "btnDelFuncs"
        Me.btnDelFuncs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelFuncs.TabIndex = 15
        Me.btnDelFuncs.Text = "Delete"
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'btnEditRespData
        '
        Me.btnEditRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditRespData.Location = New System.Drawing.Point(532, 155)
        Me.btnEditRespData.Name = "btnEditRespData"
        Me.btnEditRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditRespData.TabIndex = 15
        Me.btnEditRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditRespData, "Edit the response data of the currently selected reliability measure")
        Me.btnEditRespData.UseVisualStyleBackColor = True
        '
        'btnDelRelMeass
        '
        Me.btnDelRelMeass.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelRelMeass.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelRelMeass.Location = New System.Drawing.Point(684, 155)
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
        Me.btnAddRelMeas.Location = New System.Drawing.Point(746, 155)
        Me.btnAddRelMeas.Name = "btnAddRelMeas"
        Me.btnAddRelMeas.Size = New System.Drawing.Size(56, 23)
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
        Me.cscMain.Size = New System.Drawing.Size(805, 415)
        Me.cscMain.TabIndex = 13
        '
        'cspFuncs
        '
        Me.cspFuncs.Controls.Add(Me.btnDelFuncs)
        Me.cspFuncs.Controls.Add(Me.gridEchFuncs)
        Me.cspFuncs.Controls.Add(Me.btnAddNewEchFunc)
        Me.cspFuncs.Controls.Add(Me.txtNum2Add)
        Me.cspFuncs.Height = 206
        Me.cspFuncs.Location = New System.Drawing.Point(0, 21)
        Me.cspFuncs.Name = "cspFuncs"
        Me.cspFuncs.Size = New System.Drawing.Size(805, 185)
        Me.cspFuncs.SizeRatio = 50.122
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
        Me.cspRelMeas.Size = New System.Drawing.Size(805, 184)
        Me.cspRelMeas.TabIndex = 1
        Me.cspRelMeas.Text = "Reliability Measures"
        '
        'frmEditEchelonFunctionRelMeasures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 515)
        Me.Controls.Add(Me.cscMain)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditEchelonFunctionRelMeasures"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Echelon Function Reliability Measures"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFuncs.ResumeLayout(False)
        CType(Me.EchelonFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRelMeas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsRelMeas.ResumeLayout(False)
        CType(Me.EchelonReliabilityMeasureBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspFuncs.ResumeLayout(False)
        Me.cspFuncs.PerformLayout()
        Me.cspRelMeas.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents btnAddNewEchFunc As System.Windows.Forms.Button
    Protected Friend WithEvents gridEchFuncs As C1FlexGrid
    Protected Friend WithEvents gridRelMeas As C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents EchelonFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents EchelonReliabilityMeasureBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents btnAddRelMeas As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelFuncs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelRelMeass As System.Windows.Forms.Button
    Protected Friend WithEvents btnEditRespData As System.Windows.Forms.Button
    Protected Friend WithEvents cmsRelMeas As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelRelMeas As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsFuncs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemVisMOPEffects As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemAddFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFuncs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspRelMeas As C1.Win.C1SplitContainer.C1SplitterPanel

End Class
