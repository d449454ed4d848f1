<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSiteSettings
    Inherits MDT.GUI.MDTSiteForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSiteSettings))
        Me.labSiteName = New System.Windows.Forms.Label()
        Me.txtSiteName = New System.Windows.Forms.TextBox()
        Me.SiteBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSiteDesc = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.txtSiteNotes = New System.Windows.Forms.TextBox()
        Me.cspFuelCosts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cdtFuelCosts = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpDieselCost = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtDieselCostPerGallon = New System.Windows.Forms.TextBox()
        Me.txtDieselDeliveryCost = New System.Windows.Forms.TextBox()
        Me.labDieselCostPerGallon = New System.Windows.Forms.Label()
        Me.labDieselDeliveryCost = New System.Windows.Forms.Label()
        Me.cdtpPropaneCost = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtPropaneCostPerGallon = New System.Windows.Forms.TextBox()
        Me.txtPropaneDeliveryCost = New System.Windows.Forms.TextBox()
        Me.labPropaneCostPerGallon = New System.Windows.Forms.Label()
        Me.labPropaneDeliveryCost = New System.Windows.Forms.Label()
        Me.cdtpNatGasCost = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtNatGasCostPerMMBTU = New System.Windows.Forms.TextBox()
        Me.labNatGasCostPerMMBTU = New System.Windows.Forms.Label()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.cspUtilProps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gbUtilFailModes = New Common.CustomControls.ImageGroupBox()
        Me.gridUtilDBTs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FailureModeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panUtilName = New System.Windows.Forms.Panel()
        Me.txtUtilName = New System.Windows.Forms.TextBox()
        Me.PowerUtilityBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labUtilName = New System.Windows.Forms.Label()
        Me.panUtilDownStats = New System.Windows.Forms.Panel()
        Me.labUtilOutPerYear = New System.Windows.Forms.Label()
        Me.labUtilMTBF = New System.Windows.Forms.Label()
        Me.txtUtilMTBF = New System.Windows.Forms.TextBox()
        Me.txtUtilMTTR = New System.Windows.Forms.TextBox()
        Me.txtUtilOutPerYear = New System.Windows.Forms.TextBox()
        Me.labUtilMTTR = New System.Windows.Forms.Label()
        Me.cddcHazards = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
        Me.panStringID = New System.Windows.Forms.Panel()
        CType(Me.SiteBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspSiteDesc.SuspendLayout()
        Me.cspFuelCosts.SuspendLayout()
        CType(Me.cdtFuelCosts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtFuelCosts.SuspendLayout()
        Me.cdtpDieselCost.SuspendLayout()
        Me.cdtpPropaneCost.SuspendLayout()
        Me.cdtpNatGasCost.SuspendLayout()
        Me.cspUtilProps.SuspendLayout()
        Me.gbUtilFailModes.SuspendLayout()
        CType(Me.gridUtilDBTs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panUtilName.SuspendLayout()
        CType(Me.PowerUtilityBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panUtilDownStats.SuspendLayout()
        CType(Me.cddcHazards, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panStringID.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(0, 31)
        Me.tspLeft.Size = New System.Drawing.Size(0, 759)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 790)
        Me.tspBottom.Size = New System.Drawing.Size(972, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(972, 31)
        Me.tspRight.Size = New System.Drawing.Size(0, 759)
        '
        'tspTop
        '
        Me.tspTop.Location = New System.Drawing.Point(0, 31)
        Me.tspTop.Size = New System.Drawing.Size(972, 49)
        '
        'labSiteName
        '
        Me.labSiteName.AutoSize = True
        Me.labSiteName.Location = New System.Drawing.Point(3, 8)
        Me.labSiteName.Name = "labSiteName"
        Me.labSiteName.Size = New System.Drawing.Size(56, 13)
        Me.labSiteName.TabIndex = 4
        Me.labSiteName.Text = "Site Name"
        '
        'txtSiteName
        '
        Me.txtSiteName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSiteName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "StringID", True))
        Me.txtSiteName.Location = New System.Drawing.Point(63, 6)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(881, 20)
        Me.txtSiteName.TabIndex = 5
        '
        'SiteBindingSource
        '
        Me.SiteBindingSource.DataSource = GetType(MDT.Site)
        '
        'cspMain
        '
        Me.cspMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 31)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspSiteDesc)
        Me.cspMain.Panels.Add(Me.cspFuelCosts)
        Me.cspMain.Panels.Add(Me.cspUtilProps)
        Me.cspMain.Size = New System.Drawing.Size(972, 759)
        Me.cspMain.TabIndex = 6
        '
        'cspSiteDesc
        '
        Me.cspSiteDesc.Collapsible = True
        Me.cspSiteDesc.Controls.Add(Me.txtSiteNotes)
        Me.cspSiteDesc.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspSiteDesc.Height = 125
        Me.cspSiteDesc.Location = New System.Drawing.Point(0, 662)
        Me.cspSiteDesc.Name = "cspSiteDesc"
        Me.cspSiteDesc.Size = New System.Drawing.Size(972, 97)
        Me.cspSiteDesc.SizeRatio = 16.557R
        Me.cspSiteDesc.TabIndex = 0
        Me.cspSiteDesc.Text = "Description"
        Me.cspSiteDesc.Width = 972
        '
        'txtSiteNotes
        '
        Me.txtSiteNotes.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "Notes", True))
        Me.txtSiteNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSiteNotes.Location = New System.Drawing.Point(0, 0)
        Me.txtSiteNotes.Multiline = True
        Me.txtSiteNotes.Name = "txtSiteNotes"
        Me.txtSiteNotes.Size = New System.Drawing.Size(972, 97)
        Me.txtSiteNotes.TabIndex = 0
        '
        'cspFuelCosts
        '
        Me.cspFuelCosts.Collapsible = True
        Me.cspFuelCosts.Controls.Add(Me.cdtFuelCosts)
        Me.cspFuelCosts.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspFuelCosts.Height = 120
        Me.cspFuelCosts.KeepRelativeSize = False
        Me.cspFuelCosts.Location = New System.Drawing.Point(0, 538)
        Me.cspFuelCosts.Name = "cspFuelCosts"
        Me.cspFuelCosts.Size = New System.Drawing.Size(972, 92)
        Me.cspFuelCosts.SizeRatio = 19.078R
        Me.cspFuelCosts.TabIndex = 1
        Me.cspFuelCosts.Text = "Fuel Costs"
        Me.cspFuelCosts.Width = 972
        '
        'cdtFuelCosts
        '
        Me.cdtFuelCosts.Controls.Add(Me.cdtpDieselCost)
        Me.cdtFuelCosts.Controls.Add(Me.cdtpPropaneCost)
        Me.cdtFuelCosts.Controls.Add(Me.cdtpNatGasCost)
        Me.cdtFuelCosts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cdtFuelCosts.ImageList = Me.ilErrors
        Me.cdtFuelCosts.Location = New System.Drawing.Point(0, 0)
        Me.cdtFuelCosts.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cdtFuelCosts.Name = "cdtFuelCosts"
        Me.cdtFuelCosts.Size = New System.Drawing.Size(972, 92)
        Me.cdtFuelCosts.TabIndex = 2
        Me.cdtFuelCosts.TabsSpacing = 5
        Me.cdtFuelCosts.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        '
        'cdtpDieselCost
        '
        Me.cdtpDieselCost.Controls.Add(Me.txtDieselCostPerGallon)
        Me.cdtpDieselCost.Controls.Add(Me.txtDieselDeliveryCost)
        Me.cdtpDieselCost.Controls.Add(Me.labDieselCostPerGallon)
        Me.cdtpDieselCost.Controls.Add(Me.labDieselDeliveryCost)
        Me.cdtpDieselCost.Location = New System.Drawing.Point(1, 24)
        Me.cdtpDieselCost.Name = "cdtpDieselCost"
        Me.cdtpDieselCost.Size = New System.Drawing.Size(970, 67)
        Me.cdtpDieselCost.TabIndex = 0
        Me.cdtpDieselCost.Text = "Diesel"
        '
        'txtDieselCostPerGallon
        '
        Me.txtDieselCostPerGallon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDieselCostPerGallon.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "DieselFuelCost", True))
        Me.txtDieselCostPerGallon.Location = New System.Drawing.Point(165, 39)
        Me.txtDieselCostPerGallon.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtDieselCostPerGallon.Name = "txtDieselCostPerGallon"
        Me.txtDieselCostPerGallon.Size = New System.Drawing.Size(764, 20)
        Me.txtDieselCostPerGallon.TabIndex = 1
        '
        'txtDieselDeliveryCost
        '
        Me.txtDieselDeliveryCost.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDieselDeliveryCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "DieselDeliveryCharge", True))
        Me.txtDieselDeliveryCost.Location = New System.Drawing.Point(165, 14)
        Me.txtDieselDeliveryCost.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtDieselDeliveryCost.Name = "txtDieselDeliveryCost"
        Me.txtDieselDeliveryCost.Size = New System.Drawing.Size(764, 20)
        Me.txtDieselDeliveryCost.TabIndex = 1
        '
        'labDieselCostPerGallon
        '
        Me.labDieselCostPerGallon.AutoSize = True
        Me.labDieselCostPerGallon.Location = New System.Drawing.Point(10, 42)
        Me.labDieselCostPerGallon.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labDieselCostPerGallon.Name = "labDieselCostPerGallon"
        Me.labDieselCostPerGallon.Size = New System.Drawing.Size(127, 13)
        Me.labDieselCostPerGallon.TabIndex = 0
        Me.labDieselCostPerGallon.Text = "Cost per Gallon ($/gallon)"
        '
        'labDieselDeliveryCost
        '
        Me.labDieselDeliveryCost.AutoSize = True
        Me.labDieselDeliveryCost.Location = New System.Drawing.Point(10, 17)
        Me.labDieselDeliveryCost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labDieselDeliveryCost.Name = "labDieselDeliveryCost"
        Me.labDieselDeliveryCost.Size = New System.Drawing.Size(153, 13)
        Me.labDieselDeliveryCost.TabIndex = 0
        Me.labDieselDeliveryCost.Text = "Fixed Delivery Cost ($/delivery)"
        '
        'cdtpPropaneCost
        '
        Me.cdtpPropaneCost.Controls.Add(Me.txtPropaneCostPerGallon)
        Me.cdtpPropaneCost.Controls.Add(Me.txtPropaneDeliveryCost)
        Me.cdtpPropaneCost.Controls.Add(Me.labPropaneCostPerGallon)
        Me.cdtpPropaneCost.Controls.Add(Me.labPropaneDeliveryCost)
        Me.cdtpPropaneCost.Location = New System.Drawing.Point(1, 24)
        Me.cdtpPropaneCost.Name = "cdtpPropaneCost"
        Me.cdtpPropaneCost.Size = New System.Drawing.Size(970, 67)
        Me.cdtpPropaneCost.TabIndex = 1
        Me.cdtpPropaneCost.Text = "Propane"
        '
        'txtPropaneCostPerGallon
        '
        Me.txtPropaneCostPerGallon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropaneCostPerGallon.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "PropaneFuelCost", True))
        Me.txtPropaneCostPerGallon.Location = New System.Drawing.Point(165, 39)
        Me.txtPropaneCostPerGallon.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtPropaneCostPerGallon.Name = "txtPropaneCostPerGallon"
        Me.txtPropaneCostPerGallon.Size = New System.Drawing.Size(767, 20)
        Me.txtPropaneCostPerGallon.TabIndex = 1
        '
        'txtPropaneDeliveryCost
        '
        Me.txtPropaneDeliveryCost.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropaneDeliveryCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "PropaneDeliveryCharge", True))
        Me.txtPropaneDeliveryCost.Location = New System.Drawing.Point(165, 14)
        Me.txtPropaneDeliveryCost.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtPropaneDeliveryCost.Name = "txtPropaneDeliveryCost"
        Me.txtPropaneDeliveryCost.Size = New System.Drawing.Size(767, 20)
        Me.txtPropaneDeliveryCost.TabIndex = 1
        '
        'labPropaneCostPerGallon
        '
        Me.labPropaneCostPerGallon.AutoSize = True
        Me.labPropaneCostPerGallon.Location = New System.Drawing.Point(10, 42)
        Me.labPropaneCostPerGallon.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labPropaneCostPerGallon.Name = "labPropaneCostPerGallon"
        Me.labPropaneCostPerGallon.Size = New System.Drawing.Size(127, 13)
        Me.labPropaneCostPerGallon.TabIndex = 0
        Me.labPropaneCostPerGallon.Text = "Cost per Gallon ($/gallon)"
        '
        'labPropaneDeliveryCost
        '
        Me.labPropaneDeliveryCost.AutoSize = True
        Me.labPropaneDeliveryCost.Location = New System.Drawing.Point(10, 17)
        Me.labPropaneDeliveryCost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labPropaneDeliveryCost.Name = "labPropaneDeliveryCost"
        Me.labPropaneDeliveryCost.Size = New System.Drawing.Size(153, 13)
        Me.labPropaneDeliveryCost.TabIndex = 0
        Me.labPropaneDeliveryCost.Text = "Fixed Delivery Cost ($/delivery)"
        '
        'cdtpNatGasCost
        '
        Me.cdtpNatGasCost.Controls.Add(Me.txtNatGasCostPerMMBTU)
        Me.cdtpNatGasCost.Controls.Add(Me.labNatGasCostPerMMBTU)
        Me.cdtpNatGasCost.Location = New System.Drawing.Point(1, 24)
        Me.cdtpNatGasCost.Name = "cdtpNatGasCost"
        Me.cdtpNatGasCost.Size = New System.Drawing.Size(970, 67)
        Me.cdtpNatGasCost.TabIndex = 1
        Me.cdtpNatGasCost.Text = "Natural Gas"
        '
        'txtNatGasCostPerMMBTU
        '
        Me.txtNatGasCostPerMMBTU.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNatGasCostPerMMBTU.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "NaturalGasCost", True))
        Me.txtNatGasCostPerMMBTU.Location = New System.Drawing.Point(165, 14)
        Me.txtNatGasCostPerMMBTU.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtNatGasCostPerMMBTU.Name = "txtNatGasCostPerMMBTU"
        Me.txtNatGasCostPerMMBTU.Size = New System.Drawing.Size(764, 20)
        Me.txtNatGasCostPerMMBTU.TabIndex = 3
        '
        'labNatGasCostPerMMBTU
        '
        Me.labNatGasCostPerMMBTU.AutoSize = True
        Me.labNatGasCostPerMMBTU.Location = New System.Drawing.Point(10, 17)
        Me.labNatGasCostPerMMBTU.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labNatGasCostPerMMBTU.Name = "labNatGasCostPerMMBTU"
        Me.labNatGasCostPerMMBTU.Size = New System.Drawing.Size(149, 13)
        Me.labNatGasCostPerMMBTU.TabIndex = 2
        Me.labNatGasCostPerMMBTU.Text = "Cost per MMBTU ($/MMBTU)"
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'cspUtilProps
        '
        Me.cspUtilProps.Controls.Add(Me.gbUtilFailModes)
        Me.cspUtilProps.Controls.Add(Me.panUtilName)
        Me.cspUtilProps.Controls.Add(Me.panUtilDownStats)
        Me.cspUtilProps.Controls.Add(Me.cddcHazards)
        Me.cspUtilProps.Controls.Add(Me.cddcDistEdit)
        Me.cspUtilProps.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspUtilProps.Height = 506
        Me.cspUtilProps.Location = New System.Drawing.Point(0, 21)
        Me.cspUtilProps.MinHeight = 26
        Me.cspUtilProps.MinWidth = 26
        Me.cspUtilProps.Name = "cspUtilProps"
        Me.cspUtilProps.Resizable = False
        Me.cspUtilProps.Size = New System.Drawing.Size(972, 485)
        Me.cspUtilProps.TabIndex = 2
        Me.cspUtilProps.Text = "Utility Information"
        Me.cspUtilProps.Width = 972
        '
        'gbUtilFailModes
        '
        Me.gbUtilFailModes.BoxText = "Design Basis Threats"
        Me.gbUtilFailModes.Controls.Add(Me.gridUtilDBTs)
        Me.gbUtilFailModes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbUtilFailModes.Image = Nothing
        Me.gbUtilFailModes.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.BoxTopRight
        Me.gbUtilFailModes.ImageIndex = -1
        Me.gbUtilFailModes.ImageList = Nothing
        Me.gbUtilFailModes.Location = New System.Drawing.Point(0, 26)
        Me.gbUtilFailModes.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbUtilFailModes.Name = "gbUtilFailModes"
        Me.gbUtilFailModes.Padding = New System.Windows.Forms.Padding(3, 16, 3, 3)
        Me.gbUtilFailModes.Size = New System.Drawing.Size(972, 429)
        Me.gbUtilFailModes.TabIndex = 8
        '
        'gridUtilDBTs
        '
        Me.gridUtilDBTs.AllowAddNew = True
        Me.gridUtilDBTs.AllowDelete = True
        Me.gridUtilDBTs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUtilDBTs.AllowFiltering = True
        Me.gridUtilDBTs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridUtilDBTs.AutoClipboard = True
        Me.gridUtilDBTs.AutoGenerateColumns = False
        Me.gridUtilDBTs.ColumnInfo = resources.GetString("gridUtilDBTs.ColumnInfo")
        Me.gridUtilDBTs.DataSource = Me.FailureModeBindingSource
        Me.gridUtilDBTs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUtilDBTs.ExtendLastCol = True
        Me.gridUtilDBTs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridUtilDBTs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUtilDBTs.Location = New System.Drawing.Point(3, 16)
        Me.gridUtilDBTs.Name = "gridUtilDBTs"
        Me.gridUtilDBTs.NewRowWatermark = "double-click or type to add new"
        Me.gridUtilDBTs.Rows.Count = 1
        Me.gridUtilDBTs.Rows.DefaultSize = 19
        Me.gridUtilDBTs.Size = New System.Drawing.Size(966, 410)
        Me.gridUtilDBTs.StyleInfo = resources.GetString("gridUtilDBTs.StyleInfo")
        Me.gridUtilDBTs.TabIndex = 0
        Me.gridUtilDBTs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'FailureModeBindingSource
        '
        Me.FailureModeBindingSource.DataSource = GetType(MDT.FailureMode)
        '
        'panUtilName
        '
        Me.panUtilName.Controls.Add(Me.txtUtilName)
        Me.panUtilName.Controls.Add(Me.labUtilName)
        Me.panUtilName.Dock = System.Windows.Forms.DockStyle.Top
        Me.panUtilName.Location = New System.Drawing.Point(0, 0)
        Me.panUtilName.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.panUtilName.Name = "panUtilName"
        Me.panUtilName.Size = New System.Drawing.Size(972, 26)
        Me.panUtilName.TabIndex = 15
        '
        'txtUtilName
        '
        Me.txtUtilName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUtilName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PowerUtilityBindingSource, "StringID", True))
        Me.txtUtilName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUtilName.Location = New System.Drawing.Point(63, 3)
        Me.txtUtilName.Name = "txtUtilName"
        Me.txtUtilName.Size = New System.Drawing.Size(1854, 20)
        Me.txtUtilName.TabIndex = 7
        '
        'PowerUtilityBindingSource
        '
        Me.PowerUtilityBindingSource.DataSource = GetType(MDT.PowerUtility)
        '
        'labUtilName
        '
        Me.labUtilName.AutoSize = True
        Me.labUtilName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labUtilName.Location = New System.Drawing.Point(11, 6)
        Me.labUtilName.Name = "labUtilName"
        Me.labUtilName.Size = New System.Drawing.Size(35, 13)
        Me.labUtilName.TabIndex = 6
        Me.labUtilName.Text = "Name"
        '
        'panUtilDownStats
        '
        Me.panUtilDownStats.Controls.Add(Me.labUtilOutPerYear)
        Me.panUtilDownStats.Controls.Add(Me.labUtilMTBF)
        Me.panUtilDownStats.Controls.Add(Me.txtUtilMTBF)
        Me.panUtilDownStats.Controls.Add(Me.txtUtilMTTR)
        Me.panUtilDownStats.Controls.Add(Me.txtUtilOutPerYear)
        Me.panUtilDownStats.Controls.Add(Me.labUtilMTTR)
        Me.panUtilDownStats.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panUtilDownStats.Location = New System.Drawing.Point(0, 455)
        Me.panUtilDownStats.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.panUtilDownStats.Name = "panUtilDownStats"
        Me.panUtilDownStats.Size = New System.Drawing.Size(972, 30)
        Me.panUtilDownStats.TabIndex = 14
        '
        'labUtilOutPerYear
        '
        Me.labUtilOutPerYear.AutoSize = True
        Me.labUtilOutPerYear.Location = New System.Drawing.Point(3, 6)
        Me.labUtilOutPerYear.Name = "labUtilOutPerYear"
        Me.labUtilOutPerYear.Size = New System.Drawing.Size(151, 13)
        Me.labUtilOutPerYear.TabIndex = 12
        Me.labUtilOutPerYear.Text = "Approximate # Outages / Year"
        '
        'labUtilMTBF
        '
        Me.labUtilMTBF.AutoSize = True
        Me.labUtilMTBF.Location = New System.Drawing.Point(229, 5)
        Me.labUtilMTBF.Name = "labUtilMTBF"
        Me.labUtilMTBF.Size = New System.Drawing.Size(61, 13)
        Me.labUtilMTBF.TabIndex = 8
        Me.labUtilMTBF.Text = "MTBF (Hrs)"
        '
        'txtUtilMTBF
        '
        Me.txtUtilMTBF.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PowerUtilityBindingSource, "MTBF", True))
        Me.txtUtilMTBF.Location = New System.Drawing.Point(295, 3)
        Me.txtUtilMTBF.Name = "txtUtilMTBF"
        Me.txtUtilMTBF.ReadOnly = True
        Me.txtUtilMTBF.Size = New System.Drawing.Size(120, 20)
        Me.txtUtilMTBF.TabIndex = 7
        '
        'txtUtilMTTR
        '
        Me.txtUtilMTTR.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PowerUtilityBindingSource, "MTTR", True))
        Me.txtUtilMTTR.Location = New System.Drawing.Point(500, 3)
        Me.txtUtilMTTR.Name = "txtUtilMTTR"
        Me.txtUtilMTTR.ReadOnly = True
        Me.txtUtilMTTR.Size = New System.Drawing.Size(131, 20)
        Me.txtUtilMTTR.TabIndex = 9
        '
        'txtUtilOutPerYear
        '
        Me.txtUtilOutPerYear.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PowerUtilityBindingSource, "ApproximateOutagesPerYear", True))
        Me.txtUtilOutPerYear.Location = New System.Drawing.Point(156, 3)
        Me.txtUtilOutPerYear.Name = "txtUtilOutPerYear"
        Me.txtUtilOutPerYear.ReadOnly = True
        Me.txtUtilOutPerYear.Size = New System.Drawing.Size(59, 20)
        Me.txtUtilOutPerYear.TabIndex = 11
        '
        'labUtilMTTR
        '
        Me.labUtilMTTR.AutoSize = True
        Me.labUtilMTTR.Location = New System.Drawing.Point(434, 5)
        Me.labUtilMTTR.Name = "labUtilMTTR"
        Me.labUtilMTTR.Size = New System.Drawing.Size(63, 13)
        Me.labUtilMTTR.TabIndex = 10
        Me.labUtilMTTR.Text = "MTTR (Hrs)"
        '
        'cddcHazards
        '
        Me.cddcHazards.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cddcHazards.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHazards.Location = New System.Drawing.Point(241, 91)
        Me.cddcHazards.Name = "cddcHazards"
        Me.cddcHazards.Size = New System.Drawing.Size(92, 18)
        Me.cddcHazards.TabIndex = 13
        Me.cddcHazards.Tag = Nothing
        Me.cddcHazards.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDistEdit.Location = New System.Drawing.Point(97, 91)
        Me.cddcDistEdit.Name = "cddcDistEdit"
        Me.cddcDistEdit.Size = New System.Drawing.Size(83, 19)
        Me.cddcDistEdit.TabIndex = 6
        Me.cddcDistEdit.Tag = Nothing
        Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'panStringID
        '
        Me.panStringID.Controls.Add(Me.txtSiteName)
        Me.panStringID.Controls.Add(Me.labSiteName)
        Me.panStringID.Dock = System.Windows.Forms.DockStyle.Top
        Me.panStringID.Location = New System.Drawing.Point(0, 0)
        Me.panStringID.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.panStringID.Name = "panStringID"
        Me.panStringID.Size = New System.Drawing.Size(972, 31)
        Me.panStringID.TabIndex = 7
        '
        'frmSiteSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(972, 812)
        Me.Controls.Add(Me.cspMain)
        Me.Controls.Add(Me.panStringID)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.Name = "frmSiteSettings"
        Me.Text = "Site Settings"
        Me.Controls.SetChildIndex(Me.panStringID, 0)
        Me.Controls.SetChildIndex(Me.cspMain, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        CType(Me.SiteBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspSiteDesc.ResumeLayout(False)
        Me.cspSiteDesc.PerformLayout()
        Me.cspFuelCosts.ResumeLayout(False)
        CType(Me.cdtFuelCosts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtFuelCosts.ResumeLayout(False)
        Me.cdtpDieselCost.ResumeLayout(False)
        Me.cdtpDieselCost.PerformLayout()
        Me.cdtpPropaneCost.ResumeLayout(False)
        Me.cdtpPropaneCost.PerformLayout()
        Me.cdtpNatGasCost.ResumeLayout(False)
        Me.cdtpNatGasCost.PerformLayout()
        Me.cspUtilProps.ResumeLayout(False)
        Me.gbUtilFailModes.ResumeLayout(False)
        CType(Me.gridUtilDBTs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panUtilName.ResumeLayout(False)
        Me.panUtilName.PerformLayout()
        CType(Me.PowerUtilityBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panUtilDownStats.ResumeLayout(False)
        Me.panUtilDownStats.PerformLayout()
        CType(Me.cddcHazards, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panStringID.ResumeLayout(False)
        Me.panStringID.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labSiteName As System.Windows.Forms.Label
    Protected Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Protected Friend WithEvents SiteBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSiteDesc As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspFuelCosts As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtSiteNotes As System.Windows.Forms.TextBox
    Protected Friend WithEvents gridUtilDBTs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents FailureModeBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents labUtilName As System.Windows.Forms.Label
    Protected Friend WithEvents txtUtilName As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbUtilFailModes As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents PowerUtilityBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents txtUtilMTBF As System.Windows.Forms.TextBox
    Protected Friend WithEvents labUtilMTTR As System.Windows.Forms.Label
    Protected Friend WithEvents txtUtilMTTR As System.Windows.Forms.TextBox
    Protected Friend WithEvents labUtilMTBF As System.Windows.Forms.Label
    Protected Friend WithEvents labUtilOutPerYear As System.Windows.Forms.Label
    Protected Friend WithEvents txtUtilOutPerYear As System.Windows.Forms.TextBox
    Protected Friend WithEvents cddcHazards As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents txtDieselDeliveryCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtDieselCostPerGallon As System.Windows.Forms.TextBox
    Protected Friend WithEvents labDieselDeliveryCost As System.Windows.Forms.Label
    Protected Friend WithEvents labDieselCostPerGallon As System.Windows.Forms.Label
    Protected Friend WithEvents txtPropaneDeliveryCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPropaneCostPerGallon As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPropaneDeliveryCost As System.Windows.Forms.Label
    Protected Friend WithEvents labPropaneCostPerGallon As System.Windows.Forms.Label
    Protected Friend WithEvents cspUtilProps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents panStringID As System.Windows.Forms.Panel
    Protected Friend WithEvents panUtilDownStats As System.Windows.Forms.Panel
    Protected Friend WithEvents panUtilName As System.Windows.Forms.Panel
    Friend WithEvents cdtFuelCosts As C1.Win.C1Command.C1DockingTab
    Friend WithEvents cdtpDieselCost As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cdtpPropaneCost As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cdtpNatGasCost As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents txtNatGasCostPerMMBTU As System.Windows.Forms.TextBox
    Protected Friend WithEvents labNatGasCostPerMMBTU As System.Windows.Forms.Label
    Friend WithEvents ilErrors As System.Windows.Forms.ImageList
End Class
