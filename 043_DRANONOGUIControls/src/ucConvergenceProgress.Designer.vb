<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucConvergenceProgress
    Inherits DRANONO.GUI.Controls.ucProgress

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Call the base class version.
        MyBase.Dispose(disposing)

        ' Unsubscribe from the message board.
        SOLLENIX.FrontEnd.Managed.MMessageBoard.Unsubscribe(_subscription)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim clsSize As C1.Chart.ElementSize = New C1.Chart.ElementSize()
        Dim Series1 As C1.Win.Chart.Series = New C1.Win.Chart.Series()
        Dim Series2 As C1.Win.Chart.Series = New C1.Win.Chart.Series()
        Dim Series3 As C1.Win.Chart.Series = New C1.Win.Chart.Series()
        Dim Series4 As C1.Win.Chart.Series = New C1.Win.Chart.Series()
        Dim Series5 As C1.Win.Chart.Series = New C1.Win.Chart.Series()
        Dim Axis1 As C1.Win.Chart.Axis = New C1.Win.Chart.Axis()
        Dim Axis2 As C1.Win.Chart.Axis = New C1.Win.Chart.Axis()
        Dim Axis3 As C1.Win.Chart.Axis = New C1.Win.Chart.Axis()
        Dim PlotArea1 As C1.Win.Chart.PlotArea = New C1.Win.Chart.PlotArea()
        Dim PlotArea2 As C1.Win.Chart.PlotArea = New C1.Win.Chart.PlotArea()
        Dim PlotArea3 As C1.Win.Chart.PlotArea = New C1.Win.Chart.PlotArea()
        Me.chrtData = New C1.Win.Chart.FlexChart()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labLastShown
        '
        Me.labLastShown.Location = New System.Drawing.Point(3, 352)
        '
        'txtFirstShown
        '
        Me.txtFirstShown.Location = New System.Drawing.Point(208, 325)
        '
        'labFirstShown
        '
        Me.labFirstShown.Location = New System.Drawing.Point(3, 328)
        '
        'txtLastShown
        '
        Me.txtLastShown.Location = New System.Drawing.Point(208, 349)
        '
        'ccdControls
        '
        Me.ccdControls.Size = New System.Drawing.Size(300, 655)
        '
        'cdtControls
        '
        Me.cdtControls.Size = New System.Drawing.Size(300, 655)
        '
        'cdtpControls
        '
        Me.cdtpControls.Size = New System.Drawing.Size(297, 654)
        '
        'chrtData
        '
        Me.chrtData.AnimationLoad.Direction = C1.Chart.AnimationDirection.Y
        Me.chrtData.AnimationLoad.Duration = 400
        Me.chrtData.AnimationLoad.Easing = C1.Chart.Easing.Linear
        Me.chrtData.AnimationLoad.Type = C1.Chart.AnimationType.All
        Me.chrtData.AnimationSettings = C1.Chart.AnimationSettings.None
        Me.chrtData.AnimationUpdate.Duration = 400
        Me.chrtData.AnimationUpdate.Easing = C1.Chart.Easing.Linear
        Me.chrtData.AnimationUpdate.Type = C1.Chart.AnimationType.All
        Me.chrtData.AxisX.AxisLine = True
        Me.chrtData.AxisX.Chart = Me.chrtData
        Me.chrtData.AxisX.DataSource = Nothing
        Me.chrtData.AxisX.Formatter = Nothing
        Me.chrtData.AxisX.GroupProvider = Nothing
        Me.chrtData.AxisX.GroupSeparator = C1.Chart.AxisGroupSeparator.None
        Me.chrtData.AxisX.GroupTitleAlignment = C1.Chart.AxisLabelAlignment.Center
        Me.chrtData.AxisX.GroupVisibilityLevel = 0
        Me.chrtData.AxisX.PlotAreaName = Nothing
        Me.chrtData.AxisX.TimeUnit = C1.Chart.TimeUnits.Day
        Me.chrtData.AxisX.Title = "Iteration Number"
        Me.chrtData.AxisY.AxisLine = False
        Me.chrtData.AxisY.Chart = Me.chrtData
        Me.chrtData.AxisY.DataSource = Nothing
        Me.chrtData.AxisY.Formatter = Nothing
        Me.chrtData.AxisY.GroupProvider = Nothing
        Me.chrtData.AxisY.GroupSeparator = C1.Chart.AxisGroupSeparator.None
        Me.chrtData.AxisY.GroupTitleAlignment = C1.Chart.AxisLabelAlignment.Center
        Me.chrtData.AxisY.GroupVisibilityLevel = 0
        Me.chrtData.AxisY.PlotAreaName = Nothing
        Me.chrtData.AxisY.TimeUnit = C1.Chart.TimeUnits.Day
        Me.chrtData.ChartType = C1.Chart.ChartType.Scatter
        Me.chrtData.DataLabel.Angle = 0
        Me.chrtData.DataLabel.Border = False
        Me.chrtData.DataLabel.ConnectingLine = False
        Me.chrtData.DataLabel.Content = Nothing
        Me.chrtData.DataLabel.ContentOptions = C1.Chart.ContentOptions.WordWrap
        Me.chrtData.DataLabel.MaxAutoLabels = 100
        Me.chrtData.DataLabel.MaxLines = 0
        Me.chrtData.DataLabel.MaxWidth = 0
        Me.chrtData.DataLabel.Offset = 0
        Me.chrtData.DataLabel.Overlapping = C1.Chart.LabelOverlapping.Show
        Me.chrtData.DataLabel.OverlappingOptions = C1.Chart.LabelOverlappingOptions.OverlapDataPoints
        Me.chrtData.DataLabel.Position = C1.Chart.LabelPosition.None
        Me.chrtData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtData.Legend.ItemMaxWidth = 0
        Me.chrtData.Legend.Orientation = C1.Chart.Orientation.Auto
        Me.chrtData.Legend.Position = C1.Chart.Position.Left
        Me.chrtData.Legend.Reversed = False
        Me.chrtData.Legend.ScrollBars = C1.Chart.LegendScrollBars.None
        Me.chrtData.Legend.TextWrapping = C1.Chart.TextWrapping.None
        Me.chrtData.Legend.Title = Nothing
        Me.chrtData.Location = New System.Drawing.Point(0, 0)
        Me.chrtData.Margin = New System.Windows.Forms.Padding(10)
        Me.chrtData.Name = "chrtData"
        Me.chrtData.Options.Chart = Me.chrtData
        clsSize.SizeType = C1.Chart.ElementSizeType.Percentage
        clsSize.Value = 70.0R
        Me.chrtData.Options.ClusterSize = clsSize
        PlotArea1.Name = "Metric"
        PlotArea1.Row = 0
        PlotArea2.Name = "Metric Roll-up"
        PlotArea2.Row = 2
        PlotArea3.Name = "% Change Over Generations"
        PlotArea3.Row = 4
        Me.chrtData.PlotAreas.Add(PlotArea1)
        Me.chrtData.PlotAreas.Add(PlotArea2)
        Me.chrtData.PlotAreas.Add(PlotArea3)
        Me.chrtData.PlotMargin = New System.Windows.Forms.Padding(0)
        Me.chrtData.SelectedSeries = Nothing
        Axis1.Position = C1.Chart.Position.None
        Axis1.MajorGrid = True
        Axis1.PlotAreaName = "Metric"
        Axis2.Position = C1.Chart.Position.None
        Axis2.MajorGrid = True
        Axis2.PlotAreaName = "Metric Roll-up"
        Axis3.Position = C1.Chart.Position.None
        Axis3.MajorGrid = True
        Axis3.PlotAreaName = "% Change Over Generations"
        Series1.AxisY = Axis1
        Series1.Binding = "Y"
        Series1.BindingX = "X"
        Series1.DataLabel = Nothing
        Series1.Name = "Depth"
        Series1.StackingGroup = -1
        Series1.Style.StrokeWidth = 2.0!
        Series1.SymbolStyle.FillColor = System.Drawing.Color.Green
        Series1.SymbolStyle.StrokeColor = System.Drawing.Color.Green
        Series1.Tooltip = Nothing
        Series2.AxisY = Axis1
        Series2.Binding = "Y"
        Series2.BindingX = "X"
        Series2.DataLabel = Nothing
        Series2.Name = "Density"
        Series2.StackingGroup = -1
        Series2.Style.StrokeWidth = 2.0!
        Series2.SymbolStyle.FillColor = System.Drawing.Color.Blue
        Series2.SymbolStyle.StrokeColor = System.Drawing.Color.Blue
        Series2.Tooltip = Nothing
        Series3.AxisY = Axis1
        Series3.Binding = "Y"
        Series3.BindingX = "X"
        Series3.DataLabel = Nothing
        Series3.Name = "Expanse"
        Series3.StackingGroup = -1
        Series3.Style.StrokeWidth = 2.0!
        Series3.SymbolStyle.FillColor = System.Drawing.Color.Orange
        Series3.SymbolStyle.StrokeColor = System.Drawing.Color.Orange
        Series3.Tooltip = Nothing
        Series4.AxisY = Axis2
        Series4.Binding = "Y"
        Series4.BindingX = "X"
        Series4.DataLabel = Nothing
        Series4.Name = "Metric"
        Series4.StackingGroup = -1
        Series4.Style.StrokeWidth = 2.0!
        Series4.SymbolStyle.FillColor = System.Drawing.Color.Red
        Series4.SymbolStyle.StrokeColor = System.Drawing.Color.Red
        Series4.Tooltip = Nothing
        Series5.AxisY = Axis3
        Series5.Binding = "Y"
        Series5.BindingX = "X"
        Series5.DataLabel = Nothing
        Series5.Name = "% Change Over Generations"
        Series5.StackingGroup = -1
        Series5.Style.StrokeWidth = 2.0!
        Series5.SymbolStyle.FillColor = System.Drawing.Color.Cyan
        Series5.SymbolStyle.StrokeColor = System.Drawing.Color.Cyan
        Series5.Tooltip = Nothing
        Me.chrtData.Series.Add(Series1)
        Me.chrtData.Series.Add(Series2)
        Me.chrtData.Series.Add(Series3)
        Me.chrtData.Series.Add(Series4)
        Me.chrtData.Series.Add(Series5)
        Me.chrtData.Size = New System.Drawing.Size(875, 655)
        Me.chrtData.TabIndex = 1
        Me.chrtData.ToolTip.Content = ""
        '
        'ucConvergenceProgress
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.chrtData)
        Me.Name = "ucConvergenceProgress"
        Me.Size = New System.Drawing.Size(1175, 655)
        Me.Controls.SetChildIndex(Me.ccdControls, 0)
        Me.Controls.SetChildIndex(Me.chrtData, 0)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents chrtData As C1.Win.Chart.FlexChart

End Class
