' Declares the state of a water network model: undo-aware keyed lists of pipes, tanks, valves and
' reservoirs, the unit system, a cost constraint and cached values, along with the change events
' for its unit system and site. The four lists are WithEvents fields, so handler methods of this
' partial class can subscribe to their events through Handles clauses.
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Reflection
Imports Common.Tuples
Imports Common.Units.Managed
Imports MDT.ComputationCore

<Common.Util.TypeName("water network")>
Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region " Events "
    ''' <summary>
    ''' Both ChangingUnitSystem and AfterChangingUnitSystem pass ModifyingValueEventArgs; only
    ''' ChangedUnitSystem carries undo information in its arguments.
    ''' </summary>
    Public Event ChangingUnitSystem As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingValueEventArgs(Of Common.Units.Managed.System))
    Public Event AfterChangingUnitSystem As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingValueEventArgs(Of Common.Units.Managed.System))
    Public Event ChangedUnitSystem As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System))

    ''' <summary>
    ''' The site change events of <see cref="ISiteEntity"/>. A water network's site is fixed by its
    ''' owner, so these are declared for the interface and raised by no setter of this class.
    ''' </summary>
    Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    ''' <summary>
    ''' Unlike the unit system events, the site events include a cancellation event with its own
    ''' argument type.
    ''' </summary>
    Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled
#End Region ' Events

#Region "Logging"

#End Region ' Logging

    Private Const UNIT_SYS_TAG As String = "UnitSystem"

    Private Const PUMP_IDS_TAG As String = "PumpIDs"
    ''' <summary>
    ''' Being ReadOnly, this can be assigned only in a constructor or initializer and cannot be
    ''' replaced afterwards.
    ''' </summary>
    Private ReadOnly myCostConstraint As MDTWaterNetworkCostConstraint

    ''' <summary>
    ''' Assigning a new list to a WithEvents field detaches Handles-bound handlers from the old list
    ''' and attaches them to the new one.
    ''' </summary>
    Friend WithEvents myPipes As UIDObservableKeyedBindingListWithUndo(Of WaterPipe)
    Friend WithEvents myTanks As UIDObservableKeyedBindingListWithUndo(Of WaterStorageTank)
    Friend WithEvents myValves As UIDObservableKeyedBindingListWithUndo(Of WaterValve)
    Friend WithEvents myReservoirs As UIDObservableKeyedBindingListWithUndo(Of WaterReservoir)
    Private _systemEnt As WaterSystemEntity
    Dim _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double)
    Private _TemporaryJunctions As Common.Collections.IList(Of TemporaryWaterJunction)

    Private _resDat As ResolveData

    ''' <summary>
    ''' The type is fully qualified so it is not confused with the root System namespace.
    ''' </summary>
    Dim _unitSys As Common.Units.Managed.System

    Dim _FreezePipeNames As Boolean

End Class
