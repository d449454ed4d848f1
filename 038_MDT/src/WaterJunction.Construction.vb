' Sets up the shared and per-instance state of a water junction: reflection handles for its timing
' and terrain properties, the time units allowed for a data interval and period, and the log
' message prototypes used to report bad timing or missing and zero demand. The shared constructor
' registers those prototypes once per type, building the allowed-unit text from the two unit
' lists. The instance fields hold the demand list, the data timing, two statistic caches and the
' elevation and emitter coefficient. The constructors either defer to the base node for a new
' junction or copy another junction's timing, terrain and demands into this one.
Option Strict On
Option Explicit On
Option Infer Off
Option Compare Binary

Imports System.Reflection
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identification
Imports Common.Logging
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports Common.Tuples
Imports Common.Time
Imports Common.Serialization
Imports Common.Reflection


Partial Public Class WaterJunction
  Inherits WaterNodeEntity
  Implements ILoadContainer, IElevated, IGridComponent

#Region "Shared Fields"
  '''''''''''''''''''''''''''''''''''''''''''''''''
  ''' Shared Fields
  '''

  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterJunction), False)

  ''' <summary>
  ''' Each handle is looked up once per type by the property name held in the matching tag constant,
  ''' with no index parameters; reflection gives Nothing if no such public property exists.
  ''' </summary>
  Private Shared ReadOnly STARTDAY_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(START_DAY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly ELEVATION_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(ELEV_TAG, Type.EmptyTypes)
  Private Shared ReadOnly INTERVAL_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(INTERVAL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly INTERVAL_UNITS_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(INT_UNITS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly EMITTER_COEFF_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(EMIT_COEFF_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(PERIOD_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_UNITS_PROP As PropertyInfo = GetType(WaterJunction).GetProperty(PER_UNITS_TAG, Type.EmptyTypes)

  '''
  ''' List of allowable interval and period units
  '''
  Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As IReadOnlyList(Of TimeAccumulation.Units) = New List(Of TimeAccumulation.Units)(2) From {
    TimeAccumulation.Units.Hours,
    TimeAccumulation.Units.Days,
    TimeAccumulation.Units.Weeks,
    TimeAccumulation.Units.Months
    }
  ''' <summary>
  ''' Periods accept only Minutes, Hours or Days, while intervals accept Hours through Months, so
  ''' Weeks is a valid interval unit but an invalid period unit.
  ''' </summary>
  Public Shared ReadOnly ALLOWED_PERIOD_UNITS As IReadOnlyList(Of TimeAccumulation.Units) = New List(Of TimeAccumulation.Units)(2) From {
    TimeAccumulation.Units.Minutes,
    TimeAccumulation.Units.Hours,
    TimeAccumulation.Units.Days
    }

  ''' <summary>
  ''' These strings are the property names that the reflection handles above resolve, so renaming a
  ''' property without changing its tag leaves that handle Nothing.
  ''' </summary>
  Private Const START_DAY_TAG As String = "StartDay"
  Private Const INTERVAL_TAG As String = "Interval"
  Private Const INT_UNITS_TAG As String = "IntervalUnits"
  Private Const PERIOD_TAG As String = "Period"
  Private Const PER_UNITS_TAG As String = "PeriodUnits"
  Private Const ELEV_TAG As String = "Elevation"
  Private Const EMIT_COEFF_TAG As String = "EmitterCoefficient"

#Region "Attributes"

  ''' <summary>
  ''' Three controllable attributes, each carrying a Double value.
  ''' </summary>
  Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute() = New WaterControlAttribute() {
    New WaterControlAttribute("DEMAND", GetType(Double)),
    New WaterControlAttribute("HEAD", GetType(Double)),
    New WaterControlAttribute("PRESSURE", GetType(Double))}

#End Region ' Attributes

#End Region 'Shared Fields

#Region "Private Fields"
  '''''''''''''''''''''''
  '''
  ''' Private Fields
  '''

  Private WithEvents myDemands As New UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier)(8,
                                                                                                 Common.Collections.SortType.INSERTION)

  ''' <summary>
  ''' Defaults are a 1 WEEK interval and a 1 DAY period. Both are positive and in their allowed
  ''' lists, so a new junction passes the interval and period checks.
  ''' </summary>
  ''' <summary>Defaults of the data timing, also used when a saved file lacks them.</summary>
  Private Const DEF_INTERVAL As Integer = 1
  ''' <summary>
  ''' The field initialisers below repeat these constants, so a change to a default must be made in
  ''' both places.
  ''' </summary>
  Private Const DEF_INT_UNITS As TimeAccumulation.Units = TimeAccumulation.Units.Weeks
  Private Const DEF_PERIOD As Integer = 1
  Private Const DEF_PER_UNITS As TimeAccumulation.Units = TimeAccumulation.Units.Days
  Private _interval As Integer = 1
  Private _intervalUnits As TimeAccumulation.Units = TimeAccumulation.Units.Weeks
  Private _period As Integer = 1
  Private _periodUnits As TimeAccumulation.Units = TimeAccumulation.Units.Days
  Private _startDay As DayTypeEnum = DayTypeEnum.Monday
  Private _resizeSuspended As Boolean = False
  ''' <summary>
  ''' Both caches start as Nothing and are not carried over by the copy constructor, so a copy
  ''' begins with empty caches.
  ''' </summary>
  Private _lStatCache As Tuple(Of Double, Double, Double) = Nothing
  Private _mlStatCache As Tuple(Of Double, Double, Double) = Nothing

  ' Terrain related information
  Private _elevation As Double = 0.0
  ''' <summary>
  ''' Elevation and emitter coefficient both start at zero for a new junction.
  ''' </summary>
  Private _emitterCoeff As Double = 0.0

#End Region 'Private Fields

#Region "Constructors"

  Shared Sub New()

    ' Every prototype takes the junction as {0} and its owner as {1}; the two unit prototypes also
    ' take the bad units as {2}.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_INTERVAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} cannot have a zero or negative data interval.",
      "The data interval must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction."})

    LOGENTMGR.Prototype(ERRS.NEGATIVE_PERIOD) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} cannot have a zero or negative data period.",
      "The data period must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction."})

    LOGENTMGR.Prototype(ERRS.EFFECTIVELY_ZERO_DEMAND) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} has effectively zero demand (check base demand values).",
      "This indicates that demand profiles have been entered for this junction but that the demand value is zero at all times.  This happens when the base demand is zero or all values in the demand are zero.",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction."})

    ' Index 0 seeds the text and the loop appends the rest with separators, which requires a
    ' non-empty list; with the four interval units this gives "Hours, Days, Weeks, Months".
    Dim allowedIntervals As String = ALLOWED_INTERVAL_UNITS(0).ToString()
    Dim allowedPeriods As String
    For idx As Integer = 1 To ALLOWED_INTERVAL_UNITS.Count - 1
      allowedIntervals = allowedIntervals & ", " & ALLOWED_INTERVAL_UNITS(idx).ToString()
    Next

    ' The allowed-unit text is baked into the help string here, so it reflects the list contents
    ' at type initialisation.
    LOGENTMGR.Prototype(ERRS.INVALID_INTERVAL_UNITS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} has invalid interval units assigned {2}.",
      "The data interval time units must be chosen from the list of allowable units.  They are: " & allowedIntervals & ".",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction.", "The invalid units that are currently assigned."})

    ' Built the same way as the interval text, giving "Minutes, Hours, Days".
    allowedPeriods = ALLOWED_PERIOD_UNITS(0).ToString()
    For idx As Integer = 1 To ALLOWED_PERIOD_UNITS.Count - 1
      allowedPeriods = allowedPeriods & ", " & ALLOWED_PERIOD_UNITS(idx).ToString()
    Next

    LOGENTMGR.Prototype(ERRS.INVALID_PERIOD_UNITS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} has invalid period units assigned {2}.",
      "The data period time units must be chosen from the list of allowable units.  They are: " & allowedPeriods & ".",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction.", "The invalid units that are currently assigned."})

    ' This one is a warning rather than an error: a junction with no demands is still valid but
    ' has no effect on a mission.
    LOGENTMGR.Prototype(ERRS.NO_DEMANDS_MISSION) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} has no water demands defined and is used in a mission or mission function.",
      "The junction has no demand data associated with it and is used in a mission or mission function.  In order to have an effect on a mission (or mission function), a water junction must have water demands that may or may not be served.",
      New String() {"The type and name of this water junction.", "The type and name of the owner of this water junction."})

    ' Runs after all six error codes have been given a prototype.
    LOGENTMGR.AssertEntityType(GetType(WaterJunction))

  End Sub

  ''' <summary>
  ''' A new junction keeps the field defaults: a one-week interval, a one-day period, Monday start,
  ''' zero elevation and no demands.
  ''' </summary>
  Public Sub New(forWN As WaterNetwork)
    MyBase.New(forWN)
  End Sub

  Public Sub New(wn As WaterNetwork, name As String)
    MyBase.New(wn, name)
  End Sub

  ''' <summary>
  ''' Copies into the same water network the source belongs to by delegating to the two-network
  ''' overload.
  ''' </summary>
  Public Sub New(copy As WaterJunction, Optional copyUID As Boolean = False)
    Me.New(copy, copy.myWaterNet, copyUID)
  End Sub

  ''' <summary>
  ''' The base copies the shared node state first, and copyUID is passed to it unchanged so the base
  ''' identity and the duplicated demands follow the same rule.
  ''' </summary>
  Public Sub New(copy As WaterJunction, forWN As WaterNetwork, Optional copyUID As Boolean = False)
    MyBase.New(copy, forWN, copyUID)

    ' Only timing and terrain values are copied; the resize flag and the statistic caches keep
    ' their initial values.
    _startDay = copy._startDay
    _interval = copy._interval
    _intervalUnits = copy._intervalUnits
    _period = copy._period
    _periodUnits = copy._periodUnits
    _elevation = copy._elevation
    _emitterCoeff = copy._emitterCoeff
    ' Each demand entry of the source is duplicated into this junction's own list rather than the
    ' list being shared, so later edits to one junction's demands leave the other's alone.
    Me.DuplicateAll(Of LoadDataWithTier)(copy.myDemands, myDemands, copyUID)
  End Sub

#End Region 'Constructors

#Region "Subclasses"

#Region "Log Entry Subclasses"

  ''' <summary>
  ''' Keys for the log prototypes; each member is given a prototype in the shared constructor and is
  ''' used through its Integer value by the log entry manager.
  ''' </summary>
  Private Enum ERRS
    NEGATIVE_INTERVAL
    NEGATIVE_PERIOD
    INVALID_INTERVAL_UNITS
    INVALID_PERIOD_UNITS
    NO_DEMANDS_MISSION
    EFFECTIVELY_ZERO_DEMAND
  End Enum

#End Region 'Log Entry Subclasses

#End Region 'Subclasses

End Class
