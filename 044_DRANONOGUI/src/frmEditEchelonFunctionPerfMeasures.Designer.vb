Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1SplitContainer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditEchelonFunctionPerfMeasures
    Inherits TMOEchelonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEchelonFunctionPerfMeasures))
        Me.ModelFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddNewEchFunc = New System.Windows.Forms.Button()
        Me.gridEchFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.gridPerfMeas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelPerformanceMeasureBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.btnAddPerfMeas = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.btnEditRespData = New System.Windows.Forms.Button()
        Me.btnDelPerfMeass = New System.Windows.Forms.Button()
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFuncs = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspPerfMeas = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPerfMeas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelPerformanceMeasureBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'ModelFunctionBindingSource
        '
        Me.ModelFunctionBindingSource.DataSource = GetType(ModelFunction)
        '
        'btnAddNewEchFunc
        '
        Me.btnAddNewEchFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewEchFunc.Location = New System.Drawing.Point(735, 161)
        Me.btnAddNewEchFunc.Name = "btnAddNewEchFunc"
        Me.btnAddNewEchFunc.Size = New System.Drawing.Size(54, 20)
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
        Me.gridEchFuncs.ColumnInfo = resources.GetString("gridEchFuncs.ColumnInfo")
        Me.gridEchFuncs.DataSource = Me.ModelFunctionBindingSource
        Me.gridEchFuncs.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridEchFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridEchFuncs.ExtendLastCol = True
        Me.gridEchFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridEchFuncs.Location = New System.Drawing.Point(3, 3)
        Me.gridEchFuncs.Name = "gridEchFuncs"
        Me.gridEchFuncs.Rows.Count = 1
        Me.gridEchFuncs.Rows.DefaultSize = 17
        Me.gridEchFuncs.ShowCellLabels = True
        Me.gridEchFuncs.Size = New System.Drawing.Size(786, 152)
        Me.gridEchFuncs.StyleInfo = resources.GetString("gridEchFuncs.StyleInfo")
        Me.gridEchFuncs.TabIndex = 4
        Me.gridEchFuncs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(654, 161)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(75, 20)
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
        Me.gridPerfMeas.DataSource = Me.ModelPerformanceMeasureBindingSource
        Me.gridPerfMeas.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPerfMeas.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPerfMeas.ExtendLastCol = True
        Me.gridPerfMeas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridPerfMeas.Location = New System.Drawing.Point(3, 3)
        Me.gridPerfMeas.Name = "gridPerfMeas"
        Me.gridPerfMeas.Rows.Count = 1
        Me.gridPerfMeas.Rows.DefaultSize = 17
        Me.gridPerfMeas.ShowCellLabels = True
        Me.gridPerfMeas.Size = New System.Drawing.Size(786, 147)
        Me.gridPerfMeas.StyleInfo = resources.GetString("gridPerfMeas.StyleInfo")
        Me.gridPerfMeas.TabIndex = 5
        Me.gridPerfMeas.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ModelPerformanceMeasureBindingSource
        '
        Me.ModelPerformanceMeasureBindingSource.DataSource = GetType(ModelPerformanceMeasure)
        '
        'btnDelFuncs
        '
        Me.btnDelFuncs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFuncs.Location = New System.Drawing.Point(586, 161)
        Me.btnDelFuncs.Name = "btnDelFuncs"
        Me.btnDelFuncs.Size = New System.Drawing.Size(62, 20)
        Me.btnDelFuncs.TabIndex = 16
        Me.btnDelFuncs.Text = "Delete"
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'btnAddPerfMeas
        '
        Me.btnAddPerfMeas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPerfMeas.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddPerfMeas.ImageIndex = 0
        Me.btnAddPerfMeas.ImageList = Me.ilAddBtnImages
        Me.btnAddPerfMeas.Location = New System.Drawing.Point(735, 156)
        Me.btnAddPerfMeas.Name = "btnAddPerfMeas"
        Me.btnAddPerfMeas.Size = New System.Drawing.Size(54, 23)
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
        'btnEditRespData
        '
        Me.btnEditRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditRespData.Location = New System.Drawing.Point(521, 156)
        Me.btnEditRespData.Name = "btnEditRespData"
        Me.btnEditRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditRespData.TabIndex = 16
        Me.btnEditRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditRespData, "Edit the response data of the currently selected performance measure")
        Me.btnEditRespData.UseVisualStyleBackColor = True
        '
        'btnDelPerfMeass
        '
        Me.btnDelPerfMeass.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPerfMeass.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPerfMeass.Location = New System.Drawing.Point(673, 156)
        Me.btnDelPerfMeass.Name = "btnDelPerfMeass"
        Me.btnDelPerfMeass.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPerfMeass.TabIndex = 19
        Me.btnDelPerfMeass.Text = "Delete"
        Me.btnDelPerfMeass.UseVisualStyleBackColor = True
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
        Me.cscMain.TabIndex = 20
        '
        'cspFuncs
        '
        Me.cspFuncs.Controls.Add(Me.btnDelFuncs)
        Me.cspFuncs.Controls.Add(Me.gridEchFuncs)
        Me.cspFuncs.Controls.Add(Me.txtNum2Add)
        Me.cspFuncs.Controls.Add(Me.btnAddNewEchFunc)
        Me.cspFuncs.Height = 206
        Me.cspFuncs.Location = New System.Drawing.Point(0, 21)
        Me.cspFuncs.Name = "cspFuncs"
        Me.cspFuncs.Size = New System.Drawing.Size(792, 185)
        Me.cspFuncs.TabIndex = 0
        Me.cspFuncs.Text = "Functions"
        '
        'cspPerfMeas
        '
        Me.cspPerfMeas.Controls.Add(Me.gridPerfMeas)
        Me.cspPerfMeas.Controls.Add(Me.btnEditRespData)
        Me.cspPerfMeas.Controls.Add(Me.btnAddPerfMeas)
        Me.cspPerfMeas.Controls.Add(Me.btnDelPerfMeass)
        Me.cspPerfMeas.Height = 100
        Me.cspPerfMeas.Location = New System.Drawing.Point(0, 231)
        Me.cspPerfMeas.Name = "cspPerfMeas"
        Me.cspPerfMeas.Size = New System.Drawing.Size(792, 185)
        Me.cspPerfMeas.TabIndex = 1
        Me.cspPerfMeas.Text = "Performance Measures"
        '
        'frmEditEchelonFunctionPerfMeasures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 516)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditEchelonFunctionPerfMeasures"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Echelon Function Performance Measures"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPerfMeas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelPerformanceMeasureBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspFuncs.ResumeLayout(False)
        Me.cspFuncs.PerformLayout()
        Me.cspPerfMeas.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ModelFunctionBindingSource As BindingSource
    Protected Friend WithEvents btnAddNewEchFunc As Button
    Protected Friend WithEvents gridEchFuncs As C1FlexGrid
    Protected Friend WithEvents gridPerfMeas As C1FlexGrid
    Protected Friend WithEvents txtNum2Add As TextBox
    Protected Friend WithEvents ModelPerformanceMeasureBindingSource As BindingSource
    Protected Friend WithEvents btnAddPerfMeas As Button
    Protected Friend WithEvents ilAddBtnImages As ImageList
    Protected Friend WithEvents cmAddBtnItems As ContextMenuStrip
    Protected Friend WithEvents btnDelFuncs As Button
    Protected Friend WithEvents btnDelPerfMeass As Button
    Protected Friend WithEvents btnEditRespData As Button
    Protected Friend WithEvents cscMain As C1SplitContainer
    Protected Friend WithEvents cspFuncs As C1SplitterPanel
    Protected Friend WithEvents cspPerfMeas As C1SplitterPanel
End Class
