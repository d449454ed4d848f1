<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmThermalLoads
    Inherits MDT.GUI.MDTMicrogridForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmThermalLoads))
        Me.gridThermLoads = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsThermLoads = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThermalLoadBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspThermLoads = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucThermData = New MDT.GUI.ucSingleLoadContainer()
        CType(Me.gridThermLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsThermLoads.SuspendLayout()
        CType(Me.ThermalLoadBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cspThermLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspThermLoads.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        Me.C1SplitterPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 975)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 975)
        Me.tspBottom.Size = New System.Drawing.Size(1413, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1413, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 975)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1413, 66)
        '
        'gridThermLoads
        '
        Me.gridThermLoads.AllowAddNew = True
        Me.gridThermLoads.AllowDelete = True
        Me.gridThermLoads.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridThermLoads.AutoClipboard = True
        Me.gridThermLoads.AutoGenerateColumns = False
        Me.gridThermLoads.ColumnInfo = resources.GetString("gridThermLoads.ColumnInfo")
        Me.gridThermLoads.ContextMenuStrip = Me.cmsThermLoads
        Me.gridThermLoads.DataSource = Me.ThermalLoadBindingSource
        Me.gridThermLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridThermLoads.ExtendLastCol = True
        Me.gridThermLoads.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridThermLoads.Location = New System.Drawing.Point(0, 0)
        Me.gridThermLoads.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridThermLoads.Name = "gridThermLoads"
        Me.gridThermLoads.NewRowWatermark = "double-click or type to add new"
        Me.gridThermLoads.Rows.Count = 1
        Me.gridThermLoads.Rows.DefaultSize = 19
        Me.gridThermLoads.Size = New System.Drawing.Size(1413, 239)
        Me.gridThermLoads.TabIndex = 4
        '
        'cmsThermLoads
        '
        Me.cmsThermLoads.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsThermLoads.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsThermLoads.Name = "cmsLines"
        Me.cmsThermLoads.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'ThermalLoadBindingSource
        '
        Me.ThermalLoadBindingSource.DataSource = GetType(MDT.ThermalLoad)
        '
        'cspThermLoads
        '
        Me.cspThermLoads.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspThermLoads.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspThermLoads.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspThermLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspThermLoads.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspThermLoads.HeaderHeight = -1
        Me.cspThermLoads.Location = New System.Drawing.Point(0, 66)
        Me.cspThermLoads.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cspThermLoads.Name = "cspThermLoads"
        Me.cspThermLoads.Panels.Add(Me.C1SplitterPanel1)
        Me.cspThermLoads.Panels.Add(Me.C1SplitterPanel2)
        Me.cspThermLoads.Size = New System.Drawing.Size(1413, 909)
        Me.cspThermLoads.SplitterWidth = 6
        Me.cspThermLoads.TabIndex = 5
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Collapsible = True
        Me.C1SplitterPanel1.Controls.Add(Me.gridThermLoads)
        Me.C1SplitterPanel1.Height = 248
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, -1)
        Me.C1SplitterPanel1.MinHeight = 61
        Me.C1SplitterPanel1.MinWidth = 61
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(1413, 239)
        Me.C1SplitterPanel1.SizeRatio = 27.489R
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        Me.C1SplitterPanel1.Width = 1413
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.ucThermData)
        Me.C1SplitterPanel2.Height = 655
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 253)
        Me.C1SplitterPanel2.MinHeight = 61
        Me.C1SplitterPanel2.MinWidth = 61
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1413, 656)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Panel 2"
        Me.C1SplitterPanel2.Width = 1413
        '
        'ucThermData
        '
        Me.ucThermData.DataUnitsLabel = ""
        Me.ucThermData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucThermData.Location = New System.Drawing.Point(0, 0)
        Me.ucThermData.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucThermData.Name = "ucThermData"
        Me.ucThermData.NeedsErrorCheck = True
        Me.ucThermData.Size = New System.Drawing.Size(1413, 656)
        Me.ucThermData.TabIndex = 0
        Me.ucThermData.LoadContainer = Nothing
        '
        'frmThermalLoads
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1413, 997)
        Me.Controls.Add(Me.cspThermLoads)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmThermalLoads"
        Me.Text = "Edit Thermal Loads"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cspThermLoads, 0)
        CType(Me.gridThermLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsThermLoads.ResumeLayout(False)
        CType(Me.ThermalLoadBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cspThermLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspThermLoads.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridThermLoads As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ThermalLoadBindingSource As BindingSource
    Protected Friend WithEvents cspThermLoads As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ucThermData As MDT.GUI.ucSingleLoadContainer
    Protected Friend WithEvents cmsThermLoads As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
