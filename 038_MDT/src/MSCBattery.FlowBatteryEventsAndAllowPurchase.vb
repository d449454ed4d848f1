' Declares the flow-battery value-change events and the purchase-permission flag for the battery
' entity. The decay efficiency, minimum state of charge and power/energy ratio each get four
' events: one while changing, one after changing, one once changed that carries undo data, and one
' on cancellation. Discharge efficiency has only its cancellation event here. Assigning
' AllowPurchase without an undo pack wraps the change in a fresh pack and passes it to the base
' undo manager.
Partial Public Class MSCBattery
    Inherits MSCEntity

    Public Event ChangeFlowBatteryEffDischargeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
    ''' <summary>
    ''' Changing and AfterChanging events share ModifyingValueEventArgs, while Changed events carry
    ''' ModifiedValueWithUndoEventArgs so handlers receive the undo record alongside the value.
    ''' </summary>
    Public Event ChangingFlowBatteryEffDecay As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingFlowBatteryEffDecay As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event ChangedFlowBatteryEffDecay As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeFlowBatteryEffDecayCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
    Public Event ChangingFlowBatteryMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingFlowBatteryMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event ChangedFlowBatteryMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeFlowBatteryMinStateOfChargeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
    Public Event ChangingPowerEnergyRatio As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPowerEnergyRatio As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event ChangedPowerEnergyRatio As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerEnergyRatioCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))

#Region "Constants"

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the name of the type of the BatteryMSC. 
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Resolves the display name through the shared helper with the "Name" key rather than
            ' returning a fixed string.
            Return Common.Util.UtilFuncs.GetTypeName(Of MSCBattery)(Me, "Name")
        End Get
    End Property

    <Common.Events.EventAffiliatedValue()>
    Public Property AllowPurchase As Boolean
        Get
            Return _allowPurchase
        End Get
        Set(value As Boolean)
            ' Delegates to the undo-aware overload with a new pack, so a plain assignment still
            ' goes through the undo manager as an undoable step.
            AllowPurchase(New Common.Undoing.UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property AllowPurchase(undos As Common.Undoing.IUndoPack) As Boolean
        Set(value As Boolean)
            ' Equal values are skipped, so no events fire and no undo entry is made. Otherwise the
            ' manager receives the tag, the current and new values, the four event backing fields,
            ' the property-changed callback with its property name, a short action label, and a
            ' description built from the old AllowPurchase and the new value. The caller's pack
            ' receives the undo step.
            If value <> _allowPurchase Then MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCBattery, Boolean)(Me, _
                                                   ALLOW_PUR_TAG,
                                                   _allowPurchase,
                                                   value,
                                                   ChangingAllowPurchaseEvent,
                                                   AfterChangingAllowPurchaseEvent,
                                                   ChangedAllowPurchaseEvent,
                                                   ChangeAllowPurchaseCanceledEvent,
                                                   AddressOf MyBase.RaisePropertyChanged,
                                                   ALLOWPURCHASE_PROP,
                                                   "allow investments change",
                                                   Common.Entities.UtilFuncs.BuildChangeDescription("Allow Investments", Me,
                                                                                                    Me.AllowPurchase, value), undos, Nothing, True)
        End Set
    End Property

#End Region ' Properties

End Class
