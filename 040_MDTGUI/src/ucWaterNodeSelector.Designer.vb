<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucWaterNodeSelector
    Inherits C1.Win.C1Input.DropDownForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucWaterNodeSelector))
        Me.gridNodes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsmiPumpsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiValvesOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiJunctionsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTanksOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReservoirsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbFilterNodes = New System.Windows.Forms.ToolStripSplitButton()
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
        Me.gridNodes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridNodes.Location = New System.Drawing.Point(0, 31)
        Me.gridNodes.Name = "gridNodes"
        Me.gridNodes.Rows.Count = 1
        Me.gridNodes.Rows.DefaultSize = 19
        Me.gridNodes.Size = New System.Drawing.Size(570, 520)
        Me.gridNodes.TabIndex = 2
        Me.gridNodes.Tree.Column = 2
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFilterNodes})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ToolStrip1.Size = New System.Drawing.Size(570, 31)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsmiPumpsOnly
        '
        Me.tsmiPumpsOnly.CheckOnClick = True
        Me.tsmiPumpsOnly.Name = "tsmiPumpsOnly"
        Me.tsmiPumpsOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsmiPumpsOnly.Text = "Pumps Only"
        Me.tsmiPumpsOnly.ToolTipText = "Show only Pumps in the node list."
        '
        'tsmiValvesOnly
        '
        Me.tsmiValvesOnly.CheckOnClick = True
        Me.tsmiValvesOnly.Name = "tsmiValvesOnly"
        Me.tsmiValvesOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsmiValvesOnly.Text = "Valves Only"
        Me.tsmiValvesOnly.ToolTipText = "Show only Valves in the node list."
        '
        'tsmiJunctionsOnly
        '
        Me.tsmiJunctionsOnly.CheckOnClick = True
        Me.tsmiJunctionsOnly.Name = "tsmiJunctionsOnly"
        Me.tsmiJunctionsOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsmiJunctionsOnly.Text = "Junctions Only"
        Me.tsmiJunctionsOnly.ToolTipText = "Show only Junctions in the node list."
        '
        'tsmiTanksOnly
        '
        Me.tsmiTanksOnly.CheckOnClick = True
        Me.tsmiTanksOnly.Name = "tsmiTanksOnly"
        Me.tsmiTanksOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsmiTanksOnly.Text = "Tanks Only"
        Me.tsmiTanksOnly.ToolTipText = "Show only Tanks in the node list."
        '
        'tsmiReservoirsOnly
        '
        Me.tsmiReservoirsOnly.CheckOnClick = True
        Me.tsmiReservoirsOnly.Name = "tsmiReservoirsOnly"
        Me.tsmiReservoirsOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsmiReservoirsOnly.Text = "Reservoirs Only"
        Me.tsmiReservoirsOnly.ToolTipText = "Show only Reservoirs in the node list."
        '
        'tsbFilterNodes
        '
        Me.tsbFilterNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilterNodes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiPumpsOnly, Me.tsmiValvesOnly, Me.tsmiJunctionsOnly, Me.tsmiTanksOnly, Me.tsmiReservoirsOnly})
        Me.tsbFilterNodes.Image = CType(resources.GetObject("tsbFilterNodes.Image"), System.Drawing.Image)
        Me.tsbFilterNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilterNodes.Name = "tsbFilterNodes"
        Me.tsbFilterNodes.Size = New System.Drawing.Size(40, 28)
        '
        'ucWaterNodeSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridNodes)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "ucWaterNodeSelector"
        Me.Size = New System.Drawing.Size(570, 551)
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridNodes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ToolStrip1 As ToolStrip
    Protected Friend WithEvents tsbFilterNodes As ToolStripSplitButton
    Protected Friend WithEvents tsmiPumpsOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiValvesOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiJunctionsOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiTanksOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiReservoirsOnly As ToolStripMenuItem
End Class
