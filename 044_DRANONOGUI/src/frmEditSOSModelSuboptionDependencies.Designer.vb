<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditSOSModelSuboptionDependencies
    Inherits frmBulkModelEditBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSModelSuboptionDependencies))
        Me.tcDeps = New System.Windows.Forms.TabControl()
        Me.tpNecDeps = New System.Windows.Forms.TabPage()
        Me.cscNecDeps = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspNecDepTerms = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddNecDepTerms = New System.Windows.Forms.Button()
        Me.btnDelNecTerms = New System.Windows.Forms.Button()
        Me.rbNecDepTermsIntersection = New System.Windows.Forms.RadioButton()
        Me.rbNecDepTermsUnion = New System.Windows.Forms.RadioButton()
        Me.gridNecDepTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SuboptionDependencyTermProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ckbNecDepTermElems = New System.Windows.Forms.CheckBox()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddNecDeps = New System.Windows.Forms.Button()
        Me.btnDelNecDeps = New System.Windows.Forms.Button()
        Me.rbNecDepIntersection = New System.Windows.Forms.RadioButton()
        Me.rbNecDepUnion = New System.Windows.Forms.RadioButton()
        Me.gridNecDeps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelSuboptionDependencyProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.tpObvDeps = New System.Windows.Forms.TabPage()
        Me.cscObvDeps = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspObvDepTerms = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddObvDepTerms = New System.Windows.Forms.Button()
        Me.btnDelObvTerms = New System.Windows.Forms.Button()
        Me.rbObvDepTermIntersection = New System.Windows.Forms.RadioButton()
        Me.rbObvDepTermUnion = New System.Windows.Forms.RadioButton()
        Me.gridObvDepTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cspNecDeps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnAddObvDep = New System.Windows.Forms.Button()
        Me.btnDelObvDeps = New System.Windows.Forms.Button()
        Me.rbObvDepIntersection = New System.Windows.Forms.RadioButton()
        Me.rbObvDepUnion = New System.Windows.Forms.RadioButton()
        Me.gridObvDeps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FlowLayoutPanel4 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cspModels.SuspendLayout()
        Me.cspContent.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tcDeps.SuspendLayout()
        Me.tpNecDeps.SuspendLayout()
        CType(Me.cscNecDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscNecDeps.SuspendLayout()
        Me.cspNecDepTerms.SuspendLayout()
        CType(Me.gridNecDepTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SuboptionDependencyTermProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.C1SplitterPanel2.SuspendLayout()
        CType(Me.gridNecDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelSuboptionDependencyProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpObvDeps.SuspendLayout()
        CType(Me.cscObvDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscObvDeps.SuspendLayout()
        Me.cspObvDepTerms.SuspendLayout()
        CType(Me.gridObvDepTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspNecDeps.SuspendLayout()
        CType(Me.gridObvDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cspContent
        '
        Me.cspContent.Controls.Add(Me.tcDeps)
        '
        'gridModels
        '
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 19
        '
        'tcDeps
        '
        Me.tcDeps.Controls.Add(Me.tpNecDeps)
        Me.tcDeps.Controls.Add(Me.tpObvDeps)
        Me.tcDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcDeps.Location = New System.Drawing.Point(0, 0)
        Me.tcDeps.Name = "tcDeps"
        Me.tcDeps.SelectedIndex = 0
        Me.tcDeps.Size = New System.Drawing.Size(821, 507)
        Me.tcDeps.TabIndex = 0
        '
        'tpNecDeps
        '
        Me.tpNecDeps.Controls.Add(Me.cscNecDeps)
        Me.tpNecDeps.Location = New System.Drawing.Point(4, 22)
        Me.tpNecDeps.Name = "tpNecDeps"
        Me.tpNecDeps.Padding = New System.Windows.Forms.Padding(3)
        Me.tpNecDeps.Size = New System.Drawing.Size(813, 481)
        Me.tpNecDeps.TabIndex = 0
        Me.tpNecDeps.Text = "Necessitation"
        Me.tpNecDeps.UseVisualStyleBackColor = True
        '
        'cscNecDeps
        '
        Me.cscNecDeps.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscNecDeps.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscNecDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscNecDeps.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscNecDeps.Location = New System.Drawing.Point(3, 3)
        Me.cscNecDeps.Name = "cscNecDeps"
        Me.cscNecDeps.Panels.Add(Me.cspNecDepTerms)
        Me.cscNecDeps.Panels.Add(Me.C1SplitterPanel2)
        Me.cscNecDeps.Size = New System.Drawing.Size(807, 475)
        Me.cscNecDeps.TabIndex = 0
        '
        'cspNecDepTerms
        '
        Me.cspNecDepTerms.Collapsible = True
        Me.cspNecDepTerms.Controls.Add(Me.btnAddNecDepTerms)
        Me.cspNecDepTerms.Controls.Add(Me.btnDelNecTerms)
        Me.cspNecDepTerms.Controls.Add(Me.rbNecDepTermsIntersection)
        Me.cspNecDepTerms.Controls.Add(Me.rbNecDepTermsUnion)
        Me.cspNecDepTerms.Controls.Add(Me.gridNecDepTerms)
        Me.cspNecDepTerms.Controls.Add(Me.FlowLayoutPanel2)
        Me.cspNecDepTerms.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspNecDepTerms.Height = 236
        Me.cspNecDepTerms.Location = New System.Drawing.Point(0, 267)
        Me.cspNecDepTerms.Name = "cspNecDepTerms"
        Me.cspNecDepTerms.Size = New System.Drawing.Size(807, 208)
        Me.cspNecDepTerms.TabIndex = 0
        Me.cspNecDepTerms.Text = "Terms"
        '
        'btnAddNecDepTerms
        '
        Me.btnAddNecDepTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNecDepTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNecDepTerms.Location = New System.Drawing.Point(764, 185)
        Me.btnAddNecDepTerms.Name = "btnAddNecDepTerms"
        Me.btnAddNecDepTerms.Size = New System.Drawing.Size(43, 23)
        Me.btnAddNecDepTerms.TabIndex = 16
        Me.btnAddNecDepTerms.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNecDepTerms, "Add new terms to the selected dependencies")
        Me.btnAddNecDepTerms.UseVisualStyleBackColor = True
        '
        'btnDelNecTerms
        '
        Me.btnDelNecTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelNecTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelNecTerms.Location = New System.Drawing.Point(702, 185)
        Me.btnDelNecTerms.Name = "btnDelNecTerms"
        Me.btnDelNecTerms.Size = New System.Drawing.Size(56, 23)
        Me.btnDelNecTerms.TabIndex = 14
        Me.btnDelNecTerms.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelNecTerms, "Delete currently selected option(s)")
        Me.btnDelNecTerms.UseVisualStyleBackColor = True
        '
        'rbNecDepTermsIntersection
        '
        Me.rbNecDepTermsIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbNecDepTermsIntersection.AutoSize = True
        Me.rbNecDepTermsIntersection.Location = New System.Drawing.Point(3, 188)
        Me.rbNecDepTermsIntersection.Name = "rbNecDepTermsIntersection"
        Me.rbNecDepTermsIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbNecDepTermsIntersection.TabIndex = 5
        Me.rbNecDepTermsIntersection.Text = "Intersection"
        Me.rbNecDepTermsIntersection.UseVisualStyleBackColor = True
        '
        'rbNecDepTermsUnion
        '
        Me.rbNecDepTermsUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbNecDepTermsUnion.AutoSize = True
        Me.rbNecDepTermsUnion.Checked = True
        Me.rbNecDepTermsUnion.Location = New System.Drawing.Point(89, 188)
        Me.rbNecDepTermsUnion.Name = "rbNecDepTermsUnion"
        Me.rbNecDepTermsUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbNecDepTermsUnion.TabIndex = 4
        Me.rbNecDepTermsUnion.TabStop = True
        Me.rbNecDepTermsUnion.Text = "Union"
        Me.rbNecDepTermsUnion.UseVisualStyleBackColor = True
        '
        'gridNecDepTerms
        '
        Me.gridNecDepTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridNecDepTerms.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        Me.gridNecDepTerms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridNecDepTerms.AutoClipboard = True
        Me.gridNecDepTerms.AutoGenerateColumns = False
        Me.gridNecDepTerms.ColumnInfo = resources.GetString("gridNecDepTerms.ColumnInfo")
        Me.gridNecDepTerms.DataSource = Me.SuboptionDependencyTermProxyBindingSource
        Me.gridNecDepTerms.ExtendLastCol = True
        Me.gridNecDepTerms.Location = New System.Drawing.Point(0, 22)
        Me.gridNecDepTerms.Name = "gridNecDepTerms"
        Me.gridNecDepTerms.Rows.Count = 1
        Me.gridNecDepTerms.Rows.DefaultSize = 19
        Me.gridNecDepTerms.Size = New System.Drawing.Size(807, 160)
        Me.gridNecDepTerms.StyleInfo = resources.GetString("gridNecDepTerms.StyleInfo")
        Me.gridNecDepTerms.TabIndex = 2
        '
        'SuboptionDependencyTermProxyBindingSource
        '
        Me.SuboptionDependencyTermProxyBindingSource.DataSource = GetType(SuboptionDependencyTermProxy)
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.ckbNecDepTermElems)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(807, 23)
        Me.FlowLayoutPanel2.TabIndex = 1
        '
        'ckbNecDepTermElems
        '
        Me.ckbNecDepTermElems.AutoSize = True
        Me.ckbNecDepTermElems.Location = New System.Drawing.Point(3, 3)
        Me.ckbNecDepTermElems.Name = "ckbNecDepTermElems"
        Me.ckbNecDepTermElems.Size = New System.Drawing.Size(69, 17)
        Me.ckbNecDepTermElems.TabIndex = 0
        Me.ckbNecDepTermElems.Tag = "SuboptionTerms"
        Me.ckbNecDepTermElems.Text = "Elements"
        Me.ckbNecDepTermElems.UseVisualStyleBackColor = True
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.btnAddNecDeps)
        Me.C1SplitterPanel2.Controls.Add(Me.btnDelNecDeps)
        Me.C1SplitterPanel2.Controls.Add(Me.rbNecDepIntersection)
        Me.C1SplitterPanel2.Controls.Add(Me.rbNecDepUnion)
        Me.C1SplitterPanel2.Controls.Add(Me.gridNecDeps)
        Me.C1SplitterPanel2.Controls.Add(Me.FlowLayoutPanel1)
        Me.C1SplitterPanel2.Height = 100
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 21)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(807, 214)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Dependencies"
        '
        'btnAddNecDeps
        '
        Me.btnAddNecDeps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNecDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNecDeps.Location = New System.Drawing.Point(764, 188)
        Me.btnAddNecDeps.Name = "btnAddNecDeps"
        Me.btnAddNecDeps.Size = New System.Drawing.Size(43, 23)
        Me.btnAddNecDeps.TabIndex = 16
        Me.btnAddNecDeps.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNecDeps, "Add new dependencies to the list")
        Me.btnAddNecDeps.UseVisualStyleBackColor = True
        '
        'btnDelNecDeps
        '
        Me.btnDelNecDeps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelNecDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelNecDeps.Location = New System.Drawing.Point(702, 188)
        Me.btnDelNecDeps.Name = "btnDelNecDeps"
        Me.btnDelNecDeps.Size = New System.Drawing.Size(56, 23)
        Me.btnDelNecDeps.TabIndex = 14
        Me.btnDelNecDeps.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelNecDeps, "Delete currently selected dependency(ies)")
        Me.btnDelNecDeps.UseVisualStyleBackColor = True
        '
        'rbNecDepIntersection
        '
        Me.rbNecDepIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbNecDepIntersection.AutoSize = True
        Me.rbNecDepIntersection.Location = New System.Drawing.Point(3, 191)
        Me.rbNecDepIntersection.Name = "rbNecDepIntersection"
        Me.rbNecDepIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbNecDepIntersection.TabIndex = 5
        Me.rbNecDepIntersection.Text = "Intersection"
        Me.rbNecDepIntersection.UseVisualStyleBackColor = True
        '
        'rbNecDepUnion
        '
        Me.rbNecDepUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbNecDepUnion.AutoSize = True
        Me.rbNecDepUnion.Checked = True
        Me.rbNecDepUnion.Location = New System.Drawing.Point(89, 191)
        Me.rbNecDepUnion.Name = "rbNecDepUnion"
        Me.rbNecDepUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbNecDepUnion.TabIndex = 4
        Me.rbNecDepUnion.TabStop = True
        Me.rbNecDepUnion.Text = "Union"
        Me.rbNecDepUnion.UseVisualStyleBackColor = True
        '
        'gridNecDeps
        '
        Me.gridNecDeps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridNecDeps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridNecDeps.AutoClipboard = True
        Me.gridNecDeps.AutoGenerateColumns = False
        Me.gridNecDeps.ColumnInfo = resources.GetString("gridNecDeps.ColumnInfo")
        Me.gridNecDeps.DataSource = Me.ModelSuboptionDependencyProxyBindingSource
        Me.gridNecDeps.ExtendLastCol = True
        Me.gridNecDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNecDeps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNecDeps.Location = New System.Drawing.Point(0, 22)
        Me.gridNecDeps.Name = "gridNecDeps"
        Me.gridNecDeps.Rows.Count = 1
        Me.gridNecDeps.Rows.DefaultSize = 19
        Me.gridNecDeps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridNecDeps.Size = New System.Drawing.Size(807, 163)
        Me.gridNecDeps.StyleInfo = resources.GetString("gridNecDeps.StyleInfo")
        Me.gridNecDeps.TabIndex = 1
        '
        'ModelSuboptionDependencyProxyBindingSource
        '
        Me.ModelSuboptionDependencyProxyBindingSource.DataSource = GetType(ModelSuboptionDependencyProxy)
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(807, 23)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'tpObvDeps
        '
        Me.tpObvDeps.Controls.Add(Me.cscObvDeps)
        Me.tpObvDeps.Location = New System.Drawing.Point(4, 22)
        Me.tpObvDeps.Name = "tpObvDeps"
        Me.tpObvDeps.Padding = New System.Windows.Forms.Padding(3)
        Me.tpObvDeps.Size = New System.Drawing.Size(813, 481)
        Me.tpObvDeps.TabIndex = 1
        Me.tpObvDeps.Text = "Obviation"
        Me.tpObvDeps.UseVisualStyleBackColor = True
        '
        'cscObvDeps
        '
        Me.cscObvDeps.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscObvDeps.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscObvDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscObvDeps.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscObvDeps.Location = New System.Drawing.Point(3, 3)
        Me.cscObvDeps.Name = "cscObvDeps"
        Me.cscObvDeps.Panels.Add(Me.cspObvDepTerms)
        Me.cscObvDeps.Panels.Add(Me.cspNecDeps)
        Me.cscObvDeps.Size = New System.Drawing.Size(807, 475)
        Me.cscObvDeps.TabIndex = 1
        '
        'cspObvDepTerms
        '
        Me.cspObvDepTerms.Collapsible = True
        Me.cspObvDepTerms.Controls.Add(Me.btnAddObvDepTerms)
        Me.cspObvDepTerms.Controls.Add(Me.btnDelObvTerms)
        Me.cspObvDepTerms.Controls.Add(Me.rbObvDepTermIntersection)
        Me.cspObvDepTerms.Controls.Add(Me.rbObvDepTermUnion)
        Me.cspObvDepTerms.Controls.Add(Me.gridObvDepTerms)
        Me.cspObvDepTerms.Controls.Add(Me.FlowLayoutPanel3)
        Me.cspObvDepTerms.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspObvDepTerms.Height = 236
        Me.cspObvDepTerms.Location = New System.Drawing.Point(0, 267)
        Me.cspObvDepTerms.Name = "cspObvDepTerms"
        Me.cspObvDepTerms.Size = New System.Drawing.Size(807, 208)
        Me.cspObvDepTerms.TabIndex = 0
        Me.cspObvDepTerms.Text = "Terms"
        '
        'btnAddObvDepTerms
        '
        Me.btnAddObvDepTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddObvDepTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddObvDepTerms.Location = New System.Drawing.Point(764, 185)
        Me.btnAddObvDepTerms.Name = "btnAddObvDepTerms"
        Me.btnAddObvDepTerms.Size = New System.Drawing.Size(43, 23)
        Me.btnAddObvDepTerms.TabIndex = 19
        Me.btnAddObvDepTerms.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddObvDepTerms, "Add new terms to the selected dependencies")
        Me.btnAddObvDepTerms.UseVisualStyleBackColor = True
        '
        'btnDelObvTerms
        '
        Me.btnDelObvTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelObvTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelObvTerms.Location = New System.Drawing.Point(702, 185)
        Me.btnDelObvTerms.Name = "btnDelObvTerms"
        Me.btnDelObvTerms.Size = New System.Drawing.Size(56, 23)
        Me.btnDelObvTerms.TabIndex = 17
        Me.btnDelObvTerms.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelObvTerms, "Delete currently selected option(s)")
        Me.btnDelObvTerms.UseVisualStyleBackColor = True
        '
        'rbObvDepTermIntersection
        '
        Me.rbObvDepTermIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbObvDepTermIntersection.AutoSize = True
        Me.rbObvDepTermIntersection.Location = New System.Drawing.Point(3, 188)
        Me.rbObvDepTermIntersection.Name = "rbObvDepTermIntersection"
        Me.rbObvDepTermIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbObvDepTermIntersection.TabIndex = 5
        Me.rbObvDepTermIntersection.Text = "Intersection"
        Me.rbObvDepTermIntersection.UseVisualStyleBackColor = True
        '
        'rbObvDepTermUnion
        '
        Me.rbObvDepTermUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbObvDepTermUnion.AutoSize = True
        Me.rbObvDepTermUnion.Checked = True
        Me.rbObvDepTermUnion.Location = New System.Drawing.Point(89, 188)
        Me.rbObvDepTermUnion.Name = "rbObvDepTermUnion"
        Me.rbObvDepTermUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbObvDepTermUnion.TabIndex = 4
        Me.rbObvDepTermUnion.TabStop = True
        Me.rbObvDepTermUnion.Text = "Union"
        Me.rbObvDepTermUnion.UseVisualStyleBackColor = True
        '
        'gridObvDepTerms
        '
        Me.gridObvDepTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridObvDepTerms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridObvDepTerms.AutoClipboard = True
        Me.gridObvDepTerms.ColumnInfo = "3,1,1,0,0,95,Columns:1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" &
    "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Notes"";Caption:""Notes"";Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridObvDepTerms.DataSource = Me.SuboptionDependencyTermProxyBindingSource
        Me.gridObvDepTerms.ExtendLastCol = True
        Me.gridObvDepTerms.Location = New System.Drawing.Point(0, 21)
        Me.gridObvDepTerms.Name = "gridObvDepTerms"
        Me.gridObvDepTerms.Rows.Count = 1
        Me.gridObvDepTerms.Rows.DefaultSize = 19
        Me.gridObvDepTerms.Size = New System.Drawing.Size(807, 161)
        Me.gridObvDepTerms.StyleInfo = resources.GetString("gridObvDepTerms.StyleInfo")
        Me.gridObvDepTerms.TabIndex = 2
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(807, 23)
        Me.FlowLayoutPanel3.TabIndex = 1
        '
        'cspNecDeps
        '
        Me.cspNecDeps.Controls.Add(Me.btnAddObvDep)
        Me.cspNecDeps.Controls.Add(Me.btnDelObvDeps)
        Me.cspNecDeps.Controls.Add(Me.rbObvDepIntersection)
        Me.cspNecDeps.Controls.Add(Me.rbObvDepUnion)
        Me.cspNecDeps.Controls.Add(Me.gridObvDeps)
        Me.cspNecDeps.Controls.Add(Me.FlowLayoutPanel4)
        Me.cspNecDeps.Height = 100
        Me.cspNecDeps.Location = New System.Drawing.Point(0, 21)
        Me.cspNecDeps.Name = "cspNecDeps"
        Me.cspNecDeps.Size = New System.Drawing.Size(807, 214)
        Me.cspNecDeps.TabIndex = 1
        Me.cspNecDeps.Text = "Dependencies"
        '
        'btnAddObvDep
        '
        Me.btnAddObvDep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddObvDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddObvDep.Location = New System.Drawing.Point(764, 188)
        Me.btnAddObvDep.Name = "btnAddObvDep"
        Me.btnAddObvDep.Size = New System.Drawing.Size(43, 23)
        Me.btnAddObvDep.TabIndex = 19
        Me.btnAddObvDep.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddObvDep, "Add new dependencies to the list")
        Me.btnAddObvDep.UseVisualStyleBackColor = True
        '
        'btnDelObvDeps
        '
        Me.btnDelObvDeps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelObvDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelObvDeps.Location = New System.Drawing.Point(702, 188)
        Me.btnDelObvDeps.Name = "btnDelObvDeps"
        Me.btnDelObvDeps.Size = New System.Drawing.Size(56, 23)
        Me.btnDelObvDeps.TabIndex = 17
        Me.btnDelObvDeps.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelObvDeps, "Delete currently selected dependency(ies)")
        Me.btnDelObvDeps.UseVisualStyleBackColor = True
        '
        'rbObvDepIntersection
        '
        Me.rbObvDepIntersection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbObvDepIntersection.AutoSize = True
        Me.rbObvDepIntersection.Location = New System.Drawing.Point(3, 191)
        Me.rbObvDepIntersection.Name = "rbObvDepIntersection"
        Me.rbObvDepIntersection.Size = New System.Drawing.Size(80, 17)
        Me.rbObvDepIntersection.TabIndex = 5
        Me.rbObvDepIntersection.Text = "Intersection"
        Me.rbObvDepIntersection.UseVisualStyleBackColor = True
        '
        'rbObvDepUnion
        '
        Me.rbObvDepUnion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbObvDepUnion.AutoSize = True
        Me.rbObvDepUnion.Checked = True
        Me.rbObvDepUnion.Location = New System.Drawing.Point(89, 191)
        Me.rbObvDepUnion.Name = "rbObvDepUnion"
        Me.rbObvDepUnion.Size = New System.Drawing.Size(53, 17)
        Me.rbObvDepUnion.TabIndex = 4
        Me.rbObvDepUnion.TabStop = True
        Me.rbObvDepUnion.Text = "Union"
        Me.rbObvDepUnion.UseVisualStyleBackColor = True
        '
        'gridObvDeps
        '
        Me.gridObvDeps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridObvDeps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridObvDeps.AutoClipboard = True
        Me.gridObvDeps.AutoGenerateColumns = False
        Me.gridObvDeps.ColumnInfo = resources.GetString("gridObvDeps.ColumnInfo")
        Me.gridObvDeps.DataSource = Me.ModelSuboptionDependencyProxyBindingSource
        Me.gridObvDeps.ExtendLastCol = True
        Me.gridObvDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridObvDeps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridObvDeps.Location = New System.Drawing.Point(0, 21)
        Me.gridObvDeps.Name = "gridObvDeps"
        Me.gridObvDeps.Rows.Count = 1
        Me.gridObvDeps.Rows.DefaultSize = 19
        Me.gridObvDeps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridObvDeps.Size = New System.Drawing.Size(807, 164)
        Me.gridObvDeps.StyleInfo = resources.GetString("gridObvDeps.StyleInfo")
        Me.gridObvDeps.TabIndex = 1
        '
        'FlowLayoutPanel4
        '
        Me.FlowLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel4.Name = "FlowLayoutPanel4"
        Me.FlowLayoutPanel4.Size = New System.Drawing.Size(807, 23)
        Me.FlowLayoutPanel4.TabIndex = 0
        '
        'frmEditSOSModelSuboptionDependencies
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1085, 607)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSModelSuboptionDependencies"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Suboption Dependencies"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        Me.cspModels.ResumeLayout(False)
        Me.cspContent.ResumeLayout(False)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tcDeps.ResumeLayout(False)
        Me.tpNecDeps.ResumeLayout(False)
        CType(Me.cscNecDeps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscNecDeps.ResumeLayout(False)
        Me.cspNecDepTerms.ResumeLayout(False)
        Me.cspNecDepTerms.PerformLayout()
        CType(Me.gridNecDepTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuboptionDependencyTermProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.C1SplitterPanel2.PerformLayout()
        CType(Me.gridNecDeps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelSuboptionDependencyProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpObvDeps.ResumeLayout(False)
        CType(Me.cscObvDeps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscObvDeps.ResumeLayout(False)
        Me.cspObvDepTerms.ResumeLayout(False)
        Me.cspObvDepTerms.PerformLayout()
        CType(Me.gridObvDepTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspNecDeps.ResumeLayout(False)
        Me.cspNecDeps.PerformLayout()
        CType(Me.gridObvDeps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents tcDeps As TabControl
    Protected Friend WithEvents tpNecDeps As TabPage
    Protected Friend WithEvents tpObvDeps As TabPage
    Protected Friend WithEvents cscNecDeps As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspNecDepTerms As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Protected Friend WithEvents rbNecDepTermsIntersection As RadioButton
    Protected Friend WithEvents rbNecDepTermsUnion As RadioButton
    Protected Friend WithEvents rbNecDepIntersection As RadioButton
    Protected Friend WithEvents rbNecDepUnion As RadioButton
    Protected Friend WithEvents gridNecDeps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelSuboptionDependencyProxyBindingSource As BindingSource
    Protected Friend WithEvents cscObvDeps As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspObvDepTerms As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents rbObvDepTermIntersection As RadioButton
    Protected Friend WithEvents rbObvDepTermUnion As RadioButton
    Protected Friend WithEvents gridObvDepTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents FlowLayoutPanel3 As FlowLayoutPanel
    Protected Friend WithEvents cspNecDeps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents rbObvDepIntersection As RadioButton
    Protected Friend WithEvents rbObvDepUnion As RadioButton
    Protected Friend WithEvents gridObvDeps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents FlowLayoutPanel4 As FlowLayoutPanel
    Protected Friend WithEvents btnAddNecDepTerms As Button
    Protected Friend WithEvents btnDelNecTerms As Button
    Protected Friend WithEvents btnAddNecDeps As Button
    Protected Friend WithEvents btnDelNecDeps As Button
    Protected Friend WithEvents btnAddObvDepTerms As Button
    Protected Friend WithEvents btnDelObvTerms As Button
    Protected Friend WithEvents btnAddObvDep As Button
    Protected Friend WithEvents btnDelObvDeps As Button
    Protected Friend WithEvents gridNecDepTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SuboptionDependencyTermProxyBindingSource As BindingSource
    Protected Friend WithEvents ckbNecDepTermElems As CheckBox
End Class
