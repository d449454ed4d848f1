<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucConfigDroppedFeeder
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
        Me.labNumLoads = New System.Windows.Forms.Label()
        Me.ckbInclSwitches = New System.Windows.Forms.CheckBox()
        Me.nudNumLoads = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudNumLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labNumLoads
        '
        Me.labNumLoads.AutoSize = True
        Me.labNumLoads.Location = New System.Drawing.Point(9, 16)
        Me.labNumLoads.Name = "labNumLoads"
        Me.labNumLoads.Size = New System.Drawing.Size(88, 13)
        Me.labNumLoads.TabIndex = 0
        Me.labNumLoads.Text = "Number of Loads"
        '
        'ckbInclSwitches
        '
        Me.ckbInclSwitches.AutoSize = True
        Me.ckbInclSwitches.Checked = True
        Me.ckbInclSwitches.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbInclSwitches.Location = New System.Drawing.Point(12, 49)
        Me.ckbInclSwitches.Name = "ckbInclSwitches"
        Me.ckbInclSwitches.Size = New System.Drawing.Size(149, 17)
        Me.ckbInclSwitches.TabIndex = 2
        Me.ckbInclSwitches.Text = "Put Switches on All Loads"
        Me.ckbInclSwitches.UseVisualStyleBackColor = True
        '
        'nudNumLoads
        '
        Me.nudNumLoads.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudNumLoads.Location = New System.Drawing.Point(117, 14)
        Me.nudNumLoads.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudNumLoads.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNumLoads.Name = "nudNumLoads"
        Me.nudNumLoads.Size = New System.Drawing.Size(120, 20)
        Me.nudNumLoads.TabIndex = 3
        Me.nudNumLoads.ThousandsSeparator = True
        Me.nudNumLoads.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'ucConfigDroppedFeeder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudNumLoads)
        Me.Controls.Add(Me.ckbInclSwitches)
        Me.Controls.Add(Me.labNumLoads)
        Me.Name = "ucConfigDroppedFeeder"
        Me.Size = New System.Drawing.Size(257, 89)
        CType(Me.nudNumLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labNumLoads As Label
    Friend WithEvents ckbInclSwitches As CheckBox
    Friend WithEvents nudNumLoads As NumericUpDown
End Class
