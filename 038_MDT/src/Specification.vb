Option Explicit On
Option Strict On


Imports Common
Imports Common.ComponentModel
Imports Common.DataManagement.AttributeHandlers
Imports Common.Entities
Imports Common.Collections
Imports Common.Distributions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Values
Imports Common.Serialization
Imports Common.Structures
Imports Common.Undoing
Imports Common.Units
Imports Common.Units.Managed
Imports Common.Units.Tagging
Imports Common.Util
Imports DRANONO

''' <summary>
'''   Base class for all specification-type classes. Specifications are never installed
'''   into a network but are used to create new components.
''' </summary>
''' <remarks>
'''   The specification type tree is the correct place to place properties that are to be
'''   shared by specific types of components in the network.  Additionally, unit management
'''   functionality is also implemented here.
''' </remarks>
<TypeName("specification")>
Public MustInherit Class Specification : Inherits Unreliable(Of FailureMode)

#Region "Class-wide logging"

  ''' <summary>
  ''' Values are keys into LOGENTMGR. A new value needs a prototype in the shared constructor and
  ''' a line in CompressLogEntries.
  ''' </summary>
  Private Enum ERRS As Int32
    ZERO_COST
    NEGATIVE_COST
    NEGATIVE_OP_COST
    NEGATIVE_VOLUME
    NEGATIVE_WEIGHT
    INVALID_CUSTOM_DIST
  End Enum

  ''' <summary>
  '''   Manages unique LogEntry instances and the corresponding prototypes per Specification instance.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Int32)(GetType(Specification), False)

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'cost is 0' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property ZeroCostPrototype As LogEntryPrototype

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'cost is negative' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property NegativeCostPrototype As LogEntryPrototype

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'operational cost is negative' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property NegativeOpCostPrototype As LogEntryPrototype

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'volume is negative' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property NegativeVolumePrototype As LogEntryPrototype

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'weight is negative' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property NegativeWeightPrototype As LogEntryPrototype

  ''' <summary>
  '''   Gets the <see cref="LogEntryPrototype"/> for the 'specification has a custom distribution' diagnostic message.
  ''' </summary>
  Private Shared ReadOnly Property InvalidCustomDistPrototype As LogEntryPrototype

  ''' <summary>
  ''' Each prototype is written through its auto-property backing field, because a Shared ReadOnly
  ''' property can only be assigned here. It is then keyed under its ERRS value so AddEntryIf can
  ''' find it.
  ''' </summary>
  Shared Sub New()
    _NegativeCostPrototype = MakePrototypeWithBulk(LogCategories.Warning,
      "{0} has a negative cost value.",
      "Asset cost values are typically greater than 0.  A negative value indicates that one gets paid to use this asset type. If that is the intent then this warning can be ignored.",
      "{0} entities have a negative cost value.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_COST) = NegativeCostPrototype

    _NegativeOpCostPrototype = MakePrototypeWithBulk(LogCategories.Warning,
      "{0} has a negative operational cost value.",
      "Asset operational cost values are typically greater than 0.  A negative value indicates that one gets paid to use this asset type. If that is the intent then this warning can be ignored.",
      "{0} entities have a negative operational cost value.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_OP_COST) = NegativeOpCostPrototype

    _ZeroCostPrototype = MakePrototypeWithBulk(LogCategories.Error,
      "{0} has a cost value of zero.",
      "Asset cost values should be greater than 0.  They can be equal to zero if you wish to discount the cost of this asset type in an analysis.  Be aware however that doing so may contribute to undesirable cost to performance trade-offs. If it is the case that you wish to keep the value of 0, you can ignore this message.",
      "{0} specifications have a cost value of zero.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_COST) = ZeroCostPrototype

    _NegativeVolumePrototype = MakePrototypeWithBulk(LogCategories.Error,
      "{0} has a negative volume value.",
      "Asset volume values must be greater than or equal to 0.  A negative volume is a physically unrealizable state.",
      "{0} entities have a negative volume value.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_VOLUME) = NegativeVolumePrototype

    _NegativeWeightPrototype = MakePrototypeWithBulk(LogCategories.Error,
      "{0} has a negative weight value.",
      "Asset weight values must be greater than or equal to 0.  A negative weight is a physically unrealizable state.",
      "{0} entities have a negative weight value.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_WEIGHT) = NegativeWeightPrototype

    ' {1} is filled with "MTTR" or "MTBF" by CheckHasNoCustomDistributions.
    _InvalidCustomDistPrototype = MakePrototypeWithBulk(LogCategories.Error,
      "{0} has a custom distribution assigned to the {1}.",
      "Specifications cannot use custom distributions because they cannot be persisted in the specification database and then extracted again later.",
      "{0} entities have a custom distribution assigned.",
      {"The type and name of this asset specification."})
    LOGENTMGR.Prototype(ERRS.INVALID_CUSTOM_DIST) = InvalidCustomDistPrototype

    ' Runs after every prototype is registered.
    LOGENTMGR.AssertEntityType(GetType(Specification))
  End Sub

#End Region  'Class-wide logging

#Region "Events"

  Public Event ChangingCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Decimal))

  Public Event AfterChangingCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Decimal))

  Public Event ChangedCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifiedValueWithUndoEventArgs(Of Decimal))

  Public Event ChangeCostCanceled As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyValueCanceledEventArgs(Of Decimal))

  Public Event ChangingOperationalCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Decimal))

  Public Event AfterChangingOperationalCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Decimal))

  Public Event ChangedOperationalCost As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifiedValueWithUndoEventArgs(Of Decimal))

  Public Event ChangeOperationalCostCanceled As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyValueCanceledEventArgs(Of Decimal))

  Public Event ChangingVolume As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingVolume As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Double))

  Public Event ChangedVolume As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeVolumeCanceled As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingWeight As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingWeight As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Double))

  Public Event ChangedWeight As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeWeightCanceled As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingUnitSystem As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Managed.System))

  Public Event AfterChangingUnitSystem As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyingValueEventArgs(Of Managed.System))

  Public Event ChangedUnitSystem As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifiedValueWithUndoEventArgs(Of Managed.System))

  Public Event ChangeUnitSystemCanceled As Common.Events.UtilFuncs.EventHandler(Of Specification, ModifyValueCanceledEventArgs(Of Managed.System))

#End Region  ' Events

#Region "Fields"

  ''' <summary>
  ''' Type.EmptyTypes picks the parameterless overload. Cost, Volume, Weight and UnitSystem each
  ''' also have an overload taking an IUndoPack, so a lookup by name alone would throw
  ''' AmbiguousMatchException.
  ''' </summary>
  Private Shared ReadOnly COST_PROP As System.Reflection.PropertyInfo = GetType(Specification).GetProperty(COST_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' NameOf is used here instead of OP_COST_TAG because the serialization tag "OpCost" differs
  ''' from the property name, and the lookup needs the property name.
  ''' </summary>
  Private Shared ReadOnly OP_COST_PROP As System.Reflection.PropertyInfo = GetType(Specification).GetProperty(NameOf(OperationalCost), Type.EmptyTypes)
  Private Shared ReadOnly VOLUME_PROP As System.Reflection.PropertyInfo = GetType(Specification).GetProperty(VOL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly WEIGHT_PROP As System.Reflection.PropertyInfo = GetType(Specification).GetProperty(WGHT_TAG, Type.EmptyTypes)
  Private Shared ReadOnly UNIT_SYS_PROP As System.Reflection.PropertyInfo = GetType(Specification).GetProperty(UNIT_SYS_TAG, Type.EmptyTypes)

  Private Const COST_TAG As String = "Cost"
  Private Const OP_COST_TAG As String = "OpCost"
  Private Const VOL_TAG As String = "Volume"
  Private Const WGHT_TAG As String = "Weight"
  Private Const UNIT_SYS_TAG As String = "UnitSystem"

  Private _cost As Decimal
  Private _opCost As Decimal
  Private _volume As Double
  Private _weight As Double
  Private _unitSys As Managed.System

#End Region  ' Fields

#Region "Constructors"

  Public Sub New()
    MyBase.New(String.Empty)
    ' Driver.Units.WNTR is the default until a setter, copy or deserialization replaces it.
    _unitSys = Driver.Units.WNTR
  End Sub

  Public Sub New(name As String)
    MyBase.New(name)
    _unitSys = Driver.Units.WNTR
  End Sub

  ''' <summary>
  ''' Fields are copied directly, so no change events or undo entries are produced. The unit
  ''' system instance is shared with the source.
  ''' </summary>
  Public Sub New(copy As Specification, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    _cost = copy._cost
    _opCost = copy._opCost
    _volume = copy._volume
    _weight = copy._weight
    _unitSys = copy._unitSys
  End Sub

#End Region  ' Constructors

#Region "Abstract Methods"

  Public MustOverride Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
  Public MustOverride Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean

#End Region

#Region "Properties"

#Region "Abstract"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of Specification)(Me, "Name")
    End Get
  End Property

#End Region  ' Abstract

#Region "Virtual"

  ''' <summary>
  ''' The base has no unit-dependent fields, so it converts nothing; derived types override it for
  ''' their own values.
  ''' </summary>
  Public Overridable Sub ConvertAllUnits(fromSys As Managed.System, toSys As Managed.System, Optional undos As IUndoPack = Nothing)
  End Sub

#End Region  ' Virtual

#Region "Financial Tracking"

  ''' <summary>
  '''   Gets or sets the cost of installation.
  ''' </summary>
  ''' <value>The cost of the specification.</value>
  <EventAffiliatedValue>
  Public Property Cost As Decimal
    Get
      Return _cost
    End Get
    Set(value As Decimal)
      ' Goes through Cost(undos). A fresh pack per assignment means each plain set is its own
      ' undo step.
      Cost(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Cost(pack) = value sets the cost. All four events and the undo entry come from this path,
  ''' so field writes elsewhere bypass them.
  ''' </summary>
  Public WriteOnly Property Cost(undos As IUndoPack) As Decimal
    Set(value As Decimal)
      UndoManager.ExecuteUndoablePropertyChange(Me, COST_TAG,
         _cost, value, ChangingCostEvent, AfterChangingCostEvent, ChangedCostEvent, ChangeCostCanceledEvent,
         Sub(s) RaisePropertyChanged(s), COST_PROP, "cost change",
         Common.Entities.UtilFuncs.BuildChangeDescription(COST_TAG, Me, _cost, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  '''   Gets or sets the cost of operation.
  ''' </summary>
  ''' <value>The cost of operation of the specification.</value>
  <EventAffiliatedValue>
  Public Property OperationalCost As Decimal
    Get
      Return _opCost
    End Get
    Set(value As Decimal)
      Me.OperationalCost(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property OperationalCost(undos As IUndoPack) As Decimal
    Set(value As Decimal)
      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(OperationalCost),
         _opCost, value, ChangingOperationalCostEvent, AfterChangingOperationalCostEvent,
         ChangedOperationalCostEvent, ChangeOperationalCostCanceledEvent,
         Sub(s) RaisePropertyChanged(s), OP_COST_PROP, "operational cost change",
         Common.Entities.UtilFuncs.BuildChangeDescription("Operational Cost", Me, _opCost, value), undos, Nothing, True)
    End Set
  End Property

#End Region  ' Financial Tracking

#Region "Physical Properties"

#Region "Volume"

  ''' <summary>
  '''   Gets or sets the volume that the network-element takes in ft³ (volume tag gets
  '''   converted to user's units for setting).
  ''' </summary>
  ''' <value>The volume occupied by the network element.</value>
  <EventAffiliatedValue>
  Public Property Volume As Double
    Get
      Return _volume
    End Get
    Set(value As Double)
      Me.Volume(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Volume(undos As IUndoPack) As Double
    Set(value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Me, VOL_TAG,
         _volume, value, ChangingVolumeEvent, AfterChangingVolumeEvent, ChangedVolumeEvent, ChangeVolumeCanceledEvent,
         Sub(s) RaisePropertyChanged(s), VOLUME_PROP, "volume change",
         Common.Entities.UtilFuncs.BuildChangeDescription(VOL_TAG, Me, _volume, value), undos, Nothing, True)
    End Set
  End Property

#End Region  ' Volume

#Region "Weight"

  ''' <summary>
  '''   Gets or sets the weight of the specification.
  ''' </summary>
  ''' <value>The weight of the specification.</value>
  <EventAffiliatedValue>
  Public Property Weight As Double
    Get
      Return _weight
    End Get
    Set(value As Double)
      Me.Weight(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Weight(undos As IUndoPack) As Double
    Set(value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Me, WGHT_TAG,
         _weight, value, ChangingWeightEvent, AfterChangingWeightEvent, ChangedWeightEvent, ChangeWeightCanceledEvent,
         Sub(s) RaisePropertyChanged(s), WEIGHT_PROP, "weight change",
         Common.Entities.UtilFuncs.BuildChangeDescription(WGHT_TAG, Me, _weight, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  '''   Gets or sets the unit system in which the specification is used.
  ''' </summary>
  ''' <value>
  '''   Specifies the system used to parameterize the specification.
  ''' </value>
  <EventAffiliatedValue>
  Public Property UnitSystem As Managed.System
    Get
      Return _unitSys
    End Get
    Set(value As Managed.System)
      Me.UnitSystem(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property UnitSystem(undos As IUndoPack) As Managed.System
    Set(value As Managed.System)
      UndoManager.ExecuteUndoablePropertyChange(Me, UNIT_SYS_TAG, _unitSys, value,
         ChangingUnitSystemEvent, AfterChangingUnitSystemEvent, ChangedUnitSystemEvent, ChangeUnitSystemCanceledEvent,
         Sub(s) RaisePropertyChanged(s), UNIT_SYS_PROP, "unit system change",
         Common.Entities.UtilFuncs.BuildChangeDescription("Unit System", Me, _unitSys, value), undos, Nothing, True)
    End Set
  End Property

#End Region  ' Weight

#End Region  ' Physical Properties

#End Region  ' Properties

#Region "Methods"

#Region "Error Checking"

  ''' <summary>
  '''   Performs error checking and validation for the cost of the
  '''   <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       Cost is zero:  throws warning (non-fatal but good practice for completeness).
  '''     </item>
  '''     <item>
  '''       Cost is negative:  throws warning (unusual that the cost of acquisition/construction would have negative cost).
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overridable Function CheckCost(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)
    ' The null specification is left out of value checks so that an unset placeholder does not
    ' produce cost or size warnings.
    If IsNull Then Return errLog
    ' The type-and-ID string fills {0} in the prototype. Negative and zero are exclusive, so at
    ' most one cost entry is added per call.
    If _cost < 0D Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_COST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
    If _cost = 0D Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ZERO_COST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

    Return errLog

  End Function

  ''' <summary>
  '''   Performs error checking and validation for the <see cref="OperationalCost">
  '''   OperationalCost</see> of the <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       <see cref="OperationalCost">Operational Cost</see> is negative:  throws warning (unusual that the cost of acquisition/construction 
  '''       would have negative cost).
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overridable Function CheckOperationalCost(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Zero operational cost is accepted; only negative values are reported.
    If _opCost < 0D Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_OP_COST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

    Return errLog

  End Function

  ''' <summary>
  '''   Performs error checking and validation for the physical volume of the
  '''   <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       Volume is negative:  throws warning (physically unrealizable state).
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overridable Function CheckVolume(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Zero volume is accepted; only values below 0 are reported.
    If _volume < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_VOLUME, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

    Return errLog

  End Function

  ''' <summary>
  '''   Performs error checking and validation for the physical weight of the
  '''   <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       Weight is negative:  throws warning (physically unrealizable state).
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overridable Function CheckWeight(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Zero weight is accepted; only values below 0 are reported.
    If _weight < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_WEIGHT, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

    Return errLog

  End Function

#Region "Custom Distributions"

  ''' <summary>
  '''   Performs error checking and validation to ensure that this <see cref="Specification"/>
  '''   does not have any <see cref="FailureMode"/> with custom 
  '''   <see cref="IDistribution"/> instances.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       Custom <see cref="IDistribution"/> instances used in any <see cref="FailureMode"/>:  throws warning.
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overridable Function CheckHasNoCustomDistributions(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)
    ' Each failure mode can add up to two entries, one naming MTTR and one naming MTBF.
    For Each mode As FailureMode In FailureModes
      If IsACustomDistribution(mode.MTTR) _
         Then LOGENTMGR.AddEntryIf(Of String)(ERRS.INVALID_CUSTOM_DIST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), "MTTR")
      If IsACustomDistribution(mode.MTBF) _
         Then LOGENTMGR.AddEntryIf(Of String)(ERRS.INVALID_CUSTOM_DIST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), "MTBF")
    Next
    Return errLog
  End Function

#End Region

  ''' <summary>
  ''' Adds no entries at this level; VerifyUsability still calls it so derived types can override
  ''' it.
  ''' </summary>
  Public Overridable Function CheckUnitSystem(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    Return errLog

  End Function

  ''' <summary>
  '''   Gets the <see cref="Specification"/> is null Boolean.
  ''' </summary>
  ''' <returns>
  '''   (<see cref="Boolean"/>) True if this <see cref="Specification"/> is equal to the
  '''   null <see cref="Specification"/>; False if not.
  ''' </returns>
  ''' <remarks>
  '''   Any <see cref="Specification"/>, when UIDs equal
  ''' <see cref="Guid.Empty"/> is also treated as null.
  ''' </remarks>
  Public ReadOnly Property IsNull As Boolean
    Get
      Return Me.GUID = Guid.Empty
    End Get

  End Property

  ''' <summary>
  '''   Gets a enumeration value that states whether the given object can become
  '''   null at any time or not.
  ''' </summary>
  ''' <returns>
  '''   (<see cref="INullable.NullStatusEnum"/>) States whether the given object can become
  '''   null at any time or not (See <see cref="INullable.NullStatusEnum"/> for a
  '''   description of each state.  Currently, a <see cref="Specification"/>
  '''   cannot is always a place holder.
  ''' </returns>
  Public ReadOnly Property NullStatus As INullable.NullStatusEnum
    Get

      ' Only two states are reported; a specification is either the null placeholder or cannot
      ' become null.
      Return If(IsNull, INullable.NullStatusEnum.IsNull, INullable.NullStatusEnum.CannotBeNull)

    End Get
  End Property

#End Region ' Error Checking

#Region "Editor support"

  ''' <summary>
  '''   Loads the entries in the property-table entries and tags to the client to be used to setup
  '''   bindings or to setup the property-table entries.  Double dispatch for
  '''   extendibility in specific derived instances of this class.
  ''' </summary>
  ''' <param name="pe">The property entry collection.</param>
  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry)
    GetEntityProperties(Me, pe)
    ' The null specification shows only the base entity properties.
    If Not IsNull Then
      pe.AddSubProperty(COST_TAG, Cost, "", "", PropertyEntry.COST_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Operational Cost", OperationalCost, "", "", PropertyEntry.COST_STYLE, Nothing, Nothing)
      pe.AddSubProperty(VOL_TAG, Volume, "", "", PropertyEntry.VOLUME_STYLE, Nothing, Nothing)
      pe.AddSubProperty(WGHT_TAG, Weight, "", "", PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
      ' Shown as text, so the grid displays the system's ToString rather than an editable
      ' instance.
      pe.AddSubProperty("Unit System", UnitSystem.ToString, "", "", Nothing, Nothing, Nothing)
      Me.LoadUnreliablePropertyEntries(pe)
    End If
  End Sub

#End Region  ' Editor support

#Region "Logging"

  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))

    ' The base prototypes go first, then this class's, so the list follows the inheritance
    ' order.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub

  Public Shared Shadows Sub RegisterAllLogEntries(
      reg As LogEntryRegistry(Of Int32, String))
    ' Shared members are not virtual, so each level calls its base explicitly. Skipping this
    ' would drop the Unreliable entries from the registry.
    Unreliable(Of FailureMode).RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)

  End Sub

  ''' <summary>
  '''   Performs a check to see if the <see cref="Specification">Specification</see> has any <see cref="FailureMode">FailureModes</see>.
  ''' </summary>
  ''' <param name="errLog">(Optional) Used to provide a <see cref="Log">Log</see> object, in case there are multiple error
  '''   checks, and all produced errors should be reported to a common <see cref="Log">Log</see>.</param>
  ''' <returns>(<see cref="Log">Log</see>) Returns the same <see cref="Log">Log</see> passed in as a
  '''   parameter, so the results of multiple error-check results can be reported to a common object.</returns>
  ''' <remarks>
  '''   <para>
  '''     This routine overloads the base error check that checks for whether the <see cref="Unreliable(Of TFailureMode)">Unreliable</see> has
  '''     any ,<see cref="FailureMode">FailureModes</see>. The only difference is that this overridden function first checks to see if the 
  '''     <see cref="Specification">Specification</see> is the null object. If so, it returns without reporting the missing 
  '''     <see cref="FailureMode">FailureModes</see>.
  '''   </para>
  ''' </remarks>
  Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log

    ' For the null specification the missing-failure-modes warning is suppressed, but a log is
    ' still returned.
    If IsNull Then
      Return ValidateLog(errLog)
    Else
      Return MyBase.CheckHasFailureModes(errLog)
    End If

  End Function

  Public Shared Shadows Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "specifications",
                                               Optional threshold As Int32 = 10)
    ' The base types are compressed first. With the default threshold of 10, eleven zero-cost
    ' entries collapse into one bulk message.
    Unreliable(Of FailureMode).CompressLogEntries(errLog, entTypeName, threshold)
    CompressMessagesInLogThreshold(errLog, ZeroCostPrototype.Tag.ToString, threshold, entTypeName)
    CompressMessagesInLogThreshold(errLog, NegativeCostPrototype.Tag.ToString, threshold, entTypeName)
    CompressMessagesInLogThreshold(errLog, NegativeOpCostPrototype.Tag.ToString, threshold, entTypeName)
    CompressMessagesInLogThreshold(errLog, NegativeWeightPrototype.Tag.ToString, threshold, entTypeName)
    CompressMessagesInLogThreshold(errLog, NegativeVolumePrototype.Tag.ToString, threshold, entTypeName)
    CompressMessagesInLogThreshold(errLog, InvalidCustomDistPrototype.Tag.ToString, threshold, entTypeName)
  End Sub

#End Region  ' Logging

#Region "Error checking"

  ''' <summary>
  '''   Performs all error checking and validation for the <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="errLog">
  '''   (<see cref="Log"/>) if more than one error condition is checked, you can pass the <see cref="Log"/> by this argument to have all errors
  '''   logged to, rather than lose any log information on subsequent checks
  '''   (error module enforces that no duplicate error information exist).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Log"/>) A collection of errors in error checking messages.  You can pass the same <see cref="Log"/> to multiple 
  '''   error-checking routines and receive all error messages in the same collection.
  ''' </returns>
  ''' <remarks>
  '''   This routine handles only associated with the
  '''   members of the class.  Error checking and validation for inherited members
  '''   must be done by the inherited type.  However, those inherited classes can
  '''   call down the base class implementations to cause validation to occur there as well.
  '''   This routine checks for the following issues:
  '''   <list type="bullet">
  '''     <item>
  '''       <see cref="Unreliable(Of TFailureMode).CheckHasFailureModes">Check has no failure modes</see>: throws warning.
  '''     </item>
  '''     <item>
  '''       <see cref="FailureMode.CheckMTTR">Has an MTTR value which is a custom distribution </see> :  throws error.
  '''     </item>
  '''     <item>
  '''       <see cref="FailureMode.CheckMTTR">Has an MTBF value which is a custom distribution </see> :  throws error.
  '''     </item>
  '''     <item>
  '''       <see cref="CheckCost">Cost</see>: may throw warning (only if cost is negative or zero).
  '''     </item>
  '''     <item>
  '''       <see cref="CheckOperationalCost">Cost</see>: may throw warning (only if cost is negative).
  '''     </item>
  '''     <item>
  '''       <see cref="CheckVolume">Volume</see>:  may throw warning (only if volume is negative).
  '''     </item>
  '''     <item>
  '''       <see cref="CheckWeight">Weight</see>:  may throw warning (only if Weight is negative).
  '''     </item>
  '''     <item>
  '''       <see cref="CheckUnitSystem">UnitSystem</see>: behavior needs to be defined for unit system
  '''       conversion.
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

    ' The base result is kept because each check below adds to and returns the same log. This
    ' order sets the order of entries.
    errLog = MyBase.VerifyUsability(errLog)
    CheckCost(errLog)
    CheckOperationalCost(errLog)
    CheckVolume(errLog)
    CheckWeight(errLog)
    CheckUnitSystem(errLog)
    CheckHasNoCustomDistributions(errLog)

    Return errLog

  End Function

#End Region  ' Error checking

#Region "Cloning"

  Public Overrides Sub CopyFrom(other As IEntity,
      Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)

    ' Copying onto itself would only record no-op undo entries, so it returns before any pack is
    ' built.
    If other Is Me Then Return
    ' Building the pack here means the base copy and the five specification values below land in
    ' one undo step instead of one per property.
    If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
    MyBase.CopyFrom(other, copyUID, undos)

    ' Copy specification properties if the types are compatible.
    Dim specOther As Specification = TryCast(other, Specification)
    ' When other is not a Specification, only the members handled by the base CopyFrom are
    ' copied.
    If specOther IsNot Nothing Then
      ' The undoable setters are used instead of field writes so that change events fire and
      ' each value can be undone. The copy constructor, by contrast, writes fields silently.
      Cost(undos) = specOther._cost
      OperationalCost(undos) = specOther._opCost
      Volume(undos) = specOther._volume
      Weight(undos) = specOther._weight
      UnitSystem(undos) = specOther._unitSys
    End If
  End Sub

#End Region  ' Cloning

#Region "Structural Equality"

  ''' <summary>
  '''   Finds the common and unique differences between <see cref="Me"/> and the other
  '''   <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="other">
  '''   (<see cref="Specification"/>) The other <see cref="Specification"/> to compare with
  '''   <see cref="Me"/>.
  ''' </param>
  ''' <param name="intoDict">
  '''   (Optional,
  '''   <see cref="IDictionary(Of String, Pair(Of Object, Object))"/>) If provided,
  '''   common differences will be added to it, if not provided the necessary dictionary
  '''   will be created.
  ''' </param>
  ''' <returns>
  '''   (<see cref="IDictionary(Of String, Pair(Of Object, Object))"/>). If
  '''   <paramref name="intoDict"/> is provided then the same dictionary is returned with
  '''   the differences added to it.  The difference is relative to <see cref="Me"/>,
  '''   returned values are (me, other).  If <paramref name="intoDict"/> is not provided
  '''   then one will be created.  No differences returns and empty dictionary.
  ''' </returns>
  Public Overridable Function Difference(other As Specification,
      Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) _
      As IDictionary(Of String, Pair(Of Object, Object))

    ' Six is only an initial capacity; up to eight keys can be added and the dictionary grows. A
    ' caller-supplied dictionary that already holds one of these keys makes Add throw.
    If intoDict Is Nothing Then intoDict = New Dictionary(Of String, Pair(Of Object, Object))(6)
    ' A Nothing comparand reports no differences and returns the dictionary unchanged.
    If other Is Nothing Then Return intoDict

    ' Check notes...
    If Not Notes = other.Notes Then intoDict.Add("Notes", New Pair(Of Object, Object)(Notes, other.Notes))

    ' Name...
    If Not StringID = other.StringID Then intoDict.Add("Name", New Pair(Of Object, Object)(StringID, other.StringID))

    ' Cost...
    If _cost <> other._cost Then intoDict.Add(COST_TAG, New Pair(Of Object, Object)(_cost, other._cost))
    ' The key "Operational Cost" matches the property-grid label, not the serialization tag
    ' "OpCost".
    If _opCost <> other._opCost Then intoDict.Add("Operational Cost", New Pair(Of Object, Object)(_opCost, other._opCost))

    ' volume...
    If _volume <> other._volume _
        Then intoDict.Add(VOL_TAG, New Pair(Of Object, Object)(_volume, other._volume))

    ' weight...
    If _weight <> other._weight _
        Then intoDict.Add(WGHT_TAG, New Pair(Of Object, Object)(_weight, other._weight))

    ' unit systems...
    If _unitSys IsNot other._unitSys _
        Then intoDict.Add("Unit System",
                          New Pair(Of Object, Object)(_unitSys, other._unitSys))

    ' Check failure modes...
    If Not Common.Collections.UtilFuncs.ItemListEquality(FailureModes, other.FailureModes, IUniquelyIdentified.NonGUIDComparer(Of FailureMode).INSTANCE) _
        Then intoDict.Add("Failure Modes",
          New Pair(Of Object, Object)("", ""))

    ' Unit systems are compared by reference because instances come from
    ' WaterNetwork.AllowedUnitSystems. Failure modes are compared ignoring GUIDs, and a mismatch
    ' adds only an empty marker pair, not the differing items.
    Return intoDict

  End Function

#End Region

#Region "Equality"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As Specification = TryCast(obj, Specification)
    ' Delegates to operator =, so Equals and = agree on which fields matter.
    Return other IsNot Nothing AndAlso Me = other
  End Function

#Region "IEntity"

  ''' <summary>
  '''   Equality for previously persisted values.
  ''' </summary>
  ''' <param name="other">
  '''   (<see cref="Specification"/>) The right-hand operator from which <see cref="Me"/>
  '''   will be compared.
  ''' </param>
  ''' <param name="idMap">If called as part of a series of comparison operations, this would
  '''   map two lists of entities.  Generally, for equality testing, the GUID of each object
  '''   must satisfy a 1:1 relationship between object pairs in each list.
  '''   For any GUID, the mapping must have an entry for the GUID, with the corresponding
  '''   entity in the other list that maps back to the original GUID.
  '''   that map the GUIDs of each other to each respective entity.  If these match then
  '''   equality is true.  If not, equality may be true if GUIDs are different.  However,
  '''   idMap must signal any assumption of GUID equality (having an entry of one to the other).
  ''' </param>
  ''' <returns>
  '''   (<see cref="Boolean"/>) True if they have the same previously persisted values for all properties, 
  '''   ignoring UID; False if not.
  ''' </returns>
  ''' <remarks>
  '''   Equality tests if the current instance has the same previously persisted values as another instance.
  ''' </remarks>
  Public Overrides Function [Equals](other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim otherSpec As Specification = TryCast(other, Specification)
    If otherSpec Is Nothing Then Return False
    ' Doubles are compared exactly with no tolerance, so a volume of 0.1 + 0.2 and a stored 0.3
    ' are unequal. The unit system must be the same instance, not just the same name.
    Return otherSpec._cost = _cost AndAlso otherSpec._opCost = _opCost AndAlso
           otherSpec._volume = _volume AndAlso otherSpec._weight = _weight AndAlso
           otherSpec._unitSys Is _unitSys
  End Function

#End Region  'IEntity

#Region "IUniquelyIdentified"

  ''' <summary>
  '''   Determines if a given object has equal properties ignoring GUIDs.
  ''' </summary>
  ''' <param name="other">
  '''   (IUniquelyIdentified) The other object to compare with the current one.
  ''' </param>
  ''' <returns>
  '''   (<see cref="Boolean"/>) True if the objects are equal ignoring GUID, false if not.
  ''' </returns>
  ''' <remarks>
  '''   <see cref="NonGUIDEquals"/> is ignorant of <see cref="IUniquelyIdentified.GUID">GUID</see> 
  '''   because <see cref="IReferencable.UID">UID</see> is not a property of the 
  '''   <see cref="Specification">Specification</see> class, unlike <see cref="IUniquelyIdentified.GUID">GUID</see>.
  ''' </remarks>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim otherSpec As Specification = TryCast(other, Specification)
    If otherSpec Is Nothing Then Return False
    Return otherSpec._cost = _cost AndAlso otherSpec._opCost = _opCost AndAlso
           otherSpec._volume = _volume AndAlso otherSpec._weight = _weight AndAlso
           otherSpec._unitSys Is _unitSys
  End Function

#End Region  'IUniquelyIdentified

  ''' <summary>
  '''   Equality operator for previously persisted values.
  ''' </summary>
  ''' <param name="o1">
  '''   (<see cref="Specification"/>) The left-hand operator from which <see cref="Me"/>
  '''   will be compared.
  ''' </param>
  ''' <param name="o2">
  '''   (<see cref="Specification"/>) The right-hand operator from which <see cref="Me"/>
  '''   will be compared.
  ''' </param>
  ''' <returns>
  '''   (<see cref="Boolean"/>) True if they have the same previously persisted values for all properties, 
  '''   ignoring UID; False if not.
  ''' </returns>
  ''' <remarks>
  '''   Equality tests if the current instance is the one and the same as another instance.
  ''' </remarks>
  Public Shared Operator =(o1 As Specification, o2 As Specification) As Boolean
    ' Covers the same instance and also both operands being Nothing.
    If o1 Is o2 Then Return True
    ' Both sides are compared as Unreliable first so that base members decide equality before
    ' the specification fields are read.
    If Not CType(o1, Unreliable(Of FailureMode)) = CType(o2, Unreliable(Of FailureMode)) Then Return False
    Return o1._cost = o2._cost AndAlso o1._opCost = o2._opCost AndAlso
           o1._volume = o2._volume AndAlso o1._weight = o2._weight AndAlso
           o1._unitSys Is o2._unitSys
  End Operator

  Public Shared Operator <>(o1 As Specification, o2 As Specification) As Boolean
    ' Defined as the exact negation of =, so the two operators cannot disagree.
    Return Not o1 = o2
  End Operator

#End Region  ' Equality

#Region "Serialization"

  Public Overrides Function Serialize(typeTag As Object,
                                      into As IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log

    ' The base is written first; the tags below are this class's part of the archive node.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Add property data
    into.AddDecimal(COST_TAG, _cost)
    into.AddDecimal(OP_COST_TAG, _opCost)
    into.AddDouble(VOL_TAG, _volume)
    into.AddDouble(WGHT_TAG, _weight)
    ' A missing unit system writes Nothing rather than throwing.
    into.AddString(UNIT_SYS_TAG, _unitSys?.Name)

    Return errLog

  End Function

  Public Overrides Function Deserialize(typeTag As Object,
                                        from As IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

    ' The base is read first so that StringID is available for the extraction diagnostics below.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Set up a resolution block to set these values.
    _resDat = New ResolveData

    ' Extract costs...
    _cost = ExtractDecimal(from, COST_TAG, 0D,
                           errLog, StringID, "")
    _opCost = ExtractDecimal(from, OP_COST_TAG, 0D,
                           errLog, StringID, "")

    ' Get volumes...
    _volume = ExtractDouble(from, VOL_TAG, 0.0,
                            errLog, StringID, "")
    _weight = ExtractDouble(from, WGHT_TAG, 0.0,
                            errLog, StringID, "")

    ' Get unit system...
    _resDat.UnitSystemName = ExtractString(from, UNIT_SYS_TAG, "SI", errLog, StringID, "")

    Return errLog

  End Function

#Region "Emergency unit system resolver"

  ' This structure will hold information needed to reference objects during the resolution process.
  Private Class ResolveData

    Public Property UnitSystemName As String

  End Class

  ' Resolution block for variables.
  Private _resDat As ResolveData = Nothing

#End Region  ' Emergency unit system resolver

#Region "References Resolver"

  ''' <summary>
  ''' Resolves all references and ensures that each custom object appearing
  ''' in this instance's reference fields matches those of another from a collection.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()

    MyBase.ResolveAllReferences() ' call base class
    ' _resDat is non-Nothing only between Deserialize and the first ResolveAllReferences call,
    ' so later calls leave the unit system alone.
    If _resDat IsNot Nothing Then

      For Each us As Managed.System In WaterNetwork.AllowedUnitSystems
        ' Either the full name or the abbreviation matches, and the first match wins. If nothing
        ' matches, _unitSys keeps its previous value without any log entry.
        If us.Name = _resDat.UnitSystemName _
          OrElse us.Abbreviation = _resDat.UnitSystemName Then
          _unitSys = us
          Exit For
        End If
      Next

      ' Clearing the block makes resolution happen once per deserialization.
      _resDat = Nothing

    End If

  End Sub

  ''' <summary>
  '''   Finds a specific unit system instance by name.
  ''' </summary>
  ''' <param name="byName">The name to search for.</param>
  ''' <returns>The found unit system or <see langword="Nothing"/> if not found.</returns>
  Protected Shared Function FindUnitSystem(byName As String) As Managed.System
    ' Uses the same name-or-abbreviation match as ResolveAllReferences and returns Nothing when
    ' no allowed system matches.
    For Each us As Managed.System In WaterNetwork.AllowedUnitSystems
      If us.Name = byName OrElse
         us.Abbreviation = byName Then
        Return us
      End If
    Next
    Return Nothing
  End Function

#End Region

#End Region  ' Serialization

#Region "Installation/Installed Checking"

  ''' <summary>
  '''   Executes the install self method for a given <see cref="Specification"/>
  '''   when it is known internally that it's type does not inherit any other
  '''   associated <see cref="Specification"/> type.
  ''' </summary>
  ''' <param name="spec">
  '''   (SpecT) The <see cref="Specification"/> type that is being
  '''   installed.
  ''' </param>
  ''' <param name="list">
  '''   (<see cref="Common.Databinding.IListWithUndo(Of SpecT)"/>) The list from which to
  '''   install the given <paramref name="spec"/>.
  ''' </param>
  ''' <param name="undos">
  '''   (Optional, <see cref="IUndoPack"/>) If provided, undo information
  '''   for changes to network will be added to it.
  ''' </param>
  ''' <returns>
  '''   (<see cref="Boolean"/>)  If the <paramref name="spec"/> is successfully
  '''   added, this will return True.  If it is not added, for example if it already exists
  '''   in the list, this will return False.
  ''' </returns>
  ''' <remarks>
  '''   This determines if the given <paramref name="spec"/> needs to be added
  '''   to the list or if it is added.
  ''' </remarks>
  Protected Shared Function ExecuteInstallSelf(Of SpecT As Specification)(spec As SpecT,
      list As Common.Databinding.IListWithUndo(Of SpecT), Optional undos As IUndoPack = Nothing) As Boolean

    ' An already-listed spec returns False without touching the undo pack.
    If list.Contains(spec) Then Return False
    ' Comparing counts detects an add that the list declined, for example one cancelled by a
    ' handler, without relying on an exception.
    Dim cnt As Int32 = list.Count
    list.Add(spec, undos)
    Return list.Count > cnt

  End Function

  ''' <summary>
  '''   Executes the update self method for a given <see cref="Specification"/>
  '''   when it is known internally that it's type does not inherit any other
  '''   associated <see cref="Specification"/> type.
  ''' </summary>
  ''' <param name="spec">
  '''   (<see cref="Specification"/>) The <see cref="Specification"/> type that needs to be
  '''   updated.
  ''' </param>
  ''' <param name="list">
  '''   (<see cref="IReadOnlyKeyedCollection(Of Guid, SpecT)"/>) The list from which to
  '''   update the values from the given <paramref name="spec"/>.
  ''' </param>
  ''' <param name="undos">
  '''   (Optional, <see cref="IUndoPack"/>) If provided, undo information
  '''   for changes to network will be added to it.
  ''' </param>
  ''' <returns>
  '''   (<see cref="Boolean"/>) If the <paramref name="spec"/> is successfully
  '''   updated, this will return True.  If it is not updated, for example if it does not exist
  '''   in the list, this will return False.
  ''' </returns>
  ''' <remarks>
  '''   This determines if the given <paramref name="spec"/> needs to get its 
  '''   properties updated by the <paramref name="spec"/> or exists in the given 
  '''   <paramref name="list"/>.
  ''' </remarks>
  Protected Shared Function ExecuteUpdateSelf(Of SpecT As Specification)(spec As SpecT,
      list As IReadOnlyKeyedCollection(Of Guid, SpecT), Optional undos As IUndoPack = Nothing) As Boolean

    Dim item As SpecT = Nothing
    ' Lookup is by GUID, so a spec with a new GUID is reported as not updated rather than added.
    If Not list.TryGetItem(spec.GUID, item) Then Return False
    ' copyUID True keeps the listed item's identity aligned with the incoming spec. All changes
    ' go into the caller's pack, or one built by CopyFrom.
    item.CopyFrom(spec, True, undos)
    Return True

  End Function

#End Region  'Installation/Installed Checking methods

#Region "FailureModes sub-list"

  ''' <summary>
  ''' Overrides should call this base so the custom-distribution guard stays attached to every
  ''' failure mode.
  ''' </summary>
  Protected Overridable Sub AddFailureModeHandlers(fm As FailureMode)
    AddHandler fm.ChangingMTTR, AddressOf failMode_ChangingMTTR
    AddHandler fm.ChangingMTBF, AddressOf failMode_ChangingMTBF
  End Sub

  ''' <summary>
  ''' Must detach exactly what AddFailureModeHandlers attached. Otherwise a removed mode would
  ''' keep vetoing changes for this specification.
  ''' </summary>
  Protected Overridable Sub RemoveFailureModeHandlers(fm As FailureMode)
    RemoveHandler fm.ChangingMTTR, AddressOf failMode_ChangingMTTR
    RemoveHandler fm.ChangingMTBF, AddressOf failMode_ChangingMTBF
  End Sub

#Region "Custom distribution management"

  Protected Function MakeRejectChangingString(sender As IEntity, args As ModifyingValueEventArgs(Of IDistribution), context As String) As String
    Return FirstCharUpper(args.NewValue.ToString) & " can not be used as " &
                            "the " & context & " in " & sender.GetTypeAndIDString & " because " & sender.GetTypeAndIDString &
                            " belongs to " & GetTypeAndIDString & " which is a specification type. " &
                            "Custom distributions cannot be used in specifications."
  End Function

  ''' <summary>
  ''' Each distribution is checked on its own, so a mode with both MTTR and MTBF custom triggers
  ''' both cancellations.
  ''' </summary>
  Private Sub me_AddingFailureMode(sender As Object, args As ModifyingListEventArgs(Of FailureMode)) _
      Handles Me.AddingFailureMode
    If IsACustomDistribution(args.Item.MTTR) Then
      args.CancelWithReason(MakeRejectAddingString(args, "MTTR"), LogCategories.Error)
    End If
    If IsACustomDistribution(args.Item.MTBF) Then
      args.CancelWithReason(MakeRejectAddingString(args, "MTBF"), LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Vetoes the change before it is applied, so a listed failure mode can never acquire a custom
  ''' MTTR.
  ''' </summary>
  Private Sub failMode_ChangingMTTR(sender As FailureMode, args As ModifyingValueEventArgs(Of IDistribution))
    If IsACustomDistribution(args.NewValue) Then
      args.CancelWithReason(MakeRejectChangingString(sender, args, "MTTR"), LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Same guard as for MTTR, applied to MTBF.
  ''' </summary>
  Private Sub failMode_ChangingMTBF(sender As FailureMode, args As ModifyingValueEventArgs(Of IDistribution))
    If IsACustomDistribution(args.NewValue) Then
      args.CancelWithReason(MakeRejectChangingString(sender, args, "MTBF"), LogCategories.Error)
    End If
  End Sub

  Private Function MakeRejectAddingString(args As ModifyingListEventArgs(Of FailureMode), context As String) As String
    Return FirstCharUpper(args.Item.GetTypeAndIDString) & " can not be added to " &
                            GetTypeAndIDString & " because it has a custom " &
                            context & " distribution.  Custom distributions cannot be used in specifications.  " &
                            "It is recommended that these be added directly to components."
  End Function
#End Region

  ''' <summary>
  ''' Handlers are attached only after the add succeeds, so a cancelled add leaves nothing
  ''' subscribed.
  ''' </summary>
  Private Sub me_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) _
    Handles Me.AddedFailureMode
    AddFailureModeHandlers(args.Item)
  End Sub

  ''' <summary>
  ''' Detaching on removal means a mode moved elsewhere is no longer restricted by this
  ''' specification.
  ''' </summary>
  Private Sub me_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) _
    Handles Me.RemovedFailureMode
    RemoveFailureModeHandlers(args.Item)
  End Sub

#End Region  ' FailureModes sub-list

#End Region  ' Methods

End Class
