<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditModelComponents
    Inherits TMOModelForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelComponents))
        Me.btnAddNew = New System.Windows.Forms.Button()
        Me.gridComps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsComps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCompCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCompCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCopyClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPasteClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVisEffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemVisFREffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemVisDTEffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelComponentBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnDelComps = New System.Windows.Forms.Button()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridComps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsComps.SuspendLayout()
        CType(Me.ModelComponentBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 345)
        Me.panFormBtns.Size = New System.Drawing.Size(884, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 374)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 374)
        Me.tspBottom.Size = New System.Drawing.Size(884, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(884, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 374)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(884, 49)
        '
        'btnAddNew
        '
        Me.btnAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNew.Location = New System.Drawing.Point(836, 264)
        Me.btnAddNew.Name = "btnAddNew"
        Me.btnAddNew.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNew.TabIndex = 4
        Me.btnAddNew.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNew, "Add new components to the list")
        Me.btnAddNew.UseVisualStyleBackColor = True
        '
        'gridComps
        '
        Me.gridComps.AllowDelete = True
        Me.gridComps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridComps.AllowFiltering = True
        Me.gridComps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridComps.AutoClipboard = True
        Me.gridComps.AutoGenerateColumns = False
        Me.gridComps.ColumnInfo = resources.GetString("gridComps.ColumnInfo")
        Me.gridComps.ContextMenuStrip = Me.cmsComps
        Me.gridComps.DataSource = Me.ModelComponentBindingSource
        Me.gridComps.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridComps.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridComps.ExtendLastCol = True
        Me.gridComps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridComps.Location = New System.Drawing.Point(0, 0)
        Me.gridComps.Name = "gridComps"
        Me.gridComps.Rows.Count = 1
        Me.gridComps.Rows.DefaultSize = 17
        Me.gridComps.ShowCellLabels = True
        Me.gridComps.Size = New System.Drawing.Size(881, 258)
        Me.gridComps.StyleInfo = resources.GetString("gridComps.StyleInfo")
        Me.gridComps.TabIndex = 5
        Me.gridComps.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsComps
        '
        Me.cmsComps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddComp, Me.cmsItemDelComp, Me.cmsItemCopyComp, Me.ToolStripSeparator3, Me.cmsItemCompCopyWithHead, Me.cmsItemCompCopyWithoutHead, Me.ToolStripSeparator4, Me.cmsItemCopyClip, Me.cmsItemPasteClip, Me.ToolStripMenuItem1, Me.cmsItemVisEffects, Me.ToolStripMenuItem2, Me.cmsItemShowAllMsgs})
        Me.cmsComps.Name = "cmsComps"
        Me.cmsComps.Size = New System.Drawing.Size(264, 226)
        '
        'cmsItemAddComp
        '
        Me.cmsItemAddComp.Name = "cmsItemAddComp"
        Me.cmsItemAddComp.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddComp.Text = "Add Component"
        '
        'cmsItemDelComp
        '
        Me.cmsItemDelComp.Image = CType(resources.GetObject("cmsItemDelComp.Image"), System.Drawing.Image)
        Me.cmsItemDelComp.Name = "cmsItemDelComp"
        Me.cmsItemDelComp.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelComp.Text = "Delete Component"
        '
        'cmsItemCopyComp
        '
        Me.cmsItemCopyComp.Name = "cmsItemCopyComp"
        Me.cmsItemCopyComp.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyComp.Text = "Copy Component"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCompCopyWithHead
        '
        Me.cmsItemCompCopyWithHead.Name = "cmsItemCompCopyWithHead"
        Me.cmsItemCompCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCompCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCompCopyWithoutHead
        '
        Me.cmsItemCompCopyWithoutHead.Name = "cmsItemCompCopyWithoutHead"
        Me.cmsItemCompCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCompCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCompCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCopyClip
        '
        Me.cmsItemCopyClip.Name = "cmsItemCopyClip"
        Me.cmsItemCopyClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyClip.Text = "Copy Component to Clipboard"
        '
        'cmsItemPasteClip
        '
        Me.cmsItemPasteClip.Name = "cmsItemPasteClip"
        Me.cmsItemPasteClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPasteClip.Text = "Paste Component from Clipboard"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVisEffects
        '
        Me.cmsItemVisEffects.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemVisFREffects, Me.cmsItemVisDTEffects})
        Me.cmsItemVisEffects.Image = CType(resources.GetObject("cmsItemVisEffects.Image"), System.Drawing.Image)
        Me.cmsItemVisEffects.Name = "cmsItemVisEffects"
        Me.cmsItemVisEffects.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVisEffects.Text = "Visualize All Effects"
        '
        'cmsItemVisFREffects
        '
        Me.cmsItemVisFREffects.Name = "cmsItemVisFREffects"
        Me.cmsItemVisFREffects.Size = New System.Drawing.Size(135, 22)
        Me.cmsItemVisFREffects.Text = "Failure Rate"
        '
        'cmsItemVisDTEffects
        '
        Me.cmsItemVisDTEffects.Name = "cmsItemVisDTEffects"
        Me.cmsItemVisDTEffects.Size = New System.Drawing.Size(135, 22)
        Me.cmsItemVisDTEffects.Text = "Downtime"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemShowAllMsgs
        '
        Me.cmsItemShowAllMsgs.Name = "cmsItemShowAllMsgs"
        Me.cmsItemShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemShowAllMsgs.Text = "Show All Messages"
        '
        'ModelComponentBindingSource
        '
        Me.ModelComponentBindingSource.DataSource = GetType(ModelComponent)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Location = New System.Drawing.Point(790, 266)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 6
        Me.toolTip.SetToolTip(Me.txtNum2Add, "Enter the number of components to add")
        '
        'panMain
        '
        Me.panMain.BackColor = System.Drawing.Color.Transparent
        Me.panMain.Controls.Add(Me.btnDelComps)
        Me.panMain.Controls.Add(Me.gridComps)
        Me.panMain.Controls.Add(Me.txtNum2Add)
        Me.panMain.Controls.Add(Me.btnAddNew)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(884, 296)
        Me.panMain.TabIndex = 11
        '
        'btnDelComps
        '
        Me.btnDelComps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelComps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelComps.Location = New System.Drawing.Point(728, 264)
        Me.btnDelComps.Name = "btnDelComps"
        Me.btnDelComps.Size = New System.Drawing.Size(56, 23)
        Me.btnDelComps.TabIndex = 18
        Me.btnDelComps.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelComps, "Delete currently selected component(s)")
        Me.btnDelComps.UseVisualStyleBackColor = True
        '
        'frmEditModelComponents
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 396)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditModelComponents"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Components"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridComps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsComps.ResumeLayout(False)
        CType(Me.ModelComponentBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnAddNew As System.Windows.Forms.Button
    Protected Friend WithEvents gridComps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents ModelComponentBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents cmsComps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemVisEffects As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVisFREffects As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVisDTEffects As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelComp As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnDelComps As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemAddComp As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyComp As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCompCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCompCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyClip As System.Windows.Forms.ToolStripMenuItem
End Class
