<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFctnContribPlot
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFctnContribPlot))
        Me.labMaxTerms = New System.Windows.Forms.Label()
        Me.txtNumTerms = New System.Windows.Forms.TextBox()
        Me.rbDescending = New System.Windows.Forms.RadioButton()
        Me.rbAscending = New System.Windows.Forms.RadioButton()
        Me.gridDateRanges = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.rbAllTerms = New System.Windows.Forms.RadioButton()
        Me.rbSingleTerm = New System.Windows.Forms.RadioButton()
        Me.tcControls = New System.Windows.Forms.TabControl()
        Me.tpAllTerms = New System.Windows.Forms.TabPage()
        Me.tpSingleTerm = New System.Windows.Forms.TabPage()
        Me.gridEqTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.chrtContribs = New C1.Win.C1Chart.C1Chart()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.scControls = New System.Windows.Forms.SplitContainer()
        CType(Me.gridDateRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcControls.SuspendLayout
        Me.tpAllTerms.SuspendLayout
        Me.tpSingleTerm.SuspendLayout
        CType(Me.gridEqTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chrtContribs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout
        Me.scMain.Panel2.SuspendLayout
        Me.scMain.SuspendLayout
        CType(Me.scControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scControls.Panel1.SuspendLayout
        Me.scControls.Panel2.SuspendLayout
        Me.scControls.SuspendLayout
        Me.SuspendLayout
        '
        'labMaxTerms
        '
        Me.labMaxTerms.AutoSize = true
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
        Me.txtNumTerms.Size = New System.Drawing.Size(170, 20)
        Me.txtNumTerms.TabIndex = 1
        '
        'rbDescending
        '
        Me.rbDescending.AutoSize = true
        Me.rbDescending.BackColor = System.Drawing.Color.Transparent
        Me.rbDescending.Location = New System.Drawing.Point(82, 40)
        Me.rbDescending.Name = "rbDescending"
        Me.rbDescending.Size = New System.Drawing.Size(77, 17)
        Me.rbDescending.TabIndex = 4
        Me.rbDescending.TabStop = true
        Me.rbDescending.Text = "Decending"
        Me.rbDescending.UseVisualStyleBackColor = false
        '
        'rbAscending
        '
        Me.rbAscending.AutoSize = true
        Me.rbAscending.BackColor = System.Drawing.Color.Transparent
        Me.rbAscending.Location = New System.Drawing.Point(4, 40)
        Me.rbAscending.Name = "rbAscending"
        Me.rbAscending.Size = New System.Drawing.Size(75, 17)
        Me.rbAscending.TabIndex = 3
        Me.rbAscending.TabStop = true
        Me.rbAscending.Text = "Ascending"
        Me.rbAscending.UseVisualStyleBackColor = false
        '
        'gridDateRanges
        '
        Me.gridDateRanges.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDateRanges.AllowEditing = false
        Me.gridDateRanges.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridDateRanges.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridDateRanges.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridDateRanges.AutoClipboard = true
        Me.gridDateRanges.AutoGenerateColumns = false
        Me.gridDateRanges.ColumnInfo = "1,0,0,0,0,85,Columns:0{Name:""DateRanges"";Caption:""Date Ranges"";}"&Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridDateRanges.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridDateRanges.ExtendLastCol = true
        Me.gridDateRanges.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridDateRanges.Location = New System.Drawing.Point(2, 63)
        Me.gridDateRanges.Name = "gridDateRanges"
        Me.gridDateRanges.Rows.Count = 1
        Me.gridDateRanges.Rows.DefaultSize = 17
        Me.gridDateRanges.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridDateRanges.Size = New System.Drawing.Size(273, 359)
        Me.gridDateRanges.TabIndex = 0
        '
        'rbAllTerms
        '
        Me.rbAllTerms.AutoSize = true
        Me.rbAllTerms.Location = New System.Drawing.Point(5, 3)
        Me.rbAllTerms.Name = "rbAllTerms"
        Me.rbAllTerms.Size = New System.Drawing.Size(119, 17)
        Me.rbAllTerms.TabIndex = 6
        Me.rbAllTerms.TabStop = true
        Me.rbAllTerms.Text = "Show All Term Data"
        Me.rbAllTerms.UseVisualStyleBackColor = true
        '
        'rbSingleTerm
        '
        Me.rbSingleTerm.AutoSize = true
        Me.rbSingleTerm.Location = New System.Drawing.Point(5, 26)
        Me.rbSingleTerm.Name = "rbSingleTerm"
        Me.rbSingleTerm.Size = New System.Drawing.Size(137, 17)
        Me.rbSingleTerm.TabIndex = 7
        Me.rbSingleTerm.TabStop = true
        Me.rbSingleTerm.Text = "Show Single Term Data"
        Me.rbSingleTerm.UseVisualStyleBackColor = true
        '
        'tcControls
        '
        Me.tcControls.Controls.Add(Me.tpAllTerms)
        Me.tcControls.Controls.Add(Me.tpSingleTerm)
        Me.tcControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcControls.Location = New System.Drawing.Point(0, 0)
        Me.tcControls.Name = "tcControls"
        Me.tcControls.SelectedIndex = 0
        Me.tcControls.Size = New System.Drawing.Size(286, 451)
        Me.tcControls.TabIndex = 8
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
        Me.tpAllTerms.Size = New System.Drawing.Size(278, 425)
        Me.tpAllTerms.TabIndex = 0
        Me.tpAllTerms.Text = "All Terms"
        Me.tpAllTerms.UseVisualStyleBackColor = true
        '
        'tpSingleTerm
        '
        Me.tpSingleTerm.Controls.Add(Me.gridEqTerms)
        Me.tpSingleTerm.Location = New System.Drawing.Point(4, 22)
        Me.tpSingleTerm.Name = "tpSingleTerm"
        Me.tpSingleTerm.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSingleTerm.Size = New System.Drawing.Size(234, 425)
        Me.tpSingleTerm.TabIndex = 1
        Me.tpSingleTerm.Text = "Single Term"
        Me.tpSingleTerm.UseVisualStyleBackColor = true
        '
        'gridEqTerms
        '
        Me.gridEqTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEqTerms.AllowEditing = false
        Me.gridEqTerms.AutoClipboard = true
        Me.gridEqTerms.AutoGenerateColumns = false
        Me.gridEqTerms.ColumnInfo = "1,0,0,0,0,85,Columns:0{Name:""EqTerms"";Caption:""Equation Terms"";Style:""Font:Mi"& _
    "crosoft Sans Serif, 8.25pt;"";}"&Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridEqTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEqTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridEqTerms.ExtendLastCol = true
        Me.gridEqTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridEqTerms.Location = New System.Drawing.Point(3, 3)
        Me.gridEqTerms.Name = "gridEqTerms"
        Me.gridEqTerms.Rows.Count = 1
        Me.gridEqTerms.Rows.DefaultSize = 17
        Me.gridEqTerms.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridEqTerms.Size = New System.Drawing.Size(228, 419)
        Me.gridEqTerms.TabIndex = 0
        '
        'chrtContribs
        '
        Me.chrtContribs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtContribs.Location = New System.Drawing.Point(0, 0)
        Me.chrtContribs.Name = "chrtContribs"
        Me.chrtContribs.PropBag = resources.GetString("chrtContribs.PropBag")
        Me.chrtContribs.Size = New System.Drawing.Size(659, 505)
        Me.chrtContribs.TabIndex = 10
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.chrtContribs)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.scControls)
        Me.scMain.Size = New System.Drawing.Size(949, 505)
        Me.scMain.SplitterDistance = 659
        Me.scMain.TabIndex = 14
        '
        'scControls
        '
        Me.scControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scControls.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scControls.IsSplitterFixed = true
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
        Me.scControls.Size = New System.Drawing.Size(286, 505)
        Me.scControls.TabIndex = 9
        '
        'ucFctnContribPlot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.scMain)
        Me.Name = "ucFctnContribPlot"
        Me.Size = New System.Drawing.Size(949, 505)
        CType(Me.gridDateRanges, System.ComponentModel.ISupportInitialize).EndInit
        Me.tcControls.ResumeLayout(false)
        Me.tpAllTerms.ResumeLayout(false)
        Me.tpAllTerms.PerformLayout
        Me.tpSingleTerm.ResumeLayout(false)
        CType(Me.gridEqTerms, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.chrtContribs, System.ComponentModel.ISupportInitialize).EndInit
        Me.scMain.Panel1.ResumeLayout(false)
        Me.scMain.Panel2.ResumeLayout(false)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit
        Me.scMain.ResumeLayout(false)
        Me.scControls.Panel1.ResumeLayout(false)
        Me.scControls.Panel1.PerformLayout
        Me.scControls.Panel2.ResumeLayout(false)
        CType(Me.scControls, System.ComponentModel.ISupportInitialize).EndInit
        Me.scControls.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Protected Friend WithEvents txtNumTerms As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMaxTerms As System.Windows.Forms.Label
    Protected Friend WithEvents rbDescending As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbAscending As System.Windows.Forms.RadioButton
    Protected Friend WithEvents gridDateRanges As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents rbAllTerms As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSingleTerm As System.Windows.Forms.RadioButton
    Protected Friend WithEvents tcControls As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpAllTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpSingleTerm As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridEqTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents chrtContribs As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents scControls As System.Windows.Forms.SplitContainer

End Class
