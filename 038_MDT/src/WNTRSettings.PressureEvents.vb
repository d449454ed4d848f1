' Declares the notification events that a WNTRSettings object exposes for four of its values: flow
' change, head error, emitter backflow and required pressure. Each event passes the WNTRSettings
' object as the sender, together with an argument object typed to the value (Double or Boolean).
' Which code raises these events, and in what order, lies outside this partial class part.
Imports MDT
Imports System.ComponentModel.DataAnnotations
Imports MELVARIA
Imports TSM
Imports Common.DatabaseIO
Imports Common.Events.UtilFuncs
Imports Common.Events
Imports Common.Structures
Imports Common.Util
Imports Common.Logging
Imports Common.Exceptions
Imports System.Text.Json

Namespace Global.MDT
Partial Public Class WNTRSettings
  Inherits SiteEntity

#Region "Events"

  ''' <summary>
  ''' FlowChange declares after-changing, changed and canceled events, all with Double arguments.
  ''' </summary>
  Public Event AfterChangingFlowChange As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedFlowChange As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeFlowChangeCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Within each group, the Changing and AfterChanging events share ModifyingValueEventArgs,
  ''' Changed uses ModifiedValueWithUndoEventArgs, and Canceled uses ModifyValueCanceledEventArgs.
  ''' </summary>
  Public Event ChangingHeadError As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingHeadError As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedHeadError As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeHeadErrorCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' EmitterBackflow is the only group here whose arguments are typed to Boolean.
  ''' </summary>
  Public Event ChangingEmitterBackflow As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingEmitterBackflow As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Boolean))
  Public Event ChangedEmitterBackflow As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeEmitterBackflowCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Boolean))

  ''' <summary>
  ''' RequiredPressure declares Changing, AfterChanging and Changed events with Double arguments.
  ''' </summary>
  Public Event ChangingRequiredPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingRequiredPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedRequiredPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))

#End Region

End Class

End Namespace
