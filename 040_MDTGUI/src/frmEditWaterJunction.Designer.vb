<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditWaterJunction
    Inherits MDT.GUI.MDTWaterNetForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditWaterJunction))
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucLoadData = New MDT.GUI.ucTierLoads()
        Me.cspJunctions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridJunctions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSects = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterJunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.cspJunctions.SuspendLayout()
        CType(Me.gridJunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSects.SuspendLayout()
        CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderHeight = 31
        Me.cscMain.Location = New System.Drawing.Point(0, 66)
        Me.cscMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspData)
        Me.cscMain.Panels.Add(Me.cspJunctions)
        Me.cscMain.Size = New System.Drawing.Size(1436, 1100)
        Me.cscMain.SplitterWidth = 6
        Me.cscMain.TabIndex = 6
        '
        'cspData
        '
        Me.cspData.Collapsible = True
        Me.cspData.Controls.Add(Me.ucLoadData)
        Me.cspData.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspData.Height = 923
        Me.cspData.Location = New System.Drawing.Point(0, 218)
        Me.cspData.MinHeight = 61
        Me.cspData.MinWidth = 61
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(1436, 882)
        Me.cspData.SizeRatio = 84.369R
        Me.cspData.TabIndex = 0
        Me.cspData.Text = "Load Data for "
        Me.cspData.Width = 1436
        '
        'ucLoadData
        '
        Me.ucLoadData.DataUnitsLabel = ""
        Me.ucLoadData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucLoadData.Enabled = False
        Me.ucLoadData.LoadContainer = Nothing
        Me.ucLoadData.Location = New System.Drawing.Point(0, 0)
        Me.ucLoadData.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucLoadData.Name = "ucLoadData"
        Me.ucLoadData.NeedsErrorCheck = True
        Me.ucLoadData.Size = New System.Drawing.Size(1436, 882)
        Me.ucLoadData.TabIndex = 0
        '
        'cspJunctions
        '
        Me.cspJunctions.Controls.Add(Me.gridJunctions)
        Me.cspJunctions.Height = 171
        Me.cspJunctions.Location = New System.Drawing.Point(0, 31)
        Me.cspJunctions.MinHeight = 61
        Me.cspJunctions.MinWidth = 61
        Me.cspJunctions.Name = "cspJunctions"
        Me.cspJunctions.Size = New System.Drawing.Size(1436, 140)
        Me.cspJunctions.TabIndex = 1
        Me.cspJunctions.Text = "Water Junctions"
        Me.cspJunctions.Width = 1436
        '
        'gridJunctions
        '
        Me.gridJunctions.AllowAddNew = True
        Me.gridJunctions.AllowDelete = True
        Me.gridJunctions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridJunctions.AllowFiltering = True
        Me.gridJunctions.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridJunctions.AutoClipboard = True
        Me.gridJunctions.AutoGenerateColumns = False
        Me.gridJunctions.ColumnInfo = resources.GetString("gridJunctions.ColumnInfo")
        Me.gridJunctions.ContextMenuStrip = Me.cmsSects
        Me.gridJunctions.DataSource = Me.WaterJunctionBindingSource
        Me.gridJunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridJunctions.ExtendLastCol = True
        Me.gridJunctions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridJunctions.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridJunctions.Location = New System.Drawing.Point(0, 0)
        Me.gridJunctions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridJunctions.Name = "gridJunctions"
        Me.gridJunctions.NewRowWatermark = "double-click or type to add new"
        Me.gridJunctions.Rows.Count = 1
        Me.gridJunctions.Rows.DefaultSize = 19
        Me.gridJunctions.Size = New System.Drawing.Size(1436, 140)
        Me.gridJunctions.StyleInfo = resources.GetString("gridJunctions.StyleInfo")
        Me.gridJunctions.TabIndex = 5
        Me.gridJunctions.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cmsSects
        '
        Me.cmsSects.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSects.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsSects.Name = "cmsLines"
        Me.cmsSects.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterJunctionBindingSource
        '
        Me.WaterJunctionBindingSource.DataSource = GetType(MDT.WaterJunction)
        '
        'frmEditWaterJunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cscMain)
        Me.Margin = New System.Windows.Forms.Padding(3)
        Me.Name = "frmEditWaterJunction"
        Me.Text = "Edit Water Junctions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspData.ResumeLayout(False)
        Me.cspJunctions.ResumeLayout(False)
        CType(Me.gridJunctions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSects.ResumeLayout(False)
        CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ucLoadData As MDT.GUI.ucTierLoads
    Protected Friend WithEvents cspJunctions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridJunctions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterJunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsSects As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
End Class
