Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1SplitContainer
Imports ChartFX.WinForms
Imports C1.Win.C1SuperTooltip
Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucHydroResource
    Inherits MDTUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim SeriesAttributes2 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
        Dim TitleDockable7 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable()
        Me.tierGridColumnContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RenameColHeaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.gridData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.HydroDataRowBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspTiers = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.comboPeriodUnits = New System.Windows.Forms.ComboBox()
        Me.HydroResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtPeriod = New System.Windows.Forms.TextBox()
        Me.comboIntervalUnits = New System.Windows.Forms.ComboBox()
        Me.labPeriod = New System.Windows.Forms.Label()
        Me.txtInterval = New System.Windows.Forms.TextBox()
        Me.labInterval = New System.Windows.Forms.Label()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.chrtRecData = New ChartFX.WinForms.Chart()
        Me.cspDataBtns = New System.Windows.Forms.Panel()
        Me.btnSaveData = New System.Windows.Forms.Button()
        Me.cddcGenData = New C1.Win.C1Input.C1DropDownControl()
        Me.btnImportCsv = New System.Windows.Forms.Button()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.tierGridColumnContextMenu.SuspendLayout()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HydroDataRowBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspTiers.SuspendLayout()
        CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspData.SuspendLayout()
        CType(Me.chrtRecData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspDataBtns.SuspendLayout()
        CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tierGridColumnContextMenu
        '
        Me.tierGridColumnContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameColHeaderToolStripMenuItem, Me.ToolStripSeparator1})
        Me.tierGridColumnContextMenu.Name = "tierGridColumnContextMenu"
        Me.tierGridColumnContextMenu.Size = New System.Drawing.Size(195, 32)
        '
        'RenameColHeaderToolStripMenuItem
        '
        Me.RenameColHeaderToolStripMenuItem.Name = "RenameColHeaderToolStripMenuItem"
        Me.RenameColHeaderToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.RenameColHeaderToolStripMenuItem.Text = "Change Tier Number..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(191, 6)
        '
        'gridData
        '
        Me.gridData.AllowAddNew = True
        Me.gridData.AllowDelete = True
        Me.gridData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridData.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridData.AutoClipboard = True
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.gridData.ColumnInfo = "2,1,1,0,0,95,Columns:0{Width:50;Style:""Font:Microsoft Sans Serif, 8.25pt;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""TimePeriod"";Caption:""Time " & _
    "Period"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridData.DataSource = Me.HydroDataRowBindingSource
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Left
        Me.gridData.Location = New System.Drawing.Point(0, 31)
        Me.gridData.Name = "gridData"
        Me.gridData.Rows.Count = 1
        Me.gridData.Rows.DefaultSize = 19
        Me.gridData.Size = New System.Drawing.Size(279, 609)
        Me.gridData.TabIndex = 19
        '
        'HydroDataRowBindingSource
        '
        Me.HydroDataRowBindingSource.DataSource = GetType(MDT.GUI.ucHydroResource.HydroDataRow)
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 0)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspTiers)
        Me.cscMain.Panels.Add(Me.cspData)
        Me.cscMain.Size = New System.Drawing.Size(969, 726)
        Me.cscMain.TabIndex = 9
        '
        'cspTiers
        '
        Me.cspTiers.Collapsible = True
        Me.cspTiers.Controls.Add(Me.comboPeriodUnits)
        Me.cspTiers.Controls.Add(Me.txtPeriod)
        Me.cspTiers.Controls.Add(Me.comboIntervalUnits)
        Me.cspTiers.Controls.Add(Me.labPeriod)
        Me.cspTiers.Controls.Add(Me.txtInterval)
        Me.cspTiers.Controls.Add(Me.labInterval)
        Me.cspTiers.Height = 85
        Me.cspTiers.KeepRelativeSize = False
        Me.cspTiers.Location = New System.Drawing.Point(0, 21)
        Me.cspTiers.MinHeight = 85
        Me.cspTiers.Name = "cspTiers"
        Me.cspTiers.Resizable = False
        Me.cspTiers.Size = New System.Drawing.Size(969, 57)
        Me.cspTiers.SizeRatio = 11.724R
        Me.cspTiers.TabIndex = 0
        Me.cspTiers.Text = "Time Information"
        '
        'comboPeriodUnits
        '
        Me.comboPeriodUnits.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.HydroResourceBindingSource, "PeriodUnits", True))
        Me.comboPeriodUnits.FormattingEnabled = True
        Me.comboPeriodUnits.Location = New System.Drawing.Point(173, 29)
        Me.comboPeriodUnits.Name = "comboPeriodUnits"
        Me.comboPeriodUnits.Size = New System.Drawing.Size(106, 21)
        Me.comboPeriodUnits.TabIndex = 7
        '
        'HydroResourceBindingSource
        '
        Me.HydroResourceBindingSource.DataSource = GetType(MDT.HydroResource)
        '
        'txtPeriod
        '
        Me.txtPeriod.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.HydroResourceBindingSource, "Period", True))
        Me.txtPeriod.Location = New System.Drawing.Point(61, 29)
        Me.txtPeriod.Name = "txtPeriod"
        Me.txtPeriod.Size = New System.Drawing.Size(80, 20)
        Me.txtPeriod.TabIndex = 5
        '
        'comboIntervalUnits
        '
        Me.comboIntervalUnits.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.HydroResourceBindingSource, "IntervalUnits", True))
        Me.comboIntervalUnits.FormattingEnabled = True
        Me.comboIntervalUnits.Location = New System.Drawing.Point(173, 3)
        Me.comboIntervalUnits.Name = "comboIntervalUnits"
        Me.comboIntervalUnits.Size = New System.Drawing.Size(106, 21)
        Me.comboIntervalUnits.TabIndex = 8
        '
        'labPeriod
        '
        Me.labPeriod.AutoSize = True
        Me.labPeriod.Location = New System.Drawing.Point(10, 32)
        Me.labPeriod.Name = "labPeriod"
        Me.labPeriod.Size = New System.Drawing.Size(40, 13)
        Me.labPeriod.TabIndex = 3
        Me.labPeriod.Text = "Period:"
        Me.toolTip.SetToolTip(Me.labPeriod, "The amount of time between data samples")
        '
        'txtInterval
        '
        Me.txtInterval.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.HydroResourceBindingSource, "Interval", True))
        Me.txtInterval.Location = New System.Drawing.Point(61, 3)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(80, 20)
        Me.txtInterval.TabIndex = 6
        '
        'labInterval
        '
        Me.labInterval.AutoSize = True
        Me.labInterval.Location = New System.Drawing.Point(10, 6)
        Me.labInterval.Name = "labInterval"
        Me.labInterval.Size = New System.Drawing.Size(45, 13)
        Me.labInterval.TabIndex = 4
        Me.labInterval.Text = "Interval:"
        Me.toolTip.SetToolTip(Me.labInterval, "The total time over which samples are provided")
        '
        'cspData
        '
        Me.cspData.Controls.Add(Me.chrtRecData)
        Me.cspData.Controls.Add(Me.gridData)
        Me.cspData.Controls.Add(Me.cspDataBtns)
        Me.cspData.Height = 640
        Me.cspData.Location = New System.Drawing.Point(0, 86)
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(969, 640)
        Me.cspData.TabIndex = 1
        '
        'chrtRecData
        '
        Me.chrtRecData.AxisX.Title.Text = "Time"
        Me.chrtRecData.AxisY.Title.Text = "Solar Resource Values"
        Me.chrtRecData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtRecData.LegendBox.Visible = False
        Me.chrtRecData.Location = New System.Drawing.Point(279, 31)
        Me.chrtRecData.Name = "chrtRecData"
        Me.chrtRecData.RandomData.Series = 1
        SeriesAttributes2.Text = "Solar Resource Data"
        Me.chrtRecData.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes2})
        Me.chrtRecData.Size = New System.Drawing.Size(690, 609)
        Me.chrtRecData.TabIndex = 20
        TitleDockable7.Text = "Solar Data"
        Me.chrtRecData.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {TitleDockable7})
        '
        'cspDataBtns
        '
        Me.cspDataBtns.Controls.Add(Me.btnSaveData)
        Me.cspDataBtns.Controls.Add(Me.cddcGenData)
        Me.cspDataBtns.Controls.Add(Me.btnImportCsv)
        Me.cspDataBtns.Dock = System.Windows.Forms.DockStyle.Top
        Me.cspDataBtns.Location = New System.Drawing.Point(0, 0)
        Me.cspDataBtns.Name = "cspDataBtns"
        Me.cspDataBtns.Size = New System.Drawing.Size(969, 31)
        Me.cspDataBtns.TabIndex = 2
        '
        'btnSaveData
        '
        Me.btnSaveData.Location = New System.Drawing.Point(368, 5)
        Me.btnSaveData.Name = "btnSaveData"
        Me.btnSaveData.Size = New System.Drawing.Size(111, 23)
        Me.btnSaveData.TabIndex = 7
        Me.btnSaveData.Text = "Save Data Profile"
        Me.btnSaveData.UseVisualStyleBackColor = True
        '
        'cddcGenData
        '
        Me.cddcGenData.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcGenData.Location = New System.Drawing.Point(105, 7)
        Me.cddcGenData.Name = "cddcGenData"
        Me.cddcGenData.Size = New System.Drawing.Size(113, 18)
        Me.cddcGenData.TabIndex = 3
        Me.cddcGenData.Tag = Nothing
        Me.cddcGenData.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'btnImportCsv
        '
        Me.btnImportCsv.Location = New System.Drawing.Point(3, 4)
        Me.btnImportCsv.Name = "btnImportCsv"
        Me.btnImportCsv.Size = New System.Drawing.Size(96, 23)
        Me.btnImportCsv.TabIndex = 0
        Me.btnImportCsv.Text = "Import CSV File..."
        Me.btnImportCsv.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 500000
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucHydroResource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscMain)
        Me.Name = "ucHydroResource"
        Me.Size = New System.Drawing.Size(969, 726)
        Me.tierGridColumnContextMenu.ResumeLayout(False)
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HydroDataRowBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspTiers.ResumeLayout(False)
        Me.cspTiers.PerformLayout()
        CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspData.ResumeLayout(False)
        Me.cspData.PerformLayout()
        CType(Me.chrtRecData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspDataBtns.ResumeLayout(False)
        CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents tierGridColumnContextMenu As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents RenameColHeaderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents gridData As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspTiers As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents HydroResourceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents HydroDataRowBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cspDataBtns As System.Windows.Forms.Panel
    Protected Friend WithEvents btnImportCsv As System.Windows.Forms.Button
    Protected Friend WithEvents comboPeriodUnits As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtPeriod As System.Windows.Forms.TextBox
    Protected Friend WithEvents comboIntervalUnits As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labPeriod As System.Windows.Forms.Label
    Protected Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Protected Friend WithEvents labInterval As System.Windows.Forms.Label
    Protected Friend WithEvents cddcGenData As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents chrtRecData As ChartFX.WinForms.Chart
    Friend WithEvents btnSaveData As System.Windows.Forms.Button
End Class
