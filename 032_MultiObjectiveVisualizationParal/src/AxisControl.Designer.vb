<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AxisControl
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
        Me.tssData = New Common.CustomControls.TwoSidedSlider()
        Me.AxisBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.AxisBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tssData
        '
        Me.tssData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tssData.BottomPosition = 0.0R
        Me.tssData.ButtonForeColor = System.Drawing.Color.Black
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("BottomPosition", Me.AxisBindingSource, "Bottom", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("DataMap", Me.AxisBindingSource, "DataMap", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("DecimalPrecision", Me.AxisBindingSource, "DecimalPrecision", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("DrawStem", Me.AxisBindingSource, "ShowStem", True))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("LabelFormat", Me.AxisBindingSource, "NumberFormat", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("Max", Me.AxisBindingSource, "UpperBound", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("Min", Me.AxisBindingSource, "LowerBound", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("PopupMap", Me.AxisBindingSource, "PopupMap", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("RangeHilightColor", Me.AxisBindingSource, "RangeHilightColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("ShowRangeHilightColor", Me.AxisBindingSource, "ShowRangeHilight", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataBindings.Add(New System.Windows.Forms.Binding("TopPosition", Me.AxisBindingSource, "Top", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.tssData.DataMap = Nothing
        Me.tssData.DecimalPrecision = 6
        Me.tssData.DrawStem = True
        Me.tssData.LabelFormat = "0.00#"
        Me.tssData.LabelPosition = Common.CustomControls.TwoSidedSlider.PositionEnum.Center
        Me.tssData.Location = New System.Drawing.Point(3, 25)
        Me.tssData.Max = 1.0R
        Me.tssData.Min = 0.0R
        Me.tssData.Name = "tssData"
        Me.tssData.Orientation = Common.CustomControls.TwoSidedSlider.OrientationEnum.Vertical
        Me.tssData.PopupMap = Nothing
        Me.tssData.RangeHilightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tssData.ShowRangeHilightColor = False
        Me.tssData.Size = New System.Drawing.Size(94, 175)
        Me.tssData.SlidersEnabled = True
        Me.tssData.TabIndex = 2
        Me.tssData.ToolTip = Nothing
        Me.tssData.TopPosition = 1.0R
        '
        'AxisBindingSource
        '
        Me.AxisBindingSource.DataSource = GetType(MultiObjectiveVisualization.ParallelCoordinates.Axis)
        '
        'AxisControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tssData)
        Me.DoubleBuffered = True
        Me.Name = "AxisControl"
        Me.Size = New System.Drawing.Size(100, 200)
        CType(Me.AxisBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents AxisBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents tssData As Common.CustomControls.TwoSidedSlider

End Class
