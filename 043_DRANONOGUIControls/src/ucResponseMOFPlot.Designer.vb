<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseMOFPlot
    Inherits DRANONO.GUI.Controls.ucResponseViewPlot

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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim CustomGridLine1 As ChartFX.WinForms.CustomGridLine = New ChartFX.WinForms.CustomGridLine()
        Dim GradientBackground1 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
        Dim ConditionalAttributes1 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes2 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes3 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim SeriesAttributes1 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
        Dim CustomGridLine2 As ChartFX.WinForms.CustomGridLine = New ChartFX.WinForms.CustomGridLine()
        Dim GradientBackground2 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
        Dim ConditionalAttributes4 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes5 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes6 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim SeriesAttributes2 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
        Dim CustomGridLine3 As ChartFX.WinForms.CustomGridLine = New ChartFX.WinForms.CustomGridLine()
        Dim GradientBackground3 As ChartFX.WinForms.Adornments.GradientBackground = New ChartFX.WinForms.Adornments.GradientBackground()
        Dim ConditionalAttributes7 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes8 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim ConditionalAttributes9 As ChartFX.WinForms.ConditionalAttributes = New ChartFX.WinForms.ConditionalAttributes()
        Dim SeriesAttributes3 As ChartFX.WinForms.SeriesAttributes = New ChartFX.WinForms.SeriesAttributes()
        Me.chrtCumResps = New ChartFX.WinForms.Chart()
        Me.chrtPerResps = New ChartFX.WinForms.Chart()
        Me.chrtSingValResps = New ChartFX.WinForms.Chart()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSingleValue = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspCumulative = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspPerPeriod = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.chrtCumResps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chrtPerResps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chrtSingValResps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspSingleValue.SuspendLayout()
        Me.cspCumulative.SuspendLayout()
        Me.cspPerPeriod.SuspendLayout()
        Me.SuspendLayout()
        '
        'chrtCumResps
        '
        Me.chrtCumResps.AllSeries.Gallery = ChartFX.WinForms.Gallery.Area
        Me.chrtCumResps.AllSeries.PointLabels.Visible = True
        Me.chrtCumResps.AxisX.LabelAngle = CType(20, Short)
        Me.chrtCumResps.AxisX.Title.Text = ""
        CustomGridLine1.Color = System.Drawing.Color.LightGreen
        CustomGridLine1.Style = System.Drawing.Drawing2D.DashStyle.Dash
        CustomGridLine1.Text = "100%"
        CustomGridLine1.Value = 1.0R
        CustomGridLine1.Width = 2
        Me.chrtCumResps.AxisY.CustomGridLines.AddRange(New ChartFX.WinForms.CustomGridLine() {CustomGridLine1})
        Me.chrtCumResps.AxisY.LabelsFormat.Format = ChartFX.WinForms.AxisFormat.Percentage
        Me.chrtCumResps.AxisY.Notify = True
        Me.chrtCumResps.AxisY.Title.Text = "% Above Satisfaction Level"
        GradientBackground1.ColorFrom = System.Drawing.SystemColors.Control
        Me.chrtCumResps.Background = GradientBackground1
        ConditionalAttributes1.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes1.Color = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes1.Condition.To = 0.0R
        ConditionalAttributes1.Condition.ToOpen = True
        ConditionalAttributes1.Text = "Infeasible"
        ConditionalAttributes2.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes2.Color = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes2.Condition.From = 0.0R
        ConditionalAttributes2.Condition.FromOpen = True
        ConditionalAttributes2.Condition.To = 1.0R
        ConditionalAttributes2.Text = "Satisfied"
        ConditionalAttributes3.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes3.Color = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes3.Condition.From = 1.0R
        ConditionalAttributes3.Text = "Super-Optimal"
        Me.chrtCumResps.ConditionalAttributes.AddRange(New ChartFX.WinForms.ConditionalAttributes() {ConditionalAttributes1, ConditionalAttributes2, ConditionalAttributes3})
        Me.chrtCumResps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtCumResps.Location = New System.Drawing.Point(0, 0)
        Me.chrtCumResps.Name = "chrtCumResps"
        Me.chrtCumResps.RandomData.Series = 1
        Me.chrtCumResps.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes1})
        Me.chrtCumResps.Size = New System.Drawing.Size(761, 188)
        Me.chrtCumResps.TabIndex = 0
        '
        'chrtPerResps
        '
        Me.chrtPerResps.AllSeries.Gallery = ChartFX.WinForms.Gallery.Area
        Me.chrtPerResps.AllSeries.PointLabels.Visible = True
        Me.chrtPerResps.AxisX.LabelAngle = CType(20, Short)
        Me.chrtPerResps.AxisX.Title.Text = ""
        CustomGridLine2.Color = System.Drawing.Color.LightGreen
        CustomGridLine2.Style = System.Drawing.Drawing2D.DashStyle.Dash
        CustomGridLine2.Text = "100%"
        CustomGridLine2.Value = 1.0R
        CustomGridLine2.Width = 2
        Me.chrtPerResps.AxisY.CustomGridLines.AddRange(New ChartFX.WinForms.CustomGridLine() {CustomGridLine2})
        Me.chrtPerResps.AxisY.LabelsFormat.Format = ChartFX.WinForms.AxisFormat.Percentage
        Me.chrtPerResps.AxisY.Notify = True
        Me.chrtPerResps.AxisY.Title.Text = "% Above Satisfaction Level"
        GradientBackground2.ColorFrom = System.Drawing.SystemColors.Control
        Me.chrtPerResps.Background = GradientBackground2
        ConditionalAttributes4.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes4.Color = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes4.Condition.To = 0.0R
        ConditionalAttributes4.Condition.ToOpen = True
        ConditionalAttributes4.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes4.Pattern = System.Drawing.Drawing2D.HatchStyle.Plaid
        ConditionalAttributes4.Text = "Infeasible"
        ConditionalAttributes5.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes5.Color = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes5.Condition.From = 0.0R
        ConditionalAttributes5.Condition.FromOpen = True
        ConditionalAttributes5.Condition.To = 1.0R
        ConditionalAttributes5.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes5.Pattern = System.Drawing.Drawing2D.HatchStyle.Plaid
        ConditionalAttributes5.Text = "Satisfied"
        ConditionalAttributes6.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes6.Color = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes6.Condition.From = 1.0R
        ConditionalAttributes6.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes6.Pattern = System.Drawing.Drawing2D.HatchStyle.Plaid
        ConditionalAttributes6.Text = "Super-Optimal"
        Me.chrtPerResps.ConditionalAttributes.AddRange(New ChartFX.WinForms.ConditionalAttributes() {ConditionalAttributes4, ConditionalAttributes5, ConditionalAttributes6})
        Me.chrtPerResps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtPerResps.Location = New System.Drawing.Point(0, 0)
        Me.chrtPerResps.Name = "chrtPerResps"
        Me.chrtPerResps.RandomData.Series = 1
        Me.chrtPerResps.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes2})
        Me.chrtPerResps.Size = New System.Drawing.Size(761, 196)
        Me.chrtPerResps.TabIndex = 0
        '
        'chrtSingValResps
        '
        Me.chrtSingValResps.AllSeries.Gallery = ChartFX.WinForms.Gallery.Bar
        Me.chrtSingValResps.AllSeries.PointLabels.Visible = True
        Me.chrtSingValResps.AxisX.AutoScroll = True
        Me.chrtSingValResps.AxisX.LabelAngle = CType(20, Short)
        Me.chrtSingValResps.AxisX.Title.Text = ""
        CustomGridLine3.Color = System.Drawing.Color.LightGreen
        CustomGridLine3.Style = System.Drawing.Drawing2D.DashStyle.Dash
        CustomGridLine3.Text = "100%"
        CustomGridLine3.Value = 1.0R
        CustomGridLine3.Width = 2
        Me.chrtSingValResps.AxisY.CustomGridLines.AddRange(New ChartFX.WinForms.CustomGridLine() {CustomGridLine3})
        Me.chrtSingValResps.AxisY.LabelsFormat.Format = ChartFX.WinForms.AxisFormat.Percentage
        Me.chrtSingValResps.AxisY.Notify = True
        Me.chrtSingValResps.AxisY.Title.Text = "% Above Satisfaction Level"
        GradientBackground3.ColorFrom = System.Drawing.SystemColors.Control
        Me.chrtSingValResps.Background = GradientBackground3
        ConditionalAttributes7.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes7.Color = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes7.Condition.To = 0.0R
        ConditionalAttributes7.Condition.ToOpen = True
        ConditionalAttributes7.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes7.Pattern = System.Drawing.Drawing2D.HatchStyle.DiagonalBrick
        ConditionalAttributes7.Text = "Infeasible"
        ConditionalAttributes8.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes8.Color = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        ConditionalAttributes8.Condition.From = 0.0R
        ConditionalAttributes8.Condition.FromOpen = True
        ConditionalAttributes8.Condition.To = 1.0R
        ConditionalAttributes8.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes8.Pattern = System.Drawing.Drawing2D.HatchStyle.DiagonalBrick
        ConditionalAttributes8.Text = "Satisfied"
        ConditionalAttributes9.AlternateColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes9.Color = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        ConditionalAttributes9.Condition.From = 1.0R
        ConditionalAttributes9.FillMode = ChartFX.WinForms.FillMode.Pattern
        ConditionalAttributes9.Pattern = System.Drawing.Drawing2D.HatchStyle.DiagonalBrick
        ConditionalAttributes9.Text = "Super-Optimal"
        Me.chrtSingValResps.ConditionalAttributes.AddRange(New ChartFX.WinForms.ConditionalAttributes() {ConditionalAttributes7, ConditionalAttributes8, ConditionalAttributes9})
        Me.chrtSingValResps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtSingValResps.Location = New System.Drawing.Point(0, 0)
        Me.chrtSingValResps.Name = "chrtSingValResps"
        Me.chrtSingValResps.RandomData.Points = 1
        Me.chrtSingValResps.RandomData.Series = 1
        Me.chrtSingValResps.Series.AddRange(New ChartFX.WinForms.SeriesAttributes() {SeriesAttributes3})
        Me.chrtSingValResps.Size = New System.Drawing.Size(328, 418)
        Me.chrtSingValResps.TabIndex = 0
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscMain.Location = New System.Drawing.Point(0, 0)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspSingleValue)
        Me.cscMain.Panels.Add(Me.cspCumulative)
        Me.cscMain.Panels.Add(Me.cspPerPeriod)
        Me.cscMain.Size = New System.Drawing.Size(1102, 439)
        Me.cscMain.TabIndex = 4
        '
        'cspSingleValue
        '
        Me.cspSingleValue.Collapsible = True
        Me.cspSingleValue.Controls.Add(Me.chrtSingValResps)
        Me.cspSingleValue.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspSingleValue.Location = New System.Drawing.Point(774, 21)
        Me.cspSingleValue.Name = "cspSingleValue"
        Me.cspSingleValue.ResizeWhileDragging = True
        Me.cspSingleValue.Size = New System.Drawing.Size(328, 418)
        Me.cspSingleValue.SizeRatio = 30.692R
        Me.cspSingleValue.TabIndex = 0
        Me.cspSingleValue.Text = "Single Value Response"
        Me.cspSingleValue.Width = 337
        '
        'cspCumulative
        '
        Me.cspCumulative.Collapsible = True
        Me.cspCumulative.Controls.Add(Me.chrtCumResps)
        Me.cspCumulative.Height = 218
        Me.cspCumulative.Location = New System.Drawing.Point(0, 21)
        Me.cspCumulative.Name = "cspCumulative"
        Me.cspCumulative.ResizeWhileDragging = True
        Me.cspCumulative.Size = New System.Drawing.Size(761, 188)
        Me.cspCumulative.TabIndex = 1
        Me.cspCumulative.Text = "Cumulative Responses"
        '
        'cspPerPeriod
        '
        Me.cspPerPeriod.Collapsible = True
        Me.cspPerPeriod.Controls.Add(Me.chrtPerResps)
        Me.cspPerPeriod.Height = 217
        Me.cspPerPeriod.Location = New System.Drawing.Point(0, 243)
        Me.cspPerPeriod.Name = "cspPerPeriod"
        Me.cspPerPeriod.ResizeWhileDragging = True
        Me.cspPerPeriod.Size = New System.Drawing.Size(761, 196)
        Me.cspPerPeriod.TabIndex = 2
        Me.cspPerPeriod.Text = "Per Period Responses"
        '
        'ucResponseMOFPlot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cscMain)
        Me.Name = "ucResponseMOFPlot"
        Me.Size = New System.Drawing.Size(1102, 439)
        CType(Me.chrtCumResps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chrtPerResps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chrtSingValResps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspSingleValue.ResumeLayout(False)
        Me.cspSingleValue.PerformLayout()
        Me.cspCumulative.ResumeLayout(False)
        Me.cspCumulative.PerformLayout()
        Me.cspPerPeriod.ResumeLayout(False)
        Me.cspPerPeriod.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents chrtCumResps As ChartFX.WinForms.Chart
    Protected Friend WithEvents chrtPerResps As ChartFX.WinForms.Chart
    Protected Friend WithEvents chrtSingValResps As ChartFX.WinForms.Chart
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSingleValue As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspCumulative As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPerPeriod As C1.Win.C1SplitContainer.C1SplitterPanel

End Class
