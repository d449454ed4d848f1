Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBulkModelEditBase
    Inherits TMOSOSForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBulkModelEditBase))
        Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspModels = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridModels = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspContent = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cmsModels = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemEditModel = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspModels.SuspendLayout()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsModels.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(13393, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(13312, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 556)
        Me.panFormBtns.Size = New System.Drawing.Size(1085, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 585)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 585)
        Me.tspBottom.Size = New System.Drawing.Size(1085, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1085, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 585)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1085, 49)
        '
        'ModelBindingSource
        '
        Me.ModelBindingSource.DataSource = GetType(Model)
        '
        'cscMain
        '
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspModels)
        Me.cscMain.Panels.Add(Me.cspContent)
        Me.cscMain.Size = New System.Drawing.Size(1085, 507)
        Me.cscMain.TabIndex = 5
        '
        'cspModels
        '
        Me.cspModels.Collapsible = True
        Me.cspModels.Controls.Add(Me.gridModels)
        Me.cspModels.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspModels.KeepRelativeSize = False
        Me.cspModels.Location = New System.Drawing.Point(0, 21)
        Me.cspModels.Name = "cspModels"
        Me.cspModels.Size = New System.Drawing.Size(253, 486)
        Me.cspModels.SizeRatio = 24.052R
        Me.cspModels.TabIndex = 0
        Me.cspModels.Text = "Models"
        Me.cspModels.Width = 260
        '
        'gridModels
        '
        Me.gridModels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridModels.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictRows
        Me.gridModels.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridModels.AutoClipboard = True
        Me.gridModels.AutoGenerateColumns = False
        Me.gridModels.ColumnInfo = "3,1,0,0,0,95,Columns:1{Width:20;Name:""Selection"";Caption:""Name"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""StringID"";Caption:""Name"";Style:""ComboList:""""|..."""";DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridModels.DataSource = Me.ModelBindingSource
        Me.gridModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridModels.ExtendLastCol = True
        Me.gridModels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridModels.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridModels.Location = New System.Drawing.Point(0, 0)
        Me.gridModels.Name = "gridModels"
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 19
        Me.gridModels.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridModels.Size = New System.Drawing.Size(253, 486)
        Me.gridModels.StyleInfo = resources.GetString("gridModels.StyleInfo")
        Me.gridModels.TabIndex = 1
        '
        'cspContent
        '
        Me.cspContent.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspContent.Height = 507
        Me.cspContent.Location = New System.Drawing.Point(264, 0)
        Me.cspContent.Name = "cspContent"
        Me.cspContent.Size = New System.Drawing.Size(821, 507)
        Me.cspContent.TabIndex = 1
        '
        'cmsModels
        '
        Me.cmsModels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemEditModel})
        Me.cmsModels.Name = "cmsModels"
        Me.cmsModels.Size = New System.Drawing.Size(132, 26)
        '
        'cmsItemEditModel
        '
        Me.cmsItemEditModel.Image = My.Resources.Resources.ModelEditWOErrors
        Me.cmsItemEditModel.Name = "cmsItemEditModel"
        Me.cmsItemEditModel.Size = New System.Drawing.Size(131, 22)
        Me.cmsItemEditModel.Text = "Edit Model"
        '
        'frmBulkModelEditBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1085, 607)
        Me.Controls.Add(Me.cscMain)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmBulkModelEditBase"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspModels.ResumeLayout(False)
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsModels.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region " Controls "
    Protected Friend WithEvents cspModels As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspContent As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents ModelBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsModels As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemEditModel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents gridModels As C1.Win.C1FlexGrid.C1FlexGrid
#End Region 'Controls

End Class
