<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSResources
    Inherits DRANONO.GUI.TMOSOSForm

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSResources))
        Me.gridResources = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ModelResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox
        Me.btnAddNew = New System.Windows.Forms.Button
        Me.panMain = New System.Windows.Forms.Panel
        Me.btnDelRess = New System.Windows.Forms.Button
        Me.cmsResources = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddRes = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemDelRes = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemCopyRes = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemResCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemResCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemCopyClip = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemPasteClip = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.cmsResources.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Size = New System.Drawing.Size(861, 29)
        '
        'tspBottom
        '
        Me.tspBottom.Size = New System.Drawing.Size(861, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(861, 0)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(861, 49)
        '
        'gridResources
        '
        Me.gridResources.AllowDelete = True
        Me.gridResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridResources.AllowFiltering = True
        Me.gridResources.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.gridResources.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridResources.AutoClipboard = True
        Me.gridResources.AutoGenerateColumns = False
        Me.gridResources.ColumnInfo = resources.GetString("gridResources.ColumnInfo")
        Me.gridResources.DataSource = Me.ModelResourceBindingSource
        Me.gridResources.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridResources.EditOptions = CType((C1.Win.C1FlexGrid.EditFlags.All Or C1.Win.C1FlexGrid.EditFlags.AutoSearchDelayed), C1.Win.C1FlexGrid.EditFlags)
        Me.gridResources.ExtendLastCol = True
        Me.gridResources.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridResources.Location = New System.Drawing.Point(0, 0)
        Me.gridResources.Name = "gridResources"
        Me.gridResources.Rows.Count = 1
        Me.gridResources.Rows.DefaultSize = 17
        Me.gridResources.ShowCellLabels = True
        Me.gridResources.Size = New System.Drawing.Size(858, 268)
        Me.gridResources.StyleInfo = resources.GetString("gridResources.StyleInfo")
        Me.gridResources.TabIndex = 11
        Me.gridResources.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ModelResourceBindingSource
        '
        Me.ModelResourceBindingSource.DataSource = GetType(DRANONO.ModelResource)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Location = New System.Drawing.Point(767, 276)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 13
        Me.toolTip.SetToolTip(Me.txtNum2Add, "Enter the number of resources to add")
        '
        'btnAddNew
        '
        Me.btnAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNew.Location = New System.Drawing.Point(813, 274)
        Me.btnAddNew.Name = "btnAddNew"
        Me.btnAddNew.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNew.TabIndex = 12
        Me.btnAddNew.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNew, "Add new resources to the list")
        Me.btnAddNew.UseVisualStyleBackColor = True
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnDelRess)
        Me.panMain.Controls.Add(Me.gridResources)
        Me.panMain.Controls.Add(Me.txtNum2Add)
        Me.panMain.Controls.Add(Me.btnAddNew)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(861, 300)
        Me.panMain.TabIndex = 14
        '
        'btnDelRess
        '
        Me.btnDelRess.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelRess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelRess.Location = New System.Drawing.Point(705, 274)
        Me.btnDelRess.Name = "btnDelRess"
        Me.btnDelRess.Size = New System.Drawing.Size(56, 23)
        Me.btnDelRess.TabIndex = 14
        Me.btnDelRess.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelRess, "Delete currently selected resource(s)")
        Me.btnDelRess.UseVisualStyleBackColor = True
        '
        'cmsResources
        '
        Me.cmsResources.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddRes, Me.cmsItemDelRes, Me.cmsItemCopyRes, Me.ToolStripSeparator3, Me.cmsItemResCopyWithHead, Me.cmsItemResCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemCopyClip, Me.cmsItemPasteClip, Me.ToolStripSeparator5, Me.cmsItemShowAllMsgs})
        Me.cmsResources.Name = "cmsComps"
        Me.cmsResources.Size = New System.Drawing.Size(264, 198)
        '
        'cmsItemAddRes
        '
        Me.cmsItemAddRes.Name = "cmsItemAddRes"
        Me.cmsItemAddRes.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddRes.Text = "Add Resource"
        '
        'cmsItemDelRes
        '
        Me.cmsItemDelRes.Image = CType(resources.GetObject("cmsItemDelRes.Image"), System.Drawing.Image)
        Me.cmsItemDelRes.Name = "cmsItemDelRes"
        Me.cmsItemDelRes.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelRes.Text = "Delete Resource"
        '
        'cmsItemCopyRes
        '
        Me.cmsItemCopyRes.Name = "cmsItemCopyRes"
        Me.cmsItemCopyRes.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyRes.Text = "Copy Resource"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemResCopyWithHead
        '
        Me.cmsItemResCopyWithHead.Name = "cmsItemResCopyWithHead"
        Me.cmsItemResCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemResCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemResCopyWithoutHead
        '
        Me.cmsItemResCopyWithoutHead.Name = "cmsItemResCopyWithoutHead"
        Me.cmsItemResCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemResCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemResCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCopyClip
        '
        Me.cmsItemCopyClip.Name = "cmsItemCopyClip"
        Me.cmsItemCopyClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyClip.Text = "Copy Resource to Clipboard"
        '
        'cmsItemPasteClip
        '
        Me.cmsItemPasteClip.Name = "cmsItemPasteClip"
        Me.cmsItemPasteClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPasteClip.Text = "Paste Resource from Clipboard"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemShowAllMsgs
        '
        Me.cmsItemShowAllMsgs.Name = "cmsItemShowAllMsgs"
        Me.cmsItemShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemShowAllMsgs.Text = "Show All Messages"
        '
        'frmEditSOSResources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(861, 400)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSResources"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Resources"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.cmsResources.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridResources As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelResourceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnAddNew As System.Windows.Forms.Button
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents btnDelRess As System.Windows.Forms.Button
    Protected Friend WithEvents cmsResources As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddRes As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelRes As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyRes As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemResCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCopyClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowAllMsgs As System.Windows.Forms.ToolStripMenuItem

End Class
