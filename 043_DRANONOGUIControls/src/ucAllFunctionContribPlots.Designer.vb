<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAllFunctionContribPlots
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.rbSingleTerm = New System.Windows.Forms.RadioButton()
        Me.rbAllTerms = New System.Windows.Forms.RadioButton()
        Me.labFunctions = New System.Windows.Forms.Label()
        Me.comboFuncs = New System.Windows.Forms.ComboBox()
        Me.FunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tcControls = New System.Windows.Forms.TabControl()
        Me.tpAllTerms = New System.Windows.Forms.TabPage()
        Me.gridDateRanges = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.rbDescending = New System.Windows.Forms.RadioButton()
        Me.labMaxTerms = New System.Windows.Forms.Label()
        Me.txtNumTerms = New System.Windows.Forms.TextBox()
        Me.rbAscending = New System.Windows.Forms.RadioButton()
        Me.tpSingleTerm = New System.Windows.Forms.TabPage()
        Me.gridEqTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tcCharts = New System.Windows.Forms.TabControl()
        Me.tpUnavail = New System.Windows.Forms.TabPage()
        Me.plotUnavail = New DRANONO.GUI.Controls.ucUnavailContribPlot()
        Me.tpDowntime = New System.Windows.Forms.TabPage()
        Me.plotDowntime = New DRANONO.GUI.Controls.ucDowntimeContribPlot()
        Me.tpFailRate = New System.Windows.Forms.TabPage()
        Me.plotFailRate = New DRANONO.GUI.Controls.ucFailureRateContribPlot()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.scControls = New System.Windows.Forms.SplitContainer()
        CType(Me.FunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcControls.SuspendLayout()
        Me.tpAllTerms.SuspendLayout()
        CType(Me.gridDateRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSingleTerm.SuspendLayout()
        CType(Me.gridEqTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcCharts.SuspendLayout()
        Me.tpUnavail.SuspendLayout()
        Me.tpDowntime.SuspendLayout()
        Me.tpFailRate.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        CType(Me.scControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scControls.Panel1.SuspendLayout()
        Me.scControls.Panel2.SuspendLayout()
        Me.scControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbSingleTerm
        '
        Me.rbSingleTerm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbSingleTerm.AutoSize = True
        Me.rbSingleTerm.Location = New System.Drawing.Point(81, 26)
        Me.rbSingleTerm.Name = "rbSingleTerm"
        Me.rbSingleTerm.Size = New System.Drawing.Size(137, 17)
        Me.rbSingleTerm.TabIndex = 10
        Me.rbSingleTerm.TabStop = True
        Me.rbSingleTerm.Text = "Show Single Term Data"
        Me.rbSingleTerm.UseVisualStyleBackColor = True
        '
        'rbAllTerms
        '
        Me.rbAllTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbAllTerms.AutoSize = True
        Me.rbAllTerms.Location = New System.Drawing.Point(81, 3)
        Me.rbAllTerms.Name = "rbAllTerms"
        Me.rbAllTerms.Size = New System.Drawing.Size(119, 17)
        Me.rbAllTerms.TabIndex = 9
        Me.rbAllTerms.TabStop = True
        Me.rbAllTerms.Text = "Show All Term Data"
        Me.rbAllTerms.UseVisualStyleBackColor = True
        '
        'labFunctions
        '
        Me.labFunctions.AutoSize = True
        Me.labFunctions.Location = New System.Drawing.Point(4, 8)
        Me.labFunctions.Name = "labFunctions"
        Me.labFunctions.Size = New System.Drawing.Size(48, 13)
        Me.labFunctions.TabIndex = 17
        Me.labFunctions.Text = "Function"
        '
        'comboFuncs
        '
        Me.comboFuncs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboFuncs.DataSource = Me.FunctionBindingSource
        Me.comboFuncs.FormattingEnabled = True
        Me.comboFuncs.Location = New System.Drawing.Point(58, 5)
        Me.comboFuncs.MaxDropDownItems = 100
        Me.comboFuncs.Name = "comboFuncs"
        Me.comboFuncs.Size = New System.Drawing.Size(780, 21)
        Me.comboFuncs.TabIndex = 16
        '
        'FunctionBindingSource
        '
        Me.FunctionBindingSource.DataSource = GetType(DRANONO.Function)
        '
        'tcControls
        '
        Me.tcControls.Controls.Add(Me.tpAllTerms)
        Me.tcControls.Controls.Add(Me.tpSingleTerm)
        Me.tcControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcControls.Location = New System.Drawing.Point(0, 0)
        Me.tcControls.Name = "tcControls"
        Me.tcControls.SelectedIndex = 0
        Me.tcControls.Size = New System.Drawing.Size(316, 452)
        Me.tcControls.TabIndex = 11
        '
        'tpAllTerms
        '
        Me.tpAllTerms.Controls.Add(Me.gridDateRanges)
        Me.tpAllTerms.Controls.Add(Me.rbDescending)
        Me.tpAllTerms.Controls.Add(Me.labMaxTerms)
        Me.tpAllTerms.Controls.Add(Me.txtNumTerms)
        Me.tpAllTerms.Controls.Add(Me.rbAscending)
        Me.tpAllTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpAllTerms.Name = "tpAllTerms"
        Me.tpAllTerms.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAllTerms.Size = New System.Drawing.Size(308, 426)
        Me.tpAllTerms.TabIndex = 0
        Me.tpAllTerms.Text = "All Terms"
        Me.tpAllTerms.UseVisualStyleBackColor = True
        '
        'gridDateRanges
        '
        Me.gridDateRanges.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDateRanges.AllowEditing = False
        Me.gridDateRanges.AllowFiltering = True
        Me.gridDateRanges.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridDateRanges.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridDateRanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridDateRanges.AutoClipboard = True
        Me.gridDateRanges.AutoGenerateColumns = False
        Me.gridDateRanges.ColumnInfo = "1,0,0,0,0,85,Columns:0{Name:""DateRanges"";Caption:""Date Ranges"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridDateRanges.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.UseMnemonicKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.EditOnRequest), C1.Win.C1FlexGrid.EditFlags)
        Me.gridDateRanges.ExtendLastCol = True
        Me.gridDateRanges.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridDateRanges.Location = New System.Drawing.Point(2, 63)
        Me.gridDateRanges.Name = "gridDateRanges"
        Me.gridDateRanges.Rows.Count = 1
        Me.gridDateRanges.Rows.DefaultSize = 17
        Me.gridDateRanges.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridDateRanges.Size = New System.Drawing.Size(303, 360)
        Me.gridDateRanges.TabIndex = 0
        '
        'rbDescending
        '
        Me.rbDescending.AutoSize = True
        Me.rbDescending.BackColor = System.Drawing.Color.Transparent
        Me.rbDescending.Location = New System.Drawing.Point(82, 40)
        Me.rbDescending.Name = "rbDescending"
        Me.rbDescending.Size = New System.Drawing.Size(77, 17)
        Me.rbDescending.TabIndex = 4
        Me.rbDescending.TabStop = True
        Me.rbDescending.Text = "Decending"
        Me.rbDescending.UseVisualStyleBackColor = False
        '
        'labMaxTerms
        '
        Me.labMaxTerms.AutoSize = True
        Me.labMaxTerms.BackColor = System.Drawing.Color.Transparent
        Me.labMaxTerms.Location = New System.Drawing.Point(1, 14)
        Me.labMaxTerms.Name = "labMaxTerms"
        Me.labMaxTerms.Size = New System.Drawing.Size(95, 13)
        Me.labMaxTerms.TabIndex = 2
        Me.labMaxTerms.Text = "Max Shown Terms"
        '
        'txtNumTerms
        '
        Me.txtNumTerms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumTerms.Location = New System.Drawing.Point(102, 11)
        Me.txtNumTerms.Name = "txtNumTerms"
        Me.txtNumTerms.Size = New System.Drawing.Size(200, 20)
        Me.txtNumTerms.TabIndex = 1
        '
        'rbAscending
        '
        Me.rbAscending.AutoSize = True
        Me.rbAscending.BackColor = System.Drawing.Color.Transparent
        Me.rbAscending.Location = New System.Drawing.Point(4, 40)
        Me.rbAscending.Name = "rbAscending"
        Me.rbAscending.Size = New System.Drawing.Size(75, 17)
        Me.rbAscending.TabIndex = 3
        Me.rbAscending.TabStop = True
        Me.rbAscending.Text = "Ascending"
        Me.rbAscending.UseVisualStyleBackColor = False
        '
        'tpSingleTerm
        '
        Me.tpSingleTerm.Controls.Add(Me.gridEqTerms)
        Me.tpSingleTerm.Location = New System.Drawing.Point(4, 22)
        Me.tpSingleTerm.Name = "tpSingleTerm"
        Me.tpSingleTerm.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSingleTerm.Size = New System.Drawing.Size(162, 413)
        Me.tpSingleTerm.TabIndex = 1
        Me.tpSingleTerm.Text = "Single Term"
        Me.tpSingleTerm.UseVisualStyleBackColor = True
        '
        'gridEqTerms
        '
        Me.gridEqTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEqTerms.AllowEditing = False
        Me.gridEqTerms.AllowFiltering = True
        Me.gridEqTerms.AutoClipboard = True
        Me.gridEqTerms.AutoGenerateColumns = False
        Me.gridEqTerms.ColumnInfo = "1,0,0,0,0,85,Columns:0{Name:""EqTerms"";Caption:""Equation Terms"";Style:""Font:Microso" &
            "ft Sans Serif, 8.25pt;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridEqTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEqTerms.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.UseMnemonicKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.EditOnRequest), C1.Win.C1FlexGrid.EditFlags)
        Me.gridEqTerms.ExtendLastCol = True
        Me.gridEqTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridEqTerms.Location = New System.Drawing.Point(3, 3)
        Me.gridEqTerms.Name = "gridEqTerms"
        Me.gridEqTerms.Rows.Count = 1
        Me.gridEqTerms.Rows.DefaultSize = 17
        Me.gridEqTerms.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridEqTerms.Size = New System.Drawing.Size(156, 407)
        Me.gridEqTerms.TabIndex = 0
        '
        'tcCharts
        '
        Me.tcCharts.Controls.Add(Me.tpUnavail)
        Me.tcCharts.Controls.Add(Me.tpDowntime)
        Me.tcCharts.Controls.Add(Me.tpFailRate)
        Me.tcCharts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcCharts.Location = New System.Drawing.Point(0, 0)
        Me.tcCharts.Name = "tcCharts"
        Me.tcCharts.SelectedIndex = 0
        Me.tcCharts.Size = New System.Drawing.Size(518, 507)
        Me.tcCharts.TabIndex = 15
        '
        'tpUnavail
        '
        Me.tpUnavail.Controls.Add(Me.plotUnavail)
        Me.tpUnavail.Location = New System.Drawing.Point(4, 22)
        Me.tpUnavail.Name = "tpUnavail"
        Me.tpUnavail.Padding = New System.Windows.Forms.Padding(3)
        Me.tpUnavail.Size = New System.Drawing.Size(510, 481)
        Me.tpUnavail.TabIndex = 0
        Me.tpUnavail.Text = "Unavailability"
        Me.tpUnavail.UseVisualStyleBackColor = True
        '
        'plotUnavail
        '
        Me.plotUnavail.AllowMaxTermsControl = False
        Me.plotUnavail.AllowSortControl = False
        Me.plotUnavail.CurrentDateRange = Nothing
        Me.plotUnavail.CurrentTerm = Nothing
        Me.plotUnavail.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
        Me.plotUnavail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.plotUnavail.Function = Nothing
        Me.plotUnavail.Location = New System.Drawing.Point(3, 3)
        Me.plotUnavail.MaxShownTerms = -1
        Me.plotUnavail.Name = "plotUnavail"
        Me.plotUnavail.ShowBaseline = True
        Me.plotUnavail.ShowControls = False
        Me.plotUnavail.Size = New System.Drawing.Size(504, 475)
        Me.plotUnavail.SortDirection = System.ComponentModel.ListSortDirection.Descending
        Me.plotUnavail.TabIndex = 0
        Me.plotUnavail.UpgradeConfiguration = Nothing
        '
        'tpDowntime
        '
        Me.tpDowntime.Controls.Add(Me.plotDowntime)
        Me.tpDowntime.Location = New System.Drawing.Point(4, 22)
        Me.tpDowntime.Name = "tpDowntime"
        Me.tpDowntime.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDowntime.Size = New System.Drawing.Size(653, 481)
        Me.tpDowntime.TabIndex = 1
        Me.tpDowntime.Text = "Downtime"
        Me.tpDowntime.UseVisualStyleBackColor = True
        '
        'plotDowntime
        '
        Me.plotDowntime.AllowMaxTermsControl = False
        Me.plotDowntime.AllowSortControl = False
        Me.plotDowntime.CurrentDateRange = Nothing
        Me.plotDowntime.CurrentTerm = Nothing
        Me.plotDowntime.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
        Me.plotDowntime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.plotDowntime.Function = Nothing
        Me.plotDowntime.Location = New System.Drawing.Point(3, 3)
        Me.plotDowntime.MaxShownTerms = -1
        Me.plotDowntime.Name = "plotDowntime"
        Me.plotDowntime.ShowBaseline = True
        Me.plotDowntime.ShowControls = False
        Me.plotDowntime.Size = New System.Drawing.Size(647, 475)
        Me.plotDowntime.SortDirection = System.ComponentModel.ListSortDirection.Descending
        Me.plotDowntime.TabIndex = 0
        Me.plotDowntime.UpgradeConfiguration = Nothing
        '
        'tpFailRate
        '
        Me.tpFailRate.Controls.Add(Me.plotFailRate)
        Me.tpFailRate.Location = New System.Drawing.Point(4, 22)
        Me.tpFailRate.Name = "tpFailRate"
        Me.tpFailRate.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFailRate.Size = New System.Drawing.Size(653, 481)
        Me.tpFailRate.TabIndex = 2
        Me.tpFailRate.Text = "Failure Rate"
        Me.tpFailRate.UseVisualStyleBackColor = True
        '
        'plotFailRate
        '
        Me.plotFailRate.AllowMaxTermsControl = False
        Me.plotFailRate.AllowSortControl = False
        Me.plotFailRate.CurrentDateRange = Nothing
        Me.plotFailRate.CurrentTerm = Nothing
        Me.plotFailRate.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
        Me.plotFailRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.plotFailRate.Function = Nothing
        Me.plotFailRate.Location = New System.Drawing.Point(3, 3)
        Me.plotFailRate.MaxShownTerms = -1
        Me.plotFailRate.Name = "plotFailRate"
        Me.plotFailRate.ShowBaseline = True
        Me.plotFailRate.ShowControls = False
        Me.plotFailRate.Size = New System.Drawing.Size(647, 475)
        Me.plotFailRate.SortDirection = System.ComponentModel.ListSortDirection.Descending
        Me.plotFailRate.TabIndex = 0
        Me.plotFailRate.UpgradeConfiguration = Nothing
        '
        'scMain
        '
        Me.scMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scMain.Location = New System.Drawing.Point(0, 32)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.tcCharts)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.scControls)
        Me.scMain.Size = New System.Drawing.Size(838, 507)
        Me.scMain.SplitterDistance = 518
        Me.scMain.TabIndex = 18
        '
        'scControls
        '
        Me.scControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scControls.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scControls.IsSplitterFixed = True
        Me.scControls.Location = New System.Drawing.Point(0, 0)
        Me.scControls.Name = "scControls"
        Me.scControls.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scControls.Panel1
        '
        Me.scControls.Panel1.Controls.Add(Me.rbAllTerms)
        Me.scControls.Panel1.Controls.Add(Me.rbSingleTerm)
        '
        'scControls.Panel2
        '
        Me.scControls.Panel2.Controls.Add(Me.tcControls)
        Me.scControls.Size = New System.Drawing.Size(316, 507)
        Me.scControls.SplitterDistance = 51
        Me.scControls.TabIndex = 0
        '
        'ucAllFunctionContribPlots
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.labFunctions)
        Me.Controls.Add(Me.comboFuncs)
        Me.Name = "ucAllFunctionContribPlots"
        Me.Size = New System.Drawing.Size(841, 542)
        CType(Me.FunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcControls.ResumeLayout(False)
        Me.tpAllTerms.ResumeLayout(False)
        Me.tpAllTerms.PerformLayout()
        CType(Me.gridDateRanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSingleTerm.ResumeLayout(False)
        CType(Me.gridEqTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcCharts.ResumeLayout(False)
        Me.tpUnavail.ResumeLayout(False)
        Me.tpDowntime.ResumeLayout(False)
        Me.tpFailRate.ResumeLayout(False)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.scControls.Panel1.ResumeLayout(False)
        Me.scControls.Panel1.PerformLayout()
        Me.scControls.Panel2.ResumeLayout(False)
        CType(Me.scControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scControls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents rbSingleTerm As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbAllTerms As System.Windows.Forms.RadioButton
    Protected Friend WithEvents labFunctions As System.Windows.Forms.Label
    Protected Friend WithEvents comboFuncs As System.Windows.Forms.ComboBox
    Protected Friend WithEvents tcControls As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpAllTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridDateRanges As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents rbDescending As System.Windows.Forms.RadioButton
    Protected Friend WithEvents labMaxTerms As System.Windows.Forms.Label
    Protected Friend WithEvents txtNumTerms As System.Windows.Forms.TextBox
    Protected Friend WithEvents rbAscending As System.Windows.Forms.RadioButton
    Protected Friend WithEvents tpSingleTerm As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridEqTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tcCharts As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpUnavail As System.Windows.Forms.TabPage
    Protected Friend WithEvents plotUnavail As DRANONO.GUI.Controls.ucUnavailContribPlot
    Protected Friend WithEvents tpDowntime As System.Windows.Forms.TabPage
    Protected Friend WithEvents plotDowntime As DRANONO.GUI.Controls.ucDowntimeContribPlot
    Protected Friend WithEvents tpFailRate As System.Windows.Forms.TabPage
    Protected Friend WithEvents plotFailRate As ucFailureRateContribPlot
    Protected Friend WithEvents FunctionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents scControls As System.Windows.Forms.SplitContainer
End Class
