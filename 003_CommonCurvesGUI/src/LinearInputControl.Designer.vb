<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LinearInputControl
    Inherits CurveInputControl

    'Inherited Form overrides dispose to clean up the component list.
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
        Me.txtSlope = New System.Windows.Forms.TextBox()
        Me.LinearCurveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtIntercept = New System.Windows.Forms.TextBox()
        Me.labSlope = New System.Windows.Forms.Label()
        Me.labIntercept = New System.Windows.Forms.Label()
        Me.tcInputTypes = New System.Windows.Forms.TabControl()
        Me.tpPointSlope = New System.Windows.Forms.TabPage()
        Me.gbSlope = New System.Windows.Forms.GroupBox()
        Me.txtSlopeOfPointSlope = New System.Windows.Forms.TextBox()
        Me.gbPoint = New System.Windows.Forms.GroupBox()
        Me.btnPickXY = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dtpX = New System.Windows.Forms.DateTimePicker()
        Me.labX = New System.Windows.Forms.Label()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.labY = New System.Windows.Forms.Label()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.tpSlopeIntercept = New System.Windows.Forms.TabPage()
        Me.tp2Point = New System.Windows.Forms.TabPage()
        Me.gbPoint2 = New System.Windows.Forms.GroupBox()
        Me.btnPickXY2 = New System.Windows.Forms.Button()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.dtpX2 = New System.Windows.Forms.DateTimePicker()
        Me.labX2 = New System.Windows.Forms.Label()
        Me.txtX2 = New System.Windows.Forms.TextBox()
        Me.labY2 = New System.Windows.Forms.Label()
        Me.txtY2 = New System.Windows.Forms.TextBox()
        Me.gbPoint1 = New System.Windows.Forms.GroupBox()
        Me.btnPickXY1 = New System.Windows.Forms.Button()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.dtpX1 = New System.Windows.Forms.DateTimePicker()
        Me.labX1 = New System.Windows.Forms.Label()
        Me.txtX1 = New System.Windows.Forms.TextBox()
        Me.labY1 = New System.Windows.Forms.Label()
        Me.txtY1 = New System.Windows.Forms.TextBox()
        CType(Me.LinearCurveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcInputTypes.SuspendLayout()
        Me.tpPointSlope.SuspendLayout()
        Me.gbSlope.SuspendLayout()
        Me.gbPoint.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.tpSlopeIntercept.SuspendLayout()
        Me.tp2Point.SuspendLayout()
        Me.gbPoint2.SuspendLayout()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        Me.gbPoint1.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSlope
        '
        Me.txtSlope.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSlope.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LinearCurveBindingSource, "Slope", True))
        Me.txtSlope.Location = New System.Drawing.Point(81, 6)
        Me.txtSlope.Name = "txtSlope"
        Me.txtSlope.Size = New System.Drawing.Size(218, 20)
        Me.txtSlope.TabIndex = 0
        '
        'LinearCurveBindingSource
        '
        Me.LinearCurveBindingSource.DataSource = GetType(LinearCurve)
        '
        'txtIntercept
        '
        Me.txtIntercept.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIntercept.Location = New System.Drawing.Point(81, 32)
        Me.txtIntercept.Name = "txtIntercept"
        Me.txtIntercept.Size = New System.Drawing.Size(218, 20)
        Me.txtIntercept.TabIndex = 0
        '
        'labSlope
        '
        Me.labSlope.AutoSize = True
        Me.labSlope.Location = New System.Drawing.Point(5, 9)
        Me.labSlope.Name = "labSlope"
        Me.labSlope.Size = New System.Drawing.Size(34, 13)
        Me.labSlope.TabIndex = 1
        Me.labSlope.Text = "Slope"
        '
        'labIntercept
        '
        Me.labIntercept.AutoSize = True
        Me.labIntercept.Location = New System.Drawing.Point(5, 35)
        Me.labIntercept.Name = "labIntercept"
        Me.labIntercept.Size = New System.Drawing.Size(49, 13)
        Me.labIntercept.TabIndex = 1
        Me.labIntercept.Text = "Intercept"
        '
        'tcInputTypes
        '
        Me.tcInputTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcInputTypes.Controls.Add(Me.tpPointSlope)
        Me.tcInputTypes.Controls.Add(Me.tp2Point)
        Me.tcInputTypes.Controls.Add(Me.tpSlopeIntercept)
        Me.tcInputTypes.Location = New System.Drawing.Point(0, 3)
        Me.tcInputTypes.Name = "tcInputTypes"
        Me.tcInputTypes.SelectedIndex = 0
        Me.tcInputTypes.Size = New System.Drawing.Size(336, 233)
        Me.tcInputTypes.TabIndex = 2
        '
        'tpPointSlope
        '
        Me.tpPointSlope.Controls.Add(Me.gbSlope)
        Me.tpPointSlope.Controls.Add(Me.gbPoint)
        Me.tpPointSlope.Location = New System.Drawing.Point(4, 22)
        Me.tpPointSlope.Name = "tpPointSlope"
        Me.tpPointSlope.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPointSlope.Size = New System.Drawing.Size(328, 207)
        Me.tpPointSlope.TabIndex = 1
        Me.tpPointSlope.Text = "Point-Slope"
        Me.tpPointSlope.UseVisualStyleBackColor = True
        '
        'gbSlope
        '
        Me.gbSlope.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSlope.Controls.Add(Me.txtSlopeOfPointSlope)
        Me.gbSlope.Location = New System.Drawing.Point(6, 64)
        Me.gbSlope.Name = "gbSlope"
        Me.gbSlope.Size = New System.Drawing.Size(316, 45)
        Me.gbSlope.TabIndex = 3
        Me.gbSlope.TabStop = False
        Me.gbSlope.Text = "Slope"
        '
        'txtSlopeOfPointSlope
        '
        Me.txtSlopeOfPointSlope.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSlopeOfPointSlope.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LinearCurveBindingSource, "Slope", True))
        Me.txtSlopeOfPointSlope.Location = New System.Drawing.Point(6, 19)
        Me.txtSlopeOfPointSlope.Name = "txtSlopeOfPointSlope"
        Me.txtSlopeOfPointSlope.Size = New System.Drawing.Size(284, 20)
        Me.txtSlopeOfPointSlope.TabIndex = 2
        '
        'gbPoint
        '
        Me.gbPoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbPoint.Controls.Add(Me.btnPickXY)
        Me.gbPoint.Controls.Add(Me.SplitContainer1)
        Me.gbPoint.Location = New System.Drawing.Point(6, 6)
        Me.gbPoint.Name = "gbPoint"
        Me.gbPoint.Size = New System.Drawing.Size(316, 52)
        Me.gbPoint.TabIndex = 1
        Me.gbPoint.TabStop = False
        Me.gbPoint.Text = "Point"
        '
        'btnPickXY
        '
        Me.btnPickXY.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPickXY.Location = New System.Drawing.Point(285, 19)
        Me.btnPickXY.Name = "btnPickXY"
        Me.btnPickXY.Size = New System.Drawing.Size(25, 23)
        Me.btnPickXY.TabIndex = 4
        Me.btnPickXY.Text = "..."
        Me.btnPickXY.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dtpX)
        Me.SplitContainer1.Panel1.Controls.Add(Me.labX)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtX)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.labY)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtY)
        Me.SplitContainer1.Size = New System.Drawing.Size(276, 30)
        Me.SplitContainer1.SplitterDistance = 137
        Me.SplitContainer1.TabIndex = 0
        '
        'dtpX
        '
        Me.dtpX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpX.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpX.Location = New System.Drawing.Point(26, 7)
        Me.dtpX.Name = "dtpX"
        Me.dtpX.Size = New System.Drawing.Size(81, 20)
        Me.dtpX.TabIndex = 2
        Me.dtpX.Visible = False
        '
        'labX
        '
        Me.labX.AutoSize = True
        Me.labX.Location = New System.Drawing.Point(6, 10)
        Me.labX.Name = "labX"
        Me.labX.Size = New System.Drawing.Size(14, 13)
        Me.labX.TabIndex = 1
        Me.labX.Text = "X"
        '
        'txtX
        '
        Me.txtX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtX.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LinearCurveBindingSource, "PointX", True))
        Me.txtX.Location = New System.Drawing.Point(26, 7)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(71, 20)
        Me.txtX.TabIndex = 0
        '
        'labY
        '
        Me.labY.AutoSize = True
        Me.labY.Location = New System.Drawing.Point(7, 10)
        Me.labY.Name = "labY"
        Me.labY.Size = New System.Drawing.Size(14, 13)
        Me.labY.TabIndex = 1
        Me.labY.Text = "Y"
        '
        'txtY
        '
        Me.txtY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtY.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LinearCurveBindingSource, "PointY", True))
        Me.txtY.Location = New System.Drawing.Point(27, 7)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(78, 20)
        Me.txtY.TabIndex = 0
        '
        'tpSlopeIntercept
        '
        Me.tpSlopeIntercept.Controls.Add(Me.txtSlope)
        Me.tpSlopeIntercept.Controls.Add(Me.labIntercept)
        Me.tpSlopeIntercept.Controls.Add(Me.labSlope)
        Me.tpSlopeIntercept.Controls.Add(Me.txtIntercept)
        Me.tpSlopeIntercept.Location = New System.Drawing.Point(4, 22)
        Me.tpSlopeIntercept.Name = "tpSlopeIntercept"
        Me.tpSlopeIntercept.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSlopeIntercept.Size = New System.Drawing.Size(328, 207)
        Me.tpSlopeIntercept.TabIndex = 0
        Me.tpSlopeIntercept.Text = "Slope-Intercept"
        Me.tpSlopeIntercept.UseVisualStyleBackColor = True
        '
        'tp2Point
        '
        Me.tp2Point.Controls.Add(Me.gbPoint2)
        Me.tp2Point.Controls.Add(Me.gbPoint1)
        Me.tp2Point.Location = New System.Drawing.Point(4, 22)
        Me.tp2Point.Name = "tp2Point"
        Me.tp2Point.Size = New System.Drawing.Size(328, 207)
        Me.tp2Point.TabIndex = 2
        Me.tp2Point.Text = "2-Point"
        Me.tp2Point.UseVisualStyleBackColor = True
        '
        'gbPoint2
        '
        Me.gbPoint2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbPoint2.Controls.Add(Me.btnPickXY2)
        Me.gbPoint2.Controls.Add(Me.SplitContainer4)
        Me.gbPoint2.Location = New System.Drawing.Point(6, 65)
        Me.gbPoint2.Name = "gbPoint2"
        Me.gbPoint2.Size = New System.Drawing.Size(319, 52)
        Me.gbPoint2.TabIndex = 2
        Me.gbPoint2.TabStop = False
        Me.gbPoint2.Text = "Point 2"
        '
        'btnPickXY2
        '
        Me.btnPickXY2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPickXY2.Location = New System.Drawing.Point(288, 21)
        Me.btnPickXY2.Name = "btnPickXY2"
        Me.btnPickXY2.Size = New System.Drawing.Size(25, 23)
        Me.btnPickXY2.TabIndex = 5
        Me.btnPickXY2.Text = "..."
        Me.btnPickXY2.UseVisualStyleBackColor = True
        '
        'SplitContainer4
        '
        Me.SplitContainer4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer4.IsSplitterFixed = True
        Me.SplitContainer4.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer4.Name = "SplitContainer4"
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.dtpX2)
        Me.SplitContainer4.Panel1.Controls.Add(Me.labX2)
        Me.SplitContainer4.Panel1.Controls.Add(Me.txtX2)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.labY2)
        Me.SplitContainer4.Panel2.Controls.Add(Me.txtY2)
        Me.SplitContainer4.Size = New System.Drawing.Size(283, 30)
        Me.SplitContainer4.SplitterDistance = 138
        Me.SplitContainer4.TabIndex = 0
        '
        'dtpX2
        '
        Me.dtpX2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpX2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpX2.Location = New System.Drawing.Point(26, 7)
        Me.dtpX2.Name = "dtpX2"
        Me.dtpX2.Size = New System.Drawing.Size(87, 20)
        Me.dtpX2.TabIndex = 3
        Me.dtpX2.Visible = False
        '
        'labX2
        '
        Me.labX2.AutoSize = True
        Me.labX2.Location = New System.Drawing.Point(6, 10)
        Me.labX2.Name = "labX2"
        Me.labX2.Size = New System.Drawing.Size(14, 13)
        Me.labX2.TabIndex = 1
        Me.labX2.Text = "X"
        '
        'txtX2
        '
        Me.txtX2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtX2.Location = New System.Drawing.Point(26, 7)
        Me.txtX2.Name = "txtX2"
        Me.txtX2.Size = New System.Drawing.Size(85, 20)
        Me.txtX2.TabIndex = 0
        '
        'labY2
        '
        Me.labY2.AutoSize = True
        Me.labY2.Location = New System.Drawing.Point(7, 10)
        Me.labY2.Name = "labY2"
        Me.labY2.Size = New System.Drawing.Size(14, 13)
        Me.labY2.TabIndex = 1
        Me.labY2.Text = "Y"
        '
        'txtY2
        '
        Me.txtY2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtY2.Location = New System.Drawing.Point(27, 7)
        Me.txtY2.Name = "txtY2"
        Me.txtY2.Size = New System.Drawing.Size(87, 20)
        Me.txtY2.TabIndex = 0
        '
        'gbPoint1
        '
        Me.gbPoint1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbPoint1.Controls.Add(Me.btnPickXY1)
        Me.gbPoint1.Controls.Add(Me.SplitContainer3)
        Me.gbPoint1.Location = New System.Drawing.Point(6, 7)
        Me.gbPoint1.Name = "gbPoint1"
        Me.gbPoint1.Size = New System.Drawing.Size(319, 52)
        Me.gbPoint1.TabIndex = 2
        Me.gbPoint1.TabStop = False
        Me.gbPoint1.Text = "Point 1"
        '
        'btnPickXY1
        '
        Me.btnPickXY1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPickXY1.Location = New System.Drawing.Point(288, 21)
        Me.btnPickXY1.Name = "btnPickXY1"
        Me.btnPickXY1.Size = New System.Drawing.Size(25, 23)
        Me.btnPickXY1.TabIndex = 5
        Me.btnPickXY1.Text = "..."
        Me.btnPickXY1.UseVisualStyleBackColor = True
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer3.IsSplitterFixed = True
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.dtpX1)
        Me.SplitContainer3.Panel1.Controls.Add(Me.labX1)
        Me.SplitContainer3.Panel1.Controls.Add(Me.txtX1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.labY1)
        Me.SplitContainer3.Panel2.Controls.Add(Me.txtY1)
        Me.SplitContainer3.Size = New System.Drawing.Size(283, 30)
        Me.SplitContainer3.SplitterDistance = 138
        Me.SplitContainer3.TabIndex = 0
        '
        'dtpX1
        '
        Me.dtpX1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpX1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpX1.Location = New System.Drawing.Point(24, 7)
        Me.dtpX1.Name = "dtpX1"
        Me.dtpX1.Size = New System.Drawing.Size(87, 20)
        Me.dtpX1.TabIndex = 3
        Me.dtpX1.Visible = False
        '
        'labX1
        '
        Me.labX1.AutoSize = True
        Me.labX1.Location = New System.Drawing.Point(6, 10)
        Me.labX1.Name = "labX1"
        Me.labX1.Size = New System.Drawing.Size(14, 13)
        Me.labX1.TabIndex = 1
        Me.labX1.Text = "X"
        '
        'txtX1
        '
        Me.txtX1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtX1.Location = New System.Drawing.Point(26, 7)
        Me.txtX1.Name = "txtX1"
        Me.txtX1.Size = New System.Drawing.Size(85, 20)
        Me.txtX1.TabIndex = 0
        '
        'labY1
        '
        Me.labY1.AutoSize = True
        Me.labY1.Location = New System.Drawing.Point(7, 10)
        Me.labY1.Name = "labY1"
        Me.labY1.Size = New System.Drawing.Size(14, 13)
        Me.labY1.TabIndex = 1
        Me.labY1.Text = "Y"
        '
        'txtY1
        '
        Me.txtY1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtY1.Location = New System.Drawing.Point(27, 7)
        Me.txtY1.Name = "txtY1"
        Me.txtY1.Size = New System.Drawing.Size(87, 20)
        Me.txtY1.TabIndex = 0
        '
        'LinearInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tcInputTypes)
        Me.MinimumSize = New System.Drawing.Size(152, 74)
        Me.Name = "LinearInputControl"
        Me.Size = New System.Drawing.Size(336, 236)
        CType(Me.LinearCurveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcInputTypes.ResumeLayout(False)
        Me.tpPointSlope.ResumeLayout(False)
        Me.gbSlope.ResumeLayout(False)
        Me.gbSlope.PerformLayout()
        Me.gbPoint.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.tpSlopeIntercept.ResumeLayout(False)
        Me.tpSlopeIntercept.PerformLayout()
        Me.tp2Point.ResumeLayout(False)
        Me.gbPoint2.ResumeLayout(False)
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel1.PerformLayout()
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        Me.SplitContainer4.Panel2.PerformLayout()
        Me.SplitContainer4.ResumeLayout(False)
        Me.gbPoint1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.Panel2.PerformLayout()
        Me.SplitContainer3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtIntercept As System.Windows.Forms.TextBox
    Friend WithEvents labSlope As System.Windows.Forms.Label
    Friend WithEvents labIntercept As System.Windows.Forms.Label
    Friend WithEvents LinearCurveBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents tcInputTypes As System.Windows.Forms.TabControl
    Friend WithEvents tpSlopeIntercept As System.Windows.Forms.TabPage
    Friend WithEvents tpPointSlope As System.Windows.Forms.TabPage
    Friend WithEvents tp2Point As System.Windows.Forms.TabPage
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents gbPoint As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents labX As System.Windows.Forms.Label
    Friend WithEvents labY As System.Windows.Forms.Label
    Friend WithEvents gbSlope As System.Windows.Forms.GroupBox
    Friend WithEvents txtSlopeOfPointSlope As System.Windows.Forms.TextBox
    Friend WithEvents gbPoint2 As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents labX2 As System.Windows.Forms.Label
    Friend WithEvents txtX2 As System.Windows.Forms.TextBox
    Friend WithEvents labY2 As System.Windows.Forms.Label
    Friend WithEvents txtY2 As System.Windows.Forms.TextBox
    Friend WithEvents gbPoint1 As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents labX1 As System.Windows.Forms.Label
    Friend WithEvents txtX1 As System.Windows.Forms.TextBox
    Friend WithEvents labY1 As System.Windows.Forms.Label
    Friend WithEvents txtY1 As System.Windows.Forms.TextBox
    Friend WithEvents dtpX As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpX2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpX1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnPickXY As System.Windows.Forms.Button
    Friend WithEvents btnPickXY2 As System.Windows.Forms.Button
    Friend WithEvents btnPickXY1 As System.Windows.Forms.Button
End Class
