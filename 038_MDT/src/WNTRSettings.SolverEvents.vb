' Declares the change-notification events that WNTRSettings exposes for its solver settings:
' viscosity, trials, accuracy and check frequency. Every event uses the same generic handler, with
' the settings object as sender and argument types parameterised by the setting's value type.
Imports Common.Events

Partial Public Class WNTRSettings
    Inherits SiteEntity

#Region " EVENTS "

    ' Viscosity
    Public Event AfterChangingViscosity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Changed events carry ModifiedValueWithUndoEventArgs, so their handlers receive undo-capable
    ''' arguments rather than the modifying arguments used by AfterChanging.
    ''' </summary>
    Public Event ChangedViscosity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Cancellation has its own argument type, ModifyValueCanceledEventArgs, separate from the
    ''' modifying and modified argument types.
    ''' </summary>
    Public Event ChangeViscosityCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

    ' Trials
    Public Event ChangingTrials As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Trials is the only setting here typed as Integer; the viscosity, accuracy and check
    ''' frequency events all use Double.
    ''' </summary>
    Public Event AfterChangingTrials As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Integer))
    Public Event ChangedTrials As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Integer))
    Public Event ChangeTrialsCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Integer))

    ' Accuracy
    Public Event ChangingAccuracy As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingAccuracy As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event ChangedAccuracy As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeAccuracyCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

    ' Check Frequency
    Public Event ChangingCheckFrequency As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Changing and AfterChanging share the same handler type and ModifyingValueEventArgs, so one
    ''' handler method can subscribe to both.
    ''' </summary>
    Public Event AfterChangingCheckFrequency As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event ChangedCheckFrequency As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))

#End Region

End Class
