<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditModelConstraints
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelConstraints))
        Me.btnAddNewUserDef = New System.Windows.Forms.Button
        Me.gridUserDefCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsUserDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddUserDefCons = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserDefCopyClip = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefPasteClip = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemEditUserDefRespData = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        Me.ModelConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNum2Add = New System.Windows.Forms.TextBox
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnEditPreDefRespData = New System.Windows.Forms.Button
        Me.btnDelPreDefCons = New System.Windows.Forms.Button
        Me.btnAddNewPreDef = New System.Windows.Forms.Button
        Me.gridPreDefCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsPreDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemPreDefDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemPreConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemPreConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemEditPreDefRespData = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemPreDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        Me.btnEditUserDefRespData = New System.Windows.Forms.Button
        Me.btnDelUserDefCons = New System.Windows.Forms.Button
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspPreDefCons = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.cspUserDefCons = New C1.Win.C1SplitContainer.C1SplitterPanel
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsUserDefCons.SuspendLayout()
        CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPreDefCons.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspPreDefCons.SuspendLayout()
        Me.cspUserDefCons.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2259, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2178, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 652)
        Me.panFormBtns.Size = New System.Drawing.Size(974, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 681)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 681)
        Me.tspBottom.Size = New System.Drawing.Size(974, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(974, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 681)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(974, 49)
        '
        'btnAddNewUserDef
        '
        Me.btnAddNewUserDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewUserDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewUserDef.Location = New System.Drawing.Point(926, 384)
        Me.btnAddNewUserDef.Name = "btnAddNewUserDef"
        Me.btnAddNewUserDef.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewUserDef.TabIndex = 6
        Me.btnAddNewUserDef.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNewUserDef, "Add new constraints to the list")
        Me.btnAddNewUserDef.UseVisualStyleBackColor = True
        '
        'gridUserDefCons
        '
        Me.gridUserDefCons.AllowDelete = True
        Me.gridUserDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridUserDefCons.AllowFiltering = True
        Me.gridUserDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridUserDefCons.AutoClipboard = True
        Me.gridUserDefCons.AutoGenerateColumns = False
        Me.gridUserDefCons.ColumnInfo = resources.GetString("gridUserDefCons.ColumnInfo")
        Me.gridUserDefCons.ContextMenuStrip = Me.cmsUserDefCons
        Me.gridUserDefCons.DataSource = Me.ModelConstraintBindingSource
        Me.gridUserDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridUserDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridUserDefCons.ExtendLastCol = True
        Me.gridUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridUserDefCons.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUserDefCons.Location = New System.Drawing.Point(3, 3)
        Me.gridUserDefCons.Name = "gridUserDefCons"
        Me.gridUserDefCons.Rows.Count = 1
        Me.gridUserDefCons.Rows.DefaultSize = 17
        Me.gridUserDefCons.ShowCellLabels = True
        Me.gridUserDefCons.Size = New System.Drawing.Size(968, 375)
        Me.gridUserDefCons.StyleInfo = resources.GetString("gridUserDefCons.StyleInfo")
        Me.gridUserDefCons.TabIndex = 3
        Me.gridUserDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsUserDefCons
        '
        Me.cmsUserDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddUserDefCons, Me.cmsItemUserDefDelete, Me.cmsItemUserDefCopy, Me.ToolStripSeparator3, Me.cmsItemUserConCopyWithHead, Me.cmsItemUserConCopyWithoutHead, Me.ToolStripSeparator5, Me.cmsItemUserDefCopyClip, Me.cmsItemUserDefPasteClip, Me.ToolStripMenuItem2, Me.cmsItemEditUserDefRespData, Me.ToolStripMenuItem4, Me.cmsItemUserDefShowAllMsgs})
        Me.cmsUserDefCons.Name = "cmsUserDefCons"
        Me.cmsUserDefCons.Size = New System.Drawing.Size(264, 226)
        '
        'cmsItemAddUserDefCons
        '
        Me.cmsItemAddUserDefCons.Name = "cmsItemAddUserDefCons"
        Me.cmsItemAddUserDefCons.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddUserDefCons.Text = "Add Constraint"
        '
        'cmsItemUserDefDelete
        '
        Me.cmsItemUserDefDelete.Image = CType(resources.GetObject("cmsItemUserDefDelete.Image"), System.Drawing.Image)
        Me.cmsItemUserDefDelete.Name = "cmsItemUserDefDelete"
        Me.cmsItemUserDefDelete.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefDelete.Text = "Delete Constraint"
        '
        'cmsItemUserDefCopy
        '
        Me.cmsItemUserDefCopy.Name = "cmsItemUserDefCopy"
        Me.cmsItemUserDefCopy.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefCopy.Text = "Copy Constraint"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemUserConCopyWithHead
        '
        Me.cmsItemUserConCopyWithHead.Name = "cmsItemUserConCopyWithHead"
        Me.cmsItemUserConCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserConCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemUserConCopyWithoutHead
        '
        Me.cmsItemUserConCopyWithoutHead.Name = "cmsItemUserConCopyWithoutHead"
        Me.cmsItemUserConCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemUserConCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserConCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemUserDefCopyClip
        '
        Me.cmsItemUserDefCopyClip.Name = "cmsItemUserDefCopyClip"
        Me.cmsItemUserDefCopyClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefCopyClip.Text = "Copy Constraint to Clipboard"
        '
        'cmsItemUserDefPasteClip
        '
        Me.cmsItemUserDefPasteClip.Name = "cmsItemUserDefPasteClip"
        Me.cmsItemUserDefPasteClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefPasteClip.Text = "Paste Constraint from Clipboard"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditUserDefRespData
        '
        Me.cmsItemEditUserDefRespData.Name = "cmsItemEditUserDefRespData"
        Me.cmsItemEditUserDefRespData.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditUserDefRespData.Text = "Edit Response Data"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemUserDefShowAllMsgs
        '
        Me.cmsItemUserDefShowAllMsgs.Name = "cmsItemUserDefShowAllMsgs"
        Me.cmsItemUserDefShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefShowAllMsgs.Text = "Show All Messages"
        '
        'ModelConstraintBindingSource
        '
        Me.ModelConstraintBindingSource.DataSource = GetType(ModelConstraint)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(880, 386)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 5
        Me.toolTip.SetToolTip(Me.txtNum2Add, "Enter the number of constraints to add")
        '
        'ilAddBtnImages
        '
        Me.ilAddBtnImages.ImageStream = CType(resources.GetObject("ilAddBtnImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilAddBtnImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ilAddBtnImages.Images.SetKeyName(0, "Expand_small.bmp")
        '
        'cmAddBtnItems
        '
        Me.cmAddBtnItems.Name = "cmAddBtnItems"
        Me.cmAddBtnItems.Size = New System.Drawing.Size(61, 4)
        '
        'btnEditPreDefRespData
        '
        Me.btnEditPreDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditPreDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditPreDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditPreDefRespData.Location = New System.Drawing.Point(701, 114)
        Me.btnEditPreDefRespData.Name = "btnEditPreDefRespData"
        Me.btnEditPreDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditPreDefRespData.TabIndex = 6
        Me.btnEditPreDefRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditPreDefRespData, "Edit the response data of the currently selected constraint")
        Me.btnEditPreDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelPreDefCons
        '
        Me.btnDelPreDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPreDefCons.Location = New System.Drawing.Point(853, 114)
        Me.btnDelPreDefCons.Name = "btnDelPreDefCons"
        Me.btnDelPreDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPreDefCons.TabIndex = 4
        Me.btnDelPreDefCons.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelPreDefCons, "Delete the currently selected constraint(s)")
        Me.btnDelPreDefCons.UseVisualStyleBackColor = True
        '
        'btnAddNewPreDef
        '
        Me.btnAddNewPreDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewPreDef.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddNewPreDef.ImageIndex = 0
        Me.btnAddNewPreDef.ImageList = Me.ilAddBtnImages
        Me.btnAddNewPreDef.Location = New System.Drawing.Point(915, 114)
        Me.btnAddNewPreDef.Name = "btnAddNewPreDef"
        Me.btnAddNewPreDef.Size = New System.Drawing.Size(54, 23)
        Me.btnAddNewPreDef.TabIndex = 5
        Me.btnAddNewPreDef.Text = "Add"
        Me.btnAddNewPreDef.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolTip.SetToolTip(Me.btnAddNewPreDef, "Add a predefined constraint to the list")
        Me.btnAddNewPreDef.UseVisualStyleBackColor = True
        '
        'gridPreDefCons
        '
        Me.gridPreDefCons.AllowDelete = True
        Me.gridPreDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPreDefCons.AllowFiltering = True
        Me.gridPreDefCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPreDefCons.AutoClipboard = True
        Me.gridPreDefCons.AutoGenerateColumns = False
        Me.gridPreDefCons.ColumnInfo = resources.GetString("gridPreDefCons.ColumnInfo")
        Me.gridPreDefCons.ContextMenuStrip = Me.cmsPreDefCons
        Me.gridPreDefCons.DataSource = Me.ModelConstraintBindingSource
        Me.gridPreDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPreDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPreDefCons.ExtendLastCol = True
        Me.gridPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridPreDefCons.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPreDefCons.Location = New System.Drawing.Point(3, 3)
        Me.gridPreDefCons.Name = "gridPreDefCons"
        Me.gridPreDefCons.Rows.Count = 1
        Me.gridPreDefCons.Rows.DefaultSize = 17
        Me.gridPreDefCons.ShowCellLabels = True
        Me.gridPreDefCons.Size = New System.Drawing.Size(968, 105)
        Me.gridPreDefCons.StyleInfo = resources.GetString("gridPreDefCons.StyleInfo")
        Me.gridPreDefCons.TabIndex = 3
        Me.gridPreDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPreDefCons
        '
        Me.cmsPreDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemPreDefDelete, Me.ToolStripSeparator4, Me.cmsItemPreConCopyWithHead, Me.cmsItemPreConCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemEditPreDefRespData, Me.ToolStripMenuItem3, Me.cmsItemPreDefShowAllMsgs})
        Me.cmsPreDefCons.Name = "ContextMenuStrip1"
        Me.cmsPreDefCons.Size = New System.Drawing.Size(264, 132)
        '
        'cmsItemPreDefDelete
        '
        Me.cmsItemPreDefDelete.Image = CType(resources.GetObject("cmsItemPreDefDelete.Image"), System.Drawing.Image)
        Me.cmsItemPreDefDelete.Name = "cmsItemPreDefDelete"
        Me.cmsItemPreDefDelete.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPreDefDelete.Text = "Delete Constraint"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPreConCopyWithHead
        '
        Me.cmsItemPreConCopyWithHead.Name = "cmsItemPreConCopyWithHead"
        Me.cmsItemPreConCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPreConCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPreConCopyWithoutHead
        '
        Me.cmsItemPreConCopyWithoutHead.Name = "cmsItemPreConCopyWithoutHead"
        Me.cmsItemPreConCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPreConCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPreConCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditPreDefRespData
        '
        Me.cmsItemEditPreDefRespData.Name = "cmsItemEditPreDefRespData"
        Me.cmsItemEditPreDefRespData.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditPreDefRespData.Text = "Edit Response Data"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPreDefShowAllMsgs
        '
        Me.cmsItemPreDefShowAllMsgs.Name = "cmsItemPreDefShowAllMsgs"
        Me.cmsItemPreDefShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPreDefShowAllMsgs.Text = "Show All Messages"
        '
        'btnEditUserDefRespData
        '
        Me.btnEditUserDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditUserDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditUserDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditUserDefRespData.Location = New System.Drawing.Point(666, 384)
        Me.btnEditUserDefRespData.Name = "btnEditUserDefRespData"
        Me.btnEditUserDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditUserDefRespData.TabIndex = 7
        Me.btnEditUserDefRespData.Text = "Edit Response Data"
        Me.toolTip.SetToolTip(Me.btnEditUserDefRespData, "Edit the response data of the currently selected constraint")
        Me.btnEditUserDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelUserDefCons
        '
        Me.btnDelUserDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelUserDefCons.Location = New System.Drawing.Point(818, 384)
        Me.btnDelUserDefCons.Name = "btnDelUserDefCons"
        Me.btnDelUserDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelUserDefCons.TabIndex = 4
        Me.btnDelUserDefCons.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelUserDefCons, "Delete the currently selected constraint(s)")
        Me.btnDelUserDefCons.UseVisualStyleBackColor = True
        '
        'cscMain
        '
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspPreDefCons)
        Me.cscMain.Panels.Add(Me.cspUserDefCons)
        Me.cscMain.Size = New System.Drawing.Size(974, 603)
        Me.cscMain.TabIndex = 17
        '
        'cspPreDefCons
        '
        Me.cspPreDefCons.Collapsible = True
        Me.cspPreDefCons.Controls.Add(Me.gridPreDefCons)
        Me.cspPreDefCons.Controls.Add(Me.btnEditPreDefRespData)
        Me.cspPreDefCons.Controls.Add(Me.btnDelPreDefCons)
        Me.cspPreDefCons.Controls.Add(Me.btnAddNewPreDef)
        Me.cspPreDefCons.Height = 168
        Me.cspPreDefCons.Location = New System.Drawing.Point(0, 21)
        Me.cspPreDefCons.Name = "cspPreDefCons"
        Me.cspPreDefCons.Size = New System.Drawing.Size(974, 140)
        Me.cspPreDefCons.SizeRatio = 28.047R
        Me.cspPreDefCons.TabIndex = 0
        Me.cspPreDefCons.Text = "Pre-Defined Constraints"
        '
        'cspUserDefCons
        '
        Me.cspUserDefCons.Controls.Add(Me.btnEditUserDefRespData)
        Me.cspUserDefCons.Controls.Add(Me.gridUserDefCons)
        Me.cspUserDefCons.Controls.Add(Me.btnDelUserDefCons)
        Me.cspUserDefCons.Controls.Add(Me.btnAddNewUserDef)
        Me.cspUserDefCons.Controls.Add(Me.txtNum2Add)
        Me.cspUserDefCons.Height = 100
        Me.cspUserDefCons.Location = New System.Drawing.Point(0, 193)
        Me.cspUserDefCons.Name = "cspUserDefCons"
        Me.cspUserDefCons.Size = New System.Drawing.Size(974, 410)
        Me.cspUserDefCons.TabIndex = 1
        Me.cspUserDefCons.Text = "User-Defined Constraints"
        '
        'frmEditModelConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(974, 703)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmEditModelConstraints"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Constraints"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsUserDefCons.ResumeLayout(False)
        CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPreDefCons.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspPreDefCons.ResumeLayout(False)
        Me.cspUserDefCons.ResumeLayout(False)
        Me.cspUserDefCons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnAddNewUserDef As System.Windows.Forms.Button
    Protected Friend WithEvents gridUserDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents ModelConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents gridPreDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnAddNewPreDef As System.Windows.Forms.Button
    Protected Friend WithEvents cmsPreDefCons As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsUserDefCons As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemUserDefDelete As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPreDefDelete As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnDelPreDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelUserDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemAddUserDefCons As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnEditPreDefRespData As System.Windows.Forms.Button
    Protected Friend WithEvents btnEditUserDefRespData As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemEditUserDefRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditPreDefRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefCopy As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserConCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserConCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPreConCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPreConCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPreDefShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserDefCopyClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspPreDefCons As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspUserDefCons As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
