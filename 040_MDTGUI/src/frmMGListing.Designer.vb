<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMGListing
    Inherits MDTSiteForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMGListing))
        Me.gridMicrogrids = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsMGs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.MicrogridBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ucCurrMGDiagram = New MDT.GUI.ucDiagram()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspMGGrid = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspDiagram = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsMGs.SuspendLayout()
        CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspMGGrid.SuspendLayout()
        Me.cspDiagram.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridMicrogrids
        '
        Me.gridMicrogrids.AllowAddNew = True
        Me.gridMicrogrids.AllowDelete = True
        Me.gridMicrogrids.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridMicrogrids.AutoClipboard = True
        Me.gridMicrogrids.AutoGenerateColumns = False
        Me.gridMicrogrids.ColumnInfo = resources.GetString("gridMicrogrids.ColumnInfo")
        Me.gridMicrogrids.ContextMenuStrip = Me.cmsMGs
        Me.gridMicrogrids.DataSource = Me.MicrogridBindingSource
        Me.gridMicrogrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMicrogrids.ExtendLastCol = True
        Me.gridMicrogrids.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridMicrogrids.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridMicrogrids.Location = New System.Drawing.Point(0, 0)
        Me.gridMicrogrids.Name = "gridMicrogrids"
        Me.gridMicrogrids.NewRowWatermark = "double-click or type to add new"
        Me.gridMicrogrids.Rows.Count = 1
        Me.gridMicrogrids.Rows.DefaultSize = 19
        Me.gridMicrogrids.Size = New System.Drawing.Size(957, 83)
        Me.gridMicrogrids.StyleInfo = resources.GetString("gridMicrogrids.StyleInfo")
        Me.gridMicrogrids.TabIndex = 4
        '
        'cmsMGs
        '
        Me.cmsMGs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsMGs.Name = "cmsLines"
        Me.cmsMGs.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'MicrogridBindingSource
        '
        Me.MicrogridBindingSource.DataSource = GetType(MDT.Microgrid)
        '
        'ucCurrMGDiagram
        '
        Me.ucCurrMGDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucCurrMGDiagram.Location = New System.Drawing.Point(0, 0)
        Me.ucCurrMGDiagram.Name = "ucCurrMGDiagram"
        Me.ucCurrMGDiagram.NeedsErrorCheck = True
        Me.ucCurrMGDiagram.ShowDieselTanks = True
        Me.ucCurrMGDiagram.Size = New System.Drawing.Size(957, 607)
        Me.ucCurrMGDiagram.TabIndex = 0
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderHeight = 0
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspMGGrid)
        Me.cscMain.Panels.Add(Me.cspDiagram)
        Me.cscMain.Size = New System.Drawing.Size(957, 701)
        Me.cscMain.TabIndex = 6
        '
        'cspMGGrid
        '
        Me.cspMGGrid.Collapsible = True
        Me.cspMGGrid.Controls.Add(Me.gridMicrogrids)
        Me.cspMGGrid.Height = 90
        Me.cspMGGrid.KeepRelativeSize = False
        Me.cspMGGrid.Location = New System.Drawing.Point(0, 0)
        Me.cspMGGrid.Name = "cspMGGrid"
        Me.cspMGGrid.Size = New System.Drawing.Size(957, 83)
        Me.cspMGGrid.SizeRatio = 12.912R
        Me.cspMGGrid.TabIndex = 0
        Me.cspMGGrid.Text = "Microgrid List"
        '
        'cspDiagram
        '
        Me.cspDiagram.Controls.Add(Me.ucCurrMGDiagram)
        Me.cspDiagram.Height = 607
        Me.cspDiagram.Location = New System.Drawing.Point(0, 94)
        Me.cspDiagram.Name = "cspDiagram"
        Me.cspDiagram.Size = New System.Drawing.Size(957, 607)
        Me.cspDiagram.TabIndex = 1
        Me.cspDiagram.Text = "Diagram"
        '
        'frmMGListing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.cscMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMGListing"
        Me.Text = "Microgrid Listing"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsMGs.ResumeLayout(False)
        CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspMGGrid.ResumeLayout(False)
        Me.cspDiagram.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridMicrogrids As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents MicrogridBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ucCurrMGDiagram As ucDiagram
    Protected Friend WithEvents cmsMGs As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspMGGrid As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspDiagram As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
