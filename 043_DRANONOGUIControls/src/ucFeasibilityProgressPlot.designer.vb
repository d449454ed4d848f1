<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFeasibilityProgressPlot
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
        Dim Pane1 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane
        Dim SeriesAttributes1 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes2 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes3 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes4 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes5 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes6 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim TitleDockable1 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable
        Dim Pane2 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane
        Dim SeriesAttributes7 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes8 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes9 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes10 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes11 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes12 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim TitleDockable2 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable
        Dim Pane3 As ChartFX.WinForms.Pane = New ChartFX.WinForms.Pane
        Dim SeriesAttributes13 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes14 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes15 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes16 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes17 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim SeriesAttributes18 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes
        Dim TitleDockable3 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFeasibilityProgressPlot))
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAll = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.chrtAll = New ChartFX.WinForms.Chart
        Me.cspHard = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.chrtHard = New ChartFX.WinForms.Chart
        Me.cspNonHard = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.chrtNonHard = New ChartFX.WinForms.Chart
        Me.gbLegend = New System.Windows.Forms.GroupBox
        Me.gridLegend = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspAll.SuspendLayout()
        CType(Me.chrtAll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspHard.SuspendLayout()
        CType(Me.chrtHard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspNonHard.SuspendLayout()
        CType(Me.chrtNonHard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbLegend.SuspendLayout()
        CType(Me.gridLegend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labLastShown
        '
        Me.labLastShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labLastShown.Location = New System.Drawing.Point(3, 55)
        '
        'txtFirstShown
        '
        Me.txtFirstShown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFirstShown.Location = New System.Drawing.Point(208, 28)
        '
        'labFirstShown
        '
        Me.labFirstShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labFirstShown.Location = New System.Drawing.Point(3, 31)
        '
        'txtLastShown
        '
        Me.txtLastShown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastShown.Location = New System.Drawing.Point(208, 52)
        '
        'ccdControls
        '
        Me.ccdControls.Location = New System.Drawing.Point(1031, 0)
        Me.ccdControls.Size = New System.Drawing.Size(300, 650)
        '
        'cdtControls
        '
        Me.cdtControls.Size = New System.Drawing.Size(300, 650)
        '
        'cdtpControls
        '
        Me.cdtpControls.Controls.Add(Me.gbLegend)
        Me.cdtpControls.Size = New System.Drawing.Size(297, 649)
        Me.cdtpControls.Controls.SetChildIndex(Me.txtFirstShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.txtLastShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.labLastShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.labFirstShown, 0)
        Me.cdtpControls.Controls.SetChildIndex(Me.gbLegend, 0)
        '
        'cspMain
        '
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspAll)
        Me.cspMain.Panels.Add(Me.cspHard)
        Me.cspMain.Panels.Add(Me.cspNonHard)
        Me.cspMain.Size = New System.Drawing.Size(1031, 650)
        Me.cspMain.TabIndex = 0
        '
        'cspAll
        '
        Me.cspAll.Collapsible = True
        Me.cspAll.Controls.Add(Me.chrtAll)
        Me.cspAll.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAll.Location = New System.Drawing.Point(0, 21)
        Me.cspAll.Name = "cspAll"
        Me.cspAll.Size = New System.Drawing.Size(507, 629)
        Me.cspAll.TabIndex = 0
        Me.cspAll.Text = "All Limit Violations"
        Me.cspAll.Width = 514
        '
        'chrtAll
        '
        Me.chrtAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtAll.LegendBox.Visible = False
        Me.chrtAll.Location = New System.Drawing.Point(0, 0)
        Me.chrtAll.Name = "chrtAll"
        Me.chrtAll.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtAll.MainPane, Pane1})
        Me.chrtAll.RandomData.Series = 6
        SeriesAttributes1.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes2.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes3.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes4.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes4.Pane = Pane1
        SeriesAttributes4.Text = "Cumulative Violation (Max)"
        SeriesAttributes5.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes5.Pane = Pane1
        SeriesAttributes5.Text = "Cumulative Violation (Mean)"
        SeriesAttributes6.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes6.Pane = Pane1
        SeriesAttributes6.Text = "Cumulative Violation (Min)"
        Me.chrtAll.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes1, SeriesAttributes2, SeriesAttributes3, SeriesAttributes4, SeriesAttributes5, SeriesAttributes6})
        Me.chrtAll.Size = New System.Drawing.Size(507, 629)
        Me.chrtAll.TabIndex = 2
        TitleDockable1.PlotAreaOnly = False
        TitleDockable1.Text = "All Limits Accounted"
        Me.chrtAll.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {TitleDockable1})
        '
        'cspHard
        '
        Me.cspHard.Collapsible = True
        Me.cspHard.Controls.Add(Me.chrtHard)
        Me.cspHard.Height = 323
        Me.cspHard.Location = New System.Drawing.Point(518, 21)
        Me.cspHard.Name = "cspHard"
        Me.cspHard.Size = New System.Drawing.Size(513, 295)
        Me.cspHard.TabIndex = 1
        Me.cspHard.Text = "Hard Limit Violations"
        '
        'chrtHard
        '
        Me.chrtHard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtHard.LegendBox.Visible = False
        Me.chrtHard.Location = New System.Drawing.Point(0, 0)
        Me.chrtHard.Name = "chrtHard"
        Me.chrtHard.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtHard.MainPane, Pane2})
        Me.chrtHard.RandomData.Series = 6
        SeriesAttributes7.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes7.Text = "Cumulative Violation (Max)"
        SeriesAttributes8.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes8.Text = "Cumulative Violation (Mean)"
        SeriesAttributes9.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes9.Text = "Cumulative Violation (Min)"
        SeriesAttributes10.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes10.Pane = Pane2
        SeriesAttributes10.Text = "# of Violated Limits (Max)"
        SeriesAttributes11.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes11.Pane = Pane2
        SeriesAttributes11.Text = "# of Violated Limits (Mean)"
        SeriesAttributes12.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes12.Pane = Pane2
        SeriesAttributes12.Text = "# of Violated Limits (Min)"
        Me.chrtHard.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes7, SeriesAttributes8, SeriesAttributes9, SeriesAttributes10, SeriesAttributes11, SeriesAttributes12})
        Me.chrtHard.Size = New System.Drawing.Size(513, 295)
        Me.chrtHard.TabIndex = 1
        TitleDockable2.PlotAreaOnly = False
        TitleDockable2.Text = "Hard Limits Only Accounted"
        Me.chrtHard.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {TitleDockable2})
        '
        'cspNonHard
        '
        Me.cspNonHard.Controls.Add(Me.chrtNonHard)
        Me.cspNonHard.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspNonHard.Height = 100
        Me.cspNonHard.Location = New System.Drawing.Point(518, 348)
        Me.cspNonHard.Name = "cspNonHard"
        Me.cspNonHard.Size = New System.Drawing.Size(513, 302)
        Me.cspNonHard.TabIndex = 2
        Me.cspNonHard.Text = "Non-Hard Limit Violations"
        '
        'chrtNonHard
        '
        Me.chrtNonHard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtNonHard.LegendBox.Visible = False
        Me.chrtNonHard.Location = New System.Drawing.Point(0, 0)
        Me.chrtNonHard.Name = "chrtNonHard"
        Me.chrtNonHard.Panes.AddRange(New ChartFX.WinForms.Pane() {Me.chrtNonHard.MainPane, Pane3})
        Me.chrtNonHard.RandomData.Series = 6
        SeriesAttributes13.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes13.Text = "Cumulative Violation (Max)"
        SeriesAttributes14.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes14.Text = "Cumulative Violation (Mean)"
        SeriesAttributes15.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes15.Text = "Cumulative Violation (Min)"
        SeriesAttributes16.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes16.Pane = Pane3
        SeriesAttributes16.Text = "# of Violated Limits (Max)"
        SeriesAttributes17.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes17.Pane = Pane3
        SeriesAttributes17.Text = "# of Violated Limits (Mean)"
        SeriesAttributes18.MarkerShape = ChartFX.WinForms.MarkerShape.None
        SeriesAttributes18.Pane = Pane3
        SeriesAttributes18.Text = "# of Violated Limits (Min)"
        Me.chrtNonHard.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes13, SeriesAttributes14, SeriesAttributes15, SeriesAttributes16, SeriesAttributes17, SeriesAttributes18})
        Me.chrtNonHard.Size = New System.Drawing.Size(513, 302)
        Me.chrtNonHard.TabIndex = 1
        TitleDockable3.PlotAreaOnly = False
        TitleDockable3.Text = "Non-Hard Limits Only Accounted"
        Me.chrtNonHard.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {TitleDockable3})
        '
        'gbLegend
        '
        Me.gbLegend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLegend.Controls.Add(Me.gridLegend)
        Me.gbLegend.Location = New System.Drawing.Point(6, 82)
        Me.gbLegend.Name = "gbLegend"
        Me.gbLegend.Size = New System.Drawing.Size(288, 138)
        Me.gbLegend.TabIndex = 8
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
        Me.gridLegend.Rows.Count = 6
        Me.gridLegend.Rows.DefaultSize = 19
        Me.gridLegend.Rows.Fixed = 0
        Me.gridLegend.Size = New System.Drawing.Size(282, 119)
        Me.gridLegend.StyleInfo = resources.GetString("gridLegend.StyleInfo")
        Me.gridLegend.TabIndex = 0
        '
        'ucFeasibilityProgressPlot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cspMain)
        Me.Name = "ucFeasibilityProgressPlot"
        Me.Size = New System.Drawing.Size(1331, 650)
        Me.Controls.SetChildIndex(Me.ccdControls, 0)
        Me.Controls.SetChildIndex(Me.cspMain, 0)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspAll.ResumeLayout(False)
        Me.cspAll.PerformLayout()
        CType(Me.chrtAll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspHard.ResumeLayout(False)
        Me.cspHard.PerformLayout()
        CType(Me.chrtHard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspNonHard.ResumeLayout(False)
        Me.cspNonHard.PerformLayout()
        CType(Me.chrtNonHard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbLegend.ResumeLayout(False)
        CType(Me.gridLegend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAll As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspHard As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents chrtNonHard As ChartFX.WinForms.Chart
    Protected Friend WithEvents chrtHard As ChartFX.WinForms.Chart
    Protected Friend WithEvents gbLegend As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridLegend As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspNonHard As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents chrtAll As ChartFX.WinForms.Chart

End Class
