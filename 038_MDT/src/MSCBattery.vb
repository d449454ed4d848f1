Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports System.Reflection

<TypeName("sizing inputs battery")>
Partial Public Class MSCBattery
    Inherits MSCEntity

#Region " Events "

    ''' <summary> Occurs before allow purchase is changed. </summary>
    Public Event ChangingAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Boolean))
    ''' <summary> Occurs after allow purchase is changed. </summary>
    Public Event AfterChangingAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Boolean))
    ''' <summary> Occurs when allow purchase is valid after being changed. </summary>
    Public Event ChangedAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary> Occurs when changing allow purchase is canceled. </summary>
    Public Event ChangeAllowPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Boolean))

#End Region ' Events

#Region " Constants "

#Region " Property Names "
#End Region

#Region " Entry Names "

#End Region
    
#Region " Tags "
    ''' <summary>
    ''' Each tag is a private compile-time string constant, so only code inside MSCBattery can refer
    ''' to it. Every tag has a different text value, so no two settings share a tag.
    ''' </summary>
    Private Const ALLOW_PUR_TAG As String = "AllowPurchase"
    ''' <summary>
    ''' Must purchase has its own tag apart from allow purchase. Only allow purchase has the change
    ''' events declared above, from ChangingAllowPurchase through ChangeAllowPurchaseCanceled.
    ''' </summary>
    Private Const MUST_PUR_TAG As String = "MustPurchase"
    ''' <summary>
    ''' The energy tags through ENG_VAR_COST_TAG mirror the power tags that follow: capacity,
    ''' lifetime, fixed cost, fixed maintenance and variable cost. Energy has only a maximum
    ''' capacity tag, while power has both a maximum and a minimum.
    ''' </summary>
    Private Const ENG_MAX_TAG As String = "EnergyMaxCapacity"
    Private Const ENG_LIFE_TAG As String = "EnergyLifetime"
    Private Const ENG_FIXED_COST_TAG As String = "EnergyFixedCost"
    Private Const ENG_FIXED_MAINT_TAG As String = "EnergyFixedMaintenance"
    Private Const ENG_VAR_COST_TAG As String = "EnergyVariableCost"
    Private Const POW_MAX_CAP_TAG As String = "PowerMaxCapacity"
    Private Const POW_MIN_CAP_TAG As String = "PowerMinCapacity"
    Private Const POW_LIFE_TAG As String = "PowerLifetime"
    Private Const POW_FIXED_COST_TAG As String = "PowerFixedCost"
    Private Const POW_FIXED_MAINT_TAG As String = "PowerFixedMaintenance"
    Private Const POW_VAR_COST_TAG As String = "PowerVariableCost"
    ''' <summary>
    ''' The flow battery tags cover charge efficiency, discharge efficiency, efficiency decay and
    ''' minimum state of charge. Their strings spell out the full words that the constant names
    ''' shorten.
    ''' </summary>
    Private Const FLOW_BAT_EFF_CHRG_TAG As String = "FlowBatteryEffCharge"
    Private Const FLOW_BAT_EFF_DISCHRG_TAG As String = "FlowBatteryEffDischarge"
    Private Const FLOW_BAT_EFF_DECAY_TAG As String = "FlowBatteryEffDecay"
    Private Const FLOW_BAT_MIN_SOC_TAG As String = "FlowBatteryMinStateOfCharge"
    ''' <summary>
    ''' The power-to-energy ratio ties the two groups together, so it has no ENG_ or POW_
    ''' counterpart.
    ''' </summary>
    Private Const POW_ENG_RAT_TAG As String = "PowerEnergyRatio"

#End Region

#End Region

#Region " Fields "
#End Region

End Class
