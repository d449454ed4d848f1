<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSModelTechnologyOptions
	Inherits DRANONO.GUI.frmBulkModelEditBase

	'Form overrides dispose to clean up the component list.
	<Diagnostics.DebuggerNonUserCode()>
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
	<Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSModelTechnologyOptions))
        Me.splMain = New System.Windows.Forms.Splitter()
        Me.cscTechnologies = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSubotions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddSubOpt = New System.Windows.Forms.Button()
        Me.txtNumSubOpt2Add = New System.Windows.Forms.TextBox()
        Me.btnDelSubOpts = New System.Windows.Forms.Button()
        Me.rbSuboptIntersection = New System.Windows.Forms.RadioButton()
        Me.gridSuboptions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelTechnologySuboptionProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.rbSuboptUnion = New System.Windows.Forms.RadioButton()
        Me.flpSuboptProperties = New System.Windows.Forms.FlowLayoutPanel()
        Me.ckbEffects = New System.Windows.Forms.CheckBox()
        Me.ckbProbabilities = New System.Windows.Forms.CheckBox()
        Me.ckbBridgeBuys = New System.Windows.Forms.CheckBox()
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.rbOptIntersection = New System.Windows.Forms.RadioButton()
        Me.rbOptUnion = New System.Windows.Forms.RadioButton()
        Me.btnAddTecOpt = New System.Windows.Forms.Button()
        Me.txtNumOpt2Add = New System.Windows.Forms.TextBox()
        Me.gridOptions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelTechnologyOptionProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelTecOpts = New System.Windows.Forms.Button()
        Me.cspModels.SuspendLayout()
        Me.cspContent.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.cscTechnologies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscTechnologies.SuspendLayout()
        Me.cspSubotions.SuspendLayout()
        CType(Me.gridSuboptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelTechnologySuboptionProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpSuboptProperties.SuspendLayout()
        Me.cspOptions.SuspendLayout()
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelTechnologyOptionProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cspModels
        '
        Me.cspModels.Size = New System.Drawing.Size(253, 439)
        '
        'cspContent
        '
        Me.cspContent.Controls.Add(Me.cscTechnologies)
        Me.cspContent.Size = New System.Drawing.Size(753, 460)
        '
        'cscMain
        '
        Me.cscMain.Location = New System.Drawing.Point(3, 49)
        Me.cscMain.Size = New System.Drawing.Size(1017, 460)
        '
        'gridModels
        '
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 19
        Me.gridModels.Size = New System.Drawing.Size(253, 439)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(20864, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(20783, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 509)
        Me.panFormBtns.Size = New System.Drawing.Size(1020, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 538)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 538)
        Me.tspBottom.Size = New System.Drawing.Size(1020, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1020, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 538)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1020, 49)
        '
        'splMain
        '
        Me.splMain.Location = New System.Drawing.Point(0, 49)
        Me.splMain.Name = "splMain"
        Me.splMain.Size = New System.Drawing.Size(3, 460)
        Me.splMain.TabIndex = 6
        Me.splMain.TabStop = False
        '
        'cscTechnologies
        '
        Me.cscTechnologies.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscTechnologies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscTechnologies.Location = New System.Drawing.Point(0, 0)
        Me.cscTechnologies.Name = "cscTechnologies"
        Me.cscTechnologies.Panels.Add(Me.cspSubotions)
        Me.cscTechnologies.Panels.Add(Me.cspOptions)
        Me.cscTechnologies.Size = New System.Drawing.Size(753, 460)
        Me.cscTechnologies.TabIndex = 7
        '
        'cspSubotions
        '
        Me.cspSubotions.Collapsible = True
        Me.cspSubotions.Controls.Add(Me.btnAddSubOpt)
        Me.cspSubotions.Controls.Add(Me.txtNumSubOpt2Add)
        Me.cspSubotions.Controls.Add(Me.btnDelSubOpts)
        Me.cspSubotions.Controls.Add(Me.rbSuboptIntersection)
        Me.cspSubotions.Controls.Add(Me.gridSuboptions)
        Me.cspSubotions.Controls.Add(Me.rbSuboptUnion)
        Me.cspSubotions.Controls.Add(Me.flpSuboptProperties)
        Me.cspSubotions.Dock = CType(1, C1.Win.C1SplitContainer.PanelDockStyle)
        Me.cspSubotions.Height = 228
        Me.cspSubotions.Location = New System.Drawing.Point(0, 260)
        Me.cspSubotions.Name = "cspSubotions"
        Me.cspSubotions.Size = New System.Drawing.Size(753, 200)
        Me.cspSubotions.TabIndex = 1
        Me.cspSubotions.Text = "Suboptions"
        '
        'btnAddSubOpt
        '
        Me.btnAddSubOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddSubOpt.Location = New System.Drawing.Point(707, 175)
        Me.btnAddSubOpt.Name = "btnAddSubOpt"
        Me.btnAddSubOpt.Size = New System.Drawing.Size(43, 23)
        Me.btnAddSubOpt.TabIndex = 10
        Me.btnAddSubOpt.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddSubOpt, "Add new suboptions to the list")
        Me.btnAddSubOpt.UseVisualStyleBackColor = True
        '
        'txtNumSubOpt2Add
        '
        Me.txtNumSubOpt2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumSubOpt2Add.Location = New System.Drawing.Point(661, 177)
        Me.txtNumSubOpt2Add.Name = "txtNumSubOpt2Add"
        Me.txtNumSubOpt2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNumSubOpt2Add.TabIndex = 9
        Me.toolTip.SetToolTip(Me.txtNumSubOpt2Add, "Enter the number of options to add")
        '
        'btnDelSubOpts
        '
        Me.btnDelSubOpts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelSubOpts.Location = New System.Drawing.Point(599, 175)
        Me.btnDelSubOpts.Name = "btnDelSubOpts"
        Me.btnDelSubOpts.Size = New System.Drawing.Size(56, 23)
        Me.btnDelSubOpts.TabIndex = 8
        Me.btnDelSubOpts.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelSubOpts, "Delete currently selected suboption(s)")
        Me.btnDelSubOpts.UseVisualStyleBackColor = True
        '
        'rbSuboptIntersection
        '
        Me.rbSuboptIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbSuboptIntersection.AutoSize = True
        Me.rbSuboptIntersection.Location = New System.Drawing.Point(3, 175)
        Me.rbSuboptIntersection.Name = "rbSuboptIntersection"
        Me.rbSuboptIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbSuboptIntersection.TabIndex = 7
        Me.rbSuboptIntersection.Text = "Intersection"
        Me.rbSuboptIntersection.UseVisualStyleBackColor = True
        '
        'gridSuboptions
        '
        Me.gridSuboptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSuboptions.AutoGenerateColumns = False
        Me.gridSuboptions.ColumnInfo = resources.GetString("gridSuboptions.ColumnInfo")
        Me.gridSuboptions.DataSource = Me.ModelTechnologySuboptionProxyBindingSource
        Me.gridSuboptions.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridSuboptions.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSuboptions.ExtendLastCol = True
        Me.gridSuboptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSuboptions.Location = New System.Drawing.Point(-5, 21)
        Me.gridSuboptions.Name = "gridSuboptions"
        Me.gridSuboptions.Rows.Count = 1
        Me.gridSuboptions.Rows.DefaultSize = 19
        Me.gridSuboptions.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridSuboptions.ShowCellLabels = True
        Me.gridSuboptions.Size = New System.Drawing.Size(753, 150)
        Me.gridSuboptions.StyleInfo = resources.GetString("gridSuboptions.StyleInfo")
        Me.gridSuboptions.TabIndex = 1
        '
        'ModelTechnologySuboptionProxyBindingSource
        '
        Me.ModelTechnologySuboptionProxyBindingSource.DataSource = GetType(ModelTechnologySuboptionProxy)
        '
        'rbSuboptUnion
        '
        Me.rbSuboptUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbSuboptUnion.AutoSize = True
        Me.rbSuboptUnion.Checked = True
        Me.rbSuboptUnion.Location = New System.Drawing.Point(89, 175)
        Me.rbSuboptUnion.Name = "rbSuboptUnion"
        Me.rbSuboptUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbSuboptUnion.TabIndex = 6
        Me.rbSuboptUnion.TabStop = True
        Me.rbSuboptUnion.Text = "Union"
        Me.rbSuboptUnion.UseVisualStyleBackColor = True
        '
        'flpSuboptProperties
        '
        Me.flpSuboptProperties.Controls.Add(Me.ckbEffects)
        Me.flpSuboptProperties.Controls.Add(Me.ckbProbabilities)
        Me.flpSuboptProperties.Controls.Add(Me.ckbBridgeBuys)
        Me.flpSuboptProperties.Dock = System.Windows.Forms.DockStyle.Top
        Me.flpSuboptProperties.Location = New System.Drawing.Point(0, 0)
        Me.flpSuboptProperties.Name = "flpSuboptProperties"
        Me.flpSuboptProperties.Size = New System.Drawing.Size(753, 22)
        Me.flpSuboptProperties.TabIndex = 0
        '
        'ckbEffects
        '
        Me.ckbEffects.AutoSize = True
        Me.ckbEffects.Location = New System.Drawing.Point(3, 3)
        Me.ckbEffects.Name = "ckbEffects"
        Me.ckbEffects.Size = New System.Drawing.Size(59, 17)
        Me.ckbEffects.TabIndex = 0
        Me.ckbEffects.Text = "Effects"
        Me.ckbEffects.UseVisualStyleBackColor = True
        '
        'ckbProbabilities
        '
        Me.ckbProbabilities.AutoSize = True
        Me.ckbProbabilities.Location = New System.Drawing.Point(68, 3)
        Me.ckbProbabilities.Name = "ckbProbabilities"
        Me.ckbProbabilities.Size = New System.Drawing.Size(82, 17)
        Me.ckbProbabilities.TabIndex = 1
        Me.ckbProbabilities.Text = "Probabilities"
        Me.ckbProbabilities.UseVisualStyleBackColor = True
        '
        'ckbBridgeBuys
        '
        Me.ckbBridgeBuys.AutoSize = True
        Me.ckbBridgeBuys.Location = New System.Drawing.Point(156, 3)
        Me.ckbBridgeBuys.Name = "ckbBridgeBuys"
        Me.ckbBridgeBuys.Size = New System.Drawing.Size(82, 17)
        Me.ckbBridgeBuys.TabIndex = 2
        Me.ckbBridgeBuys.Text = "Bridge Buys"
        Me.ckbBridgeBuys.UseVisualStyleBackColor = True
        '
        'cspOptions
        '
        Me.cspOptions.Collapsible = True
        Me.cspOptions.Controls.Add(Me.rbOptIntersection)
        Me.cspOptions.Controls.Add(Me.rbOptUnion)
        Me.cspOptions.Controls.Add(Me.btnAddTecOpt)
        Me.cspOptions.Controls.Add(Me.txtNumOpt2Add)
        Me.cspOptions.Controls.Add(Me.gridOptions)
        Me.cspOptions.Controls.Add(Me.btnDelTecOpts)
        Me.cspOptions.Dock = CType(2, C1.Win.C1SplitContainer.PanelDockStyle)
        Me.cspOptions.Location = New System.Drawing.Point(0, 21)
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(753, 207)
        Me.cspOptions.TabIndex = 2
        Me.cspOptions.Text = "Options"
        Me.cspOptions.Width = 200
        '
        'rbOptIntersection
        '
        Me.rbOptIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbOptIntersection.AutoSize = True
        Me.rbOptIntersection.Location = New System.Drawing.Point(3, 183)
        Me.rbOptIntersection.Name = "rbOptIntersection"
        Me.rbOptIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbOptIntersection.TabIndex = 7
        Me.rbOptIntersection.Text = "Intersection"
        Me.rbOptIntersection.UseVisualStyleBackColor = True
        '
        'rbOptUnion
        '
        Me.rbOptUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbOptUnion.AutoSize = True
        Me.rbOptUnion.Checked = True
        Me.rbOptUnion.Location = New System.Drawing.Point(89, 183)
        Me.rbOptUnion.Name = "rbOptUnion"
        Me.rbOptUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbOptUnion.TabIndex = 6
        Me.rbOptUnion.TabStop = True
        Me.rbOptUnion.Text = "Union"
        Me.rbOptUnion.UseVisualStyleBackColor = True
        '
        'btnAddTecOpt
        '
        Me.btnAddTecOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddTecOpt.Location = New System.Drawing.Point(707, 181)
        Me.btnAddTecOpt.Name = "btnAddTecOpt"
        Me.btnAddTecOpt.Size = New System.Drawing.Size(43, 23)
        Me.btnAddTecOpt.TabIndex = 4
        Me.btnAddTecOpt.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddTecOpt, "Add new options to the list")
        Me.btnAddTecOpt.UseVisualStyleBackColor = True
        '
        'txtNumOpt2Add
        '
        Me.txtNumOpt2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumOpt2Add.Location = New System.Drawing.Point(661, 183)
        Me.txtNumOpt2Add.Name = "txtNumOpt2Add"
        Me.txtNumOpt2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNumOpt2Add.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtNumOpt2Add, "Enter the number of options to add")
        '
        'gridOptions
        '
        Me.gridOptions.AllowDelete = True
        Me.gridOptions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridOptions.AllowFiltering = True
        Me.gridOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridOptions.AutoClipboard = True
        Me.gridOptions.AutoGenerateColumns = False
        Me.gridOptions.ColumnInfo = resources.GetString("gridOptions.ColumnInfo")
        Me.gridOptions.DataSource = Me.ModelTechnologyOptionProxyBindingSource
        Me.gridOptions.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridOptions.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridOptions.ExtendLastCol = True
        Me.gridOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridOptions.Location = New System.Drawing.Point(0, 3)
        Me.gridOptions.Name = "gridOptions"
        Me.gridOptions.Rows.Count = 1
        Me.gridOptions.Rows.DefaultSize = 19
        Me.gridOptions.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridOptions.ShowCellLabels = True
        Me.gridOptions.Size = New System.Drawing.Size(753, 175)
        Me.gridOptions.StyleInfo = resources.GetString("gridOptions.StyleInfo")
        Me.gridOptions.TabIndex = 1
        '
        'ModelTechnologyOptionProxyBindingSource
        '
        Me.ModelTechnologyOptionProxyBindingSource.DataSource = GetType(ModelTechnologyOptionProxy)
        '
        'btnDelTecOpts
        '
        Me.btnDelTecOpts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTecOpts.Location = New System.Drawing.Point(599, 181)
        Me.btnDelTecOpts.Name = "btnDelTecOpts"
        Me.btnDelTecOpts.Size = New System.Drawing.Size(56, 23)
        Me.btnDelTecOpts.TabIndex = 2
        Me.btnDelTecOpts.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelTecOpts, "Delete currently selected option(s)")
        Me.btnDelTecOpts.UseVisualStyleBackColor = True
        '
        'frmEditSOSModelTechnologyOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1020, 560)
        Me.Controls.Add(Me.splMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSModelTechnologyOptions"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Technology Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splMain, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        Me.cspModels.ResumeLayout(False)
        Me.cspContent.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.cscTechnologies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscTechnologies.ResumeLayout(False)
        Me.cspSubotions.ResumeLayout(False)
        Me.cspSubotions.PerformLayout()
        CType(Me.gridSuboptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelTechnologySuboptionProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpSuboptProperties.ResumeLayout(False)
        Me.flpSuboptProperties.PerformLayout()
        Me.cspOptions.ResumeLayout(False)
        Me.cspOptions.PerformLayout()
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelTechnologyOptionProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents splMain As System.Windows.Forms.Splitter
    Protected Friend WithEvents cscTechnologies As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSubotions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridOptions As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents flpSuboptProperties As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents ckbEffects As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbProbabilities As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbBridgeBuys As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gridSuboptions As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnDelTecOpts As System.Windows.Forms.Button
    Protected Friend WithEvents txtNumOpt2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnAddTecOpt As System.Windows.Forms.Button
    Protected Friend WithEvents ModelTechnologyOptionProxyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents rbSuboptIntersection As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSuboptUnion As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbOptIntersection As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbOptUnion As System.Windows.Forms.RadioButton
    Protected Friend WithEvents btnAddSubOpt As System.Windows.Forms.Button
    Protected Friend WithEvents txtNumSubOpt2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnDelSubOpts As System.Windows.Forms.Button
    Protected Friend WithEvents ModelTechnologySuboptionProxyBindingSource As System.Windows.Forms.BindingSource
End Class
