<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucNodeSelector
    Inherits C1.Win.C1Input.DropDownForm

    'DropDownForm overrides Dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucNodeSelector))
        Me.gridNodes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbFilterNodes = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmiBussesOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiTransOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSwitchesOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiLoadsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiDieselGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPropaneGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiNatGasGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSolarGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiWindGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHydroGensOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiBatsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUPSsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiInvertersOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiNodesOnly = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridNodes
        '
        Me.gridNodes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridNodes.AllowFiltering = True
        Me.gridNodes.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridNodes.AutoClipboard = True
        Me.gridNodes.ColumnInfo = resources.GetString("gridNodes.ColumnInfo")
        Me.gridNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNodes.ExtendLastCol = True
        Me.gridNodes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNodes.Location = New System.Drawing.Point(0, 31)
        Me.gridNodes.Name = "gridNodes"
        Me.gridNodes.Rows.Count = 1
        Me.gridNodes.Rows.DefaultSize = 19
        Me.gridNodes.Size = New System.Drawing.Size(525, 501)
        Me.gridNodes.TabIndex = 0
        Me.gridNodes.Tree.Column = 2
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFilterNodes})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ToolStrip1.Size = New System.Drawing.Size(525, 31)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbFilterNodes
        '
        Me.tsbFilterNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilterNodes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiBussesOnly, Me.ToolStripMenuItem1, Me.tsmiTransOnly, Me.tsmiSwitchesOnly, Me.ToolStripMenuItem2, Me.tsmiLoadsOnly, Me.ToolStripMenuItem5, Me.tsmiDieselGensOnly, Me.tsmiPropaneGensOnly, Me.tsmiNatGasGensOnly, Me.tsmiSolarGensOnly, Me.tsmiWindGensOnly, Me.tsmiHydroGensOnly, Me.ToolStripMenuItem3, Me.tsmiBatsOnly, Me.tsmiUPSsOnly, Me.ToolStripMenuItem4, Me.tsmiInvertersOnly, Me.tsmiNodesOnly})
        Me.tsbFilterNodes.Image = CType(resources.GetObject("tsbFilterNodes.Image"), System.Drawing.Image)
        Me.tsbFilterNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilterNodes.Name = "tsbFilterNodes"
        Me.tsbFilterNodes.Size = New System.Drawing.Size(43, 28)
        '
        'tsmiBussesOnly
        '
        Me.tsmiBussesOnly.CheckOnClick = True
        Me.tsmiBussesOnly.Name = "tsmiBussesOnly"
        Me.tsmiBussesOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiBussesOnly.Text = "Busses Only"
        Me.tsmiBussesOnly.ToolTipText = "Show only Busses in the node list."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(276, 6)
        '
        'tsmiTransOnly
        '
        Me.tsmiTransOnly.CheckOnClick = True
        Me.tsmiTransOnly.Name = "tsmiTransOnly"
        Me.tsmiTransOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiTransOnly.Text = "Transformers Only"
        Me.tsmiTransOnly.ToolTipText = "Show only Transformers in the node list."
        '
        'tsmiSwitchesOnly
        '
        Me.tsmiSwitchesOnly.CheckOnClick = True
        Me.tsmiSwitchesOnly.Name = "tsmiSwitchesOnly"
        Me.tsmiSwitchesOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiSwitchesOnly.Text = "Switches Only"
        Me.tsmiSwitchesOnly.ToolTipText = "Show only Switches in the node list."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(276, 6)
        '
        'tsmiLoadsOnly
        '
        Me.tsmiLoadsOnly.CheckOnClick = True
        Me.tsmiLoadsOnly.Name = "tsmiLoadsOnly"
        Me.tsmiLoadsOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiLoadsOnly.Text = "Load Sections Only"
        Me.tsmiLoadsOnly.ToolTipText = "Show only Load Sections in the node list."
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(276, 6)
        '
        'tsmiDieselGensOnly
        '
        Me.tsmiDieselGensOnly.CheckOnClick = True
        Me.tsmiDieselGensOnly.Name = "tsmiDieselGensOnly"
        Me.tsmiDieselGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiDieselGensOnly.Text = "Diesel Generators Only"
        Me.tsmiDieselGensOnly.ToolTipText = "Show only Diesel Generators in the node list."
        '
        'tsmiPropaneGensOnly
        '
        Me.tsmiPropaneGensOnly.CheckOnClick = True
        Me.tsmiPropaneGensOnly.Name = "tsmiPropaneGensOnly"
        Me.tsmiPropaneGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiPropaneGensOnly.Text = "Propane Generators Only"
        Me.tsmiPropaneGensOnly.ToolTipText = "Show only Propane Generators in the node list."
        '
        'tsmiNatGasGensOnly
        '
        Me.tsmiNatGasGensOnly.CheckOnClick = True
        Me.tsmiNatGasGensOnly.Name = "tsmiNatGasGensOnly"
        Me.tsmiNatGasGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiNatGasGensOnly.Text = "Natural Gas Generators Only"
        Me.tsmiNatGasGensOnly.ToolTipText = "Show only Natural Gas Generators in the node list."
        '
        'tsmiSolarGensOnly
        '
        Me.tsmiSolarGensOnly.CheckOnClick = True
        Me.tsmiSolarGensOnly.Name = "tsmiSolarGensOnly"
        Me.tsmiSolarGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiSolarGensOnly.Text = "Solar Generators Only"
        Me.tsmiSolarGensOnly.ToolTipText = "Show only Solar Generators in the node list."
        '
        'tsmiWindGensOnly
        '
        Me.tsmiWindGensOnly.CheckOnClick = True
        Me.tsmiWindGensOnly.Name = "tsmiWindGensOnly"
        Me.tsmiWindGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiWindGensOnly.Text = "Wind Generators Only"
        Me.tsmiWindGensOnly.ToolTipText = "Show only Wind Generators in the node list."
        '
        'tsmiHydroGensOnly
        '
        Me.tsmiHydroGensOnly.CheckOnClick = True
        Me.tsmiHydroGensOnly.Name = "tsmiHydroGensOnly"
        Me.tsmiHydroGensOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiHydroGensOnly.Text = "Hydro Generators Only"
        Me.tsmiHydroGensOnly.ToolTipText = "Show only Hydro Generators in the node list."
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(276, 6)
        '
        'tsmiBatsOnly
        '
        Me.tsmiBatsOnly.CheckOnClick = True
        Me.tsmiBatsOnly.Name = "tsmiBatsOnly"
        Me.tsmiBatsOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiBatsOnly.Text = "Batteries Only"
        Me.tsmiBatsOnly.ToolTipText = "Show only Batteries in the node list."
        '
        'tsmiUPSsOnly
        '
        Me.tsmiUPSsOnly.CheckOnClick = True
        Me.tsmiUPSsOnly.Name = "tsmiUPSsOnly"
        Me.tsmiUPSsOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiUPSsOnly.Text = "UPSs Only"
        Me.tsmiUPSsOnly.ToolTipText = "Show only UPSs in the node list."
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(276, 6)
        '
        'tsmiInvertersOnly
        '
        Me.tsmiInvertersOnly.CheckOnClick = True
        Me.tsmiInvertersOnly.Name = "tsmiInvertersOnly"
        Me.tsmiInvertersOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiInvertersOnly.Text = "Inverters Only"
        Me.tsmiInvertersOnly.ToolTipText = "Show only Inverters in the node list."
        '
        'tsmiNodesOnly
        '
        Me.tsmiNodesOnly.CheckOnClick = True
        Me.tsmiNodesOnly.Name = "tsmiNodesOnly"
        Me.tsmiNodesOnly.Size = New System.Drawing.Size(279, 26)
        Me.tsmiNodesOnly.Text = "Nodes Only"
        Me.tsmiNodesOnly.ToolTipText = "Show only Nodes in the node list."
        '
        'ucNodeSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(525, 532)
        Me.Controls.Add(Me.gridNodes)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "ucNodeSelector"
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridNodes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbFilterNodes As System.Windows.Forms.ToolStripSplitButton
    Protected Friend WithEvents tsmiDieselGensOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiNatGasGensOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiBussesOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiSolarGensOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiWindGensOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiBatsOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiUPSsOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiInvertersOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiNodesOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiTransOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiSwitchesOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiLoadsOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsmiHydroGensOnly As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsmiPropaneGensOnly As ToolStripMenuItem
End Class
