<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSModelConstraints
    Inherits frmBulkModelEditBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSModelConstraints))
        Me.gridUserDefCons = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelConstraintProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscTechnologies = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspUserDefCons = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddUserDefCon = New System.Windows.Forms.Button()
        Me.txtNumUserCon2Add = New System.Windows.Forms.TextBox()
        Me.btnDelUserDefCons = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.rbUserDefIntersection = New System.Windows.Forms.RadioButton()
        Me.rbUserDefUnion = New System.Windows.Forms.RadioButton()
        Me.cspPreDefCons = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnDelPreDefCons = New System.Windows.Forms.Button()
        Me.btnAddNewPreDef = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.rbPreDefIntersection = New System.Windows.Forms.RadioButton()
        Me.rbPreDefUnion = New System.Windows.Forms.RadioButton()
        Me.gridPreDefCons = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.C1FlexGrid1 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cspModels.SuspendLayout()
        Me.cspContent.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelConstraintProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscTechnologies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscTechnologies.SuspendLayout()
        Me.cspUserDefCons.SuspendLayout()
        Me.cspPreDefCons.SuspendLayout()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cspModels
        '
        Me.cspModels.Size = New System.Drawing.Size(253, 480)
        '
        'cspContent
        '
        Me.cspContent.Controls.Add(Me.cscTechnologies)
        Me.cspContent.Size = New System.Drawing.Size(756, 501)
        '
        'cscMain
        '
        Me.cscMain.Size = New System.Drawing.Size(1020, 501)
        '
        'gridModels
        '
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 19
        Me.gridModels.Size = New System.Drawing.Size(253, 480)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2509, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2428, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 550)
        Me.panFormBtns.Size = New System.Drawing.Size(1020, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 579)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 579)
        Me.tspBottom.Size = New System.Drawing.Size(1020, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1020, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 579)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1020, 49)
        '
        'gridUserDefCons
        '
        Me.gridUserDefCons.AllowDelete = True
        Me.gridUserDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridUserDefCons.AllowFiltering = True
        Me.gridUserDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridUserDefCons.AutoClipboard = True
        Me.gridUserDefCons.AutoGenerateColumns = False
        Me.gridUserDefCons.ColumnInfo = resources.GetString("gridUserDefCons.ColumnInfo")
        Me.gridUserDefCons.DataSource = Me.ModelConstraintProxyBindingSource
        Me.gridUserDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridUserDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridUserDefCons.ExtendLastCol = True
        Me.gridUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridUserDefCons.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUserDefCons.Location = New System.Drawing.Point(0, 30)
        Me.gridUserDefCons.Name = "gridUserDefCons"
        Me.gridUserDefCons.Rows.Count = 1
        Me.gridUserDefCons.Rows.DefaultSize = 19
        Me.gridUserDefCons.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridUserDefCons.ShowCellLabels = True
        Me.gridUserDefCons.Size = New System.Drawing.Size(753, 250)
        Me.gridUserDefCons.StyleInfo = resources.GetString("gridUserDefCons.StyleInfo")
        Me.gridUserDefCons.TabIndex = 5
        Me.gridUserDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ModelConstraintProxyBindingSource
        '
        Me.ModelConstraintProxyBindingSource.DataSource = GetType(DRANONO.GUI.ModelConstraintProxy)
        '
        'cscTechnologies
        '
        Me.cscTechnologies.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscTechnologies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscTechnologies.Location = New System.Drawing.Point(0, 0)
        Me.cscTechnologies.Name = "cscTechnologies"
        Me.cscTechnologies.Panels.Add(Me.cspUserDefCons)
        Me.cscTechnologies.Panels.Add(Me.cspPreDefCons)
        Me.cscTechnologies.Size = New System.Drawing.Size(756, 501)
        Me.cscTechnologies.TabIndex = 6
        '
        'cspUserDefCons
        '
        Me.cspUserDefCons.Controls.Add(Me.btnAddUserDefCon)
        Me.cspUserDefCons.Controls.Add(Me.txtNumUserCon2Add)
        Me.cspUserDefCons.Controls.Add(Me.btnDelUserDefCons)
        Me.cspUserDefCons.Controls.Add(Me.FlowLayoutPanel2)
        Me.cspUserDefCons.Controls.Add(Me.rbUserDefIntersection)
        Me.cspUserDefCons.Controls.Add(Me.gridUserDefCons)
        Me.cspUserDefCons.Controls.Add(Me.rbUserDefUnion)
        Me.cspUserDefCons.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspUserDefCons.Height = 330
        Me.cspUserDefCons.Location = New System.Drawing.Point(0, 192)
        Me.cspUserDefCons.Name = "cspUserDefCons"
        Me.cspUserDefCons.Size = New System.Drawing.Size(756, 309)
        Me.cspUserDefCons.SizeRatio = 66.398R
        Me.cspUserDefCons.TabIndex = 1
        Me.cspUserDefCons.Text = "User Defined Constraints"
        '
        'btnAddUserDefCon
        '
        Me.btnAddUserDefCon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddUserDefCon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddUserDefCon.Location = New System.Drawing.Point(710, 283)
        Me.btnAddUserDefCon.Name = "btnAddUserDefCon"
        Me.btnAddUserDefCon.Size = New System.Drawing.Size(43, 23)
        Me.btnAddUserDefCon.TabIndex = 13
        Me.btnAddUserDefCon.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddUserDefCon, "Add new constraints to the list")
        Me.btnAddUserDefCon.UseVisualStyleBackColor = True
        '
        'txtNumUserCon2Add
        '
        Me.txtNumUserCon2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumUserCon2Add.Location = New System.Drawing.Point(664, 285)
        Me.txtNumUserCon2Add.Name = "txtNumUserCon2Add"
        Me.txtNumUserCon2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNumUserCon2Add.TabIndex = 12
        Me.toolTip.SetToolTip(Me.txtNumUserCon2Add, "Enter the number of options to add")
        '
        'btnDelUserDefCons
        '
        Me.btnDelUserDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelUserDefCons.Location = New System.Drawing.Point(602, 283)
        Me.btnDelUserDefCons.Name = "btnDelUserDefCons"
        Me.btnDelUserDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelUserDefCons.TabIndex = 11
        Me.btnDelUserDefCons.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelUserDefCons, "Delete currently selected constraint(s)")
        Me.btnDelUserDefCons.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(756, 29)
        Me.FlowLayoutPanel2.TabIndex = 7
        '
        'rbUserDefIntersection
        '
        Me.rbUserDefIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbUserDefIntersection.AutoSize = True
        Me.rbUserDefIntersection.Location = New System.Drawing.Point(3, 286)
        Me.rbUserDefIntersection.Name = "rbUserDefIntersection"
        Me.rbUserDefIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbUserDefIntersection.TabIndex = 8
        Me.rbUserDefIntersection.Text = "Intersection"
        Me.rbUserDefIntersection.UseVisualStyleBackColor = True
        '
        'rbUserDefUnion
        '
        Me.rbUserDefUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbUserDefUnion.AutoSize = True
        Me.rbUserDefUnion.Checked = True
        Me.rbUserDefUnion.Location = New System.Drawing.Point(89, 286)
        Me.rbUserDefUnion.Name = "rbUserDefUnion"
        Me.rbUserDefUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbUserDefUnion.TabIndex = 7
        Me.rbUserDefUnion.TabStop = True
        Me.rbUserDefUnion.Text = "Union"
        Me.rbUserDefUnion.UseVisualStyleBackColor = True
        '
        'cspPreDefCons
        '
        Me.cspPreDefCons.Collapsible = True
        Me.cspPreDefCons.Controls.Add(Me.btnDelPreDefCons)
        Me.cspPreDefCons.Controls.Add(Me.btnAddNewPreDef)
        Me.cspPreDefCons.Controls.Add(Me.FlowLayoutPanel1)
        Me.cspPreDefCons.Controls.Add(Me.rbPreDefIntersection)
        Me.cspPreDefCons.Controls.Add(Me.rbPreDefUnion)
        Me.cspPreDefCons.Controls.Add(Me.gridPreDefCons)
        Me.cspPreDefCons.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspPreDefCons.Height = 100
        Me.cspPreDefCons.KeepRelativeSize = False
        Me.cspPreDefCons.Location = New System.Drawing.Point(0, 21)
        Me.cspPreDefCons.Name = "cspPreDefCons"
        Me.cspPreDefCons.Size = New System.Drawing.Size(756, 146)
        Me.cspPreDefCons.TabIndex = 2
        Me.cspPreDefCons.Text = "Pre Defined Constraints"
        '
        'btnDelPreDefCons
        '
        Me.btnDelPreDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPreDefCons.Location = New System.Drawing.Point(635, 121)
        Me.btnDelPreDefCons.Name = "btnDelPreDefCons"
        Me.btnDelPreDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPreDefCons.TabIndex = 20
        Me.btnDelPreDefCons.Text = "Delete"
        Me.btnDelPreDefCons.UseVisualStyleBackColor = True
        '
        'btnAddNewPreDef
        '
        Me.btnAddNewPreDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewPreDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewPreDef.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddNewPreDef.ImageIndex = 0
        Me.btnAddNewPreDef.ImageList = Me.ilAddBtnImages
        Me.btnAddNewPreDef.Location = New System.Drawing.Point(699, 121)
        Me.btnAddNewPreDef.Name = "btnAddNewPreDef"
        Me.btnAddNewPreDef.Size = New System.Drawing.Size(54, 23)
        Me.btnAddNewPreDef.TabIndex = 19
        Me.btnAddNewPreDef.Text = "Add"
        Me.btnAddNewPreDef.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddNewPreDef.UseVisualStyleBackColor = True
        '
        'ilAddBtnImages
        '
        Me.ilAddBtnImages.ImageStream = CType(resources.GetObject("ilAddBtnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilAddBtnImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ilAddBtnImages.Images.SetKeyName(0, "Expand_small.bmp")
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(756, 27)
        Me.FlowLayoutPanel1.TabIndex = 6
        '
        'rbPreDefIntersection
        '
        Me.rbPreDefIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbPreDefIntersection.AutoSize = True
        Me.rbPreDefIntersection.Location = New System.Drawing.Point(2, 124)
        Me.rbPreDefIntersection.Name = "rbPreDefIntersection"
        Me.rbPreDefIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbPreDefIntersection.TabIndex = 3
        Me.rbPreDefIntersection.Text = "Intersection"
        Me.rbPreDefIntersection.UseVisualStyleBackColor = True
        '
        'rbPreDefUnion
        '
        Me.rbPreDefUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbPreDefUnion.AutoSize = True
        Me.rbPreDefUnion.Checked = True
        Me.rbPreDefUnion.Location = New System.Drawing.Point(88, 124)
        Me.rbPreDefUnion.Name = "rbPreDefUnion"
        Me.rbPreDefUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbPreDefUnion.TabIndex = 3
        Me.rbPreDefUnion.TabStop = True
        Me.rbPreDefUnion.Text = "Union"
        Me.rbPreDefUnion.UseVisualStyleBackColor = True
        '
        'gridPreDefCons
        '
        Me.gridPreDefCons.AllowDelete = True
        Me.gridPreDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPreDefCons.AllowFiltering = True
        Me.gridPreDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPreDefCons.AutoClipboard = True
        Me.gridPreDefCons.AutoGenerateColumns = False
        Me.gridPreDefCons.ColumnInfo = resources.GetString("gridPreDefCons.ColumnInfo")
        Me.gridPreDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPreDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPreDefCons.ExtendLastCol = True
        Me.gridPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPreDefCons.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPreDefCons.Location = New System.Drawing.Point(0, 27)
        Me.gridPreDefCons.Name = "gridPreDefCons"
        Me.gridPreDefCons.Rows.Count = 1
        Me.gridPreDefCons.Rows.DefaultSize = 19
        Me.gridPreDefCons.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridPreDefCons.ShowCellLabels = True
        Me.gridPreDefCons.Size = New System.Drawing.Size(753, 93)
        Me.gridPreDefCons.StyleInfo = resources.GetString("gridPreDefCons.StyleInfo")
        Me.gridPreDefCons.TabIndex = 5
        Me.gridPreDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(745, 29)
        Me.FlowLayoutPanel3.TabIndex = 7
        '
        'RadioButton1
        '
        Me.RadioButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(3, 204)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(80, 17)
        Me.RadioButton1.TabIndex = 8
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Intersection"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'C1FlexGrid1
        '
        Me.C1FlexGrid1.AllowDelete = True
        Me.C1FlexGrid1.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.C1FlexGrid1.AllowFiltering = True
        Me.C1FlexGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexGrid1.AutoClipboard = True
        Me.C1FlexGrid1.AutoGenerateColumns = False
        Me.C1FlexGrid1.ColumnInfo = resources.GetString("C1FlexGrid1.ColumnInfo")
        Me.C1FlexGrid1.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.C1FlexGrid1.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.C1FlexGrid1.ExtendLastCol = True
        Me.C1FlexGrid1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.C1FlexGrid1.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.C1FlexGrid1.Location = New System.Drawing.Point(0, 27)
        Me.C1FlexGrid1.Name = "C1FlexGrid1"
        Me.C1FlexGrid1.Rows.Count = 1
        Me.C1FlexGrid1.Rows.DefaultSize = 19
        Me.C1FlexGrid1.ShowCellLabels = True
        Me.C1FlexGrid1.Size = New System.Drawing.Size(742, 171)
        Me.C1FlexGrid1.StyleInfo = resources.GetString("C1FlexGrid1.StyleInfo")
        Me.C1FlexGrid1.TabIndex = 5
        Me.C1FlexGrid1.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'RadioButton2
        '
        Me.RadioButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(89, 204)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(53, 17)
        Me.RadioButton2.TabIndex = 7
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Union"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'cmAddBtnItems
        '
        Me.cmAddBtnItems.Name = "cmAddBtnItems"
        Me.cmAddBtnItems.Size = New System.Drawing.Size(61, 4)
        '
        'frmEditSOSModelConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1020, 601)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSModelConstraints"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Constraints"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        Me.cspModels.ResumeLayout(False)
        Me.cspContent.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelConstraintProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscTechnologies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscTechnologies.ResumeLayout(False)
        Me.cspUserDefCons.ResumeLayout(False)
        Me.cspUserDefCons.PerformLayout()
        Me.cspPreDefCons.ResumeLayout(False)
        Me.cspPreDefCons.PerformLayout()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridUserDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cscTechnologies As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspUserDefCons As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPreDefCons As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridPreDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents rbPreDefUnion As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbPreDefIntersection As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbUserDefIntersection As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbUserDefUnion As System.Windows.Forms.RadioButton
    Protected Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Protected Friend WithEvents C1FlexGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ModelConstraintProxyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddUserDefCon As System.Windows.Forms.Button
    Protected Friend WithEvents txtNumUserCon2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnDelUserDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPreDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddNewPreDef As System.Windows.Forms.Button
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip

End Class
