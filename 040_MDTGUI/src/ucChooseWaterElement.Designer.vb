<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucChooseWaterElement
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChooseWaterElement))
        Me.gridElements = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tsControls = New System.Windows.Forms.ToolStrip()
        Me.tsbFilterNodes = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmiTanksOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiValvesOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPumpsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPipesOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiReservoirsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiJunctionsOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSystemOnly = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gridElements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridElements
        '
        Me.gridElements.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridElements.AllowFiltering = True
        Me.gridElements.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridElements.AutoClipboard = True
        Me.gridElements.ColumnInfo = resources.GetString("gridElements.ColumnInfo")
        Me.gridElements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridElements.ExtendLastCol = True
        Me.gridElements.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridElements.Location = New System.Drawing.Point(0, 33)
        Me.gridElements.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridElements.Name = "gridElements"
        Me.gridElements.Rows.Count = 1
        Me.gridElements.Rows.DefaultSize = 19
        Me.gridElements.Size = New System.Drawing.Size(773, 781)
        Me.gridElements.TabIndex = 2
        Me.gridElements.Tree.Column = 2
        '
        'tsControls
        '
        Me.tsControls.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsControls.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFilterNodes})
        Me.tsControls.Location = New System.Drawing.Point(0, 0)
        Me.tsControls.Name = "tsControls"
        Me.tsControls.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.tsControls.Size = New System.Drawing.Size(773, 33)
        Me.tsControls.TabIndex = 3
        '
        'tsbFilterNodes
        '
        Me.tsbFilterNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilterNodes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiSystemOnly, Me.tsmiTanksOnly, Me.tsmiValvesOnly, Me.tsmiPumpsOnly, Me.tsmiPipesOnly, Me.tsmiReservoirsOnly, Me.tsmiJunctionsOnly})
        Me.tsbFilterNodes.Image = CType(resources.GetObject("tsbFilterNodes.Image"), System.Drawing.Image)
        Me.tsbFilterNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilterNodes.Name = "tsbFilterNodes"
        Me.tsbFilterNodes.Size = New System.Drawing.Size(45, 28)
        '
        'tsmiTanksOnly
        '
        Me.tsmiTanksOnly.CheckOnClick = True
        Me.tsmiTanksOnly.Name = "tsmiTanksOnly"
        Me.tsmiTanksOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiTanksOnly.Text = "Tanks Only"
        '
        'tsmiValvesOnly
        '
        Me.tsmiValvesOnly.CheckOnClick = True
        Me.tsmiValvesOnly.Name = "tsmiValvesOnly"
        Me.tsmiValvesOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiValvesOnly.Text = "Valves Only"
        '
        'tsmiPumpsOnly
        '
        Me.tsmiPumpsOnly.CheckOnClick = True
        Me.tsmiPumpsOnly.Name = "tsmiPumpsOnly"
        Me.tsmiPumpsOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiPumpsOnly.Text = "Pumps Only"
        '
        'tsmiPipesOnly
        '
        Me.tsmiPipesOnly.CheckOnClick = True
        Me.tsmiPipesOnly.Name = "tsmiPipesOnly"
        Me.tsmiPipesOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiPipesOnly.Text = "Pipes Only"
        '
        'tsmiReservoirsOnly
        '
        Me.tsmiReservoirsOnly.CheckOnClick = True
        Me.tsmiReservoirsOnly.Name = "tsmiReservoirsOnly"
        Me.tsmiReservoirsOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiReservoirsOnly.Text = "Reservoirs Only"
        '
        'tsmiJunctionsOnly
        '
        Me.tsmiJunctionsOnly.CheckOnClick = True
        Me.tsmiJunctionsOnly.Name = "tsmiJunctionsOnly"
        Me.tsmiJunctionsOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiJunctionsOnly.Text = "Junctions Only"
        '
        'tsmiSystemOnly
        '
        Me.tsmiSystemOnly.CheckOnClick = True
        Me.tsmiSystemOnly.Name = "tsmiSystemOnly"
        Me.tsmiSystemOnly.Size = New System.Drawing.Size(270, 34)
        Me.tsmiSystemOnly.Text = "System Only"
        '
        'ucChooseWaterElement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 814)
        Me.Controls.Add(Me.gridElements)
        Me.Controls.Add(Me.tsControls)
        Me.Name = "ucChooseWaterElement"
        CType(Me.gridElements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsControls.ResumeLayout(False)
        Me.tsControls.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridElements As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tsControls As ToolStrip
    Protected Friend WithEvents tsbFilterNodes As ToolStripSplitButton
    Protected Friend WithEvents tsmiTanksOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiValvesOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiPumpsOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiPipesOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiReservoirsOnly As ToolStripMenuItem
    Protected Friend WithEvents tsmiJunctionsOnly As ToolStripMenuItem
    Friend WithEvents tsmiSystemOnly As ToolStripMenuItem
End Class
