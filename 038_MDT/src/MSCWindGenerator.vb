' Models a wind generation technology inside a microgrid sizing capability: it holds upfront cost,
' annual maintenance, sprint capacity, purchase limits, lifetime and an on/off switch, plus a link
' to one of the site's wind resources. Every setter goes through the base UndoManager, which
' raises a Changing, AfterChanging, Changed or Canceled event for the property. Handlers on this
' object's own Changing events run the matching Test function and cancel values that log errors.
' VerifyUsability runs the Check functions, which log through a shared LogEntryManager filled in
' the shared constructor. The wind resource is stored and copied as a GUID kept in ResolveData, so
' ResolveAllReferences must run later to turn it back into the site's WindResource object.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' The attribute text is what the TypeName property looks up through GetTypeName, so it is the
''' user-facing name of this entity type.
''' </summary>
<TypeNameAttribute("wind technology")> _
Public Class MSCWindGenerator
	Inherits MSCEntity

#Region " Constructors "

	''' <summary>
	''' Creates a generator with no owning capability and an empty name, by chaining through the
	''' full constructor.
	''' </summary>
	Public Sub New()
		Me.New(Nothing, String.Empty)
	End Sub

	Public Sub New(ByVal mg As MicrogridSizingCapability)
		Me.New(mg, String.Empty)
	End Sub

	''' <summary>
	''' Main constructor; every other new (non-copy) instance passes through here, so the defaults
	''' set below are the starting values for a fresh generator.
	''' </summary>
	Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal name As String)
		MyBase.New(mg, name)

		' Each instance holds the shared Driver singleton; being declared WithEvents, it can be
		' the source of Handles clauses.
		Me.myDriver = Driver.INSTANCE
		' Nothing here means no wind resource GUID is waiting to be resolved.
		Me._resDat = Nothing
		Me._usedSwitch = False
		Me._fixedCost = 0
		Me._fixedMaintenance = 0
		' Default sprint capacity is very large (1e10); Deserialize uses the same number as its
		' fallback so that loaded and new objects agree.
		Me._sprintCap = 10000000000.0
		Me._minPurchase = 0
		Me._maxPurchase = 0
		' Default lifetime of 20, repeated as the fallback in Deserialize.
		Me._lifetime = 20
	End Sub

	''' <summary>
	''' Copy constructor that keeps the source's owning capability; copyUID is passed through so the
	''' caller chooses whether the copy shares the source's identity.
	''' </summary>
	Public Sub New(ByVal copy As MSCWindGenerator, Optional ByVal copyUID As Boolean = False)
		Me.New(copy, copy.MicrogridSizingCapability, copyUID)
	End Sub

	''' <summary>
	''' Copy constructor for a possibly different owning capability. It first sets the same defaults
	''' as the main constructor and then overwrites each one from the source, so any field added
	''' later keeps a sane value even if the copy lines are not updated.
	''' </summary>
	Public Sub New(ByVal copy As MSCWindGenerator, ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False)
		MyBase.New(copy, forMG, copyUID)

		Me.myDriver = Driver.INSTANCE
		Me._resDat = Nothing
		Me._usedSwitch = False
		Me._fixedCost = 0
		Me._fixedMaintenance = 0
		Me._sprintCap = 10000000000.0
		Me._minPurchase = 0
		Me._maxPurchase = 0
		Me._lifetime = 20

		Me._usedSwitch = copy._usedSwitch
		Me._fixedCost = copy._fixedCost
		Me._fixedMaintenance = copy._fixedMaintenance
		Me._sprintCap = copy._sprintCap
		' The copy initially shares the very same WindResource object as the source; the GUID
		' recorded just below lets ResolveAllReferences swap it for the matching resource in the
		' new owner's site.
		Me._windResource = copy._windResource
		Me._minPurchase = copy._minPurchase
		Me._maxPurchase = copy._maxPurchase
		Me._lifetime = copy._lifetime

		' The source resource's GUID, or Guid.Empty when it has none, is parked for
		' ResolveAllReferences; an empty ID is discarded there without any lookup result being
		' kept.
		Me._resDat = New ResolveData() With {
		.WindResourceID = If(copy._windResource Is Nothing, Guid.Empty, CType(copy._windResource, BasicStringAndUniquelyIdentified).GUID)
		}
	End Sub

#End Region ' Constructors

#Region " Fields "
	''' <summary>
	''' Pending-reference holder filled by Deserialize and the copy constructor and consumed by
	''' ResolveAllReferences; it goes back to Nothing once the resource is found or when no resource
	''' was recorded.
	''' </summary>
	Private _resDat As ResolveData

#End Region ' Fields

#Region " Properties "

	''' <summary>
	''' Returns the display type name built from the TypeNameAttribute on this class.
	''' </summary>
	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return GetTypeName(Of MSCWindGenerator)(Me, "Name")
		End Get
	End Property

#Region " Wind Technology Owner "

	''' <summary>
	''' Set to Driver.INSTANCE in both constructors; the log checks below reach the registry through
	''' Driver.LogEntryRegistry rather than through this field.
	''' </summary>
	Protected WithEvents myDriver As Driver

#End Region ' Wind Technology Owner

#Region " Turn on/off "

	''' <summary>
	''' On/off flag for the technology. Unlike the numeric values, it has no Test function and no
	''' Changing handler, so any Boolean is accepted.
	''' </summary>
	Private _usedSwitch As Boolean
	Private Const USED_SW_TAG As String = "UsedSwitch"
	''' <summary>
	''' GetProperty with Type.EmptyTypes picks the parameterless UsedSwitch, because the indexed
	''' write-only overload shares the same name; the PropertyInfo is handed to the undo manager
	''' with every change.
	''' </summary>
	Private Shared ReadOnly USEDSWITCH_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(USED_SW_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property UsedSwitch() As Boolean
		Get
			' Reads the field directly, so no events are raised on read.
			Return Me._usedSwitch
		End Get
		Set(ByVal value As Boolean)
			' A plain assignment wraps the change in a fresh, unnamed UndoPack and forwards to the
			' indexed setter, so it becomes its own undo step.
			Me.UsedSwitch(New UndoPack("")) = value
		End Set
	End Property

	''' <summary>
	''' Indexed setter that takes the caller's undo pack, letting this change be grouped with
	''' others; mySite_RemovedWindResource uses the same pattern for WindResource.
	''' </summary>
	Public WriteOnly Property UsedSwitch(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' Skipping equal values keeps no-op assignments out of the undo history and raises no
			' events.
			If value <> Me._usedSwitch Then
				' This overload takes no StringID or reset callback, unlike the Double properties;
				' the undo manager raises the four events below and calls RaisePropertyChanged.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Boolean)(Me, USED_SW_TAG, _usedSwitch, value, ChangingUsedSwitchEvent, AfterChangingUsedSwitchEvent, ChangedUsedSwitchEvent, ChangeUsedSwitchCanceledEvent, AddressOf MyBase.RaisePropertyChanged, USEDSWITCH_PROP, "used switch change", Common.Entities.UtilFuncs.BuildChangeDescription("Used Switch", Me, UsedSwitch, value), undos)
			End If
		End Set
	End Property

	''' <summary>
	''' The four events follow the same sequence for every property here: Changing (where a handler
	''' may cancel), AfterChanging, then either Changed with undo data or Canceled.
	''' </summary>
	Public Event ChangingUsedSwitch As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Boolean))
	Public Event AfterChangingUsedSwitch As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Boolean))
	Public Event ChangedUsedSwitch As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Boolean))
	Public Event ChangeUsedSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Boolean))

#End Region ' Turn on/off

#Region " Cost "

	''' <summary>
	''' Upfront fixed capital cost; a negative value is refused when set through the property and
	''' reported by CheckFixedCost.
	''' </summary>
	Private _fixedCost As Double
	Private Const FIX_COST_TAG As String = "FixedCost"
	Private Shared ReadOnly FIXEDCOST_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(FIX_COST_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property FixedCost() As Double
		Get
			Return Me._fixedCost
		End Get
		Set(ByVal value As Double)
			Me.FixedCost(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property FixedCost(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._fixedCost Then
				' Passes ResetFixedCost as the callback the undo manager can use to write the
				' field directly, plus StringID to identify this object in the change record.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, Me.StringID, FIX_COST_TAG, _fixedCost, value, AddressOf ResetFixedCost, ChangingFixedCostEvent, AfterChangingFixedCostEvent, ChangedFixedCostEvent, ChangeFixedCostCanceledEvent, AddressOf MyBase.RaisePropertyChanged, FIXEDCOST_PROP, "Upfront Fixed Capital Cost change", Common.Entities.UtilFuncs.BuildChangeDescription("upfront fixed capital cost", Me, FixedCost, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeFixedCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Cost
#Region " Maintenance "

	''' <summary>
	''' Annual maintenance cost; a negative value is refused when set and reported by
	''' CheckFixedMaintenance.
	''' </summary>
	Private _fixedMaintenance As Double
	Private Const FIX_MAINT_TAG As String = "FixedMaintenance"
	Private Shared ReadOnly FIXEDMAINTENANCE_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(FIX_MAINT_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property FixedMaintenance() As Double
		Get
			Return Me._fixedMaintenance
		End Get
		Set(ByVal value As Double)
			Me.FixedMaintenance(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property FixedMaintenance(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._fixedMaintenance Then
				' Same pattern as FixedCost, with ResetFixedMaintenance as the direct-write
				' callback.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, Me.StringID, FIX_MAINT_TAG, _fixedMaintenance, value, AddressOf ResetFixedMaintenance, ChangingFixedMaintenanceEvent, AfterChangingFixedMaintenanceEvent, ChangedFixedMaintenanceEvent, ChangeFixedMaintenanceCanceledEvent, AddressOf MyBase.RaisePropertyChanged, FIXEDMAINTENANCE_PROP, "annual maintenance cost change", Common.Entities.UtilFuncs.BuildChangeDescription("Annual Maintenance Cost", Me, FixedMaintenance, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeFixedMaintenanceCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Maintenance
#Region " Sprint Capacity "

	''' <summary>
	''' Sprint capacity; the log prototypes describe it as nameplate capacity. Zero is allowed and
	''' negatives are refused on change.
	''' </summary>
	Private _sprintCap As Double
	Private Const SPRNT_CAP_TAG As String = "SprintCap"
	Private Shared ReadOnly SPRINTCAP_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(SPRNT_CAP_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property SprintCap() As Double
		Get
			Return Me._sprintCap
		End Get
		Set(ByVal value As Double)
			Me.SprintCap(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property SprintCap(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._sprintCap Then
				' ResetSprintCap is the direct-write callback; a negative value is stopped by
				' me_ChangingSprintCap before it is stored.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, Me.StringID, SPRNT_CAP_TAG, _sprintCap, value, AddressOf ResetSprintCap, ChangingSprintCapEvent, AfterChangingSprintCapEvent, ChangedSprintCapEvent, ChangeSprintCapCanceledEvent, AddressOf MyBase.RaisePropertyChanged, SPRINTCAP_PROP, "sprint capacity change", Common.Entities.UtilFuncs.BuildChangeDescription("Sprint Capacity", Me, SprintCap, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingSprintCap As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingSprintCap As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedSprintCap As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeSprintCapCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Sprint Capacity

#Region " Max Purchase "

	''' <summary>
	''' Maximum units that may be purchased. It is checked against MinPurchase only in
	''' CheckMinMaxPurchase, not when either value changes.
	''' </summary>
	Private _maxPurchase As Double
	Private Const MAX_PURCH_TAG As String = "MaxPurchase"
	Private Shared ReadOnly MAXPURCHASE_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(MAX_PURCH_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property MaxPurchase() As Double
		Get
			Return Me._maxPurchase
		End Get
		Set(ByVal value As Double)
			Me.MaxPurchase(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MaxPurchase(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._maxPurchase Then
				' ResetMaxPurchase is the direct-write callback; me_ChangingMaxPurchase cancels
				' negative values before they are stored.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, Me.StringID, MAX_PURCH_TAG, _maxPurchase, value, AddressOf ResetMaxPurchase, ChangingMaxPurchaseEvent, AfterChangingMaxPurchaseEvent, ChangedMaxPurchaseEvent, ChangeMaxPurchaseCanceledEvent, AddressOf MyBase.RaisePropertyChanged, MAXPURCHASE_PROP, "Maximum units of wind technology purchase allowed change", Common.Entities.UtilFuncs.BuildChangeDescription("maximum units of wind technology purchase allowed", Me, MaxPurchase, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingMaxPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMaxPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMaxPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMaxPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Max Purchase

#Region " Min Purchase "

	''' <summary>
	''' Minimum units that may be purchased; no Changing handler is attached in this class, so a
	''' negative minimum is only reported by CheckMinPurchase during verification.
	''' </summary>
	Private _minPurchase As Double
	Private Const MIN_PURCH_TAG As String = "MinPurchase"
	Private Shared ReadOnly MINPURCHASE_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(MIN_PURCH_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property MinPurchase() As Double
		Get
			Return Me._minPurchase
		End Get
		Set(ByVal value As Double)
			Me.MinPurchase(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MinPurchase(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._minPurchase Then
				' ResetMinPurchase is the direct-write callback for undo and redo of this value.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, Me.StringID, MIN_PURCH_TAG, _minPurchase, value, AddressOf ResetMinPurchase, ChangingMinPurchaseEvent, AfterChangingMinPurchaseEvent, ChangedMinPurchaseEvent, ChangeMinPurchaseCanceledEvent, AddressOf MyBase.RaisePropertyChanged, MINPURCHASE_PROP, "Minimum units of wind technology purchase allowed change", Common.Entities.UtilFuncs.BuildChangeDescription("minimum units of wind technology purchase allowed", Me, MinPurchase, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingMinPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMinPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMinPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMinPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Min Purchase

#Region " Wind Profile "

	''' <summary>
	''' Reference to a wind resource owned by the site; it is persisted by GUID and may be Nothing.
	''' </summary>
	Private _windResource As WindResource
	''' <summary>
	''' The property name literal differs from WIND_REC_ID_TAG, which is the archive key for the
	''' saved GUID rather than a property name.
	''' </summary>
	Private Shared ReadOnly WIND_RESOURCE_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty("WindResource", Type.EmptyTypes)
	Private Const WIND_REC_ID_TAG As String = "WindResourceID"

	<EventAffiliatedValue()> _
	Public Property WindResource() As WindResource
		Get
			Return Me._windResource
		End Get
		Set(ByVal value As WindResource)
			Me.WindResource(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property WindResource(ByVal undos As IUndoPack) As WindResource
		Set(ByVal value As WindResource)
			' No equality test guards this call, unlike the other setters, so every assignment
			' reaches the undo manager; the change description reads the field directly because
			' the getter returns the same value.
			MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, WindResource)(Me, "WindResource", _windResource, value, ChangingWindResourceEvent, AfterChangingWindResourceEvent, ChangedWindResourceEvent, ChangeWindResourceCanceledEvent, AddressOf MyBase.RaisePropertyChanged, WIND_RESOURCE_PROP, "wind resource profile change", Common.Entities.UtilFuncs.BuildChangeDescription("Wind Resource Profile", Me, Me._windResource, value), undos)
		End Set
	End Property

	''' <summary>
	''' Keeps the link from pointing at a resource that has just been taken out of the site: if the
	''' removed item has the same GUID, the reference is cleared within the removal's own undo pack,
	''' so undoing the removal also restores the link.
	''' </summary>
	Private Sub mySite_RemovedWindResource(ByVal sender As Site, ByVal args As ModifiedListWithUndoEventArgs(Of WindResource)) Handles mySite.RemovedWindResource
		' The comparison is by GUID rather than by reference, so a different object instance
		' carrying the same identity also triggers the clear.
		If Me._windResource IsNot Nothing AndAlso CType(args.Item, BasicStringAndUniquelyIdentified).GUIDEquals(Me._windResource) Then
			Me.WindResource(args.UndoPack) = Nothing
		End If
	End Sub

	Public Event ChangingWindResource As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of WindResource))
	Public Event AfterChangingWindResource As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of WindResource))
	Public Event ChangedWindResource As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of WindResource))
	Public Event ChangeWindResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of WindResource))

#End Region ' Wind Profile

#Region " Lifetime "

	''' <summary>
	''' Equipment lifetime, default 20; a negative value is refused on change and reported by
	''' CheckLifetime.
	''' </summary>
	Private _lifetime As Double
	Private Const LIFETIME_TAG As String = "Lifetime"
	Private Shared ReadOnly LIFETIME_PROP As PropertyInfo = GetType(MSCWindGenerator).GetProperty(LIFETIME_TAG, Type.EmptyTypes)

	<EventAffiliatedValue()> _
	Public Property Lifetime() As Double
		Get
			Return Me._lifetime
		End Get
		Set(ByVal value As Double)
			Me.Lifetime(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property Lifetime(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			If value <> Me._lifetime Then
				' Same undoable pattern as the other Doubles, with ResetLifetime as the
				' direct-write callback.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of MSCWindGenerator, Double)(Me, StringID, LIFETIME_TAG, _lifetime, value, AddressOf ResetLifetime, ChangingLifetimeEvent, AfterChangingLifetimeEvent, ChangedLifetimeEvent, ChangeLifetimeCanceledEvent, AddressOf MyBase.RaisePropertyChanged, LIFETIME_PROP, "equipment lifetime change", Common.Entities.UtilFuncs.BuildChangeDescription("Equipment Lifetime", Me, Me.Lifetime, value), undos)
			End If
		End Set
	End Property

	Public Event ChangingLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyingValueEventArgs(Of Double))
	Public Event ChangedLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeLifetimeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCWindGenerator, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Lifetime

#End Region ' Properties

#Region " Events: Handlers "

	''' <summary>
	''' Validation hook: the Test function's log is handed to CancelIfErrors, so a value such as -1
	''' produces a FIXEDCOST_LT_0 entry and the change is cancelled, ending in the Canceled event
	''' rather than Changed.
	''' </summary>
	Private Sub me_ChangingFixedCost(ByVal sender As MSCWindGenerator, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingFixedCost
		args.CancelIfErrors(Me.TestFixedCost(args.NewValue))
	End Sub

	''' <summary>
	''' Cancels a maintenance change whose new value fails TestFixedMaintenance, for example any
	''' negative number.
	''' </summary>
	Private Sub me_ChangingFixedMaintenance(ByVal sender As MSCWindGenerator, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingFixedMaintenance
		args.CancelIfErrors(Me.TestFixedMaintenance(args.NewValue))
	End Sub

	''' <summary>
	''' Cancels a sprint capacity change that TestSprintCap rejects; 0 passes.
	''' </summary>
	Private Sub me_ChangingSprintCap(ByVal sender As MSCWindGenerator, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingSprintCap
		args.CancelIfErrors(Me.TestSprintCap(args.NewValue))
	End Sub

	''' <summary>
	''' Cancels a maximum purchase change that TestMaxPurchase rejects; it does not compare the new
	''' value with MinPurchase.
	''' </summary>
	Private Sub me_ChangingMaxPurchase(ByVal sender As MSCWindGenerator, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMaxPurchase
		args.CancelIfErrors(Me.TestMaxPurchase(args.NewValue))
	End Sub

	''' <summary>
	''' Cancels a lifetime change that TestLifetime rejects, for example -5; a lifetime of 0 is
	''' accepted.
	''' </summary>
	Private Sub me_ChangingLifetime(ByVal sender As MSCWindGenerator, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingLifetime
		args.CancelIfErrors(Me.TestLifetime(args.NewValue))
	End Sub

#End Region ' Events: Handlers

#Region " Methods "

#Region " Error Checking "

	'this function is for checking if the wind technology has a wind resource assigned
	Public Overridable Function CheckHasWindResource(Optional ByVal errLog As Log = Nothing) As Log
		' Prepares errLog before an entry can be added; callers should use the returned log.
		ValidateLog(errLog)
		If Me._windResource Is Nothing Then
			' FirstCharUpper of the type-and-ID string fills the {0} placeholder in the
			' NO_WIND_RESOURCE message.
			LOGENTMGR.AddEntryIf(ERRS.NO_WIND_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	Public Overridable Function CheckFixedCost(Optional ByVal errLog As Log = Nothing) As Log
		' Check functions validate the stored value, while the matching Test functions validate a
		' proposed value; both share the same rule, so changing one rule changes both paths.
		Return TestFixedCost(Me._fixedCost, errLog)
	End Function

	''' <summary>
	''' Logs FIXEDCOST_LT_0 only for values below zero; 0 passes, and NaN compares false with 0, so
	''' it logs nothing either.
	''' </summary>
	Public Overridable Function TestFixedCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.FIXEDCOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	Public Overridable Function CheckFixedMaintenance(Optional ByVal errLog As Log = Nothing) As Log
		Return TestFixedMaintenance(Me._fixedMaintenance, errLog)
	End Function

	''' <summary>
	''' Same rule as TestFixedCost for maintenance: only values strictly below zero are logged.
	''' </summary>
	Public Overridable Function TestFixedMaintenance(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.FIXEDMAINTENANCE_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	Public Overridable Function CheckSprintCap(Optional ByVal errLog As Log = Nothing) As Log
		Return TestSprintCap(Me._sprintCap, errLog)
	End Function

	''' <summary>
	''' Only strictly negative capacities are logged, so the default 1e10 and 0 both pass.
	''' </summary>
	Public Overridable Function TestSprintCap(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.SPRINTCAP_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	Public Overridable Function CheckMaxPurchase(Optional ByVal errLog As Log = Nothing) As Log
		Return TestMaxPurchase(Me._maxPurchase, errLog)
	End Function

	''' <summary>
	''' Only strictly negative maximums are logged; the ordering against the minimum is left to
	''' CheckMinMaxPurchase.
	''' </summary>
	Public Overridable Function TestMaxPurchase(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.MAXPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	Public Overridable Function CheckMinPurchase(Optional ByVal errLog As Log = Nothing) As Log
		Return TestMinPurchase(Me._minPurchase, errLog)
	End Function

	''' <summary>
	''' Only strictly negative minimums are logged; this test runs from CheckMinPurchase, with no
	''' Changing handler using it.
	''' </summary>
	Public Overridable Function TestMinPurchase(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.MINPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	''' <summary>
	''' Logs MIN_GT_MAX when the maximum is below the minimum: min 5 with max 3 logs an entry, while
	''' min 3 with max 3 or the default 0 and 0 pass.
	''' </summary>
	Public Overridable Function CheckMinMaxPurchase(Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If Me.MaxPurchase < Me.MinPurchase Then
			LOGENTMGR.AddEntryIf(ERRS.MIN_GT_MAX, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

#End Region ' Error Checking

	''' <summary>
	''' This type may not be installed into a capability or site directly, so both Install overloads
	''' throw ApplicationError.
	''' </summary>
	Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing)
		Throw New ApplicationError("Cannot install an MSC wind generator directly into an MSC.")
	End Sub

	Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
		Throw New ApplicationError("Cannot install an MSC wind generator directly into a site.")
	End Sub

	'This functions checks the usability of the wind and make sure no essential parameter is missed the user; otherwise log.
	Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
		' The base checks run first and supply the log the rest of the checks write into; the
		' Check calls below discard their return values and rely on that same log collecting all
		' entries.
		errLog = MyBase.VerifyUsability(errLog)
		Me.CheckFixedCost(errLog)
		Me.CheckFixedMaintenance(errLog)
		Me.CheckSprintCap(errLog)
		Me.CheckMinPurchase(errLog)
		Me.CheckMaxPurchase(errLog)
		' The min/max order check runs after the separate sign checks, so min -1 with max -2 logs
		' three entries: two negative values and a minimum above the maximum.
		Me.CheckMinMaxPurchase(errLog)
		Me.CheckLifetime(errLog)
		' The missing-resource check comes last; a generator loaded before ResolveAllReferences
		' succeeds will be reported here because _windResource is still Nothing.
		Me.CheckHasWindResource(errLog)
		Return errLog
	End Function

	''' <summary>
	''' Lists the base prototypes first, then every prototype this class registered in its shared
	''' constructor.
	''' </summary>
	Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	''' <summary>
	''' Shadows the base method so that registering this type covers the base entries and this
	''' class's entries, in that order.
	''' </summary>
	Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		MSCEntity.RegisterAllLogEntries(reg)
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub

#Region " Object Interface "

	''' <summary>
	''' Forwards to the entity notes check with the same log and case flag.
	''' </summary>
	Public Overridable Function CheckLineNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
		Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
	End Function

	Public Overridable Function CheckLifetime(Optional ByVal errLog As Log = Nothing) As Log
		Return TestLifetime(Me._lifetime, errLog)
	End Function

	''' <summary>
	''' Only strictly negative lifetimes are logged; 0 passes.
	''' </summary>
	Public Overridable Function TestLifetime(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then
			LOGENTMGR.AddEntryIf(ERRS.LIFETIME_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
		End If
		Return errLog
	End Function

	''' <summary>
	''' Holds a GUID taken from an archive or a copy source until ResolveAllReferences can look it
	''' up in the site's WindResources.
	''' </summary>
	Private Class ResolveData
		Public Property WindResourceID As Guid
	End Class


	''' <summary>
	''' Clone keeping the current owner, via the copy constructor; the clone's wind resource still
	''' needs ResolveAllReferences if it must point into another site.
	''' </summary>
	Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New MSCWindGenerator(Me, copyUID)
	End Function

	''' <summary>
	''' Clone for a given owner; the copy constructor records the resource GUID so it can be
	''' resolved against that owner's site.
	''' </summary>
	Public Overrides Function Clone(forMG As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity
		Return New MSCWindGenerator(Me, forMG, copyUID)
	End Function

	''' <summary>
	''' Reference equality short-circuits; otherwise a non-MSCWindGenerator gives False and a match
	''' is decided by the = operator.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Me Then
			Return True
		End If

		Dim otherTech As MSCWindGenerator = TryCast(obj, MSCWindGenerator)
		Return (otherTech IsNot Nothing) AndAlso (Me = otherTech)
	End Function

	''' <summary>
	''' The base comparison uses idMap, but the wind resource here is compared by reference, so two
	''' generators linked to equivalent resources with different instances are unequal.
	''' </summary>
	Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
		If other Is Me Then
			Return True
		End If

		Dim otherTech As MSCWindGenerator = TryCast(other, MSCWindGenerator)
		If otherTech Is Nothing Then
			Return False
		End If

		If Not MyBase.Equals(other, idMap) Then
			Return False
		End If

		' Doubles are compared exactly, so values such as 0.1+0.2 and 0.3 differ.
		Return otherTech._usedSwitch = Me._usedSwitch AndAlso otherTech._fixedCost = Me._fixedCost AndAlso otherTech._fixedMaintenance = Me._fixedMaintenance AndAlso otherTech._sprintCap = Me._sprintCap AndAlso otherTech._minPurchase = Me._minPurchase AndAlso otherTech._maxPurchase = Me._maxPurchase AndAlso otherTech._windResource Is Me._windResource AndAlso otherTech._lifetime = Me._lifetime
	End Function

	''' <summary>
	''' Same field comparison as Equals, but the base part ignores GUIDs; the wind resource is still
	''' compared by object reference.
	''' </summary>
	Public Overloads Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
		If other Is Me Then
			Return True
		End If

		Dim otherTech As MSCWindGenerator = TryCast(other, MSCWindGenerator)
		If otherTech Is Nothing Then
			Return False
		End If

		If Not MyBase.NonGUIDEquals(other) Then
			Return False
		End If

		Return otherTech._usedSwitch = Me._usedSwitch AndAlso otherTech._fixedCost = Me._fixedCost AndAlso otherTech._fixedMaintenance = Me._fixedMaintenance AndAlso otherTech._sprintCap = Me._sprintCap AndAlso otherTech._minPurchase = Me._minPurchase AndAlso otherTech._maxPurchase = Me._maxPurchase AndAlso otherTech._windResource Is Me._windResource AndAlso otherTech._lifetime = Me._lifetime
	End Function

	''' <summary>
	''' Identical references, including both Nothing, are equal; otherwise the Entity operator
	''' compares the base state before this class's fields.
	''' </summary>
	Public Overloads Shared Operator =(ByVal o1 As MSCWindGenerator, ByVal o2 As MSCWindGenerator) As Boolean
		If o1 Is o2 Then
			Return True
		End If

		' The casts make VB call Entity's = operator rather than recursing into this one.
		If Not (CType(o1, Entity) = CType(o2, Entity)) Then
			Return False
		End If

		Return o1._usedSwitch = o2._usedSwitch AndAlso o1._fixedCost = o2._fixedCost AndAlso o1._fixedMaintenance = o2._fixedMaintenance AndAlso o1._sprintCap = o2._sprintCap AndAlso o1._minPurchase = o2._minPurchase AndAlso o1._maxPurchase = o2._maxPurchase AndAlso o1._windResource Is o2._windResource AndAlso o1._lifetime = o2._lifetime
	End Operator

	''' <summary>
	''' Defined as the negation of =, so both operators always agree.
	''' </summary>
	Public Overloads Shared Operator <>(ByVal o1 As MSCWindGenerator, ByVal o2 As MSCWindGenerator) As Boolean
		Return Not (o1 = o2)
	End Operator

#End Region ' Object Interface

#Region " Serialization "

	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
		' The base writes its data first, then this class adds its tagged values.
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		into.AddBoolean(USED_SW_TAG, Me._usedSwitch)
		into.AddDouble(FIX_COST_TAG, Me._fixedCost)
		into.AddDouble(FIX_MAINT_TAG, Me._fixedMaintenance)
		into.AddDouble(SPRNT_CAP_TAG, Me._sprintCap)
		into.AddDouble(MAX_PURCH_TAG, Me._maxPurchase)
		into.AddDouble(MIN_PURCH_TAG, Me._minPurchase)
		into.AddDouble(LIFETIME_TAG, Me._lifetime)

		' The resource is stored as its GUID, with Guid.Empty when none is linked, so Deserialize
		' can restore the link by ID.
		into.AddGuid(WIND_REC_ID_TAG, If(Me._windResource Is Nothing, Guid.Empty, CType(Me._windResource, BasicStringAndUniquelyIdentified).GUID))

		Return errLog
	End Function

	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
		' The base reads its data first, which includes whatever StringID is used below when
		' reporting extraction problems.
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' Each Extract call passes the constructor's default as its fallback, so an archive
		' missing a tag loads the same value a new object would have.
		Me._usedSwitch = ExtractBoolean(from, USED_SW_TAG, False, errLog, Me.StringID, "")
		Me._fixedCost = ExtractDouble(from, FIX_COST_TAG, 0, errLog, Me.StringID, "")
		Me._fixedMaintenance = ExtractDouble(from, FIX_MAINT_TAG, 0, errLog, Me.StringID, "")
		Me._sprintCap = ExtractDouble(from, SPRNT_CAP_TAG, 10000000000.0, errLog, Me.StringID, "")
		Me._maxPurchase = ExtractDouble(from, MAX_PURCH_TAG, 0, errLog, Me.StringID, "")
		Me._minPurchase = ExtractDouble(from, MIN_PURCH_TAG, 0, errLog, Me.StringID, "")
		Me._lifetime = ExtractDouble(from, LIFETIME_TAG, 20, errLog, Me.StringID, "")

		' Only the GUID is read here; _windResource keeps its prior value until
		' ResolveAllReferences finds the resource in the site.
		Me._resDat = New ResolveData() With {
		.WindResourceID = ExtractGuid(from, WIND_REC_ID_TAG, Guid.Empty, errLog, Me.StringID, "Unassigned Wind Resource")
		}

		Return errLog
	End Function

	''' <summary>
	''' Must run after Deserialize or copying, once the site and its resources exist. If _resDat or
	''' mySite is Nothing nothing happens, so a pending ID stays for a later call.
	''' </summary>
	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()

		If Me._resDat IsNot Nothing AndAlso (Me.mySite IsNot Nothing) Then
			'Resolve the wind resource
			Dim windResID As Guid = CType(Me.mySite, Entity).ResolveID(Me._resDat.WindResourceID)
			' TryGetItem writes into _windResource by reference; on success the pending ID is
			' cleared so the holder can be dropped.
			If CType(Me.mySite.WindResources, IReadOnlyKeyedCollection(Of Guid, WindResource)).TryGetItem(windResID, Me._windResource) Then
				Me._resDat.WindResourceID = Guid.Empty
			End If

			' The holder is dropped when resolved or when no resource was recorded; an unfound
			' non-empty ID keeps _resDat so a later call can try again.
			If Me._resDat.WindResourceID = Guid.Empty Then
				Me._resDat = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Adds nothing beyond the base check; a still-pending wind resource ID is not reported here.
	''' </summary>
	Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyAllReferencesResolved(errLog)
		Return errLog
	End Function

#End Region ' Serialization

#Region " Inherited Implementation "


#End Region ' Inherited Implementation

#Region " Reset Functions "


	''' <summary>
	''' Direct-write callbacks handed to the undo manager; they set the field without events or
	''' validation, so they should only receive values that already passed through a setter.
	''' </summary>
	Protected Sub ResetFixedCost(ByVal toVal As Double)
		Me._fixedCost = toVal
	End Sub
	Protected Sub ResetFixedMaintenance(ByVal toVal As Double)
		Me._fixedMaintenance = toVal
	End Sub
	Protected Sub ResetSprintCap(ByVal toVal As Double)
		Me._sprintCap = toVal
	End Sub
	Protected Sub ResetMaxPurchase(ByVal toVal As Double)
		Me._maxPurchase = toVal
	End Sub
	Protected Sub ResetMinPurchase(ByVal toVal As Double)
		Me._minPurchase = toVal
	End Sub

	Protected Sub ResetLifetime(ByVal toVal As Double)
		Me._lifetime = toVal
	End Sub

#End Region ' Reset Functions

#End Region ' Methods

#Region " Log "

	''' <summary>
	''' Implicit values 0 through 7 are the integer keys under which prototypes are stored and
	''' registered; inserting or reordering members changes those keys.
	''' </summary>
	Private Enum ERRS

		FIXEDCOST_LT_0 '0
		FIXEDMAINTENANCE_LT_0 '1
		SPRINTCAP_LT_0 '2
		MAXPURCHASE_LT_0 '3
		MINPURCHASE_LT_0 '4
		MIN_GT_MAX '5
		LIFETIME_LT_0 '6
		NO_WIND_RESOURCE '7

	End Enum


	''' <summary>
	''' One manager shared by all instances holds the prototypes; the False argument is passed
	''' straight to its constructor.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(MSCWindGenerator), False)
	Shared Sub New()
		' Each prototype has a category, a message with {0} for the type-and-ID string, a longer
		' explanation, and a description of that argument.
		LOGENTMGR.Prototype(ERRS.FIXEDCOST_LT_0) = MakePrototype(LogCategories.Error, _
		 "{0} cannot have a negative upfront fixed capital cost value.", _
		 "The upfront fixed capital cost value must be greater than or equal to 0.  Negative values are not allowed.", _
				   "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.FIXEDMAINTENANCE_LT_0) = MakePrototype(LogCategories.Error, _
				"{0} cannot have a negative annual maintenance cost value.", _
				"The annual maintenance cost value must be greater than or equal to 0.  Negative values are not allowed.", _
						  "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.SPRINTCAP_LT_0) = MakePrototype(LogCategories.Error, _
				"{0} cannot have a negative nameplate capacity value.", _
				"The nameplate capacity value must be greater than or equal to 0.  Negative values are not allowed.", _
						  "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.MAXPURCHASE_LT_0) = MakePrototype(LogCategories.Error, _
				"{0} cannot have a negative maximum units of wind technology purchase allowed value.", _
				"The maximum units of wind technology purchase allowed value must be greater than or equal to 0.  Negative values are not allowed.", _
						  "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.MINPURCHASE_LT_0) = MakePrototype(LogCategories.Error, _
				"{0} cannot have a negative minimum purchase allowed.", _
				"The minimum units of wind technology purchase allowed value must be greater than or equal to 0.  Negative values are not allowed.", _
						  "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.MIN_GT_MAX) = MakePrototype(LogCategories.Error, _
				"{0} cannot have a minimum purchase quantity that is greater than the maximum.", _
				"The maximum purchase quantity allowed must be greater than or equal to the minimum.", _
						  "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.LIFETIME_LT_0) = MakePrototype(LogCategories.Error, _
		 "{0} cannot have a negative equipment lifetime value.", _
		 "The equipment lifetime value must be greater than or equal to 0.  Negative values are not allowed.", _
				   "The type and name of this Wind Technology.")
		LOGENTMGR.Prototype(ERRS.NO_WIND_RESOURCE) = MakePrototype(LogCategories.Error, _
			"{0} does not have a wind capacity profile assigned.", _
			"A wind technology must have 1 wind capacity profile assigned.", _
			"The type and name of this Wind Technology.")
		' Run after all prototypes are set, once when the type is first used.
		LOGENTMGR.AssertEntityType(GetType(MSCWindGenerator))
	End Sub

#End Region ' Log

End Class
