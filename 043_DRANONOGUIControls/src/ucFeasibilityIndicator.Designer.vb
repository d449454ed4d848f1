Imports ChartFX.WinForms.Adornments
Imports C1.Win.C1SplitContainer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucFeasibilityIndicator
  Inherits ucViewManaged

  'Form overrides dispose to clean up the component list.
  <DebuggerNonUserCode()> _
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
  <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim background1 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
    Dim pane1 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane()
    Dim seriesAttributes1 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Dim seriesAttributes2 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Dim background2 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
    Dim pane2 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane()
    Dim seriesAttributes3 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Dim seriesAttributes4 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFeasibilityIndicator))
    Dim background3 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
    Dim pane3 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane()
    Dim seriesAttributes5 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Dim seriesAttributes6 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
    Me.chrtNonHard = New ChartFX.WinForms.Chart()
    Me.chrtHard = New ChartFX.WinForms.Chart()
    Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
    Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
    Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
    Me.gbLegend = New System.Windows.Forms.GroupBox()
    Me.gridLegend = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
    Me.cscPanAll = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.cscPanHard = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.cscPanNonHard = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.chrtAll = New ChartFX.WinForms.Chart()
    CType(Me.chrtNonHard, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chrtHard, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ccdControls.SuspendLayout()
    CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cdtControls.SuspendLayout()
    Me.cdtpControls.SuspendLayout()
    Me.gbLegend.SuspendLayout()
    CType(Me.gridLegend, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cspMain.SuspendLayout()
    Me.cscPanAll.SuspendLayout()
    Me.cscPanHard.SuspendLayout()
    Me.cscPanNonHard.SuspendLayout()
    CType(Me.chrtAll, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'chrtNonHard
    '
    Me.chrtNonHard.AllSeries.Gallery = ChartFX.WinForms.Gallery.Bar
    background1.ColorFrom = System.Drawing.SystemColors.Control
    Me.chrtNonHard.Background = background1
    Me.chrtNonHard.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chrtNonHard.LegendBox.Visible = False
    Me.chrtNonHard.Location = New System.Drawing.Point(0, 0)
    Me.chrtNonHard.Name = "chrtNonHard"
    Me.chrtNonHard.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtNonHard.MainPane, pane1})
    Me.chrtNonHard.RandomData.Series = 2
    seriesAttributes1.Text = "Cumulative Violation"
    seriesAttributes2.Pane = pane1
    seriesAttributes2.Text = "# of Violated Limits"
    Me.chrtNonHard.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {seriesAttributes1, seriesAttributes2})
    Me.chrtNonHard.Size = New System.Drawing.Size(377, 293)
    Me.chrtNonHard.TabIndex = 0
    '
    'chrtHard
    '
    Me.chrtHard.AllSeries.Gallery = ChartFX.WinForms.Gallery.Bar
    background2.ColorFrom = System.Drawing.SystemColors.Control
    Me.chrtHard.Background = background2
    Me.chrtHard.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chrtHard.LegendBox.Visible = False
    Me.chrtHard.Location = New System.Drawing.Point(0, 0)
    Me.chrtHard.Name = "chrtHard"
    Me.chrtHard.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtHard.MainPane, pane2})
    Me.chrtHard.RandomData.Series = 2
    seriesAttributes3.Text = "Cumulative Violation"
    seriesAttributes4.Pane = pane2
    seriesAttributes4.Text = "# of Violated Limits"
    Me.chrtHard.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {seriesAttributes3, seriesAttributes4})
    Me.chrtHard.Size = New System.Drawing.Size(377, 286)
    Me.chrtHard.TabIndex = 0
    '
    'ccdControls
    '
    Me.ccdControls.Controls.Add(Me.cdtControls)
    Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
    Me.ccdControls.Id = 2
    Me.ccdControls.Location = New System.Drawing.Point(757, 0)
    Me.ccdControls.Name = "ccdControls"
    Me.ccdControls.Size = New System.Drawing.Size(236, 632)
    '
    'cdtControls
    '
    Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
    Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.cdtControls.CanAutoHide = True
    Me.cdtControls.CanMoveTabs = True
    Me.cdtControls.Controls.Add(Me.cdtpControls)
    Me.cdtControls.HotTrack = True
    Me.cdtControls.Location = New System.Drawing.Point(0, 0)
    Me.cdtControls.Name = "cdtControls"
    Me.cdtControls.SelectedTabBold = True
    Me.cdtControls.ShowCaption = True
    Me.cdtControls.ShowSingleTab = False
    Me.cdtControls.Size = New System.Drawing.Size(236, 632)
    Me.cdtControls.TabIndex = 0
    Me.cdtControls.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Normal
    Me.cdtControls.TabsSpacing = 0
    Me.cdtControls.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
    '
    'cdtpControls
    '
    Me.cdtpControls.CaptionVisible = True
    Me.cdtpControls.Controls.Add(Me.gbLegend)
    Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
    Me.cdtpControls.Name = "cdtpControls"
    Me.cdtpControls.Size = New System.Drawing.Size(233, 631)
    Me.cdtpControls.TabIndex = 0
    Me.cdtpControls.Text = "Controls"
    '
    'gbLegend
    '
    Me.gbLegend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.gbLegend.Controls.Add(Me.gridLegend)
    Me.gbLegend.Location = New System.Drawing.Point(0, 43)
    Me.gbLegend.Name = "gbLegend"
    Me.gbLegend.Size = New System.Drawing.Size(230, 62)
    Me.gbLegend.TabIndex = 9
    Me.gbLegend.TabStop = False
    Me.gbLegend.Text = "Legend"
    '
    'gridLegend
    '
    Me.gridLegend.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.gridLegend.AllowEditing = False
    Me.gridLegend.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
    Me.gridLegend.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.gridLegend.BackColor = System.Drawing.Color.White
    Me.gridLegend.ColumnInfo = "2,0,0,0,0,95,Columns:0{Width:35;}" & Global.Microsoft.VisualBasic.ChrW(9)
    Me.gridLegend.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridLegend.Enabled = False
    Me.gridLegend.ExtendLastCol = True
    Me.gridLegend.Location = New System.Drawing.Point(3, 16)
    Me.gridLegend.Name = "gridLegend"
    Me.gridLegend.Rows.Count = 2
    Me.gridLegend.Rows.DefaultSize = 19
    Me.gridLegend.Rows.Fixed = 0
    Me.gridLegend.Size = New System.Drawing.Size(224, 43)
    Me.gridLegend.StyleInfo = resources.GetString("gridLegend.StyleInfo")
    Me.gridLegend.TabIndex = 0
    '
    'cspMain
    '
    Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
    Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.cspMain.Location = New System.Drawing.Point(0, 0)
    Me.cspMain.Name = "cspMain"
    Me.cspMain.Panels.Add(Me.cscPanAll)
    Me.cspMain.Panels.Add(Me.cscPanHard)
    Me.cspMain.Panels.Add(Me.cscPanNonHard)
    Me.cspMain.Size = New System.Drawing.Size(757, 632)
    Me.cspMain.TabIndex = 2
    '
    'cscPanAll
    '
    Me.cscPanAll.Collapsible = True
    Me.cscPanAll.Controls.Add(Me.chrtAll)
    Me.cscPanAll.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
    Me.cscPanAll.Location = New System.Drawing.Point(0, 21)
    Me.cscPanAll.Name = "cscPanAll"
    Me.cscPanAll.Size = New System.Drawing.Size(369, 611)
    Me.cscPanAll.TabIndex = 0
    Me.cscPanAll.Text = "All Limit Violations"
    Me.cscPanAll.Width = 376
    '
    'cscPanHard
    '
    Me.cscPanHard.Collapsible = True
    Me.cscPanHard.Controls.Add(Me.chrtHard)
    Me.cscPanHard.Height = 314
    Me.cscPanHard.Location = New System.Drawing.Point(380, 21)
    Me.cscPanHard.Name = "cscPanHard"
    Me.cscPanHard.Size = New System.Drawing.Size(377, 286)
    Me.cscPanHard.TabIndex = 1
    Me.cscPanHard.Text = "Hard Limit Violations"
    '
    'cscPanNonHard
    '
    Me.cscPanNonHard.Controls.Add(Me.chrtNonHard)
    Me.cscPanNonHard.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
    Me.cscPanNonHard.Location = New System.Drawing.Point(380, 339)
    Me.cscPanNonHard.Name = "cscPanNonHard"
    Me.cscPanNonHard.Size = New System.Drawing.Size(377, 293)
    Me.cscPanNonHard.TabIndex = 2
    Me.cscPanNonHard.Text = "Non-Hard Limit Violations"
    Me.cscPanNonHard.Width = 200
    '
    'chrtAll
    '
    Me.chrtAll.AllSeries.Gallery = ChartFX.WinForms.Gallery.Bar
    background3.ColorFrom = System.Drawing.SystemColors.Control
    Me.chrtAll.Background = background3
    Me.chrtAll.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chrtAll.LegendBox.Visible = False
    Me.chrtAll.Location = New System.Drawing.Point(0, 0)
    Me.chrtAll.Name = "chrtAll"
    Me.chrtAll.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtAll.MainPane, pane3})
    Me.chrtAll.RandomData.Series = 2
    seriesAttributes5.Text = "Cumulative Violation"
    seriesAttributes6.Pane = pane3
    seriesAttributes6.Text = "# of Violated Limits"
    Me.chrtAll.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {seriesAttributes5, seriesAttributes6})
    Me.chrtAll.Size = New System.Drawing.Size(369, 611)
    Me.chrtAll.TabIndex = 1
    '
    'ucFeasibilityIndicator
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.Controls.Add(Me.cspMain)
    Me.Controls.Add(Me.ccdControls)
    Me.Name = "ucFeasibilityIndicator"
    Me.Size = New System.Drawing.Size(993, 632)
    CType(Me.chrtNonHard, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chrtHard, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ccdControls.ResumeLayout(False)
    CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cdtControls.ResumeLayout(False)
    Me.cdtpControls.ResumeLayout(False)
    Me.gbLegend.ResumeLayout(False)
    CType(Me.gridLegend, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cspMain.ResumeLayout(False)
    Me.cscPanAll.ResumeLayout(False)
    Me.cscPanAll.PerformLayout()
    Me.cscPanHard.ResumeLayout(False)
    Me.cscPanHard.PerformLayout()
    Me.cscPanNonHard.ResumeLayout(False)
    Me.cscPanNonHard.PerformLayout()
    CType(Me.chrtAll, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Protected Friend WithEvents chrtNonHard As ChartFX.WinForms.Chart
  Protected Friend WithEvents chrtHard As ChartFX.WinForms.Chart
  Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
  Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
  Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
  Protected Friend WithEvents gbLegend As System.Windows.Forms.GroupBox
  Protected Friend WithEvents gridLegend As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
  Protected Friend WithEvents cscPanAll As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents cscPanHard As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents cscPanNonHard As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents chrtAll As ChartFX.WinForms.Chart
End Class
