<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSConstraints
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSConstraints))
        Me.gridPreDefCons = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPreDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemPreDefDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPreConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPreConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditPreDefRespData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPreDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SOSConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddNewPreDef = New System.Windows.Forms.Button()
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnEditPreDefRespData = New System.Windows.Forms.Button()
        Me.btnDelPreDefCons = New System.Windows.Forms.Button()
        Me.btnEditUserDefRespData = New System.Windows.Forms.Button()
        Me.btnDelUserDefCons = New System.Windows.Forms.Button()
        Me.gridUserDefCons = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsUserDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddUserDefCons = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemUserDefDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemUserDefCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemUserConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemUserConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemUserDefCopyClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemUserDefPasteClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditUserDefRespData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemUserDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAddNewUserDef = New System.Windows.Forms.Button()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.c1spMain = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPreDefCons.SuspendLayout()
        CType(Me.SOSConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsUserDefCons.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.c1spMain.SuspendLayout()
        Me.C1SplitterPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(4220, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(4139, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 426)
        Me.panFormBtns.Size = New System.Drawing.Size(1187, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 455)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 455)
        Me.tspBottom.Size = New System.Drawing.Size(1187, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1187, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 455)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1187, 66)
        '
        'gridPreDefCons
        '
        Me.gridPreDefCons.AllowDelete = True
        Me.gridPreDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPreDefCons.AllowFiltering = True
        Me.gridPreDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPreDefCons.AutoClipboard = True
        Me.gridPreDefCons.AutoGenerateColumns = False
        Me.gridPreDefCons.ColumnInfo = resources.GetString("gridPreDefCons.ColumnInfo")
        Me.gridPreDefCons.ContextMenuStrip = Me.cmsPreDefCons
        Me.gridPreDefCons.DataSource = Me.SOSConstraintBindingSource
        Me.gridPreDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPreDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPreDefCons.ExtendLastCol = True
        Me.gridPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPreDefCons.Location = New System.Drawing.Point(3, 3)
        Me.gridPreDefCons.Name = "gridPreDefCons"
        Me.gridPreDefCons.Rows.Count = 1
        Me.gridPreDefCons.Rows.DefaultSize = 17
        Me.gridPreDefCons.ShowCellLabels = True
        Me.gridPreDefCons.Size = New System.Drawing.Size(1181, 86)
        Me.gridPreDefCons.StyleInfo = resources.GetString("gridPreDefCons.StyleInfo")
        Me.gridPreDefCons.TabIndex = 0
        Me.gridPreDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPreDefCons
        '
        Me.cmsPreDefCons.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPreDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemPreDefDelete, Me.ToolStripMenuItem1, Me.cmsItemPreConCopyWithHead, Me.cmsItemPreConCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemEditPreDefRespData, Me.ToolStripSeparator3, Me.cmsItemPreDefShowAllMsgs})
        Me.cmsPreDefCons.Name = "ContextMenuStrip1"
        Me.cmsPreDefCons.Size = New System.Drawing.Size(378, 182)
        '
        'cmsItemPreDefDelete
        '
        Me.cmsItemPreDefDelete.Image = CType(resources.GetObject("cmsItemPreDefDelete.Image"), System.Drawing.Image)
        Me.cmsItemPreDefDelete.Name = "cmsItemPreDefDelete"
        Me.cmsItemPreDefDelete.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemPreDefDelete.Text = "Delete Constraint"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemPreConCopyWithHead
        '
        Me.cmsItemPreConCopyWithHead.Name = "cmsItemPreConCopyWithHead"
        Me.cmsItemPreConCopyWithHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemPreConCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPreConCopyWithoutHead
        '
        Me.cmsItemPreConCopyWithoutHead.Name = "cmsItemPreConCopyWithoutHead"
        Me.cmsItemPreConCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPreConCopyWithoutHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemPreConCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemEditPreDefRespData
        '
        Me.cmsItemEditPreDefRespData.Name = "cmsItemEditPreDefRespData"
        Me.cmsItemEditPreDefRespData.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemEditPreDefRespData.Text = "Edit Response Data"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemPreDefShowAllMsgs
        '
        Me.cmsItemPreDefShowAllMsgs.Name = "cmsItemPreDefShowAllMsgs"
        Me.cmsItemPreDefShowAllMsgs.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemPreDefShowAllMsgs.Text = "Show All Messages"
        '
        'SOSConstraintBindingSource
        '
        Me.SOSConstraintBindingSource.DataSource = GetType(DRANONO.SOSConstraint)
        '
        'btnAddNewPreDef
        '
        Me.btnAddNewPreDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewPreDef.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddNewPreDef.ImageIndex = 0
        Me.btnAddNewPreDef.ImageList = Me.ilAddBtnImages
        Me.btnAddNewPreDef.Location = New System.Drawing.Point(1126, 95)
        Me.btnAddNewPreDef.Name = "btnAddNewPreDef"
        Me.btnAddNewPreDef.Size = New System.Drawing.Size(54, 23)
        Me.btnAddNewPreDef.TabIndex = 5
        Me.btnAddNewPreDef.Text = "Add"
        Me.btnAddNewPreDef.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddNewPreDef.UseVisualStyleBackColor = True
        '
        'ilAddBtnImages
        '
        Me.ilAddBtnImages.ImageStream = CType(resources.GetObject("ilAddBtnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilAddBtnImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ilAddBtnImages.Images.SetKeyName(0, "Expand_small.bmp")
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(1090, 159)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 26)
        Me.txtNum2Add.TabIndex = 6
        '
        'cmAddBtnItems
        '
        Me.cmAddBtnItems.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmAddBtnItems.Name = "cmAddBtnItems"
        Me.cmAddBtnItems.Size = New System.Drawing.Size(241, 37)
        '
        'btnEditPreDefRespData
        '
        Me.btnEditPreDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditPreDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditPreDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditPreDefRespData.Location = New System.Drawing.Point(910, 95)
        Me.btnEditPreDefRespData.Name = "btnEditPreDefRespData"
        Me.btnEditPreDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditPreDefRespData.TabIndex = 6
        Me.btnEditPreDefRespData.Text = "Edit Response Data"
        Me.btnEditPreDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelPreDefCons
        '
        Me.btnDelPreDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPreDefCons.Location = New System.Drawing.Point(1062, 95)
        Me.btnDelPreDefCons.Name = "btnDelPreDefCons"
        Me.btnDelPreDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPreDefCons.TabIndex = 18
        Me.btnDelPreDefCons.Text = "Delete"
        Me.btnDelPreDefCons.UseVisualStyleBackColor = True
        '
        'btnEditUserDefRespData
        '
        Me.btnEditUserDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditUserDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditUserDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditUserDefRespData.Location = New System.Drawing.Point(876, 157)
        Me.btnEditUserDefRespData.Name = "btnEditUserDefRespData"
        Me.btnEditUserDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditUserDefRespData.TabIndex = 7
        Me.btnEditUserDefRespData.Text = "Edit Response Data"
        Me.btnEditUserDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelUserDefCons
        '
        Me.btnDelUserDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelUserDefCons.Location = New System.Drawing.Point(1028, 157)
        Me.btnDelUserDefCons.Name = "btnDelUserDefCons"
        Me.btnDelUserDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelUserDefCons.TabIndex = 18
        Me.btnDelUserDefCons.Text = "Delete"
        Me.btnDelUserDefCons.UseVisualStyleBackColor = True
        '
        'gridUserDefCons
        '
        Me.gridUserDefCons.AllowDelete = True
        Me.gridUserDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUserDefCons.AllowFiltering = True
        Me.gridUserDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridUserDefCons.AutoClipboard = True
        Me.gridUserDefCons.AutoGenerateColumns = False
        Me.gridUserDefCons.ColumnInfo = resources.GetString("gridUserDefCons.ColumnInfo")
        Me.gridUserDefCons.ContextMenuStrip = Me.cmsUserDefCons
        Me.gridUserDefCons.DataSource = Me.SOSConstraintBindingSource
        Me.gridUserDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridUserDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridUserDefCons.ExtendLastCol = True
        Me.gridUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridUserDefCons.Location = New System.Drawing.Point(3, 3)
        Me.gridUserDefCons.Name = "gridUserDefCons"
        Me.gridUserDefCons.Rows.Count = 1
        Me.gridUserDefCons.Rows.DefaultSize = 17
        Me.gridUserDefCons.ShowCellLabels = True
        Me.gridUserDefCons.Size = New System.Drawing.Size(1181, 148)
        Me.gridUserDefCons.StyleInfo = resources.GetString("gridUserDefCons.StyleInfo")
        Me.gridUserDefCons.TabIndex = 0
        Me.gridUserDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsUserDefCons
        '
        Me.cmsUserDefCons.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsUserDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddUserDefCons, Me.cmsItemUserDefDelete, Me.cmsItemUserDefCopy, Me.ToolStripSeparator4, Me.cmsItemUserConCopyWithHead, Me.cmsItemUserConCopyWithoutHead, Me.ToolStripSeparator6, Me.cmsItemUserDefCopyClip, Me.cmsItemUserDefPasteClip, Me.ToolStripSeparator5, Me.cmsItemEditUserDefRespData, Me.ToolStripMenuItem4, Me.cmsItemUserDefShowAllMsgs})
        Me.cmsUserDefCons.Name = "cmsUserDefCons"
        Me.cmsUserDefCons.Size = New System.Drawing.Size(378, 316)
        '
        'cmsItemAddUserDefCons
        '
        Me.cmsItemAddUserDefCons.Name = "cmsItemAddUserDefCons"
        Me.cmsItemAddUserDefCons.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemAddUserDefCons.Text = "Add Constraint"
        '
        'cmsItemUserDefDelete
        '
        Me.cmsItemUserDefDelete.Image = CType(resources.GetObject("cmsItemUserDefDelete.Image"), System.Drawing.Image)
        Me.cmsItemUserDefDelete.Name = "cmsItemUserDefDelete"
        Me.cmsItemUserDefDelete.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserDefDelete.Text = "Delete Constraint"
        '
        'cmsItemUserDefCopy
        '
        Me.cmsItemUserDefCopy.Name = "cmsItemUserDefCopy"
        Me.cmsItemUserDefCopy.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserDefCopy.Text = "Copy Constraint"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemUserConCopyWithHead
        '
        Me.cmsItemUserConCopyWithHead.Name = "cmsItemUserConCopyWithHead"
        Me.cmsItemUserConCopyWithHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserConCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemUserConCopyWithoutHead
        '
        Me.cmsItemUserConCopyWithoutHead.Name = "cmsItemUserConCopyWithoutHead"
        Me.cmsItemUserConCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemUserConCopyWithoutHead.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserConCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemUserDefCopyClip
        '
        Me.cmsItemUserDefCopyClip.Name = "cmsItemUserDefCopyClip"
        Me.cmsItemUserDefCopyClip.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserDefCopyClip.Text = "Copy Constraint to Clipboard"
        '
        'cmsItemUserDefPasteClip
        '
        Me.cmsItemUserDefPasteClip.Name = "cmsItemUserDefPasteClip"
        Me.cmsItemUserDefPasteClip.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserDefPasteClip.Text = "Paste Constraint from Clipboard"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemEditUserDefRespData
        '
        Me.cmsItemEditUserDefRespData.Name = "cmsItemEditUserDefRespData"
        Me.cmsItemEditUserDefRespData.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemEditUserDefRespData.Text = "Edit Response Data"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(374, 6)
        '
        'cmsItemUserDefShowAllMsgs
        '
        Me.cmsItemUserDefShowAllMsgs.Name = "cmsItemUserDefShowAllMsgs"
        Me.cmsItemUserDefShowAllMsgs.Size = New System.Drawing.Size(377, 32)
        Me.cmsItemUserDefShowAllMsgs.Text = "Show All Messages"
        '
        'btnAddNewUserDef
        '
        Me.btnAddNewUserDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewUserDef.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddNewUserDef.ImageIndex = 0
        Me.btnAddNewUserDef.Location = New System.Drawing.Point(1135, 157)
        Me.btnAddNewUserDef.Name = "btnAddNewUserDef"
        Me.btnAddNewUserDef.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewUserDef.TabIndex = 5
        Me.btnAddNewUserDef.Text = "Add"
        Me.btnAddNewUserDef.UseVisualStyleBackColor = True
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 66)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.c1spMain)
        Me.cscMain.Panels.Add(Me.C1SplitterPanel2)
        Me.cscMain.Size = New System.Drawing.Size(1187, 360)
        Me.cscMain.TabIndex = 13
        '
        'c1spMain
        '
        Me.c1spMain.Collapsible = True
        Me.c1spMain.Controls.Add(Me.btnEditPreDefRespData)
        Me.c1spMain.Controls.Add(Me.gridPreDefCons)
        Me.c1spMain.Controls.Add(Me.btnDelPreDefCons)
        Me.c1spMain.Controls.Add(Me.btnAddNewPreDef)
        Me.c1spMain.Height = 152
        Me.c1spMain.Location = New System.Drawing.Point(0, 21)
        Me.c1spMain.Name = "c1spMain"
        Me.c1spMain.Size = New System.Drawing.Size(1187, 121)
        Me.c1spMain.SizeRatio = 42.816R
        Me.c1spMain.TabIndex = 0
        Me.c1spMain.Text = "Pre-Defined Constraints"
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.btnEditUserDefRespData)
        Me.C1SplitterPanel2.Controls.Add(Me.gridUserDefCons)
        Me.C1SplitterPanel2.Controls.Add(Me.btnDelUserDefCons)
        Me.C1SplitterPanel2.Controls.Add(Me.btnAddNewUserDef)
        Me.C1SplitterPanel2.Controls.Add(Me.txtNum2Add)
        Me.C1SplitterPanel2.Height = 204
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 177)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1187, 183)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "User-Defined Constraints"
        '
        'frmEditSOSConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1187, 487)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditSOSConstraints"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit System of Systems Constraints"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPreDefCons.ResumeLayout(False)
        CType(Me.SOSConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsUserDefCons.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.c1spMain.ResumeLayout(False)
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.C1SplitterPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridPreDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SOSConstraintBindingSource As BindingSource
    Protected Friend WithEvents btnAddNewPreDef As Button
    Protected Friend WithEvents ilAddBtnImages As ImageList
    Protected Friend WithEvents cmAddBtnItems As ContextMenuStrip
    Protected Friend WithEvents txtNum2Add As TextBox
    Protected Friend WithEvents btnAddNewUserDef As Button
    Protected Friend WithEvents gridUserDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnDelPreDefCons As Button
    Protected Friend WithEvents btnDelUserDefCons As Button
    Protected Friend WithEvents btnEditPreDefRespData As Button
    Protected Friend WithEvents btnEditUserDefRespData As Button
    Protected Friend WithEvents cmsPreDefCons As ContextMenuStrip
    Protected Friend WithEvents cmsItemPreDefDelete As ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditPreDefRespData As ToolStripMenuItem
    Protected Friend WithEvents cmsUserDefCons As ContextMenuStrip
    Protected Friend WithEvents cmsItemUserDefDelete As ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditUserDefRespData As ToolStripMenuItem
    Protected Friend WithEvents cmsItemAddUserDefCons As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Protected Friend WithEvents cmsItemPreConCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemPreConCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Protected Friend WithEvents cmsItemPreDefShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefCopy As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemUserConCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserConCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents c1spMain As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefCopyClip As ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserDefPasteClip As ToolStripMenuItem
End Class
