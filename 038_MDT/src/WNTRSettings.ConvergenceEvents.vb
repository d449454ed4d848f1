' Declares change-notification events for several numeric settings of WNTRSettings. Each event
' passes the WNTRSettings instance as sender, plus an argument object typed to the setting's
' value. Maximum checks uses Integer payloads, while check frequency, the two demand exponents and
' flow change use Double.
Imports MDT
Imports System.Numerics

Namespace Global.MDT
Partial Public Class WNTRSettings
    Inherits SiteEntity

#Region "Constants"

#End Region

#Region "Scalar Data"

#Region "Checks"

    ''' <summary>
    ''' Check frequency has only a cancellation event here, carrying a Double.
    ''' </summary>
    Public Event ChangeCheckFrequencyCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Changing and AfterChanging share the same ModifyingValueEventArgs payload, so handlers of
    ''' either see the same argument shape.
    ''' </summary>
    Public Event ChangingMaximumChecks As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Integer))
    Public Event AfterChangingMaximumChecks As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Changed takes the ModifiedValueWithUndoEventArgs type rather than the argument type of the
    ''' two events above.
    ''' </summary>
    Public Event ChangedMaximumChecks As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifiedValueWithUndoEventArgs(Of Integer))
    Public Event ChangeMaximumChecksCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyValueCanceledEventArgs(Of Integer))

#End Region

#Region "Demand"

    ''' <summary>
    ''' Both demand exponents repeat the four-event set used for maximum checks, with Double in
    ''' place of Integer.
    ''' </summary>
    Public Event ChangingEmitterExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEmitterExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event ChangedEmitterExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEmitterExponentCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingPressureExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPressureExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Double))
    Public Event ChangedPressureExponent As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePressureExponentCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyValueCanceledEventArgs(Of Double))


#End Region

    ''' <summary>
    ''' Flow change has only the Changing event, typed Double.
    ''' </summary>
    Public Event ChangingFlowChange As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, Common.Events.ModifyingValueEventArgs(Of Double))

#End Region

End Class
End Namespace
