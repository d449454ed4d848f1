<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMarket
    Inherits MDTUserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myMarket = Nothing
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMarket))
        Me.labCarbonTax = New System.Windows.Forms.Label()
        Me.labContractDemand = New System.Windows.Forms.Label()
        Me.labStandbyCharge = New System.Windows.Forms.Label()
        Me.labNGDistributedGenerationFee = New System.Windows.Forms.Label()
        Me.labElecFee = New System.Windows.Forms.Label()
        Me.labNGBasicFee = New System.Windows.Forms.Label()
        Me.labNGCarbRate = New System.Windows.Forms.Label()
        Me.labMktCRate = New System.Windows.Forms.Label()
        Me.MarketDataRowBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspTiers = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gbRates = New System.Windows.Forms.GroupBox()
        Me.txtNGDieselFee = New System.Windows.Forms.TextBox()
        Me.MarketBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtNGBasicFee = New System.Windows.Forms.TextBox()
        Me.txtElecFee = New System.Windows.Forms.TextBox()
        Me.gbMonthlyFees = New System.Windows.Forms.GroupBox()
        Me.txtStandbyCharge = New System.Windows.Forms.TextBox()
        Me.txtCarbonTax = New System.Windows.Forms.TextBox()
        Me.txtContractDemand = New System.Windows.Forms.TextBox()
        Me.gbCharges = New System.Windows.Forms.GroupBox()
        Me.txtNGCarbRate = New System.Windows.Forms.TextBox()
        Me.txtCarbonEmissionRate = New System.Windows.Forms.TextBox()
        Me.cspChargeRates = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.tcChargeRates = New System.Windows.Forms.TabControl()
        Me.tpElectricity = New System.Windows.Forms.TabPage()
        Me.cscElectricityRates = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspElectricityRates = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.scElectricityRates = New System.Windows.Forms.SplitContainer()
        Me.rbNetMetering = New System.Windows.Forms.RadioButton()
        Me.rbTimeOfUse = New System.Windows.Forms.RadioButton()
        Me.tcElectricityRates = New System.Windows.Forms.TabControl()
        Me.tpTimeOfUse = New System.Windows.Forms.TabPage()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspTOUElectricityRates = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridElectricityRates = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ElectricityRateBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspTOUElectricitySales = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridElectricityMarketPrices = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ElectricityMarketPriceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpNetMetering = New System.Windows.Forms.TabPage()
        Me.ckbConstraintSales = New System.Windows.Forms.CheckBox()
        Me.ckbExcessSalesPriceDiff = New System.Windows.Forms.CheckBox()
        Me.labPurchasePrice = New System.Windows.Forms.Label()
        Me.txtExcessSalePrice = New System.Windows.Forms.TextBox()
        Me.labExcessSalesPrice = New System.Windows.Forms.Label()
        Me.txtNetMeteringSalesPrice = New System.Windows.Forms.TextBox()
        Me.cspDemandRates = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridDemandRates = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DemandRateBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpOthers = New System.Windows.Forms.TabPage()
        Me.cscOtherRates = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspNaturalGasPrice = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridNaturalGasPrices = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.NaturalGasPriceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspOtherFuels = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridOtherFuels = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FuelPriceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.MarketDataRowBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspTiers.SuspendLayout()
        Me.gbRates.SuspendLayout()
        CType(Me.MarketBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbMonthlyFees.SuspendLayout()
        Me.gbCharges.SuspendLayout()
        Me.cspChargeRates.SuspendLayout()
        Me.tcChargeRates.SuspendLayout()
        Me.tpElectricity.SuspendLayout()
        CType(Me.cscElectricityRates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscElectricityRates.SuspendLayout()
        Me.cspElectricityRates.SuspendLayout()
        CType(Me.scElectricityRates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scElectricityRates.Panel1.SuspendLayout()
        Me.scElectricityRates.Panel2.SuspendLayout()
        Me.scElectricityRates.SuspendLayout()
        Me.tcElectricityRates.SuspendLayout()
        Me.tpTimeOfUse.SuspendLayout()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspTOUElectricityRates.SuspendLayout()
        CType(Me.gridElectricityRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ElectricityRateBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspTOUElectricitySales.SuspendLayout()
        CType(Me.gridElectricityMarketPrices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ElectricityMarketPriceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpNetMetering.SuspendLayout()
        Me.cspDemandRates.SuspendLayout()
        CType(Me.gridDemandRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DemandRateBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOthers.SuspendLayout()
        CType(Me.cscOtherRates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscOtherRates.SuspendLayout()
        Me.cspNaturalGasPrice.SuspendLayout()
        CType(Me.gridNaturalGasPrices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NaturalGasPriceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspOtherFuels.SuspendLayout()
        CType(Me.gridOtherFuels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FuelPriceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images11"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images12"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images13"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images14"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images15"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images16"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images17"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images18"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images19"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images20"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images21"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images22"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images23"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images24"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images25"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images26"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images27"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images28"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images29"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images30"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images31"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images32"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images33"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images34"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images35"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images36"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images37"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images38"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images39"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images40"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images41"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images42"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images43"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images44"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images45"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images46"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images47"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images48"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images49"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images50"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images51"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images52"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images53"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images54"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images55"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images56"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images57"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images58"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images59"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images60"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images61"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images62"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images63"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images64"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images65"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images66"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images67"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images68"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images69"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images70"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images71"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images72"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images73"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images74"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images75"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images76"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images77"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images78"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images79"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images80"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images81"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images82"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images83"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images84"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images85"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images86"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images87"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images88"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images89"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images90"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images91"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images92"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images93"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images94"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images95"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images96"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images97"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images98"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images99"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images100"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images101"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images102"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images103"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images104"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images105"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images106"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images107"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images108"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images109"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images110"), System.Drawing.Image)))
        '
        'labCarbonTax
        '
        Me.labCarbonTax.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labCarbonTax.AutoSize = True
        Me.labCarbonTax.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labCarbonTax.Location = New System.Drawing.Point(12, 117)
        Me.labCarbonTax.Name = "labCarbonTax"
        Me.labCarbonTax.Size = New System.Drawing.Size(179, 17)
        Me.labCarbonTax.TabIndex = 15
        Me.labCarbonTax.Text = "Carbon Tax ($/kg-carbon) :"
        Me.toolTip.SetToolTip(Me.labCarbonTax, "The dollar amount charged per kg of Carbon released by the utility or the microgr" & _
        "id.")
        '
        'labContractDemand
        '
        Me.labContractDemand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labContractDemand.AutoSize = True
        Me.labContractDemand.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labContractDemand.Location = New System.Drawing.Point(12, 35)
        Me.labContractDemand.Name = "labContractDemand"
        Me.labContractDemand.Size = New System.Drawing.Size(152, 34)
        Me.labContractDemand.TabIndex = 10
        Me.labContractDemand.Text = "Contract Demand " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Charge ($/kW-month) :"
        Me.toolTip.SetToolTip(Me.labContractDemand, "The utility company will multiply this dollar amount by the maximum energy load at" & _
        "tained by the customer during the full calendar year.")
        '
        'labStandbyCharge
        '
        Me.labStandbyCharge.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labStandbyCharge.AutoSize = True
        Me.labStandbyCharge.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStandbyCharge.Location = New System.Drawing.Point(12, 78)
        Me.labStandbyCharge.Name = "labStandbyCharge"
        Me.labStandbyCharge.Size = New System.Drawing.Size(208, 17)
        Me.labStandbyCharge.TabIndex = 9
        Me.labStandbyCharge.Text = "Standby Charge ($/kW-month) :"
        Me.toolTip.SetToolTip(Me.labStandbyCharge, "The utility company will multiply this dollar amount by the nameplate capacity for" & _
        " an energy-generating source such as PV and wind.")
        '
        'labNGDistributedGenerationFee
        '
        Me.labNGDistributedGenerationFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labNGDistributedGenerationFee.AutoSize = True
        Me.labNGDistributedGenerationFee.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNGDistributedGenerationFee.Location = New System.Drawing.Point(4, 117)
        Me.labNGDistributedGenerationFee.Name = "labNGDistributedGenerationFee"
        Me.labNGDistributedGenerationFee.Size = New System.Drawing.Size(267, 34)
        Me.labNGDistributedGenerationFee.TabIndex = 13
        Me.labNGDistributedGenerationFee.Text = "Monthly Natural Gas Connection Fee for " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Distributed (DER) Generation ($/month) :"
        Me.toolTip.SetToolTip(Me.labNGDistributedGenerationFee, "Utility fee for DG Natural Gas provision.")
        '
        'labElecFee
        '
        Me.labElecFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labElecFee.AutoSize = True
        Me.labElecFee.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labElecFee.Location = New System.Drawing.Point(6, 35)
        Me.labElecFee.Name = "labElecFee"
        Me.labElecFee.Size = New System.Drawing.Size(180, 34)
        Me.labElecFee.TabIndex = 10
        Me.labElecFee.Text = "Monthly Electricity " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Connection Fee ($/month) :"
        Me.toolTip.SetToolTip(Me.labElecFee, "The monthly dollar amount charged by the utility company for just being connected" & _
        " to the grid.")
        '
        'labNGBasicFee
        '
        Me.labNGBasicFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labNGBasicFee.AutoSize = True
        Me.labNGBasicFee.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNGBasicFee.Location = New System.Drawing.Point(6, 78)
        Me.labNGBasicFee.Name = "labNGBasicFee"
        Me.labNGBasicFee.Size = New System.Drawing.Size(180, 34)
        Me.labNGBasicFee.TabIndex = 9
        Me.labNGBasicFee.Text = "Monthly Natural Gas" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Connection Fee ($/month) :"
        Me.toolTip.SetToolTip(Me.labNGBasicFee, "The monthly dollar amount charged for just being connected to a natural gas source" & _
        ".")
        '
        'labNGCarbRate
        '
        Me.labNGCarbRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labNGCarbRate.AutoSize = True
        Me.labNGCarbRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labNGCarbRate.Location = New System.Drawing.Point(12, 73)
        Me.labNGCarbRate.Name = "labNGCarbRate"
        Me.labNGCarbRate.Size = New System.Drawing.Size(232, 34)
        Me.labNGCarbRate.TabIndex = 7
        Me.labNGCarbRate.Text = "Natural Gas Carbon Emission Rate " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(kg-carbon/kWh) :"
        Me.toolTip.SetToolTip(Me.labNGCarbRate, "Amount of Carbon in kg released by a kWh of natural gas used for energy productio" & _
        "n by the microgrid.")
        '
        'labMktCRate
        '
        Me.labMktCRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.labMktCRate.AutoSize = True
        Me.labMktCRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMktCRate.Location = New System.Drawing.Point(12, 35)
        Me.labMktCRate.Name = "labMktCRate"
        Me.labMktCRate.Size = New System.Drawing.Size(178, 34)
        Me.labMktCRate.TabIndex = 3
        Me.labMktCRate.Text = "Electricity Carbon Emission" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Rate (kg-carbon/kWh) : "
        Me.toolTip.SetToolTip(Me.labMktCRate, "Amount of Carbon in kg released by a kWh of energy produced by the utility compa" & _
        "ny.")
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 0)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspTiers)
        Me.cscMain.Panels.Add(Me.cspChargeRates)
        Me.cscMain.Size = New System.Drawing.Size(1213, 726)
        Me.cscMain.TabIndex = 9
        '
        'cspTiers
        '
        Me.cspTiers.AutoScroll = True
        Me.cspTiers.Collapsible = True
        Me.cspTiers.Controls.Add(Me.gbRates)
        Me.cspTiers.Controls.Add(Me.gbMonthlyFees)
        Me.cspTiers.Controls.Add(Me.gbCharges)
        Me.cspTiers.Height = 193
        Me.cspTiers.KeepRelativeSize = False
        Me.cspTiers.Location = New System.Drawing.Point(0, 21)
        Me.cspTiers.MinHeight = 177
        Me.cspTiers.Name = "cspTiers"
        Me.cspTiers.Size = New System.Drawing.Size(1213, 163)
        Me.cspTiers.SizeRatio = 27.701
        Me.cspTiers.TabIndex = 0
        Me.cspTiers.Text = "Market Information"
        '
        'gbRates
        '
        Me.gbRates.Controls.Add(Me.txtNGDieselFee)
        Me.gbRates.Controls.Add(Me.labElecFee)
        Me.gbRates.Controls.Add(Me.labNGBasicFee)
        Me.gbRates.Controls.Add(Me.labNGDistributedGenerationFee)
        Me.gbRates.Controls.Add(Me.txtNGBasicFee)
        Me.gbRates.Controls.Add(Me.txtElecFee)
        Me.gbRates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRates.Location = New System.Drawing.Point(0, 0)
        Me.gbRates.Name = "gbRates"
        Me.gbRates.Size = New System.Drawing.Size(310, 150)
        Me.gbRates.TabIndex = 16
        Me.gbRates.TabStop = False
        Me.gbRates.Text = "Monthly Connection Fees"
        '
        'txtNGDieselFee
        '
        Me.txtNGDieselFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtNGDieselFee.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "MonthlyNGDieselFee", True))
        Me.txtNGDieselFee.Location = New System.Drawing.Point(204, 117)
        Me.txtNGDieselFee.Name = "txtNGDieselFee"
        Me.txtNGDieselFee.Size = New System.Drawing.Size(67, 23)
        Me.txtNGDieselFee.TabIndex = 14
        '
        'MarketBindingSource
        '
        Me.MarketBindingSource.DataSource = GetType(MDT.Market)
        '
        'txtNGBasicFee
        '
        Me.txtNGBasicFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtNGBasicFee.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "MonthlyNGBasicFee", True))
        Me.txtNGBasicFee.Location = New System.Drawing.Point(204, 75)
        Me.txtNGBasicFee.Name = "txtNGBasicFee"
        Me.txtNGBasicFee.Size = New System.Drawing.Size(67, 23)
        Me.txtNGBasicFee.TabIndex = 11
        '
        'txtElecFee
        '
        Me.txtElecFee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtElecFee.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "MonthlyElectricFee", True))
        Me.txtElecFee.Location = New System.Drawing.Point(204, 32)
        Me.txtElecFee.Name = "txtElecFee"
        Me.txtElecFee.Size = New System.Drawing.Size(67, 23)
        Me.txtElecFee.TabIndex = 12
        '
        'gbMonthlyFees
        '
        Me.gbMonthlyFees.Controls.Add(Me.txtStandbyCharge)
        Me.gbMonthlyFees.Controls.Add(Me.labStandbyCharge)
        Me.gbMonthlyFees.Controls.Add(Me.txtCarbonTax)
        Me.gbMonthlyFees.Controls.Add(Me.labCarbonTax)
        Me.gbMonthlyFees.Controls.Add(Me.labContractDemand)
        Me.gbMonthlyFees.Controls.Add(Me.txtContractDemand)
        Me.gbMonthlyFees.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbMonthlyFees.Location = New System.Drawing.Point(316, 0)
        Me.gbMonthlyFees.Name = "gbMonthlyFees"
        Me.gbMonthlyFees.Size = New System.Drawing.Size(350, 150)
        Me.gbMonthlyFees.TabIndex = 15
        Me.gbMonthlyFees.TabStop = False
        Me.gbMonthlyFees.Text = "Monthly Usage Charges"
        '
        'txtStandbyCharge
        '
        Me.txtStandbyCharge.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtStandbyCharge.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "StandbyCharge", True))
        Me.txtStandbyCharge.Location = New System.Drawing.Point(225, 75)
        Me.txtStandbyCharge.Name = "txtStandbyCharge"
        Me.txtStandbyCharge.Size = New System.Drawing.Size(87, 23)
        Me.txtStandbyCharge.TabIndex = 11
        '
        'txtCarbonTax
        '
        Me.txtCarbonTax.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtCarbonTax.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "CarbonTax", True))
        Me.txtCarbonTax.Location = New System.Drawing.Point(225, 114)
        Me.txtCarbonTax.Name = "txtCarbonTax"
        Me.txtCarbonTax.Size = New System.Drawing.Size(87, 23)
        Me.txtCarbonTax.TabIndex = 17
        '
        'txtContractDemand
        '
        Me.txtContractDemand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtContractDemand.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "ContractDemandCharge", True))
        Me.txtContractDemand.Location = New System.Drawing.Point(225, 35)
        Me.txtContractDemand.Name = "txtContractDemand"
        Me.txtContractDemand.Size = New System.Drawing.Size(87, 23)
        Me.txtContractDemand.TabIndex = 12
        '
        'gbCharges
        '
        Me.gbCharges.Controls.Add(Me.labNGCarbRate)
        Me.gbCharges.Controls.Add(Me.txtNGCarbRate)
        Me.gbCharges.Controls.Add(Me.txtCarbonEmissionRate)
        Me.gbCharges.Controls.Add(Me.labMktCRate)
        Me.gbCharges.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCharges.Location = New System.Drawing.Point(672, 0)
        Me.gbCharges.Name = "gbCharges"
        Me.gbCharges.Size = New System.Drawing.Size(369, 150)
        Me.gbCharges.TabIndex = 14
        Me.gbCharges.TabStop = False
        Me.gbCharges.Text = "Carbon Emission Rates"
        '
        'txtNGCarbRate
        '
        Me.txtNGCarbRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtNGCarbRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "NGCarbonEmissionRate", True))
        Me.txtNGCarbRate.Location = New System.Drawing.Point(249, 75)
        Me.txtNGCarbRate.Name = "txtNGCarbRate"
        Me.txtNGCarbRate.Size = New System.Drawing.Size(82, 23)
        Me.txtNGCarbRate.TabIndex = 8
        '
        'txtCarbonEmissionRate
        '
        Me.txtCarbonEmissionRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtCarbonEmissionRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "CarbonEmissionRate", True))
        Me.txtCarbonEmissionRate.Location = New System.Drawing.Point(249, 35)
        Me.txtCarbonEmissionRate.Name = "txtCarbonEmissionRate"
        Me.txtCarbonEmissionRate.Size = New System.Drawing.Size(82, 23)
        Me.txtCarbonEmissionRate.TabIndex = 5
        '
        'cspChargeRates
        '
        Me.cspChargeRates.Controls.Add(Me.tcChargeRates)
        Me.cspChargeRates.Height = 529
        Me.cspChargeRates.Location = New System.Drawing.Point(0, 218)
        Me.cspChargeRates.Name = "cspChargeRates"
        Me.cspChargeRates.Size = New System.Drawing.Size(1213, 508)
        Me.cspChargeRates.TabIndex = 1
        Me.cspChargeRates.Text = "Usage Charge Rates"
        '
        'tcChargeRates
        '
        Me.tcChargeRates.Controls.Add(Me.tpElectricity)
        Me.tcChargeRates.Controls.Add(Me.tpOthers)
        Me.tcChargeRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcChargeRates.ImageList = Me.ilErrors
        Me.tcChargeRates.Location = New System.Drawing.Point(0, 0)
        Me.tcChargeRates.Name = "tcChargeRates"
        Me.tcChargeRates.SelectedIndex = 0
        Me.tcChargeRates.Size = New System.Drawing.Size(1213, 508)
        Me.tcChargeRates.TabIndex = 12
        '
        'tpElectricity
        '
        Me.tpElectricity.Controls.Add(Me.cscElectricityRates)
        Me.tpElectricity.Location = New System.Drawing.Point(4, 23)
        Me.tpElectricity.Name = "tpElectricity"
        Me.tpElectricity.Padding = New System.Windows.Forms.Padding(3)
        Me.tpElectricity.Size = New System.Drawing.Size(1205, 481)
        Me.tpElectricity.TabIndex = 0
        Me.tpElectricity.Text = "Electricity"
        Me.tpElectricity.UseVisualStyleBackColor = True
        '
        'cscElectricityRates
        '
        Me.cscElectricityRates.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscElectricityRates.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscElectricityRates.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscElectricityRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscElectricityRates.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscElectricityRates.Location = New System.Drawing.Point(3, 3)
        Me.cscElectricityRates.Name = "cscElectricityRates"
        Me.cscElectricityRates.Panels.Add(Me.cspElectricityRates)
        Me.cscElectricityRates.Panels.Add(Me.cspDemandRates)
        Me.cscElectricityRates.Size = New System.Drawing.Size(1199, 475)
        Me.cscElectricityRates.TabIndex = 0
        '
        'cspElectricityRates
        '
        Me.cspElectricityRates.Controls.Add(Me.scElectricityRates)
        Me.cspElectricityRates.Height = 330
        Me.cspElectricityRates.Location = New System.Drawing.Point(0, 21)
        Me.cspElectricityRates.Name = "cspElectricityRates"
        Me.cspElectricityRates.Size = New System.Drawing.Size(1199, 309)
        Me.cspElectricityRates.SizeRatio = 70.089
        Me.cspElectricityRates.TabIndex = 0
        Me.cspElectricityRates.Text = "Electricity Rates"
        '
        'scElectricityRates
        '
        Me.scElectricityRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scElectricityRates.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scElectricityRates.Location = New System.Drawing.Point(0, 0)
        Me.scElectricityRates.Name = "scElectricityRates"
        Me.scElectricityRates.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scElectricityRates.Panel1
        '
        Me.scElectricityRates.Panel1.Controls.Add(Me.rbNetMetering)
        Me.scElectricityRates.Panel1.Controls.Add(Me.rbTimeOfUse)
        '
        'scElectricityRates.Panel2
        '
        Me.scElectricityRates.Panel2.Controls.Add(Me.tcElectricityRates)
        Me.scElectricityRates.Size = New System.Drawing.Size(1199, 309)
        Me.scElectricityRates.SplitterDistance = 34
        Me.scElectricityRates.TabIndex = 3
        '
        'rbNetMetering
        '
        Me.rbNetMetering.AutoSize = True
        Me.rbNetMetering.Location = New System.Drawing.Point(197, 8)
        Me.rbNetMetering.Name = "rbNetMetering"
        Me.rbNetMetering.Size = New System.Drawing.Size(124, 19)
        Me.rbNetMetering.TabIndex = 1
        Me.rbNetMetering.TabStop = True
        Me.rbNetMetering.Text = "Use Net Metering"
        Me.rbNetMetering.UseVisualStyleBackColor = True
        '
        'rbTimeOfUse
        '
        Me.rbTimeOfUse.AutoSize = True
        Me.rbTimeOfUse.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.MarketBindingSource, "UseTimeOfUseRates", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbTimeOfUse.Location = New System.Drawing.Point(9, 8)
        Me.rbTimeOfUse.Name = "rbTimeOfUse"
        Me.rbTimeOfUse.Size = New System.Drawing.Size(162, 19)
        Me.rbTimeOfUse.TabIndex = 0
        Me.rbTimeOfUse.TabStop = True
        Me.rbTimeOfUse.Text = "Use Time-of-Use Pricing"
        Me.rbTimeOfUse.UseVisualStyleBackColor = True
        '
        'tcElectricityRates
        '
        Me.tcElectricityRates.Controls.Add(Me.tpTimeOfUse)
        Me.tcElectricityRates.Controls.Add(Me.tpNetMetering)
        Me.tcElectricityRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcElectricityRates.Location = New System.Drawing.Point(0, 0)
        Me.tcElectricityRates.Name = "tcElectricityRates"
        Me.tcElectricityRates.SelectedIndex = 0
        Me.tcElectricityRates.Size = New System.Drawing.Size(1199, 271)
        Me.tcElectricityRates.TabIndex = 2
        '
        'tpTimeOfUse
        '
        Me.tpTimeOfUse.Controls.Add(Me.C1SplitContainer1)
        Me.tpTimeOfUse.Location = New System.Drawing.Point(4, 22)
        Me.tpTimeOfUse.Name = "tpTimeOfUse"
        Me.tpTimeOfUse.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTimeOfUse.Size = New System.Drawing.Size(1191, 245)
        Me.tpTimeOfUse.TabIndex = 0
        Me.tpTimeOfUse.Text = "Time-of-Use"
        Me.tpTimeOfUse.UseVisualStyleBackColor = True
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspTOUElectricityRates)
        Me.C1SplitContainer1.Panels.Add(Me.cspTOUElectricitySales)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(1185, 239)
        Me.C1SplitContainer1.TabIndex = 0
        '
        'cspTOUElectricityRates
        '
        Me.cspTOUElectricityRates.Controls.Add(Me.gridElectricityRates)
        Me.cspTOUElectricityRates.Height = 118
        Me.cspTOUElectricityRates.Location = New System.Drawing.Point(0, 21)
        Me.cspTOUElectricityRates.Name = "cspTOUElectricityRates"
        Me.cspTOUElectricityRates.Size = New System.Drawing.Size(1185, 97)
        Me.cspTOUElectricityRates.TabIndex = 0
        Me.cspTOUElectricityRates.Text = "Electricity Rates"
        '
        'gridElectricityRates
        '
        Me.gridElectricityRates.AllowAddNew = True
        Me.gridElectricityRates.AllowDelete = True
        Me.gridElectricityRates.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridElectricityRates.AutoClipboard = True
        Me.gridElectricityRates.AutoGenerateColumns = False
        Me.gridElectricityRates.ColumnInfo = resources.GetString("gridElectricityRates.ColumnInfo")
        Me.gridElectricityRates.DataSource = Me.ElectricityRateBindingSource
        Me.gridElectricityRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridElectricityRates.ExtendLastCol = True
        Me.gridElectricityRates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridElectricityRates.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridElectricityRates.Location = New System.Drawing.Point(0, 0)
        Me.gridElectricityRates.Name = "gridElectricityRates"
        Me.gridElectricityRates.NewRowWatermark = "double-click or type to add new"
        Me.gridElectricityRates.Rows.Count = 1
        Me.gridElectricityRates.Rows.DefaultSize = 19
        Me.gridElectricityRates.Size = New System.Drawing.Size(1185, 97)
        Me.gridElectricityRates.StyleInfo = resources.GetString("gridElectricityRates.StyleInfo")
        Me.gridElectricityRates.TabIndex = 3
        Me.gridElectricityRates.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ElectricityRateBindingSource
        '
        Me.ElectricityRateBindingSource.DataSource = GetType(MDT.ElectricityRate)
        '
        'cspTOUElectricitySales
        '
        Me.cspTOUElectricitySales.Controls.Add(Me.gridElectricityMarketPrices)
        Me.cspTOUElectricitySales.Height = 117
        Me.cspTOUElectricitySales.Location = New System.Drawing.Point(0, 143)
        Me.cspTOUElectricitySales.Name = "cspTOUElectricitySales"
        Me.cspTOUElectricitySales.Size = New System.Drawing.Size(1185, 96)
        Me.cspTOUElectricitySales.TabIndex = 1
        Me.cspTOUElectricitySales.Text = "Electricity Market (Selling Back to the Grid)"
        '
        'gridElectricityMarketPrices
        '
        Me.gridElectricityMarketPrices.AllowAddNew = True
        Me.gridElectricityMarketPrices.AllowDelete = True
        Me.gridElectricityMarketPrices.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridElectricityMarketPrices.AutoClipboard = True
        Me.gridElectricityMarketPrices.AutoGenerateColumns = False
        Me.gridElectricityMarketPrices.ColumnInfo = resources.GetString("gridElectricityMarketPrices.ColumnInfo")
        Me.gridElectricityMarketPrices.DataSource = Me.ElectricityMarketPriceBindingSource
        Me.gridElectricityMarketPrices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridElectricityMarketPrices.ExtendLastCol = True
        Me.gridElectricityMarketPrices.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridElectricityMarketPrices.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridElectricityMarketPrices.Location = New System.Drawing.Point(0, 0)
        Me.gridElectricityMarketPrices.Name = "gridElectricityMarketPrices"
        Me.gridElectricityMarketPrices.NewRowWatermark = "double-click or type to add new"
        Me.gridElectricityMarketPrices.Rows.Count = 1
        Me.gridElectricityMarketPrices.Rows.DefaultSize = 19
        Me.gridElectricityMarketPrices.Size = New System.Drawing.Size(1185, 96)
        Me.gridElectricityMarketPrices.StyleInfo = resources.GetString("gridElectricityMarketPrices.StyleInfo")
        Me.gridElectricityMarketPrices.TabIndex = 6
        Me.gridElectricityMarketPrices.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ElectricityMarketPriceBindingSource
        '
        Me.ElectricityMarketPriceBindingSource.DataSource = GetType(MDT.ElectricityMarketPrice)
        '
        'tpNetMetering
        '
        Me.tpNetMetering.Controls.Add(Me.ckbConstraintSales)
        Me.tpNetMetering.Controls.Add(Me.ckbExcessSalesPriceDiff)
        Me.tpNetMetering.Controls.Add(Me.labPurchasePrice)
        Me.tpNetMetering.Controls.Add(Me.txtExcessSalePrice)
        Me.tpNetMetering.Controls.Add(Me.labExcessSalesPrice)
        Me.tpNetMetering.Controls.Add(Me.txtNetMeteringSalesPrice)
        Me.tpNetMetering.Location = New System.Drawing.Point(4, 22)
        Me.tpNetMetering.Name = "tpNetMetering"
        Me.tpNetMetering.Padding = New System.Windows.Forms.Padding(3)
        Me.tpNetMetering.Size = New System.Drawing.Size(947, 245)
        Me.tpNetMetering.TabIndex = 1
        Me.tpNetMetering.Text = "Net Metering"
        Me.tpNetMetering.UseVisualStyleBackColor = True
        '
        'ckbConstraintSales
        '
        Me.ckbConstraintSales.AutoSize = True
        Me.ckbConstraintSales.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.MarketBindingSource, "ConstrainSales", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbConstraintSales.Location = New System.Drawing.Point(9, 144)
        Me.ckbConstraintSales.Name = "ckbConstraintSales"
        Me.ckbConstraintSales.Size = New System.Drawing.Size(255, 19)
        Me.ckbConstraintSales.TabIndex = 3
        Me.ckbConstraintSales.Text = "Constrain Sales to Not Exceed Purchases"
        Me.ckbConstraintSales.UseVisualStyleBackColor = True
        '
        'ckbExcessSalesPriceDiff
        '
        Me.ckbExcessSalesPriceDiff.AutoSize = True
        Me.ckbExcessSalesPriceDiff.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.MarketBindingSource, "ExcessSalePriceIsDifferent", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbExcessSalesPriceDiff.Location = New System.Drawing.Point(9, 62)
        Me.ckbExcessSalesPriceDiff.Name = "ckbExcessSalesPriceDiff"
        Me.ckbExcessSalesPriceDiff.Size = New System.Drawing.Size(360, 19)
        Me.ckbExcessSalesPriceDiff.TabIndex = 2
        Me.ckbExcessSalesPriceDiff.Text = "Amount Paid for Excess Sales (Beyond Purchase) is Different"
        Me.ckbExcessSalesPriceDiff.UseVisualStyleBackColor = True
        '
        'labPurchasePrice
        '
        Me.labPurchasePrice.AutoSize = True
        Me.labPurchasePrice.Location = New System.Drawing.Point(6, 15)
        Me.labPurchasePrice.Name = "labPurchasePrice"
        Me.labPurchasePrice.Size = New System.Drawing.Size(228, 15)
        Me.labPurchasePrice.TabIndex = 0
        Me.labPurchasePrice.Text = "Electricity Purchase && Sale Price ($/kWh)"
        '
        'txtExcessSalePrice
        '
        Me.txtExcessSalePrice.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "ExcessSalePrice", True))
        Me.txtExcessSalePrice.Location = New System.Drawing.Point(218, 95)
        Me.txtExcessSalePrice.Name = "txtExcessSalePrice"
        Me.txtExcessSalePrice.Size = New System.Drawing.Size(218, 20)
        Me.txtExcessSalePrice.TabIndex = 1
        '
        'labExcessSalesPrice
        '
        Me.labExcessSalesPrice.AutoSize = True
        Me.labExcessSalesPrice.Location = New System.Drawing.Point(9, 98)
        Me.labExcessSalesPrice.Name = "labExcessSalesPrice"
        Me.labExcessSalesPrice.Size = New System.Drawing.Size(210, 15)
        Me.labExcessSalesPrice.TabIndex = 0
        Me.labExcessSalesPrice.Text = "Excess Electricity Sales Price ($/kWh)"
        Me.toolTip.SetToolTip(Me.labExcessSalesPrice, "The price paid by the utility for sales of electricity to the grid in excess of th" & _
        "e amount purchased.")
        '
        'txtNetMeteringSalesPrice
        '
        Me.txtNetMeteringSalesPrice.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MarketBindingSource, "SimplePurchasePrice", True))
        Me.txtNetMeteringSalesPrice.Location = New System.Drawing.Point(215, 12)
        Me.txtNetMeteringSalesPrice.Name = "txtNetMeteringSalesPrice"
        Me.txtNetMeteringSalesPrice.Size = New System.Drawing.Size(218, 20)
        Me.txtNetMeteringSalesPrice.TabIndex = 1
        '
        'cspDemandRates
        '
        Me.cspDemandRates.Controls.Add(Me.gridDemandRates)
        Me.cspDemandRates.Height = 141
        Me.cspDemandRates.Location = New System.Drawing.Point(0, 355)
        Me.cspDemandRates.Name = "cspDemandRates"
        Me.cspDemandRates.Size = New System.Drawing.Size(1199, 120)
        Me.cspDemandRates.TabIndex = 2
        Me.cspDemandRates.Text = "Peak Demand Rate"
        '
        'gridDemandRates
        '
        Me.gridDemandRates.AllowAddNew = True
        Me.gridDemandRates.AllowDelete = True
        Me.gridDemandRates.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridDemandRates.AutoClipboard = True
        Me.gridDemandRates.AutoGenerateColumns = False
        Me.gridDemandRates.ColumnInfo = resources.GetString("gridDemandRates.ColumnInfo")
        Me.gridDemandRates.DataSource = Me.DemandRateBindingSource
        Me.gridDemandRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDemandRates.ExtendLastCol = True
        Me.gridDemandRates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridDemandRates.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDemandRates.Location = New System.Drawing.Point(0, 0)
        Me.gridDemandRates.Name = "gridDemandRates"
        Me.gridDemandRates.NewRowWatermark = "double-click or type to add new"
        Me.gridDemandRates.Rows.Count = 1
        Me.gridDemandRates.Rows.DefaultSize = 19
        Me.gridDemandRates.Size = New System.Drawing.Size(1199, 120)
        Me.gridDemandRates.StyleInfo = resources.GetString("gridDemandRates.StyleInfo")
        Me.gridDemandRates.TabIndex = 4
        Me.gridDemandRates.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'DemandRateBindingSource
        '
        Me.DemandRateBindingSource.DataSource = GetType(MDT.DemandRate)
        '
        'tpOthers
        '
        Me.tpOthers.Controls.Add(Me.cscOtherRates)
        Me.tpOthers.Location = New System.Drawing.Point(4, 23)
        Me.tpOthers.Name = "tpOthers"
        Me.tpOthers.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOthers.Size = New System.Drawing.Size(961, 481)
        Me.tpOthers.TabIndex = 1
        Me.tpOthers.Text = "Others"
        Me.tpOthers.UseVisualStyleBackColor = True
        '
        'cscOtherRates
        '
        Me.cscOtherRates.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscOtherRates.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscOtherRates.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscOtherRates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscOtherRates.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscOtherRates.Location = New System.Drawing.Point(3, 3)
        Me.cscOtherRates.Name = "cscOtherRates"
        Me.cscOtherRates.Panels.Add(Me.cspNaturalGasPrice)
        Me.cscOtherRates.Panels.Add(Me.cspOtherFuels)
        Me.cscOtherRates.Size = New System.Drawing.Size(955, 475)
        Me.cscOtherRates.TabIndex = 0
        '
        'cspNaturalGasPrice
        '
        Me.cspNaturalGasPrice.Controls.Add(Me.gridNaturalGasPrices)
        Me.cspNaturalGasPrice.Height = 136
        Me.cspNaturalGasPrice.Location = New System.Drawing.Point(0, 21)
        Me.cspNaturalGasPrice.Name = "cspNaturalGasPrice"
        Me.cspNaturalGasPrice.Size = New System.Drawing.Size(955, 115)
        Me.cspNaturalGasPrice.SizeRatio = 28.797
        Me.cspNaturalGasPrice.TabIndex = 0
        Me.cspNaturalGasPrice.Text = "Natural Gas Rates"
        '
        'gridNaturalGasPrices
        '
        Me.gridNaturalGasPrices.AllowAddNew = True
        Me.gridNaturalGasPrices.AllowDelete = True
        Me.gridNaturalGasPrices.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNaturalGasPrices.AutoClipboard = True
        Me.gridNaturalGasPrices.AutoGenerateColumns = False
        Me.gridNaturalGasPrices.ColumnInfo = resources.GetString("gridNaturalGasPrices.ColumnInfo")
        Me.gridNaturalGasPrices.DataSource = Me.NaturalGasPriceBindingSource
        Me.gridNaturalGasPrices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNaturalGasPrices.ExtendLastCol = True
        Me.gridNaturalGasPrices.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNaturalGasPrices.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNaturalGasPrices.Location = New System.Drawing.Point(0, 0)
        Me.gridNaturalGasPrices.Name = "gridNaturalGasPrices"
        Me.gridNaturalGasPrices.NewRowWatermark = "double-click or type to add new"
        Me.gridNaturalGasPrices.Rows.Count = 1
        Me.gridNaturalGasPrices.Rows.DefaultSize = 19
        Me.gridNaturalGasPrices.Size = New System.Drawing.Size(955, 115)
        Me.gridNaturalGasPrices.StyleInfo = resources.GetString("gridNaturalGasPrices.StyleInfo")
        Me.gridNaturalGasPrices.TabIndex = 5
        Me.gridNaturalGasPrices.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'NaturalGasPriceBindingSource
        '
        Me.NaturalGasPriceBindingSource.DataSource = GetType(MDT.NaturalGasPrice)
        '
        'cspOtherFuels
        '
        Me.cspOtherFuels.Controls.Add(Me.gridOtherFuels)
        Me.cspOtherFuels.Height = 335
        Me.cspOtherFuels.Location = New System.Drawing.Point(0, 161)
        Me.cspOtherFuels.Name = "cspOtherFuels"
        Me.cspOtherFuels.Size = New System.Drawing.Size(955, 314)
        Me.cspOtherFuels.TabIndex = 2
        Me.cspOtherFuels.Text = "Other Fuels"
        '
        'gridOtherFuels
        '
        Me.gridOtherFuels.AllowAddNew = True
        Me.gridOtherFuels.AllowDelete = True
        Me.gridOtherFuels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridOtherFuels.AutoClipboard = True
        Me.gridOtherFuels.AutoGenerateColumns = False
        Me.gridOtherFuels.ColumnInfo = resources.GetString("gridOtherFuels.ColumnInfo")
        Me.gridOtherFuels.DataSource = Me.FuelPriceBindingSource
        Me.gridOtherFuels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridOtherFuels.ExtendLastCol = True
        Me.gridOtherFuels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridOtherFuels.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridOtherFuels.Location = New System.Drawing.Point(0, 0)
        Me.gridOtherFuels.Name = "gridOtherFuels"
        Me.gridOtherFuels.NewRowWatermark = "double-click or type to add new"
        Me.gridOtherFuels.Rows.Count = 1
        Me.gridOtherFuels.Rows.DefaultSize = 19
        Me.gridOtherFuels.Size = New System.Drawing.Size(955, 314)
        Me.gridOtherFuels.StyleInfo = resources.GetString("gridOtherFuels.StyleInfo")
        Me.gridOtherFuels.TabIndex = 5
        Me.gridOtherFuels.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'FuelPriceBindingSource
        '
        Me.FuelPriceBindingSource.DataSource = GetType(MDT.FuelType)
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'ucMarket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscMain)
        Me.Name = "ucMarket"
        Me.Size = New System.Drawing.Size(1213, 726)
        CType(Me.MarketDataRowBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspTiers.ResumeLayout(False)
        Me.gbRates.ResumeLayout(False)
        Me.gbRates.PerformLayout()
        CType(Me.MarketBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbMonthlyFees.ResumeLayout(False)
        Me.gbMonthlyFees.PerformLayout()
        Me.gbCharges.ResumeLayout(False)
        Me.gbCharges.PerformLayout()
        Me.cspChargeRates.ResumeLayout(False)
        Me.tcChargeRates.ResumeLayout(False)
        Me.tpElectricity.ResumeLayout(False)
        CType(Me.cscElectricityRates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscElectricityRates.ResumeLayout(False)
        Me.cspElectricityRates.ResumeLayout(False)
        Me.scElectricityRates.Panel1.ResumeLayout(False)
        Me.scElectricityRates.Panel1.PerformLayout()
        Me.scElectricityRates.Panel2.ResumeLayout(False)
        CType(Me.scElectricityRates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scElectricityRates.ResumeLayout(False)
        Me.tcElectricityRates.ResumeLayout(False)
        Me.tpTimeOfUse.ResumeLayout(False)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspTOUElectricityRates.ResumeLayout(False)
        CType(Me.gridElectricityRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ElectricityRateBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspTOUElectricitySales.ResumeLayout(False)
        CType(Me.gridElectricityMarketPrices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ElectricityMarketPriceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpNetMetering.ResumeLayout(False)
        Me.tpNetMetering.PerformLayout()
        Me.cspDemandRates.ResumeLayout(False)
        CType(Me.gridDemandRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DemandRateBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOthers.ResumeLayout(False)
        CType(Me.cscOtherRates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscOtherRates.ResumeLayout(False)
        Me.cspNaturalGasPrice.ResumeLayout(False)
        CType(Me.gridNaturalGasPrices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NaturalGasPriceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspOtherFuels.ResumeLayout(False)
        CType(Me.gridOtherFuels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FuelPriceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspTiers As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents MarketBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents MarketDataRowBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gbCharges As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labCarbonTax As System.Windows.Forms.Label
    Protected Friend WithEvents txtCarbonTax As System.Windows.Forms.TextBox
    Protected Friend WithEvents labContractDemand As System.Windows.Forms.Label
    Protected Friend WithEvents txtContractDemand As System.Windows.Forms.TextBox
    Protected Friend WithEvents labStandbyCharge As System.Windows.Forms.Label
    Protected Friend WithEvents txtStandbyCharge As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbMonthlyFees As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtNGDieselFee As System.Windows.Forms.TextBox
    Protected Friend WithEvents labNGDistributedGenerationFee As System.Windows.Forms.Label
    Protected Friend WithEvents labElecFee As System.Windows.Forms.Label
    Protected Friend WithEvents txtElecFee As System.Windows.Forms.TextBox
    Protected Friend WithEvents labNGBasicFee As System.Windows.Forms.Label
    Protected Friend WithEvents txtNGBasicFee As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbRates As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtNGCarbRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents labNGCarbRate As System.Windows.Forms.Label
    Protected Friend WithEvents labMktCRate As System.Windows.Forms.Label
    Protected Friend WithEvents txtCarbonEmissionRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents ElectricityRateBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents FuelPriceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents DemandRateBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents NaturalGasPriceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ElectricityMarketPriceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cspChargeRates As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents tcChargeRates As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpElectricity As System.Windows.Forms.TabPage
    Protected Friend WithEvents cscElectricityRates As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspElectricityRates As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridElectricityRates As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspDemandRates As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridDemandRates As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tpOthers As System.Windows.Forms.TabPage
    Protected Friend WithEvents cscOtherRates As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspNaturalGasPrice As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridNaturalGasPrices As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspOtherFuels As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridOtherFuels As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents gridElectricityMarketPrices As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspTOUElectricityRates As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspTOUElectricitySales As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents labExcessSalesPrice As System.Windows.Forms.Label
    Protected Friend WithEvents labPurchasePrice As System.Windows.Forms.Label
    Protected Friend WithEvents ckbExcessSalesPriceDiff As System.Windows.Forms.CheckBox
    Protected Friend WithEvents txtExcessSalePrice As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtNetMeteringSalesPrice As System.Windows.Forms.TextBox
    Protected Friend WithEvents tcElectricityRates As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpTimeOfUse As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpNetMetering As System.Windows.Forms.TabPage
    Protected Friend WithEvents scElectricityRates As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents rbNetMetering As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbTimeOfUse As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ckbConstraintSales As System.Windows.Forms.CheckBox

End Class
