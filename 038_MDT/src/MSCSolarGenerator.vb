' Holds the sizing inputs for one solar technology inside a microgrid sizing capability: two
' purchase flags, minimum and maximum capacity, lifetime, three cost figures and a linked solar
' resource. Each value has a plain property whose setter creates a new undo pack and forwards to
' an overload that takes an IUndoPack, which passes the old and new value, four events and a
' reflection handle to the undo manager. Test functions check a candidate value and write
' prototyped log entries, and Check functions run them on the stored fields. VerifyUsability runs
' every check, and most Changing events are handled here by feeding the matching Test to
' CancelIfErrors. The solar resource is stored and copied as a GUID held in _resDat, and it is
' only linked to an object when ResolveAllReferences runs.
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Extends an <see cref="MSCEntity"/> by adding a variety of value-related properties.
''' </summary>
''' <remarks></remarks>
<TypeName("sizing inputs solar technology")>
Public Class MSCSolarGenerator
  Inherits MSCEntity

#Region " Event Handling "

  ''' <summary>
  ''' Every editable value below gets the same four events. Changing and AfterChanging carry
  ''' ModifyingValueEventArgs, and the Changing handlers at the end of the class call CancelIfErrors
  ''' on them. Changed carries the undo pack the edit went into, and Canceled carries
  ''' ModifyValueCanceledEventArgs. The matching undo-pack setter passes each group to the undo
  ''' manager as a set, so a new value needs all four declared.
  ''' </summary>
  Public Event ChangingAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Boolean))
  ''' <summary>
  ''' The ChangedAllowPurchase handler uses the undo pack in these args to record a follow-up change
  ''' to MustPurchase in the same pack.
  ''' </summary>
  Public Event ChangedAllowPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeAllowPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Boolean))

  Public Event ChangingMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Boolean))
  Public Event ChangedMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeMustPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Boolean))

  Public Event ChangingMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeMinCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeMaxCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeLifetimeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeFixedCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedFixedMaintenance As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeFixedMaintenanceCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of Double))
  Public Event ChangedVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeVariableCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' This group is typed by the reference type SolarResource, so the old or new value in its args
  ''' can be Nothing, for example when the site's RemovedSolarResource handler clears the link.
  ''' </summary>
  Public Event ChangingSolarResource As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of SolarResource))
  Public Event AfterChangingSolarResource As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyingValueEventArgs(Of SolarResource))
  Public Event ChangedSolarResource As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifiedValueWithUndoEventArgs(Of SolarResource))
  Public Event ChangeSolarResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCSolarGenerator, ModifyValueCanceledEventArgs(Of SolarResource))

#End Region  'Event Handling

#Region " Fields "

  ''' <summary>
  ''' Reflection handles for the parameterless overload of each property, passed to the undo manager
  ''' with every change. Type.EmptyTypes is what selects that overload: each name also has a
  ''' WriteOnly overload taking an IUndoPack, so a lookup by name alone would match two properties.
  ''' These initializers read constants declared further down, which works because Const values are
  ''' fixed at compile time.
  ''' </summary>
  Private Shared ReadOnly ALLOWPURCHASE_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(ALLOW_PUR_TAG,
                                                                                                      Type.EmptyTypes)
  Private Shared ReadOnly MUSTPURCHASE_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(MUST_PUR_TAG,
                                                                                                     Type.EmptyTypes)
  Private Shared ReadOnly MINCAPACITY_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(MIN_CAP_TAG,
                                                                                                    Type.EmptyTypes)
  Private Shared ReadOnly MAXCAPACITY_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(MAX_CAP_TAG,
                                                                                                    Type.EmptyTypes)
  Private Shared ReadOnly LIFETIME_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(LIFETIME_TAG,
                                                                                                 Type.EmptyTypes)
  Private Shared ReadOnly FIXEDCOST_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(FIXED_COST_TAG,
                                                                                                  Type.EmptyTypes)
  Private Shared ReadOnly FIXEDMAINTENANCE_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(FIXED_MAINT_TAG,
                                                                                                        Type.EmptyTypes)
  Private Shared ReadOnly VARIABLECOST_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(VAR_COST_TAG,
                                                                                                     Type.EmptyTypes)
  ''' <summary>
  ''' The solar resource uses NameOf rather than a tag constant because it is not archived under its
  ''' own name. Its GUID goes under SOLAR_REC_ID_TAG instead, and the same NameOf string is the
  ''' property key in the setter.
  ''' </summary>
  Private Shared ReadOnly SOLARRESOURCE_PROP As PropertyInfo = GetType(MSCSolarGenerator).GetProperty(NameOf(
      SolarResource),
                                                                                                     Type.EmptyTypes)

#End Region 'Fields

#Region " Error Handling "

  ''' <summary>
  ''' Keys for the log entry prototypes. With no explicit values they number from 0 in declared
  ''' order, and LOGENTMGR stores each prototype under that integer, so inserting or reordering
  ''' members changes which number each entry is keyed by.
  ''' </summary>
  Private Enum ERRS As Integer

    FIXEDCOST_LT_0

    VARIABLECOST_LT_0

    MAINTENANCECOST_LT_0

    LIFETIME_LT_0

    MAXIMUMPURCHASE_LT_0

    MINIMUMPURCHASE_LT_0

    MIN_GT_MAX

    NO_SOLAR_RESOURCE

    ''' <summary>
    ''' Checked by TestMustPurchase, both during VerifyUsability and before a MustPurchase edit is
    ''' applied.
    ''' </summary>
    MUST_PURCHASE_NO_ALLOW

    ''' <summary>
    ''' This is the only member registered as a warning rather than an error. TestMinPurchase raises
    ''' it when the minimum is exactly 0 while MustPurchase is set.
    ''' </summary>
    MUST_PURCHASE_0_MIN

  End Enum

  ''' <summary>
  ''' Logging entry manager used to create log entry prototypes for solar generator log entries.
  ''' </summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MSCSolarGenerator), False)

  ''' <summary>
  ''' Runs once before the type is first used, after the shared field initializers above, including
  ''' LOGENTMGR, have run. It stores one prototype for each of the ten ERRS members. The {0} slot in
  ''' each message is filled later with the type-and-ID string that the Test and Check functions
  ''' pass.
  ''' </summary>
  Shared Sub New()
    ' The six negative-value prototypes share one explanation text and differ only in the message
    ' naming the value.
    LOGENTMGR.Prototype(ERRS.FIXEDCOST_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                     "{0} cannot have a negative fixed cost.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.Prototype(ERRS.VARIABLECOST_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                     "{0} cannot have a negative variable cost.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.Prototype(ERRS.MAINTENANCECOST_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative maintenance cost.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.Prototype(ERRS.LIFETIME_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative lifetime.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.Prototype(ERRS.MAXIMUMPURCHASE_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative maximum purchase allowed.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.Prototype(ERRS.MINIMUMPURCHASE_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative minimum purchase allowed.",
                     "All solar generator values must be greater than or equal to 0.  Negative values are not " _
                     & "allowed.",
                     {"The type and name of this solar generator."})

    ' Raised by CheckMinMaxPurchase on a strict comparison, so equal bounds pass and min = max = 0
    ' is accepted.
    LOGENTMGR.Prototype(ERRS.MIN_GT_MAX) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a minimum power purchase that is greater than the maximum.",
                     "The maximum power purchase allowed must be greater than or equal to the minimum.",
                     {"The type and name of this solar generator."})

    ' Raised whenever no resource object is linked, including while a deserialized or copied ID is
    ' still waiting in _resDat.
    LOGENTMGR.Prototype(ERRS.NO_SOLAR_RESOURCE) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} does not have an assigned solar resource.",
                     "A solar technology must have 1 solar resource assigned.",
                     {"The type and name of this MSC solar technology."})

    ' Logged under the warning category because the state is allowed. A zero minimum just lets a
    ' required purchase be met with a quantity of 0.
    LOGENTMGR.Prototype(ERRS.MUST_PURCHASE_0_MIN) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.WARNING,
                     "{0} is marked ""Must Purchase"" but has a minimum purchase quantity of 0.",
                     "Typically, if marked ""Must Purchase"", a minimum greater than 0 would be used " _
                     & "to avoid an effective decision to not purchase by selecting a quantity of 0 instead.",
                     {"The type and name of this solar generator."})

    ' Logged as an error because both flags cannot hold at once. The ChangedAllowPurchase handler
    ' clears MustPurchase whenever purchase is disallowed, so that edit path does not produce this
    ' state.
    LOGENTMGR.Prototype(ERRS.MUST_PURCHASE_NO_ALLOW) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                     "{0} is marked ""Must Purchase"" and also marked ""Do Not Allow Purchase"". This is a " _
                     & "contradiction.",
                     "If purchase is not allowed, then the ""Must Purchase"" property must not be set.",
                     {"The type and name of this solar generator."})

    LOGENTMGR.AssertEntityType(GetType(MSCSolarGenerator))

  End Sub

#End Region 'Error Handling

#Region " Serialization Constants "

  ''' <summary>
  ''' Archive keys for each persisted value. The first eight also serve as property names, because
  ''' the PropertyInfo lookups and the undo manager calls use them as property keys. Renaming a
  ''' property therefore means renaming its tag, and renaming a tag changes the key Deserialize
  ''' looks for, so it falls back to its defaults for archives written under the old key.
  ''' SOLAR_REC_ID_TAG is only an archive key.
  ''' </summary>
  Private Const ALLOW_PUR_TAG As String = "AllowPurchase"
  Private Const MUST_PUR_TAG As String = "MustPurchase"
  Private Const MAX_CAP_TAG As String = "MaxCapacity"
  Private Const MIN_CAP_TAG As String = "MinCapacity"
  Private Const LIFETIME_TAG As String = "Lifetime"
  Private Const FIXED_COST_TAG As String = "FixedCost"
  Private Const FIXED_MAINT_TAG As String = "FixedMaintenance"
  Private Const VAR_COST_TAG As String = "VariableCost"
  Private Const SOLAR_REC_ID_TAG As String = "SolarResourceID"

#End Region 'Serialization Constants

#Region " Properties "

  ''' <summary>
  ''' Returns a string representation of the type of this object.
  ''' </summary>
  ''' <value>A string representation of the type of this object for use in <see cref="ToString"/> and GUI
  ''' elements such as the <see cref="PropertyEditor"/>.</value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of MSCSolarGenerator)(Me, "Name")
    End Get
  End Property

  <EventAffiliatedValue>
  Public Overloads Property AllowPurchase() As Boolean
    Get
      Return _allowPurchase
    End Get
    Set(value As Boolean)
      ' A new UndoPack with an empty name gives this single change its own pack. Callers who need
      ' several edits recorded together use the overload with their own pack instead.
      AllowPurchase(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' AllowPurchase(undos) = value sets AllowPurchase within the given pack; the setter above
  ''' calls it with a fresh pack.
  ''' </summary>
  Public Overloads WriteOnly Property AllowPurchase(undos As IUndoPack) As Boolean
    Set(value As Boolean)
      ' The equality guard means assigning the current value raises no events and puts nothing in
      ' the undo pack.
      If value <> _allowPurchase Then

        ' The undo manager receives the tag, the stored and proposed values, all four
        ' AllowPurchase events, a callback that raises PropertyChanged by name, the reflection
        ' handle, a short label and a readable description. The description reads Me.AllowPurchase
        ' before the call is made, so it shows the old and new value, for example False to True.
        ' No Changing handler validates this flag; turning it off is followed up by
        ' me_ChangedAllowPurchase.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Boolean)(Me, ALLOW_PUR_TAG,
                                                                                    _allowPurchase, value,
                                                                                    ChangingAllowPurchaseEvent,
                                                                                    AfterChangingAllowPurchaseEvent,
                                                                                    ChangedAllowPurchaseEvent,
                                                                                    ChangeAllowPurchaseCanceledEvent,
                                                                                    Sub(s As String) _
                                                                                      RaisePropertyChanged(s),
                                                                                    ALLOWPURCHASE_PROP,
                                                                                    "allow investments change",
                                                                                    Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                      "Allow Investments",
                                                                                      Me, Me.AllowPurchase, value),
                                                                                    undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property MustPurchase() As Boolean
    Get
      Return _mustPurchase
    End Get
    Set(value As Boolean)
      ' Same wrapping as AllowPurchase: each plain assignment gets its own new pack.
      Me.MustPurchase(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MustPurchase(undos As IUndoPack) As Boolean
    Set(value As Boolean)
      If value <> _mustPurchase Then
        ' me_ChangingMustPurchase screens a True value through TestMustPurchase, which logs an
        ' error when purchase is not allowed. A False value never produces that entry.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Boolean)(Me, MUST_PUR_TAG, _mustPurchase,
                                                                                    value, ChangingMustPurchaseEvent,
                                                                                    AfterChangingMustPurchaseEvent,
                                                                                    ChangedMustPurchaseEvent,
                                                                                    ChangeMustPurchaseCanceledEvent,
                                                                                    Sub(s As String) _
                                                                                      RaisePropertyChanged(s),
                                                                                    MUSTPURCHASE_PROP,
                                                                                    "must investments change",
                                                                                    Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                      "Must Investments",
                                                                                      Me, Me.MustPurchase, value),
                                                                                    undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property MaxCapacity() As Double
    Get
      Return _maxCapacity
    End Get
    Set(value As Double)
      Me.MaxCapacity(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MaxCapacity(undos As IUndoPack) As Double
    Set(value As Double)
      ' The Double comparison is exact, so any difference, however small, goes through the undo
      ' manager. NaN never compares equal, so assigning NaN passes the guard every time.
      If value <> _maxCapacity Then
        ' me_ChangingMaxPurchase tests only the sign of the new maximum. Whether it stays at or
        ' above MinCapacity is left to CheckMinMaxPurchase during VerifyUsability, so min and max
        ' can be set in either order without an intermediate edit being checked against the other
        ' bound.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, MAX_CAP_TAG, _maxCapacity,
                                                                                   value, ChangingMaxCapacityEvent,
                                                                                   AfterChangingMaxCapacityEvent,
                                                                                   ChangedMaxCapacityEvent,
                                                                                   ChangeMaxCapacityCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   MAXCAPACITY_PROP,
                                                                                   "maximum capacity allowed change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Maximum Capacity Allowed",
                                                                                     Me, Me.MaxCapacity, value), undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property MinCapacity() As Double
    Get
      Return _minCapacity
    End Get
    Set(value As Double)
      Me.MinCapacity(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MinCapacity(undos As IUndoPack) As Double
    Set(value As Double)
      ' Same guard as MaxCapacity. Lowering the minimum to 0 is where the must-purchase warning
      ' can appear.
      If value <> _minCapacity Then
        ' me_ChangingMinPurchase tests the new minimum. A negative value logs an error, and
        ' exactly 0 while MustPurchase is True logs the warning instead.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, MIN_CAP_TAG, _minCapacity,
                                                                                   value, ChangingMinCapacityEvent,
                                                                                   AfterChangingMinCapacityEvent,
                                                                                   ChangedMinCapacityEvent,
                                                                                   ChangeMinCapacityCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   MINCAPACITY_PROP,
                                                                                   "minimum capacity allowed change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Minimum Capacity Allowed",
                                                                                     Me, Me.MinCapacity, value), undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property Lifetime() As Double
    Get
      Return _lifetime
    End Get
    Set(value As Double)
      Me.Lifetime(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property Lifetime(undos As IUndoPack) As Double
    Set(value As Double)
      If value <> _lifetime Then
        ' Lifetime defaults to 20.0 in the constructors and in Deserialize, while the other
        ' numbers default to 0.0. Only a negative value is tested on change, so 0 is accepted.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, LIFETIME_TAG, _lifetime, value,
                                                                                   ChangingLifetimeEvent,
                                                                                   AfterChangingLifetimeEvent,
                                                                                   ChangedLifetimeEvent,
                                                                                   ChangeLifetimeCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   LIFETIME_PROP,
                                                                                   "equipment lifetime change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Equipment Lifetime", Me,
                                                                                     Me.Lifetime, value), undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property FixedCost() As Double
    Get
      Return _fixedCost
    End Get
    Set(value As Double)
      Me.FixedCost(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property FixedCost(undos As IUndoPack) As Double
    Set(value As Double)
      If value <> _fixedCost Then
        ' me_ChangingFixedCost checks the proposed value and passes any negative-value entry to
        ' CancelIfErrors.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, FIXED_COST_TAG, _fixedCost,
                                                                                   value, ChangingFixedCostEvent,
                                                                                   AfterChangingFixedCostEvent,
                                                                                   ChangedFixedCostEvent,
                                                                                   ChangeFixedCostCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   FIXEDCOST_PROP,
                                                                                   "upfront fixed capital cost change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Upfront Fixed Capital Cost",
                                                                                     Me, Me.FixedCost, value), undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property FixedMaintenance() As Double
    Get
      Return _fixedMaintenance
    End Get
    Set(value As Double)
      Me.FixedMaintenance(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property FixedMaintenance(undos As IUndoPack) As Double
    Set(value As Double)
      If value <> _fixedMaintenance Then
        ' The tag is FIXED_MAINT_TAG, but the value is tested through TestMaintCost and handled by
        ' me_ChangingMaintenanceCost. Follow the Handles clause, not the method names, when
        ' tracing this value.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, FIXED_MAINT_TAG,
                                                                                   _fixedMaintenance, value,
                                                                                   ChangingFixedMaintenanceEvent,
                                                                                   AfterChangingFixedMaintenanceEvent,
                                                                                   ChangedFixedMaintenanceEvent,
                                                                                   ChangeFixedMaintenanceCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   FIXEDMAINTENANCE_PROP,
                                                                                   "annual maintenance cost change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Annual Maintenance Cost", Me,
                                                                                     Me.FixedMaintenance, value),
                                                                                   undos)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property VariableCost() As Double
    Get
      Return _variableCost
    End Get
    Set(value As Double)
      Me.VariableCost(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public Overloads WriteOnly Property VariableCost(undos As IUndoPack) As Double
    Set(value As Double)
      If value <> _variableCost Then
        ' Same pattern as the other costs; me_ChangingVariableCost tests only the sign.
        Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, Double)(Me, VAR_COST_TAG, _variableCost,
                                                                                   value, ChangingVariableCostEvent,
                                                                                   AfterChangingVariableCostEvent,
                                                                                   ChangedVariableCostEvent,
                                                                                   ChangeVariableCostCanceledEvent,
                                                                                   Sub(s As String) _
                                                                                     RaisePropertyChanged(s),
                                                                                   VARIABLECOST_PROP,
                                                                                   "upfront variable capital cost change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                     "Upfront Variable Capital Cost",
                                                                                     Me, Me.VariableCost, value), undos
                                                                                   )
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Overloads Property SolarResource() As SolarResource
    Get
      Return _solarInsolation
    End Get
    Set(value As SolarResource)
      Me.SolarResource(New UndoPack(String.Empty)) = value
    End Set
  End Property
  Public Overloads WriteOnly Property SolarResource(undos As IUndoPack) As SolarResource
    Set(value As SolarResource)
      ' Unlike the other setters, there is no equality guard, so assigning the current resource
      ' still goes through the undo manager. The description is built from _solarInsolation and
      ' the new value, either of which may be Nothing. No Changing handler here validates a
      ' resource; an unassigned one is reported only by CheckHasSolarResource.
      Me.UndoManager.ExecuteUndoablePropertyChange(Of MSCSolarGenerator, SolarResource)(Me,
                                                                                        NameOf(SolarResource),
                                                                                        _solarInsolation, value,
                                                                                        ChangingSolarResourceEvent,
                                                                                        AfterChangingSolarResourceEvent,
                                                                                        ChangedSolarResourceEvent,
                                                                                        ChangeSolarResourceCanceledEvent,
                                                                                        Sub(s As String) _
                                                                                          RaisePropertyChanged(s),
                                                                                        SOLARRESOURCE_PROP,
                                                                                        "solar resource profile change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription(
                                                                                          "solar resource profile",
                                                                                          Me, _solarInsolation, value),
                                                                                        undos)
    End Set
  End Property

#End Region 'Properties

#Region " Checks and Tests "

  ''' <summary>
  ''' Each Check passes the stored field to its Test. The Test takes a candidate value, so the same
  ''' rule serves the Changing handlers before a value is stored. Both return the log they wrote to,
  ''' so callers can run several checks into one log.
  ''' </summary>
  Public Overridable Function CheckVariableCost(Optional errLog As Log = Nothing) As Log

    Return TestVariableCost(_variableCost, errLog)

  End Function

  Public Overridable Function TestVariableCost(potential As Double, Optional errLog As Log = Nothing) As Log

    ' ValidateLog runs on the optional log before any entry can be added, and the same errLog
    ' reference is then written to and returned.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Zero passes; only values strictly below 0.0 log an entry. For example, -0.01 logs
    ' VARIABLECOST_LT_0 and 0.0 logs nothing.
    If potential < 0.0 Then
      ' The last argument fills the {0} slot of the message with the first letter upper-cased.
      ' MyClass calls the GetTypeAndIDString visible from this class without virtual dispatch, so
      ' a subclass override does not change this text.
      LOGENTMGR.AddEntryIf(ERRS.VARIABLECOST_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckFixedCost(Optional errLog As Log = Nothing) As Log

    Return TestFixedCost(_fixedCost, errLog)

  End Function

  Public Overridable Function TestFixedCost(potential As Double, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Same sign rule as the variable cost; a fixed cost of exactly 0 is accepted.
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.FIXEDCOST_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckMaintCost(Optional errLog As Log = Nothing) As Log

    Return TestMaintCost(_fixedMaintenance, errLog)

  End Function

  Public Overridable Function TestMaintCost(potential As Double, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Guards the annual maintenance value held in _fixedMaintenance, reached from CheckMaintCost
    ' and from the ChangingFixedMaintenance handler.
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.MAINTENANCECOST_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckLifetime(Optional errLog As Log = Nothing) As Log

    Return TestLifetime(_lifetime, errLog)

  End Function

  Public Overridable Function TestLifetime(potential As Double, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' A lifetime of 0 passes even though the default is 20.0; only negatives are logged.
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.LIFETIME_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckMaxPurchase(Optional errLog As Log = Nothing) As Log

    Return TestMaxPurchase(_maxCapacity, errLog)

  End Function

  Public Overridable Function TestMaxPurchase(potential As Double, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Only the sign is checked here; comparing against the minimum is left to CheckMinMaxPurchase.
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.MAXIMUMPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckMinPurchase(Optional errLog As Log = Nothing) As Log

    Return TestMinPurchase(_minCapacity, errLog)

  End Function

  Public Overridable Function TestMinPurchase(potential As Double, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The two checks are separate Ifs, but a value cannot be both negative and zero, so at most
    ' one entry is added per call. For example, -2 gives MINIMUMPURCHASE_LT_0, 0 with MustPurchase
    ' True gives MUST_PURCHASE_0_MIN, and 0 with MustPurchase False gives nothing.
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.MINIMUMPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    ' This reads the current MustPurchase, not a proposed one. Switching MustPurchase on while the
    ' minimum is already 0 therefore logs no warning at that moment; the warning appears the next
    ' time the minimum is checked, for example in VerifyUsability.
    If potential = 0.0 _
      AndAlso Me.MustPurchase Then

      LOGENTMGR.AddEntryIf(ERRS.MUST_PURCHASE_0_MIN, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  ''' <summary>
  ''' There is no Test counterpart. It reads the stored values through the properties, so it only
  ''' sees committed state. For example, min 5 and max 3 log MIN_GT_MAX, while min 0 and max 0 log
  ''' nothing.
  ''' </summary>
  Public Overridable Function CheckMinMaxPurchase(Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If MaxCapacity < MinCapacity Then
      LOGENTMGR.AddEntryIf(ERRS.MIN_GT_MAX, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckHasSolarResource(Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Looks only at the linked object. An ID still waiting in _resDat counts as unassigned, so
    ' calling this before ResolveAllReferences reports a resource that is merely unresolved.
    If IsNothing(_solarInsolation) Then
      LOGENTMGR.AddEntryIf(ERRS.NO_SOLAR_RESOURCE, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

  Public Overridable Function CheckMustPurchase(Optional errLog As Log = Nothing) As Log

    Return TestMustPurchase(_mustPurchase, errLog)

  End Function

  Public Overridable Function TestMustPurchase(potential As Boolean, Optional errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Reads the stored _allowPurchase. A False potential never logs, so clearing MustPurchase
    ' passes whatever AllowPurchase holds, while True with AllowPurchase False logs
    ' MUST_PURCHASE_NO_ALLOW.
    If potential _
      AndAlso Not _allowPurchase Then

      LOGENTMGR.AddEntryIf(ERRS.MUST_PURCHASE_NO_ALLOW, errLog, Me, Driver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(MyClass.GetTypeAndIDString))
    End If

    Return errLog

  End Function

#End Region  'Checks and Tests

#Region " Entity Ownership "

  ''' <summary>
  ''' Disallows installation of MCS solar technologies directly into generic Microgrid Sizing Capabilities.
  ''' DO NOT CALL: Use the <see cref="MicrogridSizingCapability.AddSolarTechnology">AddSolarTechnology</see>
  ''' method from an <see cref="MicrogridSizingCapability"/> instead.
  ''' </summary>
  ''' <param name="into"></param>
  ''' <param name="undos">SUPPRESSES risk of exception.</param>
  ''' <remarks>Calling this method will always result in a thrown <see cref="ApplicationError"/>.</remarks>
  Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)

    ' Both Install overloads throw unconditionally, whatever undos is, so nothing is installed and
    ' nothing is recorded before the exception.
    Throw _
      New ApplicationError("Cannot install an MSC solar generator directly into an MSC.")

  End Sub

  ''' <summary>
  ''' Disallows installation of MCS generators directly into Sites.
  ''' </summary>
  ''' <param name="into"></param>
  ''' <param name="undos">SUPPRESSES risk of exception.</param>
  ''' <remarks></remarks>
  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)

    Throw _
      New ApplicationError("Cannot install an MSC solar generator directly into a site.")

  End Sub

#End Region 'Entity Ownership

#Region " Entity Usability "

  ''' <summary>
  ''' Verifies that the object is usable and adds log items if any usability errors are found.  Items added to
  ''' the log do not necessarily mean the object cannot be used, they simply indicate potential problems in the
  ''' modeled system.  Verification is "blocking".  Failures in associated objects will prevent further verification of
  ''' the associations, so multiple passes on verification may be necessary to find all problems in a network of
  ''' associated objects.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks>Overrides can double as a "pre-verification" method where properties that no longer exist in making
  ''' use of properties that have been renamed or moved can provide method outs by modifying properties or creating
  ''' new properties to fill the role of the paradigm the tool expects.</remarks>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

    'just call all the checks and let each add their own misc. log based on outcome and return that
    errLog = MyBase.VerifyUsability(errLog)

    ' The call order fixes the order of entries in the log. The return values are discarded, so
    ' each check has to write into the errLog instance it receives. CheckMinPurchase and
    ' CheckMustPurchase both look at MustPurchase, so a generator with MustPurchase set, purchase
    ' disallowed and a minimum of 0 gets one warning and one error.
    CheckFixedCost(errLog)
    CheckVariableCost(errLog)
    CheckMaintCost(errLog)
    CheckLifetime(errLog)
    CheckMinPurchase(errLog)
    CheckMaxPurchase(errLog)
    CheckMinMaxPurchase(errLog)
    CheckHasSolarResource(errLog)
    CheckMustPurchase(errLog)

    Return errLog

  End Function

#End Region 'Entity Usability

#Region " Logging Management "

#Disable Warning IDE1006 ' Naming Styles

  ''' <summary>
  ''' Provides entry prototype for the MSC solar generator if no binding is found with a specific TMO tying.
  ''' </summary>
  ''' <param name="into">List of prototypes for the MSC solar generator's types to add to.</param>
  ''' <remarks></remarks>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))

    ' Base prototypes come first, then this class's own, so the list covers the inherited entries
    ' as well.
    MyBase.GetEntryPrototypes(into)

    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub

  ''' <summary>
  ''' Registers the log entries of this class and its base class.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

    ' Because this method is Shared, it names MSCEntity explicitly instead of MyBase. Base entries
    ' are registered before this class's own.
    MSCEntity.RegisterAllLogEntries(reg)

    LOGENTMGR.RegisterAllEntries(reg)

  End Sub

#Enable Warning IDE1006 ' Naming Styles

  Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing,
                                                     Optional ignoreCase As Boolean = True) As Log

    ' Delegates straight to the entity-level note scan, passing the same log and case flag.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)

  End Function

#End Region 'Logging Management

#Region " Cloning "

  ''' <summary>
  ''' Retrieve a deep copy of this object.
  ''' </summary>
  ''' <param name="copyUID">COPY WITH CAUTION.  If True, creates a copy of this object in which the original's
  ''' UID appears.
  ''' If False, a new, unique UID is generated for the copy.  Unless substituting the copy for the original in
  ''' the running software instance, letting the copy have its own unique UID is generally best.</param>
  ''' <returns>A deep copy of this object.</returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

    ' The copy stays in the source's own capability. See the copy constructor for how the solar
    ' resource link is carried over.
    Return New MSCSolarGenerator(Me, copyUID)

  End Function

  Public Overrides Function Clone(forMG As MicrogridSizingCapability, Optional copyUID As Boolean = False) _
    As IMSCEntity

    ' Binds the copy to another capability. Its solar resource is looked up only when
    ' ResolveAllReferences runs on the copy, through the copy's own mySite.
    Return New MSCSolarGenerator(Me, forMG, copyUID)

  End Function

#End Region 'Cloning

#Region " Equality Implementation "

  Public Overrides Function Equals(obj As Object) As Boolean

    ' AndAlso binds tighter than OrElse, so this reads as "same instance, or an MSCSolarGenerator
    ' for which = holds". Nothing fails the TypeOf test and returns False.
    If obj Is Me _
      OrElse TypeOf obj Is MSCSolarGenerator _
      AndAlso Me = DirectCast(obj, MSCSolarGenerator) Then Return True Else Return False

  End Function

  ''' <summary>
  ''' Base data is compared through MyBase.Equals with the ID map, but the solar resource is
  ''' compared by reference with Is, not through idMap. Two generators linked to different
  ''' SolarResource objects are therefore unequal even if those objects correspond.
  ''' </summary>
  Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

    If other Is Me _
      Then Return True

    Dim typedOther As MSCSolarGenerator = TryCast(other, MSCSolarGenerator)

    If typedOther Is Nothing _
      OrElse Not MyBase.Equals(other, idMap) _
      Then Return False

    ' Doubles compare exactly, so a value computed as 0.1 + 0.2 in one generator and 0.3 stored in
    ' the other count as different.
    Return typedOther._allowPurchase = _allowPurchase _
      AndAlso typedOther._mustPurchase = _mustPurchase _
      AndAlso typedOther._maxCapacity = _maxCapacity _
      AndAlso typedOther._minCapacity = _minCapacity _
      AndAlso typedOther._lifetime = _lifetime _
      AndAlso typedOther._fixedCost = _fixedCost _
      AndAlso typedOther._fixedMaintenance = _fixedMaintenance _
      AndAlso typedOther._variableCost = _variableCost _
      AndAlso typedOther._solarInsolation Is _solarInsolation

  End Function

  ''' <summary>
  ''' Uses the same field list as the ID-map overload, with the base check replaced by
  ''' NonGUIDEquals. Keep the three field lists in step when adding a value.
  ''' </summary>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

    If other Is Me _
      Then Return True

    Dim typedOther As MSCSolarGenerator = TryCast(other, MSCSolarGenerator)

    If typedOther Is Nothing _
      OrElse Not MyBase.NonGUIDEquals(other) _
      Then Return False

    Return typedOther._allowPurchase = _allowPurchase _
      AndAlso typedOther._mustPurchase = _mustPurchase _
      AndAlso typedOther._maxCapacity = _maxCapacity _
      AndAlso typedOther._minCapacity = _minCapacity _
      AndAlso typedOther._lifetime = _lifetime _
      AndAlso typedOther._fixedCost = _fixedCost _
      AndAlso typedOther._fixedMaintenance = _fixedMaintenance _
      AndAlso typedOther._variableCost = _variableCost _
      AndAlso typedOther._solarInsolation Is _solarInsolation

  End Function

  ''' <summary>
  ''' Reference identity is checked first, which also makes two Nothing operands equal. Otherwise
  ''' both are widened to Entity and compared by its operator, and only when that holds are this
  ''' class's fields compared, again with the resource by reference.
  ''' </summary>
  Public Shared Overloads Operator =(o1 As MSCSolarGenerator, o2 As MSCSolarGenerator) As Boolean

    If o1 Is o2 _
      Then Return True

    If CType(o1, Entity) = CType(o2, Entity) _
      Then Return o1._allowPurchase = o2._allowPurchase _
      AndAlso o1._mustPurchase = o2._mustPurchase _
      AndAlso o1._maxCapacity = o2._maxCapacity _
      AndAlso o1._minCapacity = o2._minCapacity _
      AndAlso o1._lifetime = o2._lifetime _
      AndAlso o1._fixedCost = o2._fixedCost _
      AndAlso o1._fixedMaintenance = o2._fixedMaintenance _
      AndAlso o1._variableCost = o2._variableCost _
      AndAlso o1._solarInsolation Is o2._solarInsolation

    Return False

  End Operator

  Public Shared Operator <>(o1 As MSCSolarGenerator, o2 As MSCSolarGenerator) As Boolean

    ' Defined as the exact negation of =, so the two operators can never disagree.
    Return Not (o1 = o2)

  End Operator

#End Region 'Equality Implementation

#Region " Serialization "

  ''' <summary>
  ''' Adds properties of the solar generator for persistence through serialization.  Any write-once-and-forget data
  ''' should be added here.
  ''' </summary>
  ''' <param name="typeTag">An object to be used in place of <c>MyBase.GetType()</c> when accessing the actual
  ''' derived-most type when working with the "Type" classifiers on archive nodes.</param>
  ''' <param name="into"></param>
  ''' <param name="forAppVersion"></param>
  ''' <param name="errLog"></param>
  ''' <remarks>OVERRIDES MUST CALL BASE VERSION!</remarks>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log

    ' Base data is written first, then this class's values, each under its tag constant.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddBoolean(ALLOW_PUR_TAG, _allowPurchase)
    into.AddBoolean(MUST_PUR_TAG, _mustPurchase)
    into.AddDouble(MAX_CAP_TAG, _maxCapacity)
    into.AddDouble(MIN_CAP_TAG, _minCapacity)
    into.AddDouble(LIFETIME_TAG, _lifetime)
    into.AddDouble(FIXED_COST_TAG, _fixedCost)
    into.AddDouble(FIXED_MAINT_TAG, _fixedMaintenance)
    into.AddDouble(VAR_COST_TAG, _variableCost)
    ' A missing resource is written as Guid.Empty, the same value Deserialize falls back to when
    ' this tag is absent.
    into.AddGuid(SOLAR_REC_ID_TAG, If(IsNothing(_solarInsolation), Guid.Empty, _solarInsolation.GUID))

    Return errLog

  End Function

  ''' <summary>
  ''' Extracts MSC solar generator properties from serialized data.
  ''' </summary>
  ''' <param name="typeTag"></param>
  ''' <param name="from"></param>
  ''' <param name="forAppVersion"></param>
  ''' <param name="errLog"></param>
  ''' <remarks>OVERRIDES MUST CALL BASE VERSION!</remarks>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

    ' Values are written straight into the fields, bypassing the setters. No events fire, nothing
    ' enters an undo pack and no Test runs, so a negative cost or a minimum above the maximum
    ' loads as is and surfaces only in VerifyUsability.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    _allowPurchase = ExtractBoolean(from, ALLOW_PUR_TAG, False, errLog, Me.StringID)
    _mustPurchase = ExtractBoolean(from, MUST_PUR_TAG, False, errLog, Me.StringID)
    _minCapacity = ExtractDouble(from, MIN_CAP_TAG, 0.0, errLog, Me.StringID)
    _maxCapacity = ExtractDouble(from, MAX_CAP_TAG, 0.0, errLog, Me.StringID)
    ' The default of 20.0 matches the constructors, so an archive without this tag loads the same
    ' lifetime as a new generator.
    _lifetime = ExtractDouble(from, LIFETIME_TAG, 20.0, errLog, Me.StringID)
    _fixedCost = ExtractDouble(from, FIXED_COST_TAG, 0.0, errLog, Me.StringID)
    _fixedMaintenance = ExtractDouble(from, FIXED_MAINT_TAG, 0.0, errLog, Me.StringID)
    _variableCost = ExtractDouble(from, VAR_COST_TAG, 0.0, errLog, Me.StringID)

    ' The resource cannot be linked yet, so only its GUID is kept in a new ResolveData for
    ' ResolveAllReferences. A missing tag yields Guid.Empty.
    _resDat = New ResolveData() With {.SolarResourceID = ExtractGuid(from, SOLAR_REC_ID_TAG, Guid.Empty, errLog,
                                                                     Me.StringID, "Unassigned Solar Resource")}

    Return errLog

  End Function

  ''' <summary>
  ''' Resolves references to solar resource.
  ''' </summary>
  ''' <remarks>MUST be called after entire object hierarchy is newly deserialized and all other objects in the
  ''' hierarchy that need to be resolved have also been resolved.</remarks>
  Public Overrides Sub ResolveAllReferences()

    ' Base references are resolved first. Nothing else happens unless an ID is pending and the
    ' generator belongs to a capability.
    MyBase.ResolveAllReferences()

    If Not IsNothing(_resDat) _
      AndAlso Not IsNothing(Me.myMSC) Then

      ' The stored ID is mapped through the site's ResolveID and the mapped value is used for the
      ' lookup, but the field itself keeps the stored ID.
      Dim solarID As Guid = mySite.ResolveID(_resDat.SolarResourceID)
      ' On success the lookup fills _solarInsolation and the pending ID is cleared. On failure the
      ' stored, unmapped ID stays, so _resDat survives for a later call. For example, stored G
      ' maps to G': if G' is found, the resource is linked and _resDat is dropped; if not, _resDat
      ' still holds G.
      If mySite.SolarResources.TryGetItem(solarID, _solarInsolation) Then
        _resDat.SolarResourceID = Guid.Empty
      End If

      ' Reached after a successful lookup, or when the stored ID was Guid.Empty from the start.
      ' Either way nothing is left to resolve, so _resDat is released and later calls skip this
      ' block.
      If _resDat.SolarResourceID = Guid.Empty _
        Then _resDat = Nothing

    End If

  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log

    ' Adds no check of its own. A solar resource ID still pending in _resDat is not reported here;
    ' it shows up instead as NO_SOLAR_RESOURCE from CheckHasSolarResource.
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    Return errLog

  End Function

#End Region 'Serialization

#Region " Event Handlers "

  Private Sub me_ChangingFixedCost(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingFixedCost

    ' Each handler below wires one Test to its own Changing event. It passes no existing log, so
    ' only that Test's entries about the candidate value reach CancelIfErrors.
    args.CancelIfErrors(TestFixedCost(args.NewValue))

  End Sub

  Private Sub me_ChangingVariableCost(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingVariableCost

    args.CancelIfErrors(TestVariableCost(args.NewValue))

  End Sub

  Private Sub me_ChangingMaintenanceCost(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingFixedMaintenance

    ' Handles ChangingFixedMaintenance despite the method's name.
    args.CancelIfErrors(TestMaintCost(args.NewValue))

  End Sub

  Private Sub me_ChangingLifetime(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingLifetime

    args.CancelIfErrors(TestLifetime(args.NewValue))

  End Sub

  Private Sub me_ChangingMaxPurchase(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingMaxCapacity

    ' Only the sign of a new maximum is tested; the min-max relationship is not checked on change.
    args.CancelIfErrors(TestMaxPurchase(args.NewValue))

  End Sub

  Private Sub me_ChangingMinPurchase(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingMinCapacity

    ' For a new minimum of 0, the stored MustPurchase decides whether the warning entry is added.
    ' Whether a warning cancels the edit is up to CancelIfErrors.
    args.CancelIfErrors(TestMinPurchase(args.NewValue))

  End Sub

  Private Sub mySite_RemovedSolarResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of SolarResource)) _
    Handles mySite.RemovedSolarResource

    ' Matches by GUIDEquals rather than by reference, and skips the call entirely when no resource
    ' is linked.
    If _solarInsolation IsNot Nothing _
      AndAlso args.Item.GUIDEquals(_solarInsolation) Then

      ' Clears the link inside the removal's own undo pack, so the link change is recorded
      ' together with the removal.
      Me.SolarResource(args.UndoPack) = Nothing
    End If

  End Sub

  Private Sub me_ChangingMustPurchase(sender As MSCSolarGenerator, args As ModifyingValueEventArgs(Of Boolean)) _
    Handles Me.ChangingMustPurchase

    ' Turning MustPurchase on while AllowPurchase is off logs the error; turning it off always
    ' passes.
    args.CancelIfErrors(TestMustPurchase(args.NewValue))

  End Sub

  Private Sub me_ChangedAllowPurchase(sender As MSCSolarGenerator, args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
    Handles Me.ChangedAllowPurchase

    ' Only a change to False matters. MustPurchase is forced to False in the same undo pack, so
    ' this edit never leaves the pair contradictory. The nested setter runs after AllowPurchase
    ' already holds False, and TestMustPurchase(False) logs nothing, so the change is not refused.
    ' If MustPurchase is already False, its setter's guard makes this a no-op.
    If Not args.NewValue Then
      Me.MustPurchase(args.UndoPack) = False
    End If

  End Sub

#End Region 'Event Handlers

#Region " Constructors "

  Public Sub New(mg As MicrogridSizingCapability)

    ' Passes an empty name on to the named constructor.
    Call Me.New(mg, String.Empty)

  End Sub

  Public Sub New(mg As MicrogridSizingCapability, name As String)

    MyBase.New(mg, name)

    ' Each instance is wired to the shared Driver.INSTANCE. _resDat starts as Nothing because a
    ' new generator has no pending link.
    myDriver = [Driver].INSTANCE
    _resDat = Nothing

    'initialize values to their defaults
    _allowPurchase = False
    _mustPurchase = False
    _minCapacity = 0.0
    _maxCapacity = 0.0
    ' These defaults match the fallbacks in Deserialize: both flags False and every Double 0.0
    ' except a 20.0 lifetime.
    _lifetime = 20.0
    _fixedCost = 0.0
    _fixedMaintenance = 0.0
    _variableCost = 0.0

  End Sub

  Public Sub New(copy As MSCSolarGenerator, Optional copyUID As Boolean = False)

    ' Copies into the source's own capability.
    Call Me.New(copy, copy.MicrogridSizingCapability, copyUID)

  End Sub

  Public Sub New(copy As MSCSolarGenerator, forMG As MicrogridSizingCapability,
                 Optional copyUID As Boolean = False)

    ' Base copy first; copyUID is passed on there with the target capability.
    MyBase.New(copy, forMG, copyUID)

    myDriver = [Driver].INSTANCE
    _resDat = Nothing

    'initialize values to their defaults
    _allowPurchase = False
    _mustPurchase = False
    _minCapacity = 0.0
    _maxCapacity = 0.0
    _lifetime = 20.0
    _fixedCost = 0.0
    _fixedMaintenance = 0.0
    _variableCost = 0.0

    'These should not error or cause any issues
    _allowPurchase = copy._allowPurchase
    ' All eight scalar fields are copied straight from the source, bypassing setters, events and
    ' undo.
    _mustPurchase = copy._mustPurchase
    _maxCapacity = copy._maxCapacity
    _minCapacity = copy._minCapacity
    _lifetime = copy._lifetime
    _fixedCost = copy._fixedCost
    _fixedMaintenance = copy._fixedMaintenance
    _variableCost = copy._variableCost

    ' The resource is not linked directly. Its GUID is parked in _resDat, or Guid.Empty if the
    ' source had none, so _solarInsolation stays Nothing until ResolveAllReferences runs on the
    ' copy, which acts only when myMSC is set. Until then CheckHasSolarResource reports the copy
    ' as lacking a resource.
    _resDat =
      New ResolveData() With {.SolarResourceID = If(IsNothing(copy._solarInsolation), Guid.Empty,
                                                    copy._solarInsolation.GUID)}

  End Sub

#End Region 'Constructors

#Region " Backing Fields "

  Protected WithEvents myDriver As Driver
  ''' <summary>
  ''' The solar resource ID waiting between Deserialize or copying and ResolveAllReferences; Nothing
  ''' when no link is pending.
  ''' </summary>
  Private _resDat As ResolveData
  Private _allowPurchase As Boolean
  Private _mustPurchase As Boolean
  Private _minCapacity As Double
  Private _maxCapacity As Double
  Private _lifetime As Double
  Private _fixedCost As Double
  Private _fixedMaintenance As Double
  Private _variableCost As Double
  ''' <summary>
  ''' The linked resource exposed as SolarResource. It can be Nothing after construction, after its
  ''' site removes it, or while an ID waits in _resDat.
  ''' </summary>
  Private _solarInsolation As SolarResource

  ''' <summary>
  ''' Holds an ID that cannot be linked until the whole hierarchy is loaded; here only the solar
  ''' resource ID.
  ''' </summary>
  Private Class ResolveData

    Public Property SolarResourceID As Guid

  End Class

#End Region 'Backing Fields

End Class
