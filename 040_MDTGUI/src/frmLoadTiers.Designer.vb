<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadTiers
    Inherits MDTForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoadTiers))
        Me.gridTiers = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsTiers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadTierBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridTiers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTiers.SuspendLayout()
        CType(Me.LoadTierBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 475)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 475)
        Me.tspBottom.Size = New System.Drawing.Size(905, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(905, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 475)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(905, 49)
        '
        'gridTiers
        '
        Me.gridTiers.AllowAddNew = True
        Me.gridTiers.AllowDelete = True
        Me.gridTiers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTiers.AllowFiltering = True
        Me.gridTiers.AutoClipboard = True
        Me.gridTiers.AutoGenerateColumns = False
        Me.gridTiers.ColumnInfo = resources.GetString("gridTiers.ColumnInfo")
        Me.gridTiers.ContextMenuStrip = Me.cmsTiers
        Me.gridTiers.DataSource = Me.LoadTierBindingSource
        Me.gridTiers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTiers.ExtendLastCol = True
        Me.gridTiers.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTiers.Location = New System.Drawing.Point(0, 49)
        Me.gridTiers.Name = "gridTiers"
        Me.gridTiers.NewRowWatermark = "double-click or type to add new"
        Me.gridTiers.Rows.Count = 1
        Me.gridTiers.Rows.DefaultSize = 19
        Me.gridTiers.Size = New System.Drawing.Size(905, 426)
        Me.gridTiers.TabIndex = 4
        '
        'cmsTiers
        '
        Me.cmsTiers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsTiers.Name = "cmsLines"
        Me.cmsTiers.Size = New System.Drawing.Size(181, 48)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(180, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'LoadTierBindingSource
        '
        Me.LoadTierBindingSource.DataSource = GetType(MDT.LoadTier)
        '
        'frmLoadTiers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(905, 497)
        Me.Controls.Add(Me.gridTiers)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLoadTiers"
        Me.Text = "Edit Load Tiers"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridTiers, 0)
        CType(Me.gridTiers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTiers.ResumeLayout(False)
        CType(Me.LoadTierBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridTiers As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LoadTierBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsTiers As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
End Class
