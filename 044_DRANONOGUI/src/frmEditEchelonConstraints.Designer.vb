<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEchelonConstraints
    Inherits DRANONO.GUI.TMOEchelonForm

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEchelonConstraints))
        Me.gridUserDefCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsUserDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddUserDefCons = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserDefCopyClip = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemUserDefPasteClip = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemEditUserDefRespData = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemUserDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        Me.EchelonConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.splitMain = New System.Windows.Forms.SplitContainer
        Me.splitUserFromPreDef = New System.Windows.Forms.SplitContainer
        Me.gbPreDefCons = New System.Windows.Forms.GroupBox
        Me.btnEditPreDefRespData = New System.Windows.Forms.Button
        Me.btnDelPreDefCons = New System.Windows.Forms.Button
        Me.btnAddNewPreDef = New System.Windows.Forms.Button
        Me.ilAddBtnImages = New System.Windows.Forms.ImageList(Me.components)
        Me.gridPreDefCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsPreDefCons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemPreDefDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemPreConCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemPreConCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemEditPreDefRespData = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemPreDefShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        Me.gbUserDefCons = New System.Windows.Forms.GroupBox
        Me.btnEditUserDefRespData = New System.Windows.Forms.Button
        Me.btnDelUserDefCons = New System.Windows.Forms.Button
        Me.txtNum2Add = New System.Windows.Forms.TextBox
        Me.btnAddNewUserDef = New System.Windows.Forms.Button
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.gbModCons = New System.Windows.Forms.GroupBox
        Me.gridModCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ModelConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbEchCons2 = New System.Windows.Forms.GroupBox
        Me.gridSubechCons = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmAddBtnItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsUserDefCons.SuspendLayout()
        CType(Me.EchelonConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitUserFromPreDef.Panel1.SuspendLayout()
        Me.splitUserFromPreDef.Panel2.SuspendLayout()
        Me.splitUserFromPreDef.SuspendLayout()
        Me.gbPreDefCons.SuspendLayout()
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPreDefCons.SuspendLayout()
        Me.gbUserDefCons.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.gbModCons.SuspendLayout()
        CType(Me.gridModCons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbEchCons2.SuspendLayout()
        CType(Me.gridSubechCons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(5260, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(5179, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 659)
        Me.panFormBtns.Size = New System.Drawing.Size(1202, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 688)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 688)
        Me.tspBottom.Size = New System.Drawing.Size(1202, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1202, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 688)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1202, 49)
        '
        'gridUserDefCons
        '
        Me.gridUserDefCons.AllowDelete = True
        Me.gridUserDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUserDefCons.AllowFiltering = True
        Me.gridUserDefCons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridUserDefCons.AutoClipboard = True
        Me.gridUserDefCons.AutoGenerateColumns = False
        Me.gridUserDefCons.ColumnInfo = resources.GetString("gridUserDefCons.ColumnInfo")
        Me.gridUserDefCons.ContextMenuStrip = Me.cmsUserDefCons
        Me.gridUserDefCons.DataSource = Me.EchelonConstraintBindingSource
        Me.gridUserDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridUserDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridUserDefCons.ExtendLastCol = True
        Me.gridUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridUserDefCons.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUserDefCons.Location = New System.Drawing.Point(6, 19)
        Me.gridUserDefCons.Name = "gridUserDefCons"
        Me.gridUserDefCons.Rows.Count = 1
        Me.gridUserDefCons.Rows.DefaultSize = 17
        Me.gridUserDefCons.ShowCellLabels = True
        Me.gridUserDefCons.Size = New System.Drawing.Size(729, 247)
        Me.gridUserDefCons.StyleInfo = resources.GetString("gridUserDefCons.StyleInfo")
        Me.gridUserDefCons.TabIndex = 11
        Me.gridUserDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsUserDefCons
        '
        Me.cmsUserDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddUserDefCons, Me.cmsItemUserDefDelete, Me.cmsItemUserDefCopy, Me.ToolStripSeparator4, Me.cmsItemUserConCopyWithHead, Me.cmsItemUserConCopyWithoutHead, Me.ToolStripSeparator5, Me.cmsItemUserDefCopyClip, Me.cmsItemUserDefPasteClip, Me.ToolStripSeparator6, Me.cmsItemEditUserDefRespData, Me.ToolStripMenuItem4, Me.cmsItemUserDefShowAllMsgs})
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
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
        Me.cmsItemUserDefCopyClip.Visible = False
        '
        'cmsItemUserDefPasteClip
        '
        Me.cmsItemUserDefPasteClip.Name = "cmsItemUserDefPasteClip"
        Me.cmsItemUserDefPasteClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemUserDefPasteClip.Text = "Paste Constraint from Clipboard"
        Me.cmsItemUserDefPasteClip.Visible = False
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(260, 6)
        Me.ToolStripSeparator6.Visible = False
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
        'EchelonConstraintBindingSource
        '
        Me.EchelonConstraintBindingSource.DataSource = GetType(Global.DRANONO.EchelonConstraint)
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.splitUserFromPreDef)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.SplitContainer2)
        Me.splitMain.Size = New System.Drawing.Size(1202, 610)
        Me.splitMain.SplitterDistance = 741
        Me.splitMain.TabIndex = 12
        '
        'splitUserFromPreDef
        '
        Me.splitUserFromPreDef.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitUserFromPreDef.Location = New System.Drawing.Point(0, 0)
        Me.splitUserFromPreDef.Name = "splitUserFromPreDef"
        Me.splitUserFromPreDef.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitUserFromPreDef.Panel1
        '
        Me.splitUserFromPreDef.Panel1.Controls.Add(Me.gbPreDefCons)
        '
        'splitUserFromPreDef.Panel2
        '
        Me.splitUserFromPreDef.Panel2.Controls.Add(Me.gbUserDefCons)
        Me.splitUserFromPreDef.Size = New System.Drawing.Size(741, 610)
        Me.splitUserFromPreDef.SplitterDistance = 305
        Me.splitUserFromPreDef.TabIndex = 13
        '
        'gbPreDefCons
        '
        Me.gbPreDefCons.Controls.Add(Me.btnEditPreDefRespData)
        Me.gbPreDefCons.Controls.Add(Me.btnDelPreDefCons)
        Me.gbPreDefCons.Controls.Add(Me.btnAddNewPreDef)
        Me.gbPreDefCons.Controls.Add(Me.gridPreDefCons)
        Me.gbPreDefCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbPreDefCons.Location = New System.Drawing.Point(0, 0)
        Me.gbPreDefCons.Name = "gbPreDefCons"
        Me.gbPreDefCons.Size = New System.Drawing.Size(741, 305)
        Me.gbPreDefCons.TabIndex = 0
        Me.gbPreDefCons.TabStop = False
        Me.gbPreDefCons.Text = "Pre-Defined Constraints"
        '
        'btnEditPreDefRespData
        '
        Me.btnEditPreDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditPreDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditPreDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditPreDefRespData.Location = New System.Drawing.Point(466, 276)
        Me.btnEditPreDefRespData.Name = "btnEditPreDefRespData"
        Me.btnEditPreDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditPreDefRespData.TabIndex = 20
        Me.btnEditPreDefRespData.Text = "Edit Response Data"
        Me.btnEditPreDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelPreDefCons
        '
        Me.btnDelPreDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPreDefCons.Location = New System.Drawing.Point(618, 276)
        Me.btnDelPreDefCons.Name = "btnDelPreDefCons"
        Me.btnDelPreDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPreDefCons.TabIndex = 21
        Me.btnDelPreDefCons.Text = "Delete"
        Me.btnDelPreDefCons.UseVisualStyleBackColor = True
        '
        'btnAddNewPreDef
        '
        Me.btnAddNewPreDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewPreDef.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddNewPreDef.ImageIndex = 0
        Me.btnAddNewPreDef.ImageList = Me.ilAddBtnImages
        Me.btnAddNewPreDef.Location = New System.Drawing.Point(680, 276)
        Me.btnAddNewPreDef.Name = "btnAddNewPreDef"
        Me.btnAddNewPreDef.Size = New System.Drawing.Size(54, 23)
        Me.btnAddNewPreDef.TabIndex = 19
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
        'gridPreDefCons
        '
        Me.gridPreDefCons.AllowDelete = True
        Me.gridPreDefCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPreDefCons.AllowFiltering = True
        Me.gridPreDefCons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridPreDefCons.AutoClipboard = True
        Me.gridPreDefCons.AutoGenerateColumns = False
        Me.gridPreDefCons.ColumnInfo = resources.GetString("gridPreDefCons.ColumnInfo")
        Me.gridPreDefCons.ContextMenuStrip = Me.cmsPreDefCons
        Me.gridPreDefCons.DataSource = Me.EchelonConstraintBindingSource
        Me.gridPreDefCons.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPreDefCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPreDefCons.ExtendLastCol = True
        Me.gridPreDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridPreDefCons.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPreDefCons.Location = New System.Drawing.Point(6, 19)
        Me.gridPreDefCons.Name = "gridPreDefCons"
        Me.gridPreDefCons.Rows.Count = 1
        Me.gridPreDefCons.Rows.DefaultSize = 17
        Me.gridPreDefCons.ShowCellLabels = True
        Me.gridPreDefCons.Size = New System.Drawing.Size(729, 251)
        Me.gridPreDefCons.StyleInfo = resources.GetString("gridPreDefCons.StyleInfo")
        Me.gridPreDefCons.TabIndex = 12
        Me.gridPreDefCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPreDefCons
        '
        Me.cmsPreDefCons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemPreDefDelete, Me.ToolStripMenuItem1, Me.cmsItemPreConCopyWithHead, Me.cmsItemPreConCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemEditPreDefRespData, Me.ToolStripSeparator3, Me.cmsItemPreDefShowAllMsgs})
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
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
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
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditPreDefRespData
        '
        Me.cmsItemEditPreDefRespData.Name = "cmsItemEditPreDefRespData"
        Me.cmsItemEditPreDefRespData.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditPreDefRespData.Text = "Edit Response Data"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPreDefShowAllMsgs
        '
        Me.cmsItemPreDefShowAllMsgs.Name = "cmsItemPreDefShowAllMsgs"
        Me.cmsItemPreDefShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPreDefShowAllMsgs.Text = "Show All Messages"
        '
        'gbUserDefCons
        '
        Me.gbUserDefCons.Controls.Add(Me.btnEditUserDefRespData)
        Me.gbUserDefCons.Controls.Add(Me.btnDelUserDefCons)
        Me.gbUserDefCons.Controls.Add(Me.txtNum2Add)
        Me.gbUserDefCons.Controls.Add(Me.btnAddNewUserDef)
        Me.gbUserDefCons.Controls.Add(Me.gridUserDefCons)
        Me.gbUserDefCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbUserDefCons.ForeColor = System.Drawing.Color.Black
        Me.gbUserDefCons.Location = New System.Drawing.Point(0, 0)
        Me.gbUserDefCons.Name = "gbUserDefCons"
        Me.gbUserDefCons.Size = New System.Drawing.Size(741, 301)
        Me.gbUserDefCons.TabIndex = 12
        Me.gbUserDefCons.TabStop = False
        Me.gbUserDefCons.Text = "User Defined Constraints"
        '
        'btnEditUserDefRespData
        '
        Me.btnEditUserDefRespData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditUserDefRespData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditUserDefRespData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditUserDefRespData.Location = New System.Drawing.Point(430, 272)
        Me.btnEditUserDefRespData.Name = "btnEditUserDefRespData"
        Me.btnEditUserDefRespData.Size = New System.Drawing.Size(146, 23)
        Me.btnEditUserDefRespData.TabIndex = 17
        Me.btnEditUserDefRespData.Text = "Edit Response Data"
        Me.btnEditUserDefRespData.UseVisualStyleBackColor = True
        '
        'btnDelUserDefCons
        '
        Me.btnDelUserDefCons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelUserDefCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelUserDefCons.Location = New System.Drawing.Point(582, 272)
        Me.btnDelUserDefCons.Name = "btnDelUserDefCons"
        Me.btnDelUserDefCons.Size = New System.Drawing.Size(56, 23)
        Me.btnDelUserDefCons.TabIndex = 16
        Me.btnDelUserDefCons.Text = "Delete"
        Me.btnDelUserDefCons.UseVisualStyleBackColor = True
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(644, 274)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 13
        '
        'btnAddNewUserDef
        '
        Me.btnAddNewUserDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewUserDef.Location = New System.Drawing.Point(690, 272)
        Me.btnAddNewUserDef.Name = "btnAddNewUserDef"
        Me.btnAddNewUserDef.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewUserDef.TabIndex = 12
        Me.btnAddNewUserDef.Text = "Add"
        Me.btnAddNewUserDef.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.gbModCons)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.gbEchCons2)
        Me.SplitContainer2.Size = New System.Drawing.Size(457, 610)
        Me.SplitContainer2.SplitterDistance = 281
        Me.SplitContainer2.TabIndex = 0
        '
        'gbModCons
        '
        Me.gbModCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbModCons.Controls.Add(Me.gridModCons)
        Me.gbModCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbModCons.ForeColor = System.Drawing.Color.Black
        Me.gbModCons.Location = New System.Drawing.Point(3, 3)
        Me.gbModCons.Name = "gbModCons"
        Me.gbModCons.Size = New System.Drawing.Size(451, 275)
        Me.gbModCons.TabIndex = 1
        Me.gbModCons.TabStop = False
        Me.gbModCons.Text = "Contributing Model Constraints"
        '
        'gridModCons
        '
        Me.gridModCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridModCons.AllowFiltering = True
        Me.gridModCons.AutoClipboard = True
        Me.gridModCons.AutoGenerateColumns = False
        Me.gridModCons.ColumnInfo = resources.GetString("gridModCons.ColumnInfo")
        Me.gridModCons.DataSource = Me.ModelConstraintBindingSource
        Me.gridModCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridModCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridModCons.ExtendLastCol = True
        Me.gridModCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridModCons.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridModCons.Location = New System.Drawing.Point(3, 16)
        Me.gridModCons.Name = "gridModCons"
        Me.gridModCons.Rows.Count = 1
        Me.gridModCons.Rows.DefaultSize = 17
        Me.gridModCons.ShowCellLabels = True
        Me.gridModCons.Size = New System.Drawing.Size(445, 256)
        Me.gridModCons.TabIndex = 0
        Me.gridModCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ModelConstraintBindingSource
        '
        Me.ModelConstraintBindingSource.DataSource = GetType(Global.DRANONO.ModelConstraint)
        '
        'gbEchCons2
        '
        Me.gbEchCons2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbEchCons2.Controls.Add(Me.gridSubechCons)
        Me.gbEchCons2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbEchCons2.ForeColor = System.Drawing.Color.Black
        Me.gbEchCons2.Location = New System.Drawing.Point(3, 3)
        Me.gbEchCons2.Name = "gbEchCons2"
        Me.gbEchCons2.Size = New System.Drawing.Size(451, 319)
        Me.gbEchCons2.TabIndex = 1
        Me.gbEchCons2.TabStop = False
        Me.gbEchCons2.Text = "Contributing Subechelon Constraints"
        '
        'gridSubechCons
        '
        Me.gridSubechCons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSubechCons.AllowFiltering = True
        Me.gridSubechCons.AutoClipboard = True
        Me.gridSubechCons.AutoGenerateColumns = False
        Me.gridSubechCons.ColumnInfo = resources.GetString("gridSubechCons.ColumnInfo")
        Me.gridSubechCons.DataSource = Me.EchelonConstraintBindingSource
        Me.gridSubechCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSubechCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSubechCons.ExtendLastCol = True
        Me.gridSubechCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridSubechCons.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubechCons.Location = New System.Drawing.Point(3, 16)
        Me.gridSubechCons.Name = "gridSubechCons"
        Me.gridSubechCons.Rows.Count = 1
        Me.gridSubechCons.Rows.DefaultSize = 17
        Me.gridSubechCons.ShowCellLabels = True
        Me.gridSubechCons.Size = New System.Drawing.Size(445, 300)
        Me.gridSubechCons.TabIndex = 0
        Me.gridSubechCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmAddBtnItems
        '
        Me.cmAddBtnItems.Name = "cmAddBtnItems"
        Me.cmAddBtnItems.Size = New System.Drawing.Size(61, 4)
        '
        'frmEditEchelonConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1202, 710)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 525)
        Me.Name = "frmEditEchelonConstraints"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Constraints"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridUserDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsUserDefCons.ResumeLayout(False)
        CType(Me.EchelonConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.splitUserFromPreDef.Panel1.ResumeLayout(False)
        Me.splitUserFromPreDef.Panel2.ResumeLayout(False)
        Me.splitUserFromPreDef.ResumeLayout(False)
        Me.gbPreDefCons.ResumeLayout(False)
        CType(Me.gridPreDefCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPreDefCons.ResumeLayout(False)
        Me.gbUserDefCons.ResumeLayout(False)
        Me.gbUserDefCons.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.gbModCons.ResumeLayout(False)
        CType(Me.gridModCons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbEchCons2.ResumeLayout(False)
        CType(Me.gridSubechCons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridUserDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridSubechCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridModCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbUserDefCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbModCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbEchCons2 As System.Windows.Forms.GroupBox
    Protected Friend WithEvents EchelonConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnAddNewUserDef As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelUserDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents btnEditUserDefRespData As System.Windows.Forms.Button
    Protected Friend WithEvents splitUserFromPreDef As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbPreDefCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridPreDefCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnEditPreDefRespData As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPreDefCons As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddNewPreDef As System.Windows.Forms.Button
    Protected Friend WithEvents ilAddBtnImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmsPreDefCons As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemPreDefDelete As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPreConCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPreConCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditPreDefRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPreDefShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmAddBtnItems As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsUserDefCons As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddUserDefCons As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserDefDelete As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserDefCopy As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserConCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserConCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefCopyClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemUserDefPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditUserDefRespData As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemUserDefShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
End Class
