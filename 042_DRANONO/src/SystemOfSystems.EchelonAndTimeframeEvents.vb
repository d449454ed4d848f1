' Declares the change-notification events that SystemOfSystems exposes for its echelon list and
' its timeframe. Echelon events cover removal and moving, and are typed with SystemOfSystems as
' the sender. Timeframe events cover the start date and the number of time intervals, and
' implement ITimeframeProvider. Each kind of change has separate events for before, after,
' done-with-undo and canceled, each with its own argument type.
Option Strict On
Option Explicit On
Option Infer Off

<Serializable()>
Partial Public Class SystemOfSystems
	Inherits StructureNode
	Implements ITimeframeProvider

	''' <summary>
	''' On a VB event, NonSerialized applies to its hidden backing delegate field. Subscribers are
	''' therefore not written out when this serializable class is serialized, and after
	''' deserialization the event has no handlers until they are attached again.
	''' </summary>
	<NonSerialized()>
	Public Event RemovedEchelon As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListWithUndoEventArgs(Of Echelon))
	<NonSerialized()>
	Public Event RemoveEchelonCanceled As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifyListCanceledEventArgs(Of Echelon))
	<NonSerialized()>
	Public Event MovingEchelon As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovingListItemEventArgs(Of Echelon))
	<NonSerialized()>
	Public Event AfterMovingEchelon As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovingListItemEventArgs(Of Echelon))
	<NonSerialized()>
	Public Event MovedEchelon As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovedListItemWithUndoEventArgs(Of Echelon))
	<NonSerialized()>
	Public Event MoveEchelonCanceled As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MoveListItemCanceledEventArgs(Of Echelon))

	''' <summary>
	''' These events implement ITimeframeProvider, so handlers receive the sender as the interface
	''' rather than as SystemOfSystems.
	''' </summary>
	<NonSerialized()>
	Public Event ChangingStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of DateTime)) Implements ITimeframeProvider.ChangingStartDate
	<NonSerialized()>
	Public Event AfterChangingStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of DateTime)) Implements ITimeframeProvider.AfterChangingStartDate
	<NonSerialized()>
	Public Event ChangedStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of DateTime)) Implements ITimeframeProvider.ChangedStartDate
	<NonSerialized()>
	Public Event ChangeStartDateCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of DateTime)) Implements ITimeframeProvider.ChangeStartDateCanceled

	''' <summary>
	''' These mirror the start-date events but carry Integer values.
	''' </summary>
	<NonSerialized()>
	Public Event ChangingNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.ChangingNumTimeIntervals
	<NonSerialized()>
	Public Event AfterChangingNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.AfterChangingNumTimeIntervals
	<NonSerialized()>
	Public Event ChangedNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of Integer)) Implements ITimeframeProvider.ChangedNumTimeIntervals
End Class
