<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadSections
    Inherits MDTBusForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoadSections))
        Me.gridLoadSects = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSects = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ILoadSectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ucLoadData = New MDT.GUI.ucTierLoads()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspSections = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSects.SuspendLayout()
        CType(Me.ILoadSectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.cspSections.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(957, 74)
        '
        'gridLoadSects
        '
        Me.gridLoadSects.AllowAddNew = True
        Me.gridLoadSects.AllowDelete = True
        Me.gridLoadSects.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridLoadSects.AllowFiltering = True
        Me.gridLoadSects.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridLoadSects.AutoClipboard = True
        Me.gridLoadSects.AutoGenerateColumns = False
        Me.gridLoadSects.ColumnInfo = resources.GetString("gridLoadSects.ColumnInfo")
        Me.gridLoadSects.ContextMenuStrip = Me.cmsSects
        Me.gridLoadSects.DataSource = Me.ILoadSectionBindingSource
        Me.gridLoadSects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLoadSects.ExtendLastCol = True
        Me.gridLoadSects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLoadSects.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLoadSects.Location = New System.Drawing.Point(0, 0)
        Me.gridLoadSects.Name = "gridLoadSects"
        Me.gridLoadSects.NewRowWatermark = "double-click or type to add new"
        Me.gridLoadSects.Rows.Count = 2
        Me.gridLoadSects.Rows.DefaultSize = 19
        Me.gridLoadSects.Rows.Fixed = 2
        Me.gridLoadSects.Size = New System.Drawing.Size(957, 132)
        Me.gridLoadSects.StyleInfo = resources.GetString("gridLoadSects.StyleInfo")
        Me.gridLoadSects.TabIndex = 5
        Me.gridLoadSects.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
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
        'ILoadSectionBindingSource
        '
        Me.ILoadSectionBindingSource.DataSource = GetType(ILoadSection)
        '
        'ucLoadData
        '
        Me.ucLoadData.DataUnitsLabel = ""
        Me.ucLoadData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucLoadData.Enabled = False
        Me.ucLoadData.LoadContainer = Nothing
        Me.ucLoadData.Location = New System.Drawing.Point(0, 0)
        Me.ucLoadData.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ucLoadData.Name = "ucLoadData"
        Me.ucLoadData.NeedsErrorCheck = True
        Me.ucLoadData.Size = New System.Drawing.Size(957, 530)
        Me.ucLoadData.StoredProfileDataDirectory = Nothing
        Me.ucLoadData.TabIndex = 0
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderHeight = 0
        Me.cscMain.Location = New System.Drawing.Point(0, 74)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspData)
        Me.cscMain.Panels.Add(Me.cspSections)
        Me.cscMain.Size = New System.Drawing.Size(957, 676)
        Me.cscMain.TabIndex = 5
        '
        'cspData
        '
        Me.cspData.Collapsible = True
        Me.cspData.Controls.Add(Me.ucLoadData)
        Me.cspData.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspData.Height = 540
        Me.cspData.Location = New System.Drawing.Point(0, 146)
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(957, 530)
        Me.cspData.SizeRatio = 80.357R
        Me.cspData.TabIndex = 0
        Me.cspData.Text = "Load Data for "
        Me.cspData.Width = 957
        '
        'cspSections
        '
        Me.cspSections.Controls.Add(Me.gridLoadSects)
        Me.cspSections.Height = 132
        Me.cspSections.Location = New System.Drawing.Point(0, 0)
        Me.cspSections.Name = "cspSections"
        Me.cspSections.Size = New System.Drawing.Size(957, 132)
        Me.cspSections.TabIndex = 1
        Me.cspSections.Text = "Load Sections"
        Me.cspSections.Width = 957
        '
        'frmLoadSections
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.cscMain)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmLoadSections"
        Me.Text = "Edit Load Sections"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSects.ResumeLayout(False)
        CType(Me.ILoadSectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspData.ResumeLayout(False)
        Me.cspSections.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridLoadSects As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ucLoadData As ucTierLoads
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspSections As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cmsSects As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ILoadSectionBindingSource As System.Windows.Forms.BindingSource
End Class
