Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SplitContainer
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditModelTechnologyAreas
    Inherits DRANONO.GUI.TMOModelForm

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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelTechnologyAreas))
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspAreas = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnDelTecAreas = New System.Windows.Forms.Button()
        Me.txtNumAreas2Add = New System.Windows.Forms.TextBox()
        Me.btnAddTecArea = New System.Windows.Forms.Button()
        Me.gridTecAreas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsAreas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemAreaCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemAreaCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemAreaShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologyAreaBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspVariables = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridTecVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemVar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVarCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemVarCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVarShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologyVariableBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridTecOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsOpts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemOpt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemOptCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemOptCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemOptShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologyOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmsAvailOpts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddOptsToCurrArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnOptsAddToCurrArea = New System.Windows.Forms.Button()
        Me.gridAvailOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ccdAvailables = New C1.Win.C1Command.C1CommandDock()
        Me.cdtAvailOpts = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpAvailOpts = New C1.Win.C1Command.C1DockingTabPage()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridAllOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cdtAvailVars = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpAvailVars = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridAvailVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsAvailVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddVarsToCurrArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVarsAddToCurrArea = New System.Windows.Forms.Button()
        Me.C1DockingTabPage2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridAllVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelTechnologySuboptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspAreas.SuspendLayout()
        CType(Me.gridTecAreas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsAreas.SuspendLayout()
        CType(Me.ModelTechnologyAreaBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspVariables.SuspendLayout()
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsVars.SuspendLayout()
        CType(Me.ModelTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspOptions.SuspendLayout()
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsOpts.SuspendLayout()
        CType(Me.ModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsAvailOpts.SuspendLayout()
        CType(Me.gridAvailOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdAvailables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdAvailables.SuspendLayout()
        CType(Me.cdtAvailOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtAvailOpts.SuspendLayout()
        Me.cdtpAvailOpts.SuspendLayout()
        Me.C1DockingTabPage1.SuspendLayout()
        CType(Me.gridAllOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cdtAvailVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtAvailVars.SuspendLayout()
        Me.cdtpAvailVars.SuspendLayout()
        CType(Me.gridAvailVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsAvailVars.SuspendLayout()
        Me.C1DockingTabPage2.SuspendLayout()
        CType(Me.gridAllVars, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 612)
        Me.panFormBtns.Size = New System.Drawing.Size(999, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 641)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 641)
        Me.tspBottom.Size = New System.Drawing.Size(999, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(999, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 641)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(999, 49)
        '
        'cscMain
        '
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspAreas)
        Me.cscMain.Panels.Add(Me.cspVariables)
        Me.cscMain.Panels.Add(Me.cspOptions)
        Me.cscMain.Size = New System.Drawing.Size(699, 563)
        Me.cscMain.TabIndex = 4
        '
        'cspAreas
        '
        Me.cspAreas.Controls.Add(Me.btnDelTecAreas)
        Me.cspAreas.Controls.Add(Me.txtNumAreas2Add)
        Me.cspAreas.Controls.Add(Me.btnAddTecArea)
        Me.cspAreas.Controls.Add(Me.gridTecAreas)
        Me.cspAreas.Height = 280
        Me.cspAreas.Location = New System.Drawing.Point(0, 21)
        Me.cspAreas.Name = "cspAreas"
        Me.cspAreas.Size = New System.Drawing.Size(699, 259)
        Me.cspAreas.TabIndex = 2
        Me.cspAreas.Text = "Technology Areas"
        '
        'btnDelTecAreas
        '
        Me.btnDelTecAreas.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTecAreas.Location = New System.Drawing.Point(553, 231)
        Me.btnDelTecAreas.Name = "btnDelTecAreas"
        Me.btnDelTecAreas.Size = New System.Drawing.Size(46, 23)
        Me.btnDelTecAreas.TabIndex = 4
        Me.btnDelTecAreas.Text = "Delete"
        Me.btnDelTecAreas.UseVisualStyleBackColor = True
        '
        'txtNumAreas2Add
        '
        Me.txtNumAreas2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumAreas2Add.Location = New System.Drawing.Point(605, 233)
        Me.txtNumAreas2Add.Name = "txtNumAreas2Add"
        Me.txtNumAreas2Add.Size = New System.Drawing.Size(41, 20)
        Me.txtNumAreas2Add.TabIndex = 3
        '
        'btnAddTecArea
        '
        Me.btnAddTecArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddTecArea.Location = New System.Drawing.Point(652, 231)
        Me.btnAddTecArea.Name = "btnAddTecArea"
        Me.btnAddTecArea.Size = New System.Drawing.Size(44, 23)
        Me.btnAddTecArea.TabIndex = 2
        Me.btnAddTecArea.Text = "Add"
        Me.btnAddTecArea.UseVisualStyleBackColor = True
        '
        'gridTecAreas
        '
        Me.gridTecAreas.AllowDelete = True
        Me.gridTecAreas.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTecAreas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTecAreas.AutoClipboard = True
        Me.gridTecAreas.AutoGenerateColumns = False
        Me.gridTecAreas.ColumnInfo = resources.GetString("gridTecAreas.ColumnInfo")
        Me.gridTecAreas.ContextMenuStrip = Me.cmsAreas
        Me.gridTecAreas.DataSource = Me.ModelTechnologyAreaBindingSource
        Me.gridTecAreas.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecAreas.ExtendLastCol = True
        Me.gridTecAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTecAreas.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecAreas.Location = New System.Drawing.Point(0, 0)
        Me.gridTecAreas.Name = "gridTecAreas"
        Me.gridTecAreas.Rows.Count = 1
        Me.gridTecAreas.Rows.DefaultSize = 19
        Me.gridTecAreas.ShowCellLabels = True
        Me.gridTecAreas.Size = New System.Drawing.Size(696, 225)
        Me.gridTecAreas.StyleInfo = resources.GetString("gridTecAreas.StyleInfo")
        Me.gridTecAreas.TabIndex = 0
        '
        'cmsAreas
        '
        Me.cmsAreas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddArea, Me.cmsItemDelArea, Me.cmsItemCopyArea, Me.ToolStripSeparator5, Me.cmsItemAreaCopyWithHead, Me.cmsItemAreaCopyWithoutHead, Me.ToolStripSeparator6, Me.cmsItemAreaShowAllMsgs})
        Me.cmsAreas.Name = "ContextMenuStrip3"
        Me.cmsAreas.Size = New System.Drawing.Size(264, 148)
        '
        'cmsItemAddArea
        '
        Me.cmsItemAddArea.Name = "cmsItemAddArea"
        Me.cmsItemAddArea.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddArea.Text = "Add Area"
        '
        'cmsItemDelArea
        '
        Me.cmsItemDelArea.Image = CType(resources.GetObject("cmsItemDelArea.Image"), System.Drawing.Image)
        Me.cmsItemDelArea.Name = "cmsItemDelArea"
        Me.cmsItemDelArea.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelArea.Text = "Delete Area"
        '
        'cmsItemCopyArea
        '
        Me.cmsItemCopyArea.Name = "cmsItemCopyArea"
        Me.cmsItemCopyArea.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyArea.Text = "Copy Area"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemAreaCopyWithHead
        '
        Me.cmsItemAreaCopyWithHead.Name = "cmsItemAreaCopyWithHead"
        Me.cmsItemAreaCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAreaCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemAreaCopyWithoutHead
        '
        Me.cmsItemAreaCopyWithoutHead.Name = "cmsItemAreaCopyWithoutHead"
        Me.cmsItemAreaCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemAreaCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAreaCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemAreaShowAllMsgs
        '
        Me.cmsItemAreaShowAllMsgs.Name = "cmsItemAreaShowAllMsgs"
        Me.cmsItemAreaShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAreaShowAllMsgs.Text = "Show All Messages"
        '
        'ModelTechnologyAreaBindingSource
        '
        Me.ModelTechnologyAreaBindingSource.DataSource = GetType(DRANONO.ModelTechnologyArea)
        '
        'cspVariables
        '
        Me.cspVariables.Controls.Add(Me.gridTecVars)
        Me.cspVariables.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspVariables.Height = 116
        Me.cspVariables.Location = New System.Drawing.Point(358, 305)
        Me.cspVariables.Name = "cspVariables"
        Me.cspVariables.Size = New System.Drawing.Size(341, 258)
        Me.cspVariables.SizeRatio = 49.065R
        Me.cspVariables.TabIndex = 0
        Me.cspVariables.Text = "Variables"
        Me.cspVariables.Width = 341
        '
        'gridTecVars
        '
        Me.gridTecVars.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTecVars.AllowEditing = False
        Me.gridTecVars.AutoClipboard = True
        Me.gridTecVars.AutoGenerateColumns = False
        Me.gridTecVars.ColumnInfo = resources.GetString("gridTecVars.ColumnInfo")
        Me.gridTecVars.ContextMenuStrip = Me.cmsVars
        Me.gridTecVars.DataSource = Me.ModelTechnologyVariableBindingSource
        Me.gridTecVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTecVars.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecVars.ExtendLastCol = True
        Me.gridTecVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridTecVars.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridTecVars.Location = New System.Drawing.Point(0, 0)
        Me.gridTecVars.Name = "gridTecVars"
        Me.gridTecVars.Rows.Count = 1
        Me.gridTecVars.Rows.DefaultSize = 19
        Me.gridTecVars.ShowCellLabels = True
        Me.gridTecVars.Size = New System.Drawing.Size(341, 258)
        Me.gridTecVars.TabIndex = 3
        '
        'cmsVars
        '
        Me.cmsVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRemVar, Me.ToolStripSeparator4, Me.cmsItemVarCopyWithHead, Me.cmsItemVarCopyWithoutHead, Me.ToolStripMenuItem4, Me.cmsItemVarShowAllMsgs})
        Me.cmsVars.Name = "ContextMenuStrip2"
        Me.cmsVars.Size = New System.Drawing.Size(264, 104)
        '
        'cmsItemRemVar
        '
        Me.cmsItemRemVar.Image = CType(resources.GetObject("cmsItemRemVar.Image"), System.Drawing.Image)
        Me.cmsItemRemVar.Name = "cmsItemRemVar"
        Me.cmsItemRemVar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRemVar.Text = "Remove Variable from Area"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarCopyWithHead
        '
        Me.cmsItemVarCopyWithHead.Name = "cmsItemVarCopyWithHead"
        Me.cmsItemVarCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemVarCopyWithoutHead
        '
        Me.cmsItemVarCopyWithoutHead.Name = "cmsItemVarCopyWithoutHead"
        Me.cmsItemVarCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemVarCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarShowAllMsgs
        '
        Me.cmsItemVarShowAllMsgs.Name = "cmsItemVarShowAllMsgs"
        Me.cmsItemVarShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarShowAllMsgs.Text = "Show All Messages"
        '
        'ModelTechnologyVariableBindingSource
        '
        Me.ModelTechnologyVariableBindingSource.DataSource = GetType(DRANONO.ModelTechnologyVariable)
        '
        'cspOptions
        '
        Me.cspOptions.Controls.Add(Me.gridTecOpts)
        Me.cspOptions.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspOptions.Height = 100
        Me.cspOptions.Location = New System.Drawing.Point(0, 305)
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(354, 258)
        Me.cspOptions.TabIndex = 1
        Me.cspOptions.Text = "Options"
        Me.cspOptions.Width = 127
        '
        'gridTecOpts
        '
        Me.gridTecOpts.AllowDelete = True
        Me.gridTecOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTecOpts.AutoClipboard = True
        Me.gridTecOpts.AutoGenerateColumns = False
        Me.gridTecOpts.ColumnInfo = resources.GetString("gridTecOpts.ColumnInfo")
        Me.gridTecOpts.ContextMenuStrip = Me.cmsOpts
        Me.gridTecOpts.DataSource = Me.ModelTechnologyOptionBindingSource
        Me.gridTecOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTecOpts.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecOpts.ExtendLastCol = True
        Me.gridTecOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTecOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridTecOpts.Name = "gridTecOpts"
        Me.gridTecOpts.Rows.Count = 1
        Me.gridTecOpts.Rows.DefaultSize = 19
        Me.gridTecOpts.ShowCellLabels = True
        Me.gridTecOpts.Size = New System.Drawing.Size(354, 258)
        Me.gridTecOpts.StyleInfo = resources.GetString("gridTecOpts.StyleInfo")
        Me.gridTecOpts.TabIndex = 1
        '
        'cmsOpts
        '
        Me.cmsOpts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRemOpt, Me.ToolStripSeparator3, Me.cmsItemOptCopyWithHead, Me.cmsItemOptCopyWithoutHead, Me.ToolStripMenuItem3, Me.cmsItemOptShowAllMsgs})
        Me.cmsOpts.Name = "cmsOpts"
        Me.cmsOpts.Size = New System.Drawing.Size(264, 104)
        '
        'cmsItemRemOpt
        '
        Me.cmsItemRemOpt.Image = CType(resources.GetObject("cmsItemRemOpt.Image"), System.Drawing.Image)
        Me.cmsItemRemOpt.Name = "cmsItemRemOpt"
        Me.cmsItemRemOpt.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRemOpt.Text = "Remove Option from Area"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemOptCopyWithHead
        '
        Me.cmsItemOptCopyWithHead.Name = "cmsItemOptCopyWithHead"
        Me.cmsItemOptCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemOptCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemOptCopyWithoutHead
        '
        Me.cmsItemOptCopyWithoutHead.Name = "cmsItemOptCopyWithoutHead"
        Me.cmsItemOptCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemOptCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemOptCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemOptShowAllMsgs
        '
        Me.cmsItemOptShowAllMsgs.Name = "cmsItemOptShowAllMsgs"
        Me.cmsItemOptShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemOptShowAllMsgs.Text = "Show All Messages"
        '
        'ModelTechnologyOptionBindingSource
        '
        Me.ModelTechnologyOptionBindingSource.DataSource = GetType(DRANONO.ModelTechnologyOption)
        '
        'cmsAvailOpts
        '
        Me.cmsAvailOpts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddOptsToCurrArea})
        Me.cmsAvailOpts.Name = "cmsAvailOpts"
        Me.cmsAvailOpts.Size = New System.Drawing.Size(184, 26)
        '
        'cmsItemAddOptsToCurrArea
        '
        Me.cmsItemAddOptsToCurrArea.Name = "cmsItemAddOptsToCurrArea"
        Me.cmsItemAddOptsToCurrArea.Size = New System.Drawing.Size(183, 22)
        Me.cmsItemAddOptsToCurrArea.Text = "Add To Current Area"
        '
        'btnOptsAddToCurrArea
        '
        Me.btnOptsAddToCurrArea.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnOptsAddToCurrArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOptsAddToCurrArea.Location = New System.Drawing.Point(0, 224)
        Me.btnOptsAddToCurrArea.Name = "btnOptsAddToCurrArea"
        Me.btnOptsAddToCurrArea.Size = New System.Drawing.Size(297, 23)
        Me.btnOptsAddToCurrArea.TabIndex = 1
        Me.btnOptsAddToCurrArea.Text = "Add Selected to Current Area"
        Me.toolTip.SetToolTip(Me.btnOptsAddToCurrArea, "Adds all selected available options into the currently selected area.")
        Me.btnOptsAddToCurrArea.UseVisualStyleBackColor = True
        '
        'gridAvailOpts
        '
        Me.gridAvailOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailOpts.AllowEditing = False
        Me.gridAvailOpts.AutoClipboard = True
        Me.gridAvailOpts.AutoGenerateColumns = False
        Me.gridAvailOpts.ColumnInfo = "2,1,0,0,0,95,Columns:1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.Strin" & _
            "g;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailOpts.ContextMenuStrip = Me.cmsAvailOpts
        Me.gridAvailOpts.DataSource = Me.ModelTechnologyOptionBindingSource
        Me.gridAvailOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailOpts.ExtendLastCol = True
        Me.gridAvailOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridAvailOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailOpts.Location = New System.Drawing.Point(0, 20)
        Me.gridAvailOpts.Name = "gridAvailOpts"
        Me.gridAvailOpts.Rows.Count = 1
        Me.gridAvailOpts.Rows.DefaultSize = 19
        Me.gridAvailOpts.ShowCellLabels = True
        Me.gridAvailOpts.Size = New System.Drawing.Size(297, 204)
        Me.gridAvailOpts.TabIndex = 0
        '
        'ccdAvailables
        '
        Me.ccdAvailables.Controls.Add(Me.cdtAvailOpts)
        Me.ccdAvailables.Controls.Add(Me.cdtAvailVars)
        Me.ccdAvailables.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdAvailables.Id = 1
        Me.ccdAvailables.Location = New System.Drawing.Point(699, 49)
        Me.ccdAvailables.Name = "ccdAvailables"
        Me.ccdAvailables.Size = New System.Drawing.Size(300, 563)
        '
        'cdtAvailOpts
        '
        Me.cdtAvailOpts.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtAvailOpts.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtAvailOpts.CanAutoHide = True
        Me.cdtAvailOpts.CanMoveTabs = True
        Me.cdtAvailOpts.Controls.Add(Me.cdtpAvailOpts)
        Me.cdtAvailOpts.Controls.Add(Me.C1DockingTabPage1)
        Me.cdtAvailOpts.Location = New System.Drawing.Point(0, 0)
        Me.cdtAvailOpts.Name = "cdtAvailOpts"
        Me.cdtAvailOpts.ShowCaption = True
        Me.cdtAvailOpts.ShowSingleTab = False
        Me.cdtAvailOpts.Size = New System.Drawing.Size(300, 274)
        Me.cdtAvailOpts.TabIndex = 0
        Me.cdtAvailOpts.TabsSpacing = 0
        Me.cdtAvailOpts.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'cdtpAvailOpts
        '
        Me.cdtpAvailOpts.CaptionVisible = True
        Me.cdtpAvailOpts.Controls.Add(Me.gridAvailOpts)
        Me.cdtpAvailOpts.Controls.Add(Me.btnOptsAddToCurrArea)
        Me.cdtpAvailOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cdtpAvailOpts.Location = New System.Drawing.Point(3, 0)
        Me.cdtpAvailOpts.Name = "cdtpAvailOpts"
        Me.cdtpAvailOpts.Size = New System.Drawing.Size(297, 247)
        Me.cdtpAvailOpts.TabIndex = 0
        Me.cdtpAvailOpts.Text = "Available Options"
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.CaptionVisible = True
        Me.C1DockingTabPage1.Controls.Add(Me.gridAllOpts)
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(3, 0)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(297, 247)
        Me.C1DockingTabPage1.TabIndex = 1
        Me.C1DockingTabPage1.Text = "All Options"
        '
        'gridAllOpts
        '
        Me.gridAllOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAllOpts.AllowEditing = False
        Me.gridAllOpts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridAllOpts.AutoClipboard = True
        Me.gridAllOpts.AutoGenerateColumns = False
        Me.gridAllOpts.ColumnInfo = "2,1,0,0,0,95,Columns:1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.Strin" & _
            "g;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAllOpts.ContextMenuStrip = Me.cmsAvailOpts
        Me.gridAllOpts.DataSource = Me.ModelTechnologyOptionBindingSource
        Me.gridAllOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAllOpts.ExtendLastCol = True
        Me.gridAllOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridAllOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAllOpts.Location = New System.Drawing.Point(0, 20)
        Me.gridAllOpts.Name = "gridAllOpts"
        Me.gridAllOpts.Rows.Count = 1
        Me.gridAllOpts.Rows.DefaultSize = 19
        Me.gridAllOpts.ShowCellLabels = True
        Me.gridAllOpts.Size = New System.Drawing.Size(297, 227)
        Me.gridAllOpts.TabIndex = 1
        '
        'cdtAvailVars
        '
        Me.cdtAvailVars.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtAvailVars.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtAvailVars.CanAutoHide = True
        Me.cdtAvailVars.CanMoveTabs = True
        Me.cdtAvailVars.Controls.Add(Me.cdtpAvailVars)
        Me.cdtAvailVars.Controls.Add(Me.C1DockingTabPage2)
        Me.cdtAvailVars.Location = New System.Drawing.Point(0, 274)
        Me.cdtAvailVars.Name = "cdtAvailVars"
        Me.cdtAvailVars.ShowCaption = True
        Me.cdtAvailVars.ShowSingleTab = False
        Me.cdtAvailVars.Size = New System.Drawing.Size(300, 290)
        Me.cdtAvailVars.TabIndex = 9
        Me.cdtAvailVars.TabsSpacing = 0
        Me.cdtAvailVars.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'cdtpAvailVars
        '
        Me.cdtpAvailVars.CaptionVisible = True
        Me.cdtpAvailVars.Controls.Add(Me.gridAvailVars)
        Me.cdtpAvailVars.Controls.Add(Me.btnVarsAddToCurrArea)
        Me.cdtpAvailVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cdtpAvailVars.Location = New System.Drawing.Point(3, 3)
        Me.cdtpAvailVars.Name = "cdtpAvailVars"
        Me.cdtpAvailVars.Size = New System.Drawing.Size(297, 260)
        Me.cdtpAvailVars.TabIndex = 0
        Me.cdtpAvailVars.Text = "Available Variables"
        '
        'gridAvailVars
        '
        Me.gridAvailVars.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailVars.AllowEditing = False
        Me.gridAvailVars.AutoClipboard = True
        Me.gridAvailVars.AutoGenerateColumns = False
        Me.gridAvailVars.ColumnInfo = "2,1,0,0,0,95,Columns:1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.Strin" & _
            "g;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailVars.ContextMenuStrip = Me.cmsAvailVars
        Me.gridAvailVars.DataSource = Me.ModelTechnologyVariableBindingSource
        Me.gridAvailVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailVars.ExtendLastCol = True
        Me.gridAvailVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridAvailVars.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailVars.Location = New System.Drawing.Point(0, 20)
        Me.gridAvailVars.Name = "gridAvailVars"
        Me.gridAvailVars.Rows.Count = 1
        Me.gridAvailVars.Rows.DefaultSize = 19
        Me.gridAvailVars.ShowCellLabels = True
        Me.gridAvailVars.Size = New System.Drawing.Size(297, 217)
        Me.gridAvailVars.TabIndex = 2
        '
        'cmsAvailVars
        '
        Me.cmsAvailVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddVarsToCurrArea})
        Me.cmsAvailVars.Name = "cmsAvailOpts"
        Me.cmsAvailVars.Size = New System.Drawing.Size(184, 26)
        '
        'cmsItemAddVarsToCurrArea
        '
        Me.cmsItemAddVarsToCurrArea.Name = "cmsItemAddVarsToCurrArea"
        Me.cmsItemAddVarsToCurrArea.Size = New System.Drawing.Size(183, 22)
        Me.cmsItemAddVarsToCurrArea.Text = "Add To Current Area"
        '
        'btnVarsAddToCurrArea
        '
        Me.btnVarsAddToCurrArea.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnVarsAddToCurrArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVarsAddToCurrArea.Location = New System.Drawing.Point(0, 237)
        Me.btnVarsAddToCurrArea.Name = "btnVarsAddToCurrArea"
        Me.btnVarsAddToCurrArea.Size = New System.Drawing.Size(297, 23)
        Me.btnVarsAddToCurrArea.TabIndex = 3
        Me.btnVarsAddToCurrArea.Text = "Add Selected to Current Area"
        Me.toolTip.SetToolTip(Me.btnVarsAddToCurrArea, "Adds all selected available variables into the currently selected area.")
        Me.btnVarsAddToCurrArea.UseVisualStyleBackColor = True
        '
        'C1DockingTabPage2
        '
        Me.C1DockingTabPage2.CaptionVisible = True
        Me.C1DockingTabPage2.Controls.Add(Me.gridAllVars)
        Me.C1DockingTabPage2.Location = New System.Drawing.Point(3, 3)
        Me.C1DockingTabPage2.Name = "C1DockingTabPage2"
        Me.C1DockingTabPage2.Size = New System.Drawing.Size(297, 260)
        Me.C1DockingTabPage2.TabIndex = 1
        Me.C1DockingTabPage2.Text = "All Variables"
        '
        'gridAllVars
        '
        Me.gridAllVars.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAllVars.AllowEditing = False
        Me.gridAllVars.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridAllVars.AutoClipboard = True
        Me.gridAllVars.AutoGenerateColumns = False
        Me.gridAllVars.ColumnInfo = "2,1,0,0,0,95,Columns:1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.Strin" & _
            "g;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAllVars.ContextMenuStrip = Me.cmsAvailVars
        Me.gridAllVars.DataSource = Me.ModelTechnologyVariableBindingSource
        Me.gridAllVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAllVars.ExtendLastCol = True
        Me.gridAllVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridAllVars.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAllVars.Location = New System.Drawing.Point(0, 20)
        Me.gridAllVars.Name = "gridAllVars"
        Me.gridAllVars.Rows.Count = 1
        Me.gridAllVars.Rows.DefaultSize = 19
        Me.gridAllVars.ShowCellLabels = True
        Me.gridAllVars.Size = New System.Drawing.Size(297, 240)
        Me.gridAllVars.TabIndex = 3
        '
        'ModelTechnologySuboptionBindingSource
        '
        Me.ModelTechnologySuboptionBindingSource.DataSource = GetType(DRANONO.ModelTechnologySuboption)
        '
        'frmEditModelTechnologyAreas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(999, 663)
        Me.Controls.Add(Me.cscMain)
        Me.Controls.Add(Me.ccdAvailables)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditModelTechnologyAreas"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Technology Areas"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ccdAvailables, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspAreas.ResumeLayout(False)
        Me.cspAreas.PerformLayout()
        CType(Me.gridTecAreas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsAreas.ResumeLayout(False)
        CType(Me.ModelTechnologyAreaBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspVariables.ResumeLayout(False)
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsVars.ResumeLayout(False)
        CType(Me.ModelTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspOptions.ResumeLayout(False)
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsOpts.ResumeLayout(False)
        CType(Me.ModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsAvailOpts.ResumeLayout(False)
        CType(Me.gridAvailOpts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdAvailables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdAvailables.ResumeLayout(False)
        CType(Me.cdtAvailOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtAvailOpts.ResumeLayout(False)
        Me.cdtpAvailOpts.ResumeLayout(False)
        Me.C1DockingTabPage1.ResumeLayout(False)
        CType(Me.gridAllOpts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cdtAvailVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtAvailVars.ResumeLayout(False)
        Me.cdtpAvailVars.ResumeLayout(False)
        CType(Me.gridAvailVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsAvailVars.ResumeLayout(False)
        Me.C1DockingTabPage2.ResumeLayout(False)
        CType(Me.gridAllVars, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspVariables As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspAreas As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridTecOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridTecAreas As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelTechnologyAreaBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelTechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelTechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddTecArea As System.Windows.Forms.Button
    Protected Friend WithEvents txtNumAreas2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnDelTecAreas As System.Windows.Forms.Button
    Protected Friend WithEvents gridAvailOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsOpts As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsVars As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsAreas As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemRemOpt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemOptCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemOptCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemOptShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRemVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemAddArea As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelArea As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyArea As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemAreaCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemAreaCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemAreaShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsAvailOpts As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddOptsToCurrArea As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnOptsAddToCurrArea As System.Windows.Forms.Button
    Protected Friend WithEvents ccdAvailables As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtAvailOpts As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpAvailOpts As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtAvailVars As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpAvailVars As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridAvailVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnVarsAddToCurrArea As System.Windows.Forms.Button
    Protected Friend WithEvents ModelTechnologyVariableBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridTecVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsAvailVars As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddVarsToCurrArea As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents C1DockingTabPage1 As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents C1DockingTabPage2 As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridAllOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridAllVars As C1.Win.C1FlexGrid.C1FlexGrid
End Class
