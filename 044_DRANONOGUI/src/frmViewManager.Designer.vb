<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewManager
    Inherits TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewManager))
        Me.gridVisFilters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.IStringIdentifiedBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panMain = New System.Windows.Forms.Panel()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpMain1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.ccdLeft = New C1.Win.C1Command.C1CommandDock()
        Me.cdtTopLeft = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpVisFilters = New C1.Win.C1Command.C1DockingTabPage()
        Me.btnClearVisFilters = New System.Windows.Forms.Button()
        Me.cdtpSelFilters = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridSelFilters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnClearSelFilters = New System.Windows.Forms.Button()
        Me.cdtpHilFilters = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridHilFilters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnClearHilFilters = New System.Windows.Forms.Button()
        Me.cdtpColorFilters = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridColFilters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnClearColorFilters = New System.Windows.Forms.Button()
        Me.ccdBottom = New C1.Win.C1Command.C1CommandDock()
        Me.cdtBottom = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpSRIs = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridSRIs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ccdRight = New C1.Win.C1Command.C1CommandDock()
        Me.cdtTopRight = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpCurrSol = New C1.Win.C1Command.C1DockingTabPage()
        Me.panCurrSol = New System.Windows.Forms.Panel()
        Me.comboCurrSolConfigNum = New System.Windows.Forms.ComboBox()
        Me.btnFindHighFit = New System.Windows.Forms.Button()
        Me.btnFindClosest2Feas = New System.Windows.Forms.Button()
        Me.labCumViol = New System.Windows.Forms.Label()
        Me.btnClearCurrSol = New System.Windows.Forms.Button()
        Me.txtCumViol = New System.Windows.Forms.TextBox()
        Me.btnEditManual = New System.Windows.Forms.Button()
        Me.comboCurrSolSRI = New System.Windows.Forms.ComboBox()
        Me.btnMiniMode = New System.Windows.Forms.Button()
        Me.btnWriteWarmStartFile = New System.Windows.Forms.Button()
        Me.comboCurrSolItNum = New System.Windows.Forms.ComboBox()
        Me.labCurrSolSRI = New System.Windows.Forms.Label()
        Me.labCurrSolConfigNum = New System.Windows.Forms.Label()
        Me.labCurrSolItNum = New System.Windows.Forms.Label()
        Me.txtOverallFit = New System.Windows.Forms.TextBox()
        Me.labOverallFit = New System.Windows.Forms.Label()
        Me.cdtpStructures = New C1.Win.C1Command.C1DockingTabPage()
        Me.panStructures = New System.Windows.Forms.Panel()
        Me.gridStructures = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnChangeStructOrg = New System.Windows.Forms.Button()
        Me.cdtpTimePeriods = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridTimePeriods = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tsMiniMode = New System.Windows.Forms.ToolStrip()
        Me.tslID = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsLabConfigNum = New System.Windows.Forms.ToolStripLabel()
        Me.tsComboConfigNum = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsBtnCurrSol = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsBtnFindHighFit = New System.Windows.Forms.ToolStripButton()
        Me.tsBtnFindClosestFeas = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsBtnEditManually = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsBtnFilters = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsBtnResultSets = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsBtnTimePeriods = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsBtnStructures = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsBtnFullMode = New System.Windows.Forms.ToolStripButton()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tspTop.SuspendLayout()
        CType(Me.gridVisFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IStringIdentifiedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdLeft.SuspendLayout()
        CType(Me.cdtTopLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtTopLeft.SuspendLayout()
        Me.cdtpVisFilters.SuspendLayout()
        Me.cdtpSelFilters.SuspendLayout()
        CType(Me.gridSelFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpHilFilters.SuspendLayout()
        CType(Me.gridHilFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpColorFilters.SuspendLayout()
        CType(Me.gridColFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpSRIs.SuspendLayout()
        CType(Me.gridSRIs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdRight.SuspendLayout()
        CType(Me.cdtTopRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtTopRight.SuspendLayout()
        Me.cdtpCurrSol.SuspendLayout()
        Me.panCurrSol.SuspendLayout()
        Me.cdtpStructures.SuspendLayout()
        Me.panStructures.SuspendLayout()
        CType(Me.gridStructures, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpTimePeriods.SuspendLayout()
        CType(Me.gridTimePeriods, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsMiniMode.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(15152, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(15071, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 764)
        Me.panFormBtns.Size = New System.Drawing.Size(1346, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 793)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 793)
        Me.tspBottom.Size = New System.Drawing.Size(1346, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1346, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 793)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsMiniMode)
        Me.tspTop.Size = New System.Drawing.Size(1346, 74)
        Me.tspTop.Controls.SetChildIndex(Me.tsMiniMode, 0)
        '
        'gridVisFilters
        '
        Me.gridVisFilters.AllowDelete = True
        Me.gridVisFilters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridVisFilters.AutoClipboard = True
        Me.gridVisFilters.AutoGenerateColumns = False
        Me.gridVisFilters.AutoResize = True
        Me.gridVisFilters.ColumnInfo = "2,1,0,0,0,95,Columns:1{Width:86;Caption:""Visibility Filters"";AllowEditing:Fals" & _
            "e;Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridVisFilters.DataSource = Me.IStringIdentifiedBindingSource
        Me.gridVisFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridVisFilters.ExtendLastCol = True
        Me.gridVisFilters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridVisFilters.Location = New System.Drawing.Point(0, 20)
        Me.gridVisFilters.Name = "gridVisFilters"
        Me.gridVisFilters.Rows.Count = 1
        Me.gridVisFilters.Rows.DefaultSize = 19
        Me.gridVisFilters.ShowCellLabels = True
        Me.gridVisFilters.Size = New System.Drawing.Size(375, 401)
        Me.gridVisFilters.TabIndex = 4
        '
        'IStringIdentifiedBindingSource
        '
        Me.IStringIdentifiedBindingSource.DataSource = GetType(Common.Identified.IStringIdentified)
        '
        'panMain
        '
        Me.panMain.AutoScroll = True
        Me.panMain.Controls.Add(Me.cdtMain)
        Me.panMain.Controls.Add(Me.ccdLeft)
        Me.panMain.Controls.Add(Me.ccdBottom)
        Me.panMain.Controls.Add(Me.ccdRight)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 74)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1346, 690)
        Me.panMain.TabIndex = 5
        '
        'cdtMain
        '
        Me.cdtMain.Controls.Add(Me.cdtpMain1)
        Me.cdtMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cdtMain.Location = New System.Drawing.Point(380, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.Size = New System.Drawing.Size(572, 490)
        Me.cdtMain.TabIndex = 3
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpMain1
        '
        Me.cdtpMain1.Location = New System.Drawing.Point(1, 24)
        Me.cdtpMain1.Name = "cdtpMain1"
        Me.cdtpMain1.Size = New System.Drawing.Size(570, 465)
        Me.cdtpMain1.TabIndex = 0
        Me.cdtpMain1.Text = "Available Space"
        '
        'ccdLeft
        '
        Me.ccdLeft.Controls.Add(Me.cdtTopLeft)
        Me.ccdLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdLeft.Id = 2
        Me.ccdLeft.Location = New System.Drawing.Point(0, 0)
        Me.ccdLeft.Name = "ccdLeft"
        Me.ccdLeft.Size = New System.Drawing.Size(380, 490)
        '
        'cdtTopLeft
        '
        Me.cdtTopLeft.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtTopLeft.CanAutoHide = True
        Me.cdtTopLeft.CanMoveTabs = True
        Me.cdtTopLeft.Controls.Add(Me.cdtpVisFilters)
        Me.cdtTopLeft.Controls.Add(Me.cdtpSelFilters)
        Me.cdtTopLeft.Controls.Add(Me.cdtpHilFilters)
        Me.cdtTopLeft.Controls.Add(Me.cdtpColorFilters)
        Me.cdtTopLeft.HotTrack = True
        Me.cdtTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.cdtTopLeft.MultiLine = True
        Me.cdtTopLeft.Name = "cdtTopLeft"
        Me.cdtTopLeft.SelectedTabBold = True
        Me.cdtTopLeft.ShowCaption = True
        Me.cdtTopLeft.ShowSingleTab = False
        Me.cdtTopLeft.Size = New System.Drawing.Size(380, 490)
        Me.cdtTopLeft.TabIndex = 0
        Me.cdtTopLeft.TabsSpacing = 0
        Me.cdtTopLeft.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpVisFilters
        '
        Me.cdtpVisFilters.CaptionVisible = True
        Me.cdtpVisFilters.Controls.Add(Me.gridVisFilters)
        Me.cdtpVisFilters.Controls.Add(Me.btnClearVisFilters)
        Me.cdtpVisFilters.Location = New System.Drawing.Point(1, 1)
        Me.cdtpVisFilters.Name = "cdtpVisFilters"
        Me.cdtpVisFilters.Size = New System.Drawing.Size(375, 444)
        Me.cdtpVisFilters.TabIndex = 3
        Me.cdtpVisFilters.Text = "Visibility Filters"
        '
        'btnClearVisFilters
        '
        Me.btnClearVisFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearVisFilters.Location = New System.Drawing.Point(0, 421)
        Me.btnClearVisFilters.Name = "btnClearVisFilters"
        Me.btnClearVisFilters.Size = New System.Drawing.Size(375, 23)
        Me.btnClearVisFilters.TabIndex = 5
        Me.btnClearVisFilters.Text = "Clear All Filters"
        Me.btnClearVisFilters.UseVisualStyleBackColor = True
        '
        'cdtpSelFilters
        '
        Me.cdtpSelFilters.CaptionVisible = True
        Me.cdtpSelFilters.Controls.Add(Me.gridSelFilters)
        Me.cdtpSelFilters.Controls.Add(Me.btnClearSelFilters)
        Me.cdtpSelFilters.Location = New System.Drawing.Point(1, 1)
        Me.cdtpSelFilters.Name = "cdtpSelFilters"
        Me.cdtpSelFilters.Size = New System.Drawing.Size(375, 444)
        Me.cdtpSelFilters.TabIndex = 0
        Me.cdtpSelFilters.Text = "Selection Filters"
        '
        'gridSelFilters
        '
        Me.gridSelFilters.AllowDelete = True
        Me.gridSelFilters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSelFilters.AutoClipboard = True
        Me.gridSelFilters.AutoGenerateColumns = False
        Me.gridSelFilters.AutoResize = True
        Me.gridSelFilters.ColumnInfo = "2,1,0,0,0,95,Columns:1{Width:92;Caption:""Selection Filters"";AllowEditing:False;" & _
            "Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridSelFilters.DataSource = Me.IStringIdentifiedBindingSource
        Me.gridSelFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSelFilters.ExtendLastCol = True
        Me.gridSelFilters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridSelFilters.Location = New System.Drawing.Point(0, 20)
        Me.gridSelFilters.Name = "gridSelFilters"
        Me.gridSelFilters.Rows.Count = 1
        Me.gridSelFilters.Rows.DefaultSize = 19
        Me.gridSelFilters.ShowCellLabels = True
        Me.gridSelFilters.Size = New System.Drawing.Size(375, 401)
        Me.gridSelFilters.TabIndex = 6
        '
        'btnClearSelFilters
        '
        Me.btnClearSelFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearSelFilters.Location = New System.Drawing.Point(0, 421)
        Me.btnClearSelFilters.Name = "btnClearSelFilters"
        Me.btnClearSelFilters.Size = New System.Drawing.Size(375, 23)
        Me.btnClearSelFilters.TabIndex = 7
        Me.btnClearSelFilters.Text = "Clear All Removable Filters"
        Me.btnClearSelFilters.UseVisualStyleBackColor = True
        '
        'cdtpHilFilters
        '
        Me.cdtpHilFilters.CaptionVisible = True
        Me.cdtpHilFilters.Controls.Add(Me.gridHilFilters)
        Me.cdtpHilFilters.Controls.Add(Me.btnClearHilFilters)
        Me.cdtpHilFilters.Location = New System.Drawing.Point(1, 1)
        Me.cdtpHilFilters.Name = "cdtpHilFilters"
        Me.cdtpHilFilters.Size = New System.Drawing.Size(375, 444)
        Me.cdtpHilFilters.TabIndex = 1
        Me.cdtpHilFilters.Text = "Highlight Filters"
        '
        'gridHilFilters
        '
        Me.gridHilFilters.AllowDelete = True
        Me.gridHilFilters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridHilFilters.AutoClipboard = True
        Me.gridHilFilters.AutoGenerateColumns = False
        Me.gridHilFilters.AutoResize = True
        Me.gridHilFilters.ColumnInfo = "2,1,0,0,0,95,Columns:1{Width:89;Caption:""Highlight Filters"";AllowEditing:False;" & _
            "Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridHilFilters.DataSource = Me.IStringIdentifiedBindingSource
        Me.gridHilFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHilFilters.ExtendLastCol = True
        Me.gridHilFilters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridHilFilters.Location = New System.Drawing.Point(0, 20)
        Me.gridHilFilters.Name = "gridHilFilters"
        Me.gridHilFilters.Rows.Count = 1
        Me.gridHilFilters.Rows.DefaultSize = 19
        Me.gridHilFilters.ShowCellLabels = True
        Me.gridHilFilters.Size = New System.Drawing.Size(375, 401)
        Me.gridHilFilters.TabIndex = 7
        '
        'btnClearHilFilters
        '
        Me.btnClearHilFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearHilFilters.Location = New System.Drawing.Point(0, 421)
        Me.btnClearHilFilters.Name = "btnClearHilFilters"
        Me.btnClearHilFilters.Size = New System.Drawing.Size(375, 23)
        Me.btnClearHilFilters.TabIndex = 8
        Me.btnClearHilFilters.Text = "Clear All Filters"
        Me.btnClearHilFilters.UseVisualStyleBackColor = True
        '
        'cdtpColorFilters
        '
        Me.cdtpColorFilters.CaptionVisible = True
        Me.cdtpColorFilters.Controls.Add(Me.gridColFilters)
        Me.cdtpColorFilters.Controls.Add(Me.btnClearColorFilters)
        Me.cdtpColorFilters.Location = New System.Drawing.Point(1, 1)
        Me.cdtpColorFilters.Name = "cdtpColorFilters"
        Me.cdtpColorFilters.Size = New System.Drawing.Size(375, 444)
        Me.cdtpColorFilters.TabIndex = 2
        Me.cdtpColorFilters.Text = "Color Filters"
        '
        'gridColFilters
        '
        Me.gridColFilters.AllowDelete = True
        Me.gridColFilters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridColFilters.AutoClipboard = True
        Me.gridColFilters.AutoGenerateColumns = False
        Me.gridColFilters.AutoResize = True
        Me.gridColFilters.ColumnInfo = "2,1,0,0,0,95,Columns:1{Width:72;Caption:""Color Filters"";AllowEditing:False;Sty" & _
            "le:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridColFilters.DataSource = Me.IStringIdentifiedBindingSource
        Me.gridColFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridColFilters.ExtendLastCol = True
        Me.gridColFilters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridColFilters.Location = New System.Drawing.Point(0, 20)
        Me.gridColFilters.Name = "gridColFilters"
        Me.gridColFilters.Rows.Count = 1
        Me.gridColFilters.Rows.DefaultSize = 19
        Me.gridColFilters.ShowCellLabels = True
        Me.gridColFilters.Size = New System.Drawing.Size(375, 401)
        Me.gridColFilters.TabIndex = 10
        '
        'btnClearColorFilters
        '
        Me.btnClearColorFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearColorFilters.Location = New System.Drawing.Point(0, 421)
        Me.btnClearColorFilters.Name = "btnClearColorFilters"
        Me.btnClearColorFilters.Size = New System.Drawing.Size(375, 23)
        Me.btnClearColorFilters.TabIndex = 9
        Me.btnClearColorFilters.Text = "Clear All Removable Filters"
        Me.btnClearColorFilters.UseVisualStyleBackColor = True
        '
        'ccdBottom
        '
        Me.ccdBottom.Controls.Add(Me.cdtBottom)
        Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdBottom.Id = 3
        Me.ccdBottom.Location = New System.Drawing.Point(0, 490)
        Me.ccdBottom.Name = "ccdBottom"
        Me.ccdBottom.Size = New System.Drawing.Size(952, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtBottom.CanAutoHide = True
        Me.cdtBottom.CanMoveTabs = True
        Me.cdtBottom.Controls.Add(Me.cdtpSRIs)
        Me.cdtBottom.HotTrack = True
        Me.cdtBottom.Location = New System.Drawing.Point(0, 0)
        Me.cdtBottom.MultiLine = True
        Me.cdtBottom.Name = "cdtBottom"
        Me.cdtBottom.SelectedTabBold = True
        Me.cdtBottom.ShowCaption = True
        Me.cdtBottom.ShowSingleTab = False
        Me.cdtBottom.Size = New System.Drawing.Size(952, 200)
        Me.cdtBottom.TabIndex = 0
        Me.cdtBottom.TabsSpacing = 0
        Me.cdtBottom.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpSRIs
        '
        Me.cdtpSRIs.CaptionVisible = True
        Me.cdtpSRIs.Controls.Add(Me.gridSRIs)
        Me.cdtpSRIs.Location = New System.Drawing.Point(0, 3)
        Me.cdtpSRIs.Name = "cdtpSRIs"
        Me.cdtpSRIs.Size = New System.Drawing.Size(952, 196)
        Me.cdtpSRIs.TabIndex = 0
        Me.cdtpSRIs.Text = "Result Sets"
        '
        'gridSRIs
        '
        Me.gridSRIs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSRIs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridSRIs.ColumnInfo = resources.GetString("gridSRIs.ColumnInfo")
        Me.gridSRIs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSRIs.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.gridSRIs.ExtendLastCol = True
        Me.gridSRIs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSRIs.Location = New System.Drawing.Point(0, 20)
        Me.gridSRIs.Name = "gridSRIs"
        Me.gridSRIs.Rows.Count = 1
        Me.gridSRIs.Rows.DefaultSize = 19
        Me.gridSRIs.ShowCellLabels = True
        Me.gridSRIs.Size = New System.Drawing.Size(952, 176)
        Me.gridSRIs.StyleInfo = resources.GetString("gridSRIs.StyleInfo")
        Me.gridSRIs.TabIndex = 0
        Me.gridSRIs.Tree.Column = 1
        '
        'ccdRight
        '
        Me.ccdRight.Controls.Add(Me.cdtTopRight)
        Me.ccdRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdRight.Id = 1
        Me.ccdRight.Location = New System.Drawing.Point(952, 0)
        Me.ccdRight.Name = "ccdRight"
        Me.ccdRight.Size = New System.Drawing.Size(394, 690)
        '
        'cdtTopRight
        '
        Me.cdtTopRight.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtTopRight.CanAutoHide = True
        Me.cdtTopRight.CanMoveTabs = True
        Me.cdtTopRight.Controls.Add(Me.cdtpCurrSol)
        Me.cdtTopRight.Controls.Add(Me.cdtpStructures)
        Me.cdtTopRight.Controls.Add(Me.cdtpTimePeriods)
        Me.cdtTopRight.HotTrack = True
        Me.cdtTopRight.Location = New System.Drawing.Point(0, 0)
        Me.cdtTopRight.MultiLine = True
        Me.cdtTopRight.Name = "cdtTopRight"
        Me.cdtTopRight.SelectedTabBold = True
        Me.cdtTopRight.ShowCaption = True
        Me.cdtTopRight.ShowSingleTab = False
        Me.cdtTopRight.Size = New System.Drawing.Size(394, 690)
        Me.cdtTopRight.TabIndex = 2
        Me.cdtTopRight.TabsSpacing = 0
        Me.cdtTopRight.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpCurrSol
        '
        Me.cdtpCurrSol.CaptionVisible = True
        Me.cdtpCurrSol.Controls.Add(Me.panCurrSol)
        Me.cdtpCurrSol.Location = New System.Drawing.Point(4, 1)
        Me.cdtpCurrSol.Name = "cdtpCurrSol"
        Me.cdtpCurrSol.Size = New System.Drawing.Size(389, 665)
        Me.cdtpCurrSol.TabIndex = 0
        Me.cdtpCurrSol.Text = "Current Solution"
        '
        'panCurrSol
        '
        Me.panCurrSol.AutoScroll = True
        Me.panCurrSol.Controls.Add(Me.comboCurrSolConfigNum)
        Me.panCurrSol.Controls.Add(Me.btnFindHighFit)
        Me.panCurrSol.Controls.Add(Me.btnFindClosest2Feas)
        Me.panCurrSol.Controls.Add(Me.labCumViol)
        Me.panCurrSol.Controls.Add(Me.btnClearCurrSol)
        Me.panCurrSol.Controls.Add(Me.txtCumViol)
        Me.panCurrSol.Controls.Add(Me.btnEditManual)
        Me.panCurrSol.Controls.Add(Me.comboCurrSolSRI)
        Me.panCurrSol.Controls.Add(Me.btnMiniMode)
        Me.panCurrSol.Controls.Add(Me.btnWriteWarmStartFile)
        Me.panCurrSol.Controls.Add(Me.comboCurrSolItNum)
        Me.panCurrSol.Controls.Add(Me.labCurrSolSRI)
        Me.panCurrSol.Controls.Add(Me.labCurrSolConfigNum)
        Me.panCurrSol.Controls.Add(Me.labCurrSolItNum)
        Me.panCurrSol.Controls.Add(Me.txtOverallFit)
        Me.panCurrSol.Controls.Add(Me.labOverallFit)
        Me.panCurrSol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panCurrSol.Location = New System.Drawing.Point(0, 20)
        Me.panCurrSol.Name = "panCurrSol"
        Me.panCurrSol.Size = New System.Drawing.Size(389, 645)
        Me.panCurrSol.TabIndex = 11
        '
        'comboCurrSolConfigNum
        '
        Me.comboCurrSolConfigNum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboCurrSolConfigNum.FormattingEnabled = True
        Me.comboCurrSolConfigNum.Location = New System.Drawing.Point(5, 128)
        Me.comboCurrSolConfigNum.Name = "comboCurrSolConfigNum"
        Me.comboCurrSolConfigNum.Size = New System.Drawing.Size(377, 21)
        Me.comboCurrSolConfigNum.TabIndex = 0
        '
        'btnFindHighFit
        '
        Me.btnFindHighFit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFindHighFit.Location = New System.Drawing.Point(6, 268)
        Me.btnFindHighFit.Name = "btnFindHighFit"
        Me.btnFindHighFit.Size = New System.Drawing.Size(377, 23)
        Me.btnFindHighFit.TabIndex = 4
        Me.btnFindHighFit.Text = "Find Highest Overall Fitness Solution"
        Me.btnFindHighFit.UseVisualStyleBackColor = True
        '
        'btnFindClosest2Feas
        '
        Me.btnFindClosest2Feas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFindClosest2Feas.Location = New System.Drawing.Point(6, 291)
        Me.btnFindClosest2Feas.Name = "btnFindClosest2Feas"
        Me.btnFindClosest2Feas.Size = New System.Drawing.Size(377, 23)
        Me.btnFindClosest2Feas.TabIndex = 8
        Me.btnFindClosest2Feas.Text = "Find Closest to Feasible Solution"
        Me.btnFindClosest2Feas.UseVisualStyleBackColor = True
        '
        'labCumViol
        '
        Me.labCumViol.AutoSize = True
        Me.labCumViol.Location = New System.Drawing.Point(6, 212)
        Me.labCumViol.Name = "labCumViol"
        Me.labCumViol.Size = New System.Drawing.Size(165, 13)
        Me.labCumViol.TabIndex = 9
        Me.labCumViol.Text = "Cumulative Limit Violation Amount"
        '
        'btnClearCurrSol
        '
        Me.btnClearCurrSol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearCurrSol.Location = New System.Drawing.Point(6, 314)
        Me.btnClearCurrSol.Name = "btnClearCurrSol"
        Me.btnClearCurrSol.Size = New System.Drawing.Size(377, 23)
        Me.btnClearCurrSol.TabIndex = 2
        Me.btnClearCurrSol.Text = "Clear Current Solution"
        Me.btnClearCurrSol.UseVisualStyleBackColor = True
        '
        'txtCumViol
        '
        Me.txtCumViol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCumViol.BackColor = System.Drawing.SystemColors.Info
        Me.txtCumViol.Location = New System.Drawing.Point(6, 228)
        Me.txtCumViol.Name = "txtCumViol"
        Me.txtCumViol.ReadOnly = True
        Me.txtCumViol.Size = New System.Drawing.Size(376, 20)
        Me.txtCumViol.TabIndex = 10
        '
        'btnEditManual
        '
        Me.btnEditManual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditManual.Location = New System.Drawing.Point(6, 337)
        Me.btnEditManual.Name = "btnEditManual"
        Me.btnEditManual.Size = New System.Drawing.Size(377, 23)
        Me.btnEditManual.TabIndex = 3
        Me.btnEditManual.Text = "Edit Manually"
        Me.btnEditManual.UseVisualStyleBackColor = True
        '
        'comboCurrSolSRI
        '
        Me.comboCurrSolSRI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboCurrSolSRI.FormattingEnabled = True
        Me.comboCurrSolSRI.Location = New System.Drawing.Point(5, 28)
        Me.comboCurrSolSRI.Name = "comboCurrSolSRI"
        Me.comboCurrSolSRI.Size = New System.Drawing.Size(377, 21)
        Me.comboCurrSolSRI.TabIndex = 0
        '
        'btnMiniMode
        '
        Me.btnMiniMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMiniMode.Location = New System.Drawing.Point(6, 446)
        Me.btnMiniMode.Name = "btnMiniMode"
        Me.btnMiniMode.Size = New System.Drawing.Size(377, 23)
        Me.btnMiniMode.TabIndex = 5
        Me.btnMiniMode.Text = "Go To Mini-Mode"
        Me.btnMiniMode.UseVisualStyleBackColor = True
        '
        'btnWriteWarmStartFile
        '
        Me.btnWriteWarmStartFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWriteWarmStartFile.Location = New System.Drawing.Point(6, 360)
        Me.btnWriteWarmStartFile.Name = "btnWriteWarmStartFile"
        Me.btnWriteWarmStartFile.Size = New System.Drawing.Size(377, 23)
        Me.btnWriteWarmStartFile.TabIndex = 5
        Me.btnWriteWarmStartFile.Text = "Write to Warm Start File"
        Me.btnWriteWarmStartFile.UseVisualStyleBackColor = True
        '
        'comboCurrSolItNum
        '
        Me.comboCurrSolItNum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboCurrSolItNum.FormattingEnabled = True
        Me.comboCurrSolItNum.Location = New System.Drawing.Point(6, 75)
        Me.comboCurrSolItNum.Name = "comboCurrSolItNum"
        Me.comboCurrSolItNum.Size = New System.Drawing.Size(377, 21)
        Me.comboCurrSolItNum.TabIndex = 0
        '
        'labCurrSolSRI
        '
        Me.labCurrSolSRI.AutoSize = True
        Me.labCurrSolSRI.Location = New System.Drawing.Point(5, 12)
        Me.labCurrSolSRI.Name = "labCurrSolSRI"
        Me.labCurrSolSRI.Size = New System.Drawing.Size(56, 13)
        Me.labCurrSolSRI.TabIndex = 1
        Me.labCurrSolSRI.Text = "Result Set"
        '
        'labCurrSolConfigNum
        '
        Me.labCurrSolConfigNum.AutoSize = True
        Me.labCurrSolConfigNum.Location = New System.Drawing.Point(6, 108)
        Me.labCurrSolConfigNum.Name = "labCurrSolConfigNum"
        Me.labCurrSolConfigNum.Size = New System.Drawing.Size(79, 13)
        Me.labCurrSolConfigNum.TabIndex = 1
        Me.labCurrSolConfigNum.Text = "Configuration #"
        '
        'labCurrSolItNum
        '
        Me.labCurrSolItNum.AutoSize = True
        Me.labCurrSolItNum.Location = New System.Drawing.Point(6, 59)
        Me.labCurrSolItNum.Name = "labCurrSolItNum"
        Me.labCurrSolItNum.Size = New System.Drawing.Size(55, 13)
        Me.labCurrSolItNum.TabIndex = 1
        Me.labCurrSolItNum.Text = "Iteration #"
        '
        'txtOverallFit
        '
        Me.txtOverallFit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOverallFit.BackColor = System.Drawing.SystemColors.Info
        Me.txtOverallFit.Location = New System.Drawing.Point(6, 177)
        Me.txtOverallFit.Name = "txtOverallFit"
        Me.txtOverallFit.ReadOnly = True
        Me.txtOverallFit.Size = New System.Drawing.Size(376, 20)
        Me.txtOverallFit.TabIndex = 7
        '
        'labOverallFit
        '
        Me.labOverallFit.AutoSize = True
        Me.labOverallFit.Location = New System.Drawing.Point(6, 161)
        Me.labOverallFit.Name = "labOverallFit"
        Me.labOverallFit.Size = New System.Drawing.Size(76, 13)
        Me.labOverallFit.TabIndex = 6
        Me.labOverallFit.Text = "Overall Fitness"
        '
        'cdtpStructures
        '
        Me.cdtpStructures.CaptionVisible = True
        Me.cdtpStructures.Controls.Add(Me.panStructures)
        Me.cdtpStructures.Location = New System.Drawing.Point(4, 1)
        Me.cdtpStructures.Name = "cdtpStructures"
        Me.cdtpStructures.Size = New System.Drawing.Size(389, 665)
        Me.cdtpStructures.TabIndex = 1
        Me.cdtpStructures.Text = "Structures"
        '
        'panStructures
        '
        Me.panStructures.Controls.Add(Me.gridStructures)
        Me.panStructures.Controls.Add(Me.btnChangeStructOrg)
        Me.panStructures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panStructures.Location = New System.Drawing.Point(0, 20)
        Me.panStructures.Name = "panStructures"
        Me.panStructures.Size = New System.Drawing.Size(389, 645)
        Me.panStructures.TabIndex = 2
        '
        'gridStructures
        '
        Me.gridStructures.AutoClipboard = True
        Me.gridStructures.ColumnInfo = "2,1,0,0,0,95,Columns:1{Caption:""Structure"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridStructures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridStructures.ExtendLastCol = True
        Me.gridStructures.Location = New System.Drawing.Point(0, 0)
        Me.gridStructures.Name = "gridStructures"
        Me.gridStructures.Rows.Count = 2
        Me.gridStructures.Rows.DefaultSize = 19
        Me.gridStructures.ShowCellLabels = True
        Me.gridStructures.Size = New System.Drawing.Size(389, 622)
        Me.gridStructures.TabIndex = 0
        Me.gridStructures.Tree.Column = 1
        '
        'btnChangeStructOrg
        '
        Me.btnChangeStructOrg.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnChangeStructOrg.Location = New System.Drawing.Point(0, 622)
        Me.btnChangeStructOrg.Name = "btnChangeStructOrg"
        Me.btnChangeStructOrg.Size = New System.Drawing.Size(389, 23)
        Me.btnChangeStructOrg.TabIndex = 1
        Me.btnChangeStructOrg.Text = "Organize Models by Assignment"
        Me.btnChangeStructOrg.UseVisualStyleBackColor = True
        '
        'cdtpTimePeriods
        '
        Me.cdtpTimePeriods.CaptionVisible = True
        Me.cdtpTimePeriods.Controls.Add(Me.gridTimePeriods)
        Me.cdtpTimePeriods.Location = New System.Drawing.Point(4, 1)
        Me.cdtpTimePeriods.Name = "cdtpTimePeriods"
        Me.cdtpTimePeriods.Size = New System.Drawing.Size(389, 665)
        Me.cdtpTimePeriods.TabIndex = 2
        Me.cdtpTimePeriods.Text = "Time Periods"
        '
        'gridTimePeriods
        '
        Me.gridTimePeriods.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTimePeriods.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridTimePeriods.AutoClipboard = True
        Me.gridTimePeriods.ColumnInfo = "2,1,0,0,0,95,Columns:1{Caption:""Time Periods"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridTimePeriods.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTimePeriods.ExtendLastCol = True
        Me.gridTimePeriods.Location = New System.Drawing.Point(0, 20)
        Me.gridTimePeriods.Name = "gridTimePeriods"
        Me.gridTimePeriods.Rows.Count = 1
        Me.gridTimePeriods.Rows.DefaultSize = 19
        Me.gridTimePeriods.ShowCellLabels = True
        Me.gridTimePeriods.Size = New System.Drawing.Size(389, 645)
        Me.gridTimePeriods.TabIndex = 5
        Me.gridTimePeriods.Tree.Column = 1
        '
        'tsMiniMode
        '
        Me.tsMiniMode.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMiniMode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslID, Me.ToolStripSeparator7, Me.tsLabConfigNum, Me.tsComboConfigNum, Me.ToolStripSeparator4, Me.tsBtnCurrSol, Me.ToolStripSeparator8, Me.tsBtnFindHighFit, Me.tsBtnFindClosestFeas, Me.ToolStripSeparator5, Me.tsBtnEditManually, Me.ToolStripSeparator6, Me.tsBtnFilters, Me.tsBtnResultSets, Me.tsBtnTimePeriods, Me.tsBtnStructures, Me.ToolStripSeparator3, Me.tsBtnFullMode})
        Me.tsMiniMode.Location = New System.Drawing.Point(3, 49)
        Me.tsMiniMode.Name = "tsMiniMode"
        Me.tsMiniMode.Size = New System.Drawing.Size(471, 25)
        Me.tsMiniMode.TabIndex = 2
        '
        'tslID
        '
        Me.tslID.Name = "tslID"
        Me.tslID.Size = New System.Drawing.Size(18, 22)
        Me.tslID.Text = "ID"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'tsLabConfigNum
        '
        Me.tsLabConfigNum.Name = "tsLabConfigNum"
        Me.tsLabConfigNum.Size = New System.Drawing.Size(91, 22)
        Me.tsLabConfigNum.Text = "Configuration #"
        '
        'tsComboConfigNum
        '
        Me.tsComboConfigNum.Name = "tsComboConfigNum"
        Me.tsComboConfigNum.Size = New System.Drawing.Size(75, 25)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsBtnCurrSol
        '
        Me.tsBtnCurrSol.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnCurrSol.Image = My.Resources.Resources.BlueCircle
        Me.tsBtnCurrSol.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnCurrSol.Name = "tsBtnCurrSol"
        Me.tsBtnCurrSol.Size = New System.Drawing.Size(29, 22)
        Me.tsBtnCurrSol.ToolTipText = "Edit the Current Solution"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'tsBtnFindHighFit
        '
        Me.tsBtnFindHighFit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnFindHighFit.Image = CType(resources.GetObject("tsBtnFindHighFit.Image"), System.Drawing.Image)
        Me.tsBtnFindHighFit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnFindHighFit.Name = "tsBtnFindHighFit"
        Me.tsBtnFindHighFit.Size = New System.Drawing.Size(23, 22)
        Me.tsBtnFindHighFit.ToolTipText = "Find Highest Overall Fitness Solution"
        '
        'tsBtnFindClosestFeas
        '
        Me.tsBtnFindClosestFeas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnFindClosestFeas.Image = My.Resources.Resources.FindFeasible
        Me.tsBtnFindClosestFeas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnFindClosestFeas.Name = "tsBtnFindClosestFeas"
        Me.tsBtnFindClosestFeas.Size = New System.Drawing.Size(23, 22)
        Me.tsBtnFindClosestFeas.ToolTipText = "Find Closest to Feasible Solution"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsBtnEditManually
        '
        Me.tsBtnEditManually.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnEditManually.Image = CType(resources.GetObject("tsBtnEditManually.Image"), System.Drawing.Image)
        Me.tsBtnEditManually.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnEditManually.Name = "tsBtnEditManually"
        Me.tsBtnEditManually.Size = New System.Drawing.Size(23, 22)
        Me.tsBtnEditManually.ToolTipText = "Edit Current Solution Manually"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsBtnFilters
        '
        Me.tsBtnFilters.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnFilters.Image = CType(resources.GetObject("tsBtnFilters.Image"), System.Drawing.Image)
        Me.tsBtnFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnFilters.Name = "tsBtnFilters"
        Me.tsBtnFilters.Size = New System.Drawing.Size(29, 22)
        Me.tsBtnFilters.ToolTipText = "Manage All Filters"
        '
        'tsBtnResultSets
        '
        Me.tsBtnResultSets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnResultSets.Image = My.Resources.Resources.Performance
        Me.tsBtnResultSets.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnResultSets.Name = "tsBtnResultSets"
        Me.tsBtnResultSets.Size = New System.Drawing.Size(29, 22)
        Me.tsBtnResultSets.ToolTipText = "Manage Current Result Sets"
        '
        'tsBtnTimePeriods
        '
        Me.tsBtnTimePeriods.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnTimePeriods.Image = CType(resources.GetObject("tsBtnTimePeriods.Image"), System.Drawing.Image)
        Me.tsBtnTimePeriods.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnTimePeriods.Name = "tsBtnTimePeriods"
        Me.tsBtnTimePeriods.Size = New System.Drawing.Size(29, 22)
        Me.tsBtnTimePeriods.ToolTipText = "Manage Visible Time Periods"
        '
        'tsBtnStructures
        '
        Me.tsBtnStructures.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnStructures.Image = CType(resources.GetObject("tsBtnStructures.Image"), System.Drawing.Image)
        Me.tsBtnStructures.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnStructures.Name = "tsBtnStructures"
        Me.tsBtnStructures.Size = New System.Drawing.Size(29, 22)
        Me.tsBtnStructures.ToolTipText = "Manage Visible Structures"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsBtnFullMode
        '
        Me.tsBtnFullMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnFullMode.Image = CType(resources.GetObject("tsBtnFullMode.Image"), System.Drawing.Image)
        Me.tsBtnFullMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnFullMode.Name = "tsBtnFullMode"
        Me.tsBtnFullMode.Size = New System.Drawing.Size(23, 22)
        Me.tsBtnFullMode.ToolTipText = "Switch to Full Mode"
        '
        'frmViewManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1346, 815)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 38)
        Me.Name = "frmViewManager"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Result View Manager Controls"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        CType(Me.gridVisFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IStringIdentifiedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdLeft.ResumeLayout(False)
        CType(Me.cdtTopLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtTopLeft.ResumeLayout(False)
        Me.cdtpVisFilters.ResumeLayout(False)
        Me.cdtpSelFilters.ResumeLayout(False)
        CType(Me.gridSelFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpHilFilters.ResumeLayout(False)
        CType(Me.gridHilFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpColorFilters.ResumeLayout(False)
        CType(Me.gridColFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpSRIs.ResumeLayout(False)
        CType(Me.gridSRIs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdRight.ResumeLayout(False)
        CType(Me.cdtTopRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtTopRight.ResumeLayout(False)
        Me.cdtpCurrSol.ResumeLayout(False)
        Me.panCurrSol.ResumeLayout(False)
        Me.panCurrSol.PerformLayout()
        Me.cdtpStructures.ResumeLayout(False)
        Me.panStructures.ResumeLayout(False)
        CType(Me.gridStructures, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpTimePeriods.ResumeLayout(False)
        CType(Me.gridTimePeriods, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsMiniMode.ResumeLayout(False)
        Me.tsMiniMode.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridVisFilters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents IStringIdentifiedBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents gridTimePeriods As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ccdRight As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents btnClearVisFilters As System.Windows.Forms.Button
    Protected Friend WithEvents btnClearSelFilters As System.Windows.Forms.Button
    Protected Friend WithEvents gridSelFilters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ccdLeft As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtTopRight As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpCurrSol As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtTopLeft As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpSelFilters As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents labCurrSolConfigNum As System.Windows.Forms.Label
    Protected Friend WithEvents labCurrSolSRI As System.Windows.Forms.Label
    Protected Friend WithEvents comboCurrSolConfigNum As System.Windows.Forms.ComboBox
    Protected Friend WithEvents comboCurrSolSRI As System.Windows.Forms.ComboBox
    Protected Friend WithEvents ccdBottom As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtBottom As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpSRIs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridSRIs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpMain1 As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents labCurrSolItNum As System.Windows.Forms.Label
    Protected Friend WithEvents comboCurrSolItNum As System.Windows.Forms.ComboBox
    Protected Friend WithEvents cdtpHilFilters As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridHilFilters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnClearHilFilters As System.Windows.Forms.Button
    Protected Friend WithEvents btnClearCurrSol As System.Windows.Forms.Button
    Protected Friend WithEvents btnEditManual As System.Windows.Forms.Button
    Protected Friend WithEvents btnFindHighFit As System.Windows.Forms.Button
    Protected Friend WithEvents cdtpColorFilters As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents btnClearColorFilters As System.Windows.Forms.Button
    Protected Friend WithEvents gridColFilters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpStructures As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridStructures As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnChangeStructOrg As System.Windows.Forms.Button
    Protected Friend WithEvents btnWriteWarmStartFile As System.Windows.Forms.Button
    Protected Friend WithEvents cdtpVisFilters As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpTimePeriods As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents txtOverallFit As System.Windows.Forms.TextBox
    Protected Friend WithEvents labOverallFit As System.Windows.Forms.Label
    Protected Friend WithEvents btnFindClosest2Feas As System.Windows.Forms.Button
    Protected Friend WithEvents txtCumViol As System.Windows.Forms.TextBox
    Protected Friend WithEvents labCumViol As System.Windows.Forms.Label
    Protected Friend WithEvents tsMiniMode As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsLabConfigNum As System.Windows.Forms.ToolStripLabel
    Protected Friend WithEvents tsComboConfigNum As System.Windows.Forms.ToolStripComboBox
    Protected Friend WithEvents tsBtnFindHighFit As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsBtnFindClosestFeas As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsBtnFilters As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents tsBtnResultSets As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents tsBtnEditManually As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsBtnTimePeriods As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents tsBtnStructures As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents panCurrSol As System.Windows.Forms.Panel
    Protected Friend WithEvents tsBtnFullMode As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents btnMiniMode As System.Windows.Forms.Button
    Protected Friend WithEvents panStructures As System.Windows.Forms.Panel
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tslID As System.Windows.Forms.ToolStripLabel
    Protected Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsBtnCurrSol As System.Windows.Forms.ToolStripDropDownButton

End Class
