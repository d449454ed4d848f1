<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSModels
    Inherits Global.DRANONO.GUI.TMOSOSForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSModels))
        Me.cmsModels = New System.Windows.Forms.ContextMenuStrip()
        Me.cmsItemAddModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemEditModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemModelCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemModelCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCopyClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPasteClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelBindingSource = New System.Windows.Forms.BindingSource()
        Me.btnAddNew = New System.Windows.Forms.Button()
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.btnEditModel = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnDelModels = New System.Windows.Forms.Button()
        Me.gridModels = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.cmsModels.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2877, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2755, 5)
        Me.btnFinish.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 563)
        Me.panFormBtns.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.panFormBtns.Size = New System.Drawing.Size(1737, 45)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 608)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 608)
        Me.tspBottom.Size = New System.Drawing.Size(1737, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1737, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 608)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1737, 66)
        '
        'cmsModels
        '
        Me.cmsModels.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsModels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddModel, Me.cmsItemDelModel, Me.cmsItemCopyModel, Me.cmsItemEditModel, Me.ToolStripSeparator3, Me.cmsItemModelCopyWithHead, Me.cmsItemModelCopyWithoutHead, Me.ToolStripSeparator4, Me.cmsItemCopyClip, Me.cmsItemPasteClip, Me.ToolStripMenuItem1, Me.cmsItemShowAllMsgs})
        Me.cmsModels.Name = "cmsComps"
        Me.cmsModels.Size = New System.Drawing.Size(378, 310)
        '
        'cmsItemAddModel
        '
        Me.cmsItemAddModel.Name = "cmsItemAddModel"
        Me.cmsItemAddModel.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemAddModel.Text = "Add Model"
        '
        'cmsItemDelModel
        '
        Me.cmsItemDelModel.Image = CType(resources.GetObject("cmsItemDelModel.Image"), System.Drawing.Image)
        Me.cmsItemDelModel.Name = "cmsItemDelModel"
        Me.cmsItemDelModel.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemDelModel.Text = "Delete Model"
        '
        'cmsItemCopyModel
        '
        Me.cmsItemCopyModel.Name = "cmsItemCopyModel"
        Me.cmsItemCopyModel.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemCopyModel.Text = "Copy Model"
        '
        'cmsItemEditModel
        '
        Me.cmsItemEditModel.Name = "cmsItemEditModel"
        Me.cmsItemEditModel.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemEditModel.Text = "Edit Model"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemModelCopyWithHead
        '
        Me.cmsItemModelCopyWithHead.Name = "cmsItemModelCopyWithHead"
        Me.cmsItemModelCopyWithHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemModelCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemModelCopyWithoutHead
        '
        Me.cmsItemModelCopyWithoutHead.Name = "cmsItemModelCopyWithoutHead"
        Me.cmsItemModelCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemModelCopyWithoutHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemModelCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemCopyClip
        '
        Me.cmsItemCopyClip.Name = "cmsItemCopyClip"
        Me.cmsItemCopyClip.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemCopyClip.Text = "Copy Model to Clipboard"
        '
        'cmsItemPasteClip
        '
        Me.cmsItemPasteClip.Name = "cmsItemPasteClip"
        Me.cmsItemPasteClip.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemPasteClip.Text = "Paste Model from Clipboard"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemShowAllMsgs
        '
        Me.cmsItemShowAllMsgs.Name = "cmsItemShowAllMsgs"
        Me.cmsItemShowAllMsgs.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemShowAllMsgs.Text = "Show All Messages"
        '
        'ModelBindingSource
        '
        Me.ModelBindingSource.DataSource = GetType(DRANONO.Model)
        '
        'btnAddNew
        '
        Me.btnAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNew.Location = New System.Drawing.Point(1665, 457)
        Me.btnAddNew.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAddNew.Name = "btnAddNew"
        Me.btnAddNew.Size = New System.Drawing.Size(68, 35)
        Me.btnAddNew.TabIndex = 12
        Me.btnAddNew.Text = "Add"
        Me.btnAddNew.UseVisualStyleBackColor = True
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Location = New System.Drawing.Point(1600, 460)
        Me.txtNum2Add.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(54, 20)
        Me.txtNum2Add.TabIndex = 13
        '
        'btnEditModel
        '
        Me.btnEditModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditModel.Location = New System.Drawing.Point(1340, 457)
        Me.btnEditModel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnEditModel.Name = "btnEditModel"
        Me.btnEditModel.Size = New System.Drawing.Size(159, 35)
        Me.btnEditModel.TabIndex = 14
        Me.btnEditModel.Text = "Edit Model"
        Me.btnEditModel.UseVisualStyleBackColor = True
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnDelModels)
        Me.panMain.Controls.Add(Me.btnAddNew)
        Me.panMain.Controls.Add(Me.gridModels)
        Me.panMain.Controls.Add(Me.btnEditModel)
        Me.panMain.Controls.Add(Me.txtNum2Add)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 66)
        Me.panMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1737, 497)
        Me.panMain.TabIndex = 15
        '
        'btnDelModels
        '
        Me.btnDelModels.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelModels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelModels.Location = New System.Drawing.Point(1508, 457)
        Me.btnDelModels.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnDelModels.Name = "btnDelModels"
        Me.btnDelModels.Size = New System.Drawing.Size(84, 35)
        Me.btnDelModels.TabIndex = 18
        Me.btnDelModels.Text = "Delete"
        Me.btnDelModels.UseVisualStyleBackColor = True
        '
        'gridModels
        '
        Me.gridModels.AllowDelete = True
        Me.gridModels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridModels.AllowFiltering = True
        Me.gridModels.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridModels.AutoClipboard = True
        Me.gridModels.AutoGenerateColumns = False
        Me.gridModels.ColumnInfo = resources.GetString("gridModels.ColumnInfo")
        Me.gridModels.ContextMenuStrip = Me.cmsModels
        Me.gridModels.DataSource = Me.ModelBindingSource
        Me.gridModels.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridModels.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridModels.ExtendLastCol = True
        Me.gridModels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridModels.Location = New System.Drawing.Point(0, 0)
        Me.gridModels.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridModels.Name = "gridModels"
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 17
        Me.gridModels.ShowCellLabels = True
        Me.gridModels.Size = New System.Drawing.Size(1735, 446)
        Me.gridModels.StyleInfo = resources.GetString("gridModels.StyleInfo")
        Me.gridModels.TabIndex = 11
        Me.gridModels.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'frmEditSOSModels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1737, 640)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.MinimumSize = New System.Drawing.Size(739, 662)
        Me.Name = "frmEditSOSModels"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Models"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.cmsModels.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ModelBindingSource As BindingSource
    Protected Friend WithEvents btnAddNew As Button
    Protected Friend WithEvents txtNum2Add As TextBox
    Protected Friend WithEvents btnEditModel As Button
    Protected Friend WithEvents panMain As Panel
    Protected Friend WithEvents btnDelModels As Button
    Protected Friend WithEvents cmsModels As ContextMenuStrip
    Protected Friend WithEvents cmsItemAddModel As ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelModel As ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyModel As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents cmsItemModelCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemModelCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemCopyClip As ToolStripMenuItem
    Protected Friend WithEvents cmsItemPasteClip As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Protected Friend WithEvents cmsItemShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditModel As ToolStripMenuItem
    Protected Friend WithEvents gridModels As C1.Win.C1FlexGrid.C1FlexGrid
End Class
