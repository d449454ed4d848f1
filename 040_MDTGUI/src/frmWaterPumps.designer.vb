<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaterPumps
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterPumps))
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.gridPumps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPumps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterPumpBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucLoadData = New MDT.GUI.ucTierLoads()
        Me.cspPumps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPumps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPumps.SuspendLayout()
        CType(Me.WaterPumpBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.cspPumps.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 577)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 577)
        Me.tspBottom.Size = New System.Drawing.Size(1069, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1069, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 577)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1069, 49)
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(693, 46)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(88, 18)
        Me.cddcFragCurves.TabIndex = 13
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(242, 46)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(131, 18)
        Me.cddcSpecs.TabIndex = 12
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(566, 46)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(106, 18)
        Me.cddcFailModes.TabIndex = 11
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridPumps
        '
        Me.gridPumps.AllowAddNew = True
        Me.gridPumps.AllowDelete = True
        Me.gridPumps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPumps.AllowFiltering = True
        Me.gridPumps.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridPumps.AutoClipboard = True
        Me.gridPumps.AutoGenerateColumns = False
        Me.gridPumps.ColumnInfo = resources.GetString("gridPumps.ColumnInfo")
        Me.gridPumps.ContextMenuStrip = Me.cmsPumps
        Me.gridPumps.DataSource = Me.WaterPumpBindingSource
        Me.gridPumps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPumps.ExtendLastCol = True
        Me.gridPumps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPumps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPumps.Location = New System.Drawing.Point(0, 0)
        Me.gridPumps.Name = "gridPumps"
        Me.gridPumps.NewRowWatermark = "double-click or type to add new"
        Me.gridPumps.Rows.Count = 2
        Me.gridPumps.Rows.DefaultSize = 19
        Me.gridPumps.Rows.Fixed = 2
        Me.gridPumps.Size = New System.Drawing.Size(1069, 235)
        Me.gridPumps.StyleInfo = resources.GetString("gridPumps.StyleInfo")
        Me.gridPumps.TabIndex = 10
        Me.gridPumps.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cmsPumps
        '
        Me.cmsPumps.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPumps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsPumps.Name = "cmsLines"
        Me.cmsPumps.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterPumpBindingSource
        '
        Me.WaterPumpBindingSource.DataSource = GetType(WaterPump)
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Margin = New System.Windows.Forms.Padding(2)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspData)
        Me.cscMain.Panels.Add(Me.cspPumps)
        Me.cscMain.Size = New System.Drawing.Size(1069, 528)
        Me.cscMain.SplitterWidth = 3
        Me.cscMain.TabIndex = 14
        '
        'cspData
        '
        Me.cspData.Collapsible = True
        Me.cspData.Controls.Add(Me.ucLoadData)
        Me.cspData.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspData.Height = 269
        Me.cspData.Location = New System.Drawing.Point(0, 287)
        Me.cspData.MinHeight = 26
        Me.cspData.MinWidth = 26
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(1069, 241)
        Me.cspData.SizeRatio = 51.301R
        Me.cspData.TabIndex = 0
        Me.cspData.Text = "Load Data for"
        Me.cspData.Width = 1069
        '
        'ucLoadData
        '
        Me.ucLoadData.DataUnitsLabel = ""
        Me.ucLoadData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucLoadData.LoadContainer = Nothing
        Me.ucLoadData.Location = New System.Drawing.Point(0, 0)
        Me.ucLoadData.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucLoadData.Name = "ucLoadData"
        Me.ucLoadData.NeedsErrorCheck = True
        Me.ucLoadData.Size = New System.Drawing.Size(1069, 241)
        Me.ucLoadData.StoredProfileDataDirectory = Nothing
        Me.ucLoadData.TabIndex = 0
        '
        'cspPumps
        '
        Me.cspPumps.Controls.Add(Me.cddcFragCurves)
        Me.cspPumps.Controls.Add(Me.cddcFailModes)
        Me.cspPumps.Controls.Add(Me.cddcSpecs)
        Me.cspPumps.Controls.Add(Me.gridPumps)
        Me.cspPumps.Height = 256
        Me.cspPumps.Location = New System.Drawing.Point(0, 21)
        Me.cspPumps.MinHeight = 26
        Me.cspPumps.MinWidth = 26
        Me.cspPumps.Name = "cspPumps"
        Me.cspPumps.Size = New System.Drawing.Size(1069, 235)
        Me.cspPumps.TabIndex = 1
        Me.cspPumps.Text = "Water Pumps"
        Me.cspPumps.Width = 1069
        '
        'frmWaterPumps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1069, 599)
        Me.Controls.Add(Me.cscMain)
        Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.Name = "frmWaterPumps"
        Me.Text = "Edit Water Pumps"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPumps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPumps.ResumeLayout(False)
        CType(Me.WaterPumpBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspData.ResumeLayout(False)
        Me.cspPumps.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridPumps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents WaterPumpBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPumps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ucLoadData As ucTierLoads
    Protected Friend WithEvents cmsPumps As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
