<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucConfigLoadGenBusSystem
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
        Me.splitLoadFromGen = New System.Windows.Forms.SplitContainer()
        Me.ckbSwitchesOnLoadPaths = New System.Windows.Forms.CheckBox()
        Me.nudNumLoads = New System.Windows.Forms.NumericUpDown()
        Me.labNumLoads = New System.Windows.Forms.Label()
        Me.ckbSwitchesOnGenPaths = New System.Windows.Forms.CheckBox()
        Me.labNumDieselGens = New System.Windows.Forms.Label()
        Me.labNumNatGasGens = New System.Windows.Forms.Label()
        Me.labNumPropaneGens = New System.Windows.Forms.Label()
        Me.labNumSolarGens = New System.Windows.Forms.Label()
        Me.labNumWindGens = New System.Windows.Forms.Label()
        Me.labNumHydroGens = New System.Windows.Forms.Label()
        Me.labNumBatteries = New System.Windows.Forms.Label()
        Me.nudNumNatGasGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumDieselGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumPropaneGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumSolarGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumWindGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumHydroGens = New System.Windows.Forms.NumericUpDown()
        Me.nudNumBatteries = New System.Windows.Forms.NumericUpDown()
        CType(Me.splitLoadFromGen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitLoadFromGen.Panel1.SuspendLayout()
        Me.splitLoadFromGen.Panel2.SuspendLayout()
        Me.splitLoadFromGen.SuspendLayout()
        CType(Me.nudNumLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumNatGasGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumDieselGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumPropaneGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumSolarGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumWindGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumHydroGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumBatteries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'splitLoadFromGen
        '
        Me.splitLoadFromGen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitLoadFromGen.Location = New System.Drawing.Point(0, 0)
        Me.splitLoadFromGen.Name = "splitLoadFromGen"
        '
        'splitLoadFromGen.Panel1
        '
        Me.splitLoadFromGen.Panel1.Controls.Add(Me.ckbSwitchesOnLoadPaths)
        Me.splitLoadFromGen.Panel1.Controls.Add(Me.nudNumLoads)
        Me.splitLoadFromGen.Panel1.Controls.Add(Me.labNumLoads)
        '
        'splitLoadFromGen.Panel2
        '
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.ckbSwitchesOnGenPaths)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumBatteries)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumHydroGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumWindGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumSolarGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumPropaneGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumDieselGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.nudNumNatGasGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumBatteries)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumHydroGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumWindGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumSolarGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumPropaneGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumNatGasGens)
        Me.splitLoadFromGen.Panel2.Controls.Add(Me.labNumDieselGens)
        Me.splitLoadFromGen.Size = New System.Drawing.Size(611, 330)
        Me.splitLoadFromGen.SplitterDistance = 299
        Me.splitLoadFromGen.TabIndex = 0
        '
        'ckbSwitchesOnLoadPaths
        '
        Me.ckbSwitchesOnLoadPaths.AutoSize = True
        Me.ckbSwitchesOnLoadPaths.Checked = True
        Me.ckbSwitchesOnLoadPaths.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbSwitchesOnLoadPaths.Location = New System.Drawing.Point(8, 17)
        Me.ckbSwitchesOnLoadPaths.Name = "ckbSwitchesOnLoadPaths"
        Me.ckbSwitchesOnLoadPaths.Size = New System.Drawing.Size(160, 17)
        Me.ckbSwitchesOnLoadPaths.TabIndex = 2
        Me.ckbSwitchesOnLoadPaths.Text = "Put Switches on Load Paths"
        Me.ckbSwitchesOnLoadPaths.UseVisualStyleBackColor = True
        '
        'nudNumLoads
        '
        Me.nudNumLoads.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumLoads.Location = New System.Drawing.Point(153, 55)
        Me.nudNumLoads.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumLoads.Name = "nudNumLoads"
        Me.nudNumLoads.Size = New System.Drawing.Size(130, 20)
        Me.nudNumLoads.TabIndex = 1
        '
        'labNumLoads
        '
        Me.labNumLoads.AutoSize = True
        Me.labNumLoads.Location = New System.Drawing.Point(8, 57)
        Me.labNumLoads.Name = "labNumLoads"
        Me.labNumLoads.Size = New System.Drawing.Size(127, 13)
        Me.labNumLoads.TabIndex = 0
        Me.labNumLoads.Text = "Number of Load Sections"
        '
        'ckbSwitchesOnGenPaths
        '
        Me.ckbSwitchesOnGenPaths.AutoSize = True
        Me.ckbSwitchesOnGenPaths.Checked = True
        Me.ckbSwitchesOnGenPaths.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbSwitchesOnGenPaths.Location = New System.Drawing.Point(15, 17)
        Me.ckbSwitchesOnGenPaths.Name = "ckbSwitchesOnGenPaths"
        Me.ckbSwitchesOnGenPaths.Size = New System.Drawing.Size(183, 17)
        Me.ckbSwitchesOnGenPaths.TabIndex = 2
        Me.ckbSwitchesOnGenPaths.Text = "Put Switches on Generator Paths"
        Me.ckbSwitchesOnGenPaths.UseVisualStyleBackColor = True
        '
        'labNumDieselGens
        '
        Me.labNumDieselGens.AutoSize = True
        Me.labNumDieselGens.Location = New System.Drawing.Point(12, 57)
        Me.labNumDieselGens.Name = "labNumDieselGens"
        Me.labNumDieselGens.Size = New System.Drawing.Size(143, 13)
        Me.labNumDieselGens.TabIndex = 0
        Me.labNumDieselGens.Text = "Number of Diesel Generators"
        '
        'labNumNatGasGens
        '
        Me.labNumNatGasGens.AutoSize = True
        Me.labNumNatGasGens.Location = New System.Drawing.Point(12, 93)
        Me.labNumNatGasGens.Name = "labNumNatGasGens"
        Me.labNumNatGasGens.Size = New System.Drawing.Size(170, 13)
        Me.labNumNatGasGens.TabIndex = 0
        Me.labNumNatGasGens.Text = "Number of Natural Gas Generators"
        '
        'labNumPropaneGens
        '
        Me.labNumPropaneGens.AutoSize = True
        Me.labNumPropaneGens.Location = New System.Drawing.Point(12, 133)
        Me.labNumPropaneGens.Name = "labNumPropaneGens"
        Me.labNumPropaneGens.Size = New System.Drawing.Size(154, 13)
        Me.labNumPropaneGens.TabIndex = 0
        Me.labNumPropaneGens.Text = "Number of Propane Generators"
        '
        'labNumSolarGens
        '
        Me.labNumSolarGens.AutoSize = True
        Me.labNumSolarGens.Location = New System.Drawing.Point(12, 174)
        Me.labNumSolarGens.Name = "labNumSolarGens"
        Me.labNumSolarGens.Size = New System.Drawing.Size(138, 13)
        Me.labNumSolarGens.TabIndex = 0
        Me.labNumSolarGens.Text = "Number of Solar Generators"
        '
        'labNumWindGens
        '
        Me.labNumWindGens.AutoSize = True
        Me.labNumWindGens.Location = New System.Drawing.Point(12, 216)
        Me.labNumWindGens.Name = "labNumWindGens"
        Me.labNumWindGens.Size = New System.Drawing.Size(139, 13)
        Me.labNumWindGens.TabIndex = 0
        Me.labNumWindGens.Text = "Number of Wind Generators"
        '
        'labNumHydroGens
        '
        Me.labNumHydroGens.AutoSize = True
        Me.labNumHydroGens.Location = New System.Drawing.Point(12, 257)
        Me.labNumHydroGens.Name = "labNumHydroGens"
        Me.labNumHydroGens.Size = New System.Drawing.Size(142, 13)
        Me.labNumHydroGens.TabIndex = 0
        Me.labNumHydroGens.Text = "Number of Hydro Generators"
        '
        'labNumBatteries
        '
        Me.labNumBatteries.AutoSize = True
        Me.labNumBatteries.Location = New System.Drawing.Point(12, 301)
        Me.labNumBatteries.Name = "labNumBatteries"
        Me.labNumBatteries.Size = New System.Drawing.Size(100, 13)
        Me.labNumBatteries.TabIndex = 0
        Me.labNumBatteries.Text = "Number of Batteries"
        '
        'nudNumNatGasGens
        '
        Me.nudNumNatGasGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumNatGasGens.Location = New System.Drawing.Point(188, 91)
        Me.nudNumNatGasGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumNatGasGens.Name = "nudNumNatGasGens"
        Me.nudNumNatGasGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumNatGasGens.TabIndex = 1
        '
        'nudNumDieselGens
        '
        Me.nudNumDieselGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumDieselGens.Location = New System.Drawing.Point(188, 55)
        Me.nudNumDieselGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumDieselGens.Name = "nudNumDieselGens"
        Me.nudNumDieselGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumDieselGens.TabIndex = 1
        '
        'nudNumPropaneGens
        '
        Me.nudNumPropaneGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumPropaneGens.Location = New System.Drawing.Point(188, 131)
        Me.nudNumPropaneGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumPropaneGens.Name = "nudNumPropaneGens"
        Me.nudNumPropaneGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumPropaneGens.TabIndex = 1
        '
        'nudNumSolarGens
        '
        Me.nudNumSolarGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumSolarGens.Location = New System.Drawing.Point(188, 172)
        Me.nudNumSolarGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumSolarGens.Name = "nudNumSolarGens"
        Me.nudNumSolarGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumSolarGens.TabIndex = 1
        '
        'nudNumWindGens
        '
        Me.nudNumWindGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumWindGens.Location = New System.Drawing.Point(188, 214)
        Me.nudNumWindGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumWindGens.Name = "nudNumWindGens"
        Me.nudNumWindGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumWindGens.TabIndex = 1
        '
        'nudNumHydroGens
        '
        Me.nudNumHydroGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumHydroGens.Location = New System.Drawing.Point(188, 255)
        Me.nudNumHydroGens.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumHydroGens.Name = "nudNumHydroGens"
        Me.nudNumHydroGens.Size = New System.Drawing.Size(107, 20)
        Me.nudNumHydroGens.TabIndex = 1
        '
        'nudNumBatteries
        '
        Me.nudNumBatteries.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumBatteries.Location = New System.Drawing.Point(188, 299)
        Me.nudNumBatteries.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudNumBatteries.Name = "nudNumBatteries"
        Me.nudNumBatteries.Size = New System.Drawing.Size(107, 20)
        Me.nudNumBatteries.TabIndex = 1
        '
        'ucConfigLoadGenBusSystem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splitLoadFromGen)
        Me.Name = "ucConfigLoadGenBusSystem"
        Me.Size = New System.Drawing.Size(611, 330)
        Me.splitLoadFromGen.Panel1.ResumeLayout(False)
        Me.splitLoadFromGen.Panel1.PerformLayout()
        Me.splitLoadFromGen.Panel2.ResumeLayout(False)
        Me.splitLoadFromGen.Panel2.PerformLayout()
        CType(Me.splitLoadFromGen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitLoadFromGen.ResumeLayout(False)
        CType(Me.nudNumLoads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumNatGasGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumDieselGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumPropaneGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumSolarGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumWindGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumHydroGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumBatteries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents splitLoadFromGen As SplitContainer
    Friend WithEvents ckbSwitchesOnLoadPaths As CheckBox
    Friend WithEvents nudNumLoads As NumericUpDown
    Friend WithEvents labNumLoads As Label
    Friend WithEvents ckbSwitchesOnGenPaths As CheckBox
    Friend WithEvents labNumDieselGens As Label
    Friend WithEvents labNumBatteries As Label
    Friend WithEvents labNumHydroGens As Label
    Friend WithEvents labNumWindGens As Label
    Friend WithEvents labNumSolarGens As Label
    Friend WithEvents labNumPropaneGens As Label
    Friend WithEvents labNumNatGasGens As Label
    Friend WithEvents nudNumNatGasGens As NumericUpDown
    Friend WithEvents nudNumBatteries As NumericUpDown
    Friend WithEvents nudNumHydroGens As NumericUpDown
    Friend WithEvents nudNumWindGens As NumericUpDown
    Friend WithEvents nudNumSolarGens As NumericUpDown
    Friend WithEvents nudNumPropaneGens As NumericUpDown
    Friend WithEvents nudNumDieselGens As NumericUpDown
End Class
