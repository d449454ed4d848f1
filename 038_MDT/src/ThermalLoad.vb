' Models a thermal load in a microgrid design: a single tiered load data set that is also its own
' load container, a diagram node, and a member of one microgrid and one site. Every property
' setter goes through UndoManager.ExecuteUndoablePropertyChange and passes this class's own
' Changing, AfterChanging, Changed and Canceled events, so each edit can be undone and observed.
' Changes to interval, period or their units raise Changed events. me_CausesDataListResize handles
' these by clearing cached statistics and resizing the load data to NumTimePeriods entries, unless
' resizing is suspended, as SetPeriodAndInterval does around its four assignments. VerifyUsability
' collects validation entries built from prototypes registered in the shared constructor.
' Serialize and Deserialize write the timing fields only when no stored configuration backs the
' load.
Imports System.Drawing
Imports System.Reflection

Imports VB = Microsoft.VisualBasic

Imports MDT.DemoDay

Imports Common
Imports Common.CheckVal
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Serialization
Imports Common.Serialization.UtilFuncs
Imports Common.Util
Imports Common.Logging
Imports Common.Util.UtilFuncs
Imports Common.Undoing
Imports Common.Undoing.UtilFuncs
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Time
Imports Common.Time.TimeAccumulation

''' <summary>
''' Adds the container, node and location roles to the inherited tiered load data; a ThermalLoad is
''' the only entry in its own LoadDataSets.
''' </summary>
<Util.TypeNameAttribute("thermal load")> _
Public Class ThermalLoad
  Inherits LoadDataWithTier
  Implements IGridComponent, IMicrogridNode, ILoadContainer

#Region "Event Firing Section"

  ''' <summary>
  ''' The data-set list events are Private and Shadows. They satisfy ILoadContainer and are handled
  ''' inside the class (me_AddingLoadDataSet listens to AddingLoadDataSet), but outside code reaches
  ''' them only through the interface.
  ''' </summary>
  Private Shadows Event AddingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddingLoadDataSet
  Private Shadows Event AfterAddingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterAddingLoadDataSet
  Private Shadows Event AddedLoadDataSet As EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddedLoadDataSet
  Private Shadows Event AddLoadDataSetCanceled As EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddLoadDataSetCanceled
  Private Shadows Event RemovingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovingLoadDataSet
  Private Shadows Event AfterRemovingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterRemovingLoadDataSet
  Private Shadows Event RemovedLoadDataSet As EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovedLoadDataSet
  Private Shadows Event RemoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemoveLoadDataSetCanceled
  Private Shadows Event MovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovingLoadDataSet
  Private Shadows Event AfterMovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterMovingLoadDataSet
  Private Shadows Event MovedLoadDataSet As EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovedLoadDataSet
  Private Shadows Event MoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MoveLoadDataSetCanceled
  ''' <summary>
  ''' Each property group has four events. The setters pass the VB-generated backing delegate fields
  ''' (for example ChangingIntervalEvent) to ExecuteUndoablePropertyChange. Delegates are immutable,
  ''' so the handler list is the one present at call time, and a handler attached during a change
  ''' does not join that change.
  ''' </summary>
  Public Shadows Event ChangingInterval As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingInterval
  Public Shadows Event AfterChangingInterval As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingInterval
  Public Shadows Event ChangedInterval As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedInterval
  Public Shadows Event ChangeIntervalCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangeIntervalCanceled
  Public Shadows Event ChangingIntervalUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Units)) Implements ILoadContainer.ChangingIntervalUnits
  Public Shadows Event AfterChangingIntervalUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Units)) Implements ILoadContainer.AfterChangingIntervalUnits
  Public Shadows Event ChangedIntervalUnits As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Units)) Implements ILoadContainer.ChangedIntervalUnits
  Public Shadows Event ChangeIntervalUnitsCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Units)) Implements ILoadContainer.ChangeIntervalUnitsCanceled
  Public Shadows Event ChangingPeriod As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingPeriod
  Public Shadows Event AfterChangingPeriod As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingPeriod
  Public Shadows Event ChangedPeriod As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedPeriod
  Public Shadows Event ChangePeriodCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangePeriodCanceled
  Public Shadows Event ChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Units)) Implements ILoadContainer.ChangingPeriodUnits
  Public Shadows Event AfterChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Units)) Implements ILoadContainer.AfterChangingPeriodUnits
  Public Shadows Event ChangedPeriodUnits As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Units)) Implements ILoadContainer.ChangedPeriodUnits
  Public Shadows Event ChangePeriodUnitsCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Units)) Implements ILoadContainer.ChangePeriodUnitsCanceled
  Public Shadows Event ChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
  Public Shadows Event AfterChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
  Public Shadows Event ChangedMicrogrid As EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
  Public Shadows Event ChangeMicrogridCanceled As EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled
  Public Shadows Event ChangingLocation As EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF)) Implements ILocated.ChangingLocation
  Public Shadows Event AfterChangingLocation As EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF)) Implements ILocated.AfterChangingLocation
  Public Shadows Event ChangedLocation As EventHandler(Of ILocated, ModifiedValueWithUndoEventArgs(Of PointF)) Implements ILocated.ChangedLocation
  Public Shadows Event ChangeLocationCanceled As EventHandler(Of ILocated, ModifyValueCanceledEventArgs(Of PointF)) Implements ILocated.ChangeLocationCanceled
  Public Shadows Event ChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangingStartDay
  Public Shadows Event AfterChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.AfterChangingStartDay
  Public Shadows Event ChangedStartDay As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangedStartDay
  Public Shadows Event ChangeStartDayCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangeStartDayCanceled
  Public Shadows Event ChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
  Public Shadows Event AfterChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
  Public Shadows Event ChangedSite As EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
  Public Shadows Event ChangeSiteCanceled As EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

  ''' <summary>
  ''' Raised only from OnDeleted, carrying the undo pack of the deletion.
  ''' </summary>
  Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved
#End Region 'Event Firing Section

#Region "Class Fields and Properties"

  ''' <summary>
  ''' Shared log-entry factory keyed by ERRS values cast to Integer. The shared constructor fills
  ''' its prototypes, and each Check or Test method adds entries through AddEntryIf.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(ThermalLoad), False)

  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless form of each property. Interval, Site, Microgrid,
  ''' Location and the others also have an indexed (undos) overload, so a lookup by name alone would
  ''' be ambiguous. The tags are Const values, so they exist before these shared initializers run.
  ''' </summary>
  Private Shared ReadOnly INTERVAL_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(INTERVAL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly STARTDAY_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(START_DAY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly INTERVAL_UNITS_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(INT_UNITS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(PERIOD_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_UNITS_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(PER_UNITS_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' Microgrid and Site use NameOf instead of a tag constant; both resolve to the property names
  ''' declared below.
  ''' </summary>
  Private Shared ReadOnly MG_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(NameOf(Microgrid), Type.EmptyTypes)
  Private Shared ReadOnly LOC_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(LOC_TAG, Type.EmptyTypes)
  Private Shared ReadOnly SITE_PROP As PropertyInfo = GetType(ThermalLoad).GetProperty(NameOf(Site), Type.EmptyTypes)

  ''' <summary>
  ''' Identifies the units that are allowed for the data interval.
  ''' </summary>
  Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As Common.Collections.IReadOnlyList(Of Time.TimeAccumulation.Units) = _
    New Common.Collections.List(Of Time.TimeAccumulation.Units)(2) From { _
                                                                          Units.DAYS, _
                                                                          Units.HOURS, _
                                                                          Units.MINUTES, _
                                                                          Units.SECONDS, _
                                                                          Units.YEARS _
                                                                        }

  ''' <summary>
  ''' Identifies the units that are allowed for the data period.
  ''' </summary>
  Public Shared ReadOnly ALLOWED_PERIOD_UNITS As Common.Collections.IReadOnlyList(Of Time.TimeAccumulation.Units) = _
    New Common.Collections.List(Of Time.TimeAccumulation.Units)(2) From {Units.MONTHS, _
                                                                         Units.DAYS, _
                                                                         Units.HOURS _
                                                                        }

  ''' <summary>
  ''' These tags serve three purposes: property names for the reflection lookups above, archive keys
  ''' in Serialize and Deserialize, and names passed to ResumePropertyChangeEvents. LOC_TAG also
  ''' names a property-grid category. Renaming a tag changes every one of these uses at once.
  ''' </summary>
  Private Const INTERVAL_TAG As String = "Interval"
  Private Const INT_UNITS_TAG As String = "IntervalUnits"
  Private Const PERIOD_TAG As String = "Period"
  Private Const PER_UNITS_TAG As String = "PeriodUnits"
  Private Const START_DAY_TAG As String = "StartDay"
  Private Const LOC_TAG As String = "Location"

  ''' <summary>
  ''' Backing fields for Site and Microgrid. Every constructor derives mySite from the microgrid's
  ''' Site, so the two start out consistent. After that, the Site and Microgrid setters change each
  ''' one independently of the other.
  ''' </summary>
  Protected WithEvents mySite As Site 'ISiteEntity
  Protected WithEvents myMicrogrid As Microgrid 'IMicrogridEntity
  '''<summary>Data interval. How long the data lasts before repeating</summary>
  Private _interval As Integer = 1
  '''<summary>Data interval units.  Time units (minutes, years, etc.)</summary>
  Private _intervalUnits As Time.TimeAccumulation.Units = Units.YEARS
  '''<summary>Sample period.  Time between samples, (2 sec, 30 min, etc.)</summary>
  Private _period As Integer = 1
  '''<summary>Sample period units.  Time units (minutes, years, etc.)</summary>
  Private _periodUnits As Time.TimeAccumulation.Units = Units.HOURS
  ''' <summary>
  ''' (-1, -1) is the starting location and also the value Deserialize falls back to when no
  ''' location is archived.
  ''' </summary>
  Private _loc As PointF = New PointF(-1, -1) 'ILocated
  ''' <summary>
  ''' A plain flag, not a counter: one ResumeDataResizing re-enables resizing however many
  ''' SuspendDataResizing calls came before it.
  ''' </summary>
  Private _resizeSuspended As Boolean = False
  ''' <summary>
  ''' Monday is also the value Deserialize falls back to when no start day is archived.
  ''' </summary>
  Private _startDay As DayTypeEnum = DayTypeEnum.Monday

#Region "IMicrogridEntity Implementation"

  ''' <summary>
  ''' Display name taken from Common.Util.UtilFuncs.GetTypeName. The Site and Microgrid setters feed
  ''' it into their change descriptions.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of ThermalLoad)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Shadows the base member. The plain setter wraps the assignment in a fresh, unnamed UndoPack,
  ''' so even direct assignments take the undoable path below.
  ''' </summary>
  Public Shadows Property Site As Site Implements ISiteEntity.Site
    Get
      Site = mySite
    End Get
    Set(s As Site)
      Me.Site(New UndoPack("")) = s
    End Set
  End Property
  ''' <summary>
  ''' The IsNot test makes assigning the same Site object a no-op, with no undo step and no events.
  ''' mySite is passed as the old value together with the four Site events, the property-changed
  ''' callback, SITE_PROP and a reference equality comparer. The change description is built from
  ''' the current and new site before the call runs.
  ''' </summary>
  Public Shadows WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(ns As Site)
      If ns IsNot Me.Site Then
        UndoManager.ExecuteUndoablePropertyChange(Of ISiteEntity, Site)(Me, StringID, NameOf(Site), mySite, ns,
                                                                        ChangingSiteEvent, AfterChangingSiteEvent,
                                                                        ChangedSiteEvent, ChangeSiteCanceledEvent,
                                                                        Sub(s As String)
                                                                          RaisePropertyChanged(s)
                                                                        End Sub, SITE_PROP,
                                                                        NameOf(Site),
                                                                        Common.Undoing.UtilFuncs.BuildChangeDescription("site", Me.TypeName,
                                                                                               Me.Site, ns), undos,
                                                                        ReferenceEqualityComparer(Of Site).INSTANCE, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Mirrors Site: the plain setter delegates to the undoable overload with a new, unnamed
  ''' UndoPack.
  ''' </summary>
  Public Shadows Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
    Get
      Microgrid = myMicrogrid
    End Get
    Set(mg As Microgrid)
      Me.Microgrid(New UndoPack("")) = mg
    End Set
  End Property
  ''' <summary>
  ''' Same reference guard as Site, and it likewise changes only myMicrogrid, leaving mySite as it
  ''' was. Unlike the Site setter, it passes no equality comparer or trailing flag.
  ''' </summary>
  Public Shadows WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(ByVal mg As Microgrid)
      If (mg IsNot Me.Microgrid) Then
        UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, "Microgrid",
                                                                                  myMicrogrid, mg,
                                                                                  ChangingMicrogridEvent,
                                                                                  AfterChangingMicrogridEvent,
                                                                                  ChangedMicrogridEvent,
                                                                                  ChangeMicrogridCanceledEvent,
                                                                                  Sub(s As String)
                                                                                    RaisePropertyChanged(s)
                                                                                  End Sub,
                                                                                  MG_PROP, NameOf(Microgrid),
                                                                                  Common.Undoing.UtilFuncs.BuildChangeDescription("microgrid",
                                                                                                         Me.TypeName,
                                                                                                         Me.Microgrid,
                                                                                                         mg), undos)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Fills a property-grid entry in this order: base entity properties, owner IDs, diagram
  ''' coordinates, load statistics, timing settings, complex-option membership, and, when a site
  ''' realization is supplied, service-level statistics.
  ''' </summary>
  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) _
  Implements ISitePropertyProvider.LoadPropertyEntries
    GetEntityProperties(Me, pe)

    ' Owner IDs go into the category named by LOC_TAG. The ?. operator turns a missing Site or
    ' Microgrid into a Nothing value instead of throwing.
    pe.AddSubProperty(NameOf(Site), Me.Site?.StringID, LOC_TAG, "")
    pe.AddSubProperty(NameOf(Microgrid), Me.Microgrid?.StringID, LOC_TAG, "")
    ' X and Y are listed separately under Diagram Position, so a load still at its starting
    ' location shows -1 for both.
    pe.AddSubProperty("X", Me.Location.X, "Diagram Position")
    pe.AddSubProperty("Y", Me.Location.Y, "Diagram Position")

    ' LoadValues is read once; its First, Second and Third items become Min, Average and Max.
    Dim fld As Tuples.Tuple(Of Double, Double, Double) = Me.LoadValues

    pe.AddSubProperty("Min", fld.First, "Load", "", PropertyEntry.POWER_STYLE)
    pe.AddSubProperty("Average", fld.Second, "Load", "", PropertyEntry.POWER_STYLE)
    pe.AddSubProperty("Max", fld.Third, "Load", "", PropertyEntry.POWER_STYLE)

    ' The unit name goes into the PropertyStyle next to the bare number, so interval and period
    ' are shown in their own units rather than converted.
    Dim style As New PropertyStyle("", "", Me.IntervalUnits.ToString)
    pe.AddSubProperty(NameOf(Interval), Me.Interval, "Data Samples", "", style)

    Dim style2 As New PropertyStyle("", "", Me.PeriodUnits.ToString)
    pe.AddSubProperty(NameOf(Period), Me.Period, "Data Samples", "", style2)

    ' ComplexOption searches the design options each time it is read, so it is fetched once here.
    Dim complex As IComplexOption = Me.ComplexOption
    If complex IsNot Nothing Then pe.AddSubProperty("Complex Option", complex.StringID, "Basic Properties")

    ' Statistics exist only for a given realization. Both sr(Me.Microgrid) and its
    ' ThermalLoadStatistics can be absent; ?. then skips the service-level entries without error.
    If sr IsNot Nothing Then
      Dim loadStat As ThermalLoadStatistics = sr(Me.Microgrid)?.ThermalLoadStatistics(Me)
      loadStat?.LoadServicePropertyEntries(sr.PowerUtilityStatistics, pe, "Service Levels")
    End If
  End Sub

#End Region 'IMicrogridEntity Implementation

#Region "ISiteEntity and IGridComponent Implementation"

  ''' <summary>
  ''' At least one connection is required. TestCanBeConnectedToByPath limits who that partner can
  ''' be.
  ''' </summary>
  Public ReadOnly Property MinConnections As Integer  Implements INode.MinConnections
    Get
      Return 1
    End Get
  End Property

  ''' <summary>
  ''' Returns EMPTY_LOG when other may be connected, and otherwise a log explaining the refusal. The
  ''' self check comes first, so a self-connection gets the specific self-connect message rather
  ''' than the generator-type error.
  ''' </summary>
  Public Overridable ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log _
  Implements IMicrogridNode.TestCanBeConnectedToByPath
    Get
      If other Is Me Then Return GetRejectSelfConnectLog(Me)
      ' Only a DieselGenerator, PropaneGenerator or NaturalGasGenerator passes; TypeOf also
      ' accepts their subclasses. A Nothing argument fails every TypeOf test and gets the error
      ' log.
      If Not (TypeOf (other) Is DieselGenerator OrElse TypeOf (other) Is PropaneGenerator OrElse _
        TypeOf (other) Is NaturalGasGenerator) Then _
        Return MakeErrorLog("A thermal load can only be connected to a fossil generator.")
      Return EMPTY_LOG
    End Get
  End Property

  ''' <summary>
  ''' Forwards the caller's undo pack inside the event arguments, so OnRemoved listeners receive the
  ''' same pack that records the deletion.
  ''' </summary>
  Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

#End Region 'ISiteEntity and IGridComponent Implementation

#Region "ILocated implementation"

  ''' <summary>
  ''' The plain setter delegates to the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property Location As PointF Implements ILocated.Location
    Get
      Location = _loc
    End Get
    Set(ByVal value As PointF)
      Me.Location(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' PointF equality compares X and Y exactly, so moving to the same point returns before any undo
  ''' step or event. This overload passes an apply callback that writes through ResetLocation; the
  ''' other setters pass no such callback.
  ''' </summary>
  Public WriteOnly Property Location(undos As IUndoPack) As PointF Implements ILocated.Location
    Set(ByVal value As PointF)
      If value = Me.Location Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of ILocated, PointF)(Me, StringID, LOC_TAG, _loc, value,
                                                                     Sub(v As PointF)
                                                                       ResetLocation(v)
                                                                     End Sub,
                                                                     ChangingLocationEvent, AfterChangingLocationEvent,
                                                                     ChangedLocationEvent, ChangeLocationCanceledEvent,
                                                                     Sub(s As String)
                                                                       RaisePropertyChanged(s)
                                                                     End Sub,
                                                                     LOC_PROP, NameOf(location) & " change",
                                                                     Common.Entities.UtilFuncs.BuildChangeDescription(LOC_TAG, Me, Me.Location,
                                                                                            value), undos)
    End Set
  End Property

#End Region 'ILocated implementation

#Region "ILoadContainer Implementation"

  ''' <summary>
  ''' These explicit ILoadContainer members forward to the inherited LoadValues and HasLoadOfType.
  ''' </summary>
  Private ReadOnly Property ILoadContainer_LoadValues As Tuples.Tuple(Of Double, Double, Double) _
    Implements ILoadContainer.LoadValues
    Get
      Return LoadValues
    End Get
  End Property
  ''' <summary>
  ''' A tier this load does not carry yields (0, 0, 0). A tier it does carry yields the full
  ''' LoadValues, because the load holds only one data set.
  ''' </summary>
  Private ReadOnly Property ILoadContainer_LoadValues(ofTier As LoadTier) As Tuples.Tuple(Of Double, Double, Double) _
    Implements ILoadContainer.LoadValues
    Get
      If Not HasLoadOfType(ofTier) Then Return Tuples.UtilFuncs.MakeTuple(Of Double, Double, Double)(0.0, 0.0, 0.0)
      Return LoadValues
    End Get
  End Property

  Private ReadOnly Property ILoadContainer_HasLoadOfType(tier As LoadTier) As Boolean Implements ILoadContainer.HasLoadOfType
    Get
      Return HasLoadOfType(tier)
    End Get
  End Property

#Region "Load Description and Validation"

  ''' <summary>
  ''' The plain setter routes through the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property StartDay As DayTypeEnum Implements ILoadContainer.StartDay
    Get
      StartDay = _startDay
    End Get
    Set(ByVal p As DayTypeEnum)
      Me.StartDay(New UndoPack("")) = p
    End Set
  End Property
  ''' <summary>
  ''' Returns early on an equal value. The change description shows the display text looked up with
  ''' the "Name" key for both the old and new day, not the raw enum values.
  ''' </summary>
  Public WriteOnly Property StartDay(undos As IUndoPack) As DayTypeEnum _
    Implements ILoadContainer.StartDay
    Set(ByVal value As DayTypeEnum)
      If value = _startDay Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, DayTypeEnum)(Me, StringID, START_DAY_TAG, _startDay,
                                                                                value, ChangingStartDayEvent,
                                                                                AfterChangingStartDayEvent,
                                                                                ChangedStartDayEvent,
                                                                                ChangeStartDayCanceledEvent,
                                                                                Sub(s As String)
                                                                                  RaisePropertyChanged(s)
                                                                                End Sub,
                                                                                STARTDAY_PROP, "Start Day",
                                                                                Common.Entities.UtilFuncs.BuildChangeDescription("start day",
                                                                                                       Me,
                                                                                                       GetEnumDisplayValue(Of DayTypeEnum)(StartDay, "Name"),
                                                                                                       GetEnumDisplayValue(Of DayTypeEnum)(value, "Name")),
                                                                                undos)
    End Set
  End Property

  ''' <summary>
  ''' Validates the current start day through the overridable TestStartDay.
  ''' </summary>
  Public Overridable Function CheckStartDay(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckStartDay
    Return TestStartDay(_startDay, errLog)
  End Function

  ''' <summary>
  ''' Accepts any DayTypeEnum value. It only calls ValidateLog and returns the log with no entries
  ''' added; an override can add rules.
  ''' </summary>
  Public Overridable Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestStartDay
    ValidateLog(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Shared display text for the start-day field. It is read from LoadSection's START_DAY_TAG
  ''' member, not from this class.
  ''' </summary>
  Public Shared ReadOnly Property StartDayDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), START_DAY_TAG)
    End Get
  End Property

#End Region 'Load Description and Validation

#Region "Load Data Configuration"

  'Thermloads have only one data set, which corresponds to the tier the load belongs to.
  Public ReadOnly Property MaxDataSets As Integer Implements ILoadContainer.MaxDataSets
    Get
      Return 1
    End Get
  End Property

  ''' <summary>
  ''' With one data set, the highest and the lowest nonzero tier priority are both this load's own
  ''' tier priority.
  ''' </summary>
  Public ReadOnly Property MaxLoadTierPriority As Integer Implements ILoadContainer.MaxLoadTierPriority
    Get
      Return Me.LoadTier.Priority
    End Get
  End Property

  ''' <summary>
  ''' Builds a new wrapper collection from a one-element array holding this load on every read.
  ''' Anything added to a returned collection is therefore not seen by the next read.
  ''' </summary>
  Public ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) Implements ILoadContainer.LoadDataSets
    Get
      Return New UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier)(New LoadDataWithTier() {Me}, 0)
    End Get
  End Property

#End Region 'Load Data Configuration

#Region "Subclass Activity"

  ''' <summary>
  ''' Same value as MaxLoadTierPriority, since there is only one tier.
  ''' </summary>
  Public ReadOnly Property MinNonZeroTierPriority As Integer Implements ILoadContainer.MinNonZeroTierPriority
    Get
      Return Me.LoadTier.Priority
    End Get
  End Property

  ''' <summary>
  ''' A thermal load is not reported as a terminal node; subclasses may override this.
  ''' </summary>
  Public Overridable ReadOnly Property IsTerminal As Boolean Implements IMicrogridNode.IsTerminal
    Get
      Return False
    End Get
  End Property

#End Region 'Subclass Activity

#End Region 'ILoadContainer Implementation

#Region "IMicrogridComponent"

  ''' <summary>
  ''' Never blank; only an override can report otherwise.
  ''' </summary>
  Public Overridable ReadOnly Property IsBlank As Boolean Implements IMicrogridNode.IsBlank
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Renames before adding. GenerateTempName derives a StringID from the current one, checked
  ''' against into.ThermalLoads, and only then is the load added with the given undos, so the
  ''' collection sees the final ID. into must not be Nothing, because it is dereferenced
  ''' immediately.
  ''' </summary>
  Public Overridable Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install
    Me.StringID = GenerateTempName(Of ThermalLoad)(Me.StringID, 1, into.ThermalLoads, True, False)
    into.ThermalLoads.Add(Me, undos)
  End Sub

  ''' <summary>
  ''' Thermal loads are endpoints and are never reported as path elements.
  ''' </summary>
  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Site installation goes through the shared InstallMicrogridEntity helper, using the label
  ''' "Thermal Load".
  ''' </summary>
  Public Overridable Sub Install(into As Site, Optional undos As IUndoPack = Nothing)  Implements ISiteEntity.Install
    InstallMicrogridEntity(Me, into, "Thermal Load", undos)
  End Sub

#End Region 'IMicrogridComponent

#Region "IComplexOptionHolder"

  ''' <summary>
  ''' Derived from ComplexOption, so each read repeats that search.
  ''' </summary>
  Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      Return Me.ComplexOption IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' Looks for this load in each MicrogridDesignOption's ThermalLoads through
  ''' FindMicrogridEntityComplexOption. Nothing means the load belongs to no design option.
  ''' </summary>
  Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      Return FindMicrogridEntityComplexOption(Of ThermalLoad)(Me, Function(mdo As MicrogridDesignOption) mdo.ThermalLoads)
    End Get
  End Property

#End Region 'IComplexOptionHolder

#Region "ILoadDataContainer"    'Old loadlist

#Region "Members"

  ''' <summary>
  ''' Stops me_CausesDataListResize from resizing. Cached load statistics are still cleared while
  ''' resizing is suspended.
  ''' </summary>
  Public Sub SuspendDataResizing() Implements ILoadContainer.SuspendDataResizing
    _resizeSuspended = True
  End Sub
  ''' <summary>
  ''' Clears the flag. When executeResize is True, it calls the resize handler directly with a new
  ''' UndoPackEventArgs built from an empty string, not with any caller's undo pack.
  ''' </summary>
  Public Sub ResumeDataResizing(Optional ByVal executeResize As Boolean = False) Implements ILoadContainer.ResumeDataResizing
    _resizeSuspended = False
    If executeResize Then me_CausesDataListResize(Me, New UndoPackEventArgs(""))
  End Sub

  'Setting data period and intervals.

  Public ReadOnly Property DataResizingSuspended As Boolean Implements ILoadContainer.DataResizingSuspended
    Get
      Return _resizeSuspended
    End Get
  End Property

#Region "Interval Management"

#Region "Interval"

  ''' <summary>
  ''' The plain setter delegates to the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property Interval As Integer Implements ILoadContainer.Interval
    Get
      Interval = _interval
    End Get
    Set(value As Integer)
      Me.Interval(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Unlike Location and StartDay, this setter has no same-value check and no range check; a zero
  ''' or negative value is stored and only reported later by TestInterval. ChangedIntervalEvent is
  ''' passed along, and its handler me_CausesDataListResize resizes the data.
  ''' </summary>
  Public WriteOnly Property Interval(undos As IUndoPack) As Integer Implements ILoadContainer.Interval
    Set(ByVal value As Integer)
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, StringID, INTERVAL_TAG, _interval, value,
                                                                            ChangingIntervalEvent, AfterChangingIntervalEvent,
                                                                            ChangedIntervalEvent,
                                                                            ChangeIntervalCanceledEvent,
                                                                            Sub(s As String)
                                                                              RaisePropertyChanged(s)
                                                                            End Sub,
                                                                            INTERVAL_PROP, NameOf(interval) & " change",
                                                                            Common.Entities.UtilFuncs.BuildChangeDescription(INTERVAL_TAG, Me,
                                                                                                   _interval, value),
                                                                            undos)
    End Set
  End Property

  ''' <summary>
  ''' Validates the stored interval through the overridable TestInterval.
  ''' </summary>
  Public Overridable Function CheckInterval(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckInterval
    Return TestInterval(_interval, errLog)
  End Function

  ''' <summary>
  ''' Packs interval and units into a TimeAccumulation, for example (1.0, YEARS) with the field
  ''' defaults.
  ''' </summary>
  Public ReadOnly Property IntervalAccumulation As Time.TimeAccumulation Implements ILoadContainer.IntervalAccumulation
    Get
      IntervalAccumulation = New Time.TimeAccumulation(CDbl(_interval), _intervalUnits)
    End Get
  End Property

#End Region

  Public Overridable Function CheckHasLoadConfigurations(Optional errLog As Log = Nothing) As Log _
    Implements ILoadContainer.CheckHasLoadConfigurations
    Return ValidateLog(errLog) 'Base declaration has no requirements.
  End Function

  Public Overridable Function CheckLoadConfigurations(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckLoadConfigurations
    Return ValidateLog(errLog) 'Base declaration has no requirements.
  End Function

  ''' <summary>
  ''' Overrides the base tier check with one that adds no entries, so this method never reports a
  ''' missing tier.
  ''' </summary>
  Public Overrides Function CheckHasLoadTier(Optional errLog As Log = Nothing) As Log
    Return ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' Rejects zero and negative values. For example, potential 0 adds NEGATIVE_INTERVAL, with this
  ''' load's type-and-ID text as {0} and its site's as {1}; the owner text is read from Me.Site.
  ''' </summary>
  Public Overridable Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestInterval
    ValidateLog(errLog)
    If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_INTERVAL, errLog, Me, Driver.LogEntryRegistry,
                                                FirstCharUpper(GetTypeAndIDString()),
                                                FirstCharUpper(Me.Site.GetTypeAndIDString()))
    Return errLog
  End Function

  ''' <summary>
  ''' The plain setter delegates to the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property IntervalUnits As Time.TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Get
      IntervalUnits = _intervalUnits
    End Get
    Set(ByVal value As Time.TimeAccumulation.Units)
      Me.IntervalUnits(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Stores any unit, with no same-value or allowed-unit check. Units outside
  ''' ALLOWED_INTERVAL_UNITS are reported later by CheckIntervalUnits. ChangedIntervalUnitsEvent is
  ''' passed along, so a completed change triggers the data resize.
  ''' </summary>
  Public WriteOnly Property IntervalUnits(undos As IUndoPack) As Time.TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Set(ByVal value As Time.TimeAccumulation.Units)
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Units)(Me, StringID, INT_UNITS_TAG, _intervalUnits, value,
                                                                          ChangingIntervalUnitsEvent,
                                                                          AfterChangingIntervalUnitsEvent,
                                                                          ChangedIntervalUnitsEvent,
                                                                          ChangeIntervalUnitsCanceledEvent,
                                                                          Sub(s As String)
                                                                            RaisePropertyChanged(s)
                                                                          End Sub,
                                                                          INTERVAL_UNITS_PROP,
                                                                          "interval units change",
                                                                          Common.Entities.UtilFuncs.BuildChangeDescription("Interval Units", Me,
                                                                                                 _intervalUnits, value),
                                                                          undos)
    End Set
  End Property

  ''' <summary>
  ''' Membership test against ALLOWED_INTERVAL_UNITS. For example, MONTHS is not in that list and
  ''' produces INVALID_INTERVAL_UNITS, with the unit's name as {2}.
  ''' </summary>
  Public Overridable Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckIntervalUnits
    ValidateLog(errLog)
    If Not ALLOWED_INTERVAL_UNITS.Contains(Me._intervalUnits) Then _
      LOGENTMGR.AddEntryIf(ERRS.INVALID_INTERVAL_UNITS, errLog, Me, Driver.LogEntryRegistry,
                           FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(Me.Site.GetTypeAndIDString()),
                           _intervalUnits.ToString)
    Return errLog
  End Function

  ''' <summary>
  ''' Converts the interval into the requested units; for example, 1 DAYS requested in HOURS gives
  ''' 24.
  ''' </summary>
  Public ReadOnly Property IntervalInUnits(units As Time.TimeAccumulation.Units) As Double _
    Implements ILoadContainer.IntervalInUnits
    Get
      Return Time.TimeAccumulation.Convert(_intervalUnits, units, CDbl(_interval))
    End Get
  End Property

#End Region 'Interval Management

#Region "Period Management"

#Region "Period"

  ''' <summary>
  ''' The plain setter delegates to the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property Period As Integer Implements ILoadContainer.Period
    Get
      Period = _period
    End Get
    Set(ByVal value As Integer)
      Me.Period(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Same pattern as Interval: no same-value guard and no range check. ChangedPeriodEvent is passed
  ''' along, so a completed change triggers me_CausesDataListResize.
  ''' </summary>
  Public WriteOnly Property Period(undos As IUndoPack) As Integer Implements ILoadContainer.Period
    Set(ByVal value As Integer)
      UndoManager.ExecuteUndoablePropertyChange _
        (Of ILoadContainer, Integer)(Me, StringID, PERIOD_TAG, _period, value, ChangingPeriodEvent,
                                     AfterChangingPeriodEvent, ChangedPeriodEvent, ChangePeriodCanceledEvent,
                                     Sub(s As String)
                                       RaisePropertyChanged(s)
                                     End Sub, PERIOD_PROP,
                                     NameOf(period) & " change",
                                     Common.Entities.UtilFuncs.BuildChangeDescription(PERIOD_TAG, Me, _period, value), undos)
    End Set
  End Property

  ''' <summary>
  ''' Validates the stored period through the overridable TestPeriod.
  ''' </summary>
  Public Overridable Function CheckPeriod(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriod
    Return TestPeriod(_period, errLog)
  End Function

  ''' <summary>
  ''' Zero or negative values add NEGATIVE_PERIOD. A positive period is also what keeps the division
  ''' in NumTimePeriods meaningful.
  ''' </summary>
  Public Overridable Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestPeriod
    ValidateLog(errLog)
    If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_PERIOD, errLog, Me, Driver.LogEntryRegistry,
                                                FirstCharUpper(GetTypeAndIDString()),
                                                FirstCharUpper(Me.Site.GetTypeAndIDString()))
    Return errLog
  End Function

#End Region

  ''' <summary>
  ''' The plain setter delegates to the undoable overload with a new, unnamed UndoPack.
  ''' </summary>
  Public Property PeriodUnits As Time.TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Get
      PeriodUnits = _periodUnits
    End Get
    Set(ByVal value As Time.TimeAccumulation.Units)
      Me.PeriodUnits(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Stores any unit as given; units outside ALLOWED_PERIOD_UNITS are reported later by
  ''' CheckPeriodUnits. ChangedPeriodUnitsEvent triggers the data resize.
  ''' </summary>
  Public WriteOnly Property PeriodUnits(undos As IUndoPack) As Time.TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Set(ByVal value As Time.TimeAccumulation.Units)
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Units)(Me, StringID, PER_UNITS_TAG, _periodUnits,
                                                                          value, ChangingPeriodUnitsEvent,
                                                                          AfterChangingPeriodUnitsEvent,
                                                                          ChangedPeriodUnitsEvent,
                                                                          ChangePeriodUnitsCanceledEvent,
                                                                          Sub(s As String)
                                                                            RaisePropertyChanged(s)
                                                                          End Sub,
                                                                          PERIOD_UNITS_PROP,
                                                                          "period units change",
                                                                          Common.Entities.UtilFuncs.BuildChangeDescription("Period Units", Me,
                                                                                                 _periodUnits, value),
                                                                          undos)
    End Set
  End Property

  ''' <summary>
  ''' Only MONTHS, DAYS and HOURS pass. For example, MINUTES is rejected here even though it is
  ''' allowed for the interval.
  ''' </summary>
  Public Overridable Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriodUnits
    ValidateLog(errLog)
    If Not ALLOWED_PERIOD_UNITS.Contains(Me._periodUnits) Then _
      LOGENTMGR.AddEntryIf(ERRS.INVALID_PERIOD_UNITS, errLog, Me, Driver.LogEntryRegistry,
                           FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(Me.Site.GetTypeAndIDString()),
                           _periodUnits.ToString)
    Return errLog
  End Function

  ''' <summary>
  ''' Converts the period into the requested units; for example, 15 MINUTES requested in HOURS gives
  ''' 0.25.
  ''' </summary>
  Public ReadOnly Property PeriodInUnits(units As Time.TimeAccumulation.Units) As Double _
    Implements ILoadContainer.PeriodInUnits
    Get
      Return Time.TimeAccumulation.Convert(_periodUnits, units, CDbl(_period))
    End Get
  End Property

  ''' <summary>
  ''' Period and its units as one TimeAccumulation, mirroring IntervalAccumulation.
  ''' </summary>
  Public ReadOnly Property PeriodAccumulation As Time.TimeAccumulation Implements ILoadContainer.PeriodAccumulation
    Get
      PeriodAccumulation = New Time.TimeAccumulation(CDbl(_period), _periodUnits)
    End Get
  End Property

#End Region 'Period Management

  ''' <summary>
  ''' Sample count: the interval divided by the period, after both are converted to inUnits (HOURS
  ''' by default). For example, interval 1 DAYS and period 15 MINUTES give 24 / 0.25 = 96. CInt
  ''' rounds a fractional quotient to the nearest integer, with halves going to even: 1 HOURS over 7
  ''' MINUTES is 8.57, which gives 9.
  ''' </summary>
  Public ReadOnly Property NumTimePeriods(Optional inUnits As Time.TimeAccumulation.Units = Units.HOURS) As Integer _
    Implements ILoadContainer.NumTimePeriods
    Get
      Dim i As Double = Time.TimeAccumulation.Convert(_intervalUnits, inUnits, CDbl(_interval))
      Dim p As Double = Time.TimeAccumulation.Convert(_periodUnits, inUnits, CDbl(_period))
      Return CInt(i / p)
    End Get
  End Property

#Region "Validation"

  ''' <summary>
  ''' A load counts as owned if it sits in a complex design option, or if its Microgrid's
  ''' ThermalLoads contains its GUID. Setting Microgrid alone does not satisfy this;
  ''' Install(Microgrid) is what adds the load to that collection.
  ''' </summary>
  Public Overridable Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
    ValidateLog(errLog)
    If IsInComplexOption Then Return errLog
    If Me.Microgrid IsNot Nothing AndAlso Me.Microgrid.ThermalLoads.ContainsKey(Me.GUID) Then Return errLog
    LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  ''' <summary>
  ''' Runs the base checks first, then every start-day, timing, configuration and ownership check
  ''' into the same log. All problems are collected instead of stopping at the first one.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    CheckStartDay(errLog)
    CheckInterval(errLog)
    CheckIntervalUnits(errLog)
    CheckPeriod(errLog)
    CheckPeriodUnits(errLog)
    CheckHasLoadConfigurations(errLog)
    CheckIsOwned(errLog)
    Return CheckLoadConfigurations(errLog)
  End Function

#End Region 'Validation

#Region "Cloning"

  ''' <summary>
  ''' The copy keeps the source's microgrid, through the copy constructor.
  ''' </summary>
  Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New ThermalLoad(Me, copyUID)
  End Function

  ''' <summary>
  ''' Copies onto another microgrid; the copy's site is taken from forMG.
  ''' </summary>
  Public Overridable Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity _
    Implements IMicrogridEntity.Clone
    Return New ThermalLoad(Me, forMG, copyUID)
  End Function

  ''' <summary>
  ''' Always throws, because a copy needs a microgrid; callers must use the Microgrid overload
  ''' instead.
  ''' </summary>
  Public Overridable Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity _
    Implements ISiteEntity.Clone
    Throw New ApplicationError("Cannot copy a thermal load without a microgrid reference.")
  End Function

#End Region 'Cloning

#Region "INullable"

  ''' <summary>
  ''' A thermal load is never a null placeholder; CanBeNull, IsNull and NullStatus all return fixed
  ''' values that agree on this.
  ''' </summary>
  Public Overridable ReadOnly Property CanBeNull As Boolean Implements INullable.CanBeNull
    Get
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property IsNull As Boolean Implements INullable.IsNull
    Get
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property NullStatus As INullable.NullStatusEnum Implements INullable.NullStatus
    Get
      Return INullable.NullStatusEnum.CannotBeNull
    End Get
  End Property

#End Region 'INullable

#Region "Value Access and Modification"

  ''' <summary>
  ''' Changes all four timing settings as one operation. A missing pack is replaced with a named
  ''' one, so the four changes undo together. Notifications and resizing are suspended because each
  ''' assignment would otherwise resize the data: going from 1 YEARS/1 HOURS to 1 DAYS/15 MINUTES
  ''' would pass through sizes 24 and 2 before reaching 96. The Finally block resumes both even if a
  ''' setter throws.
  ''' </summary>
  Public Sub SetPeriodAndInterval(period As Integer, periodUnits As Time.TimeAccumulation.Units, interval As Integer, intervalUnits As Time.TimeAccumulation.Units, Optional undos As IUndoPack = Nothing, Optional fireResizeAtEnd As Boolean = True) Implements ILoadContainer.SetPeriodAndInterval
    If undos Is Nothing Then undos = New UndoPack("Change the interval and period settings of " & Me.GetTypeAndIDString)
    SuspendPropertyChangeEvents()
    SuspendDataResizing()
    Try
      Me.Interval(undos) = interval
      Me.IntervalUnits(undos) = intervalUnits
      Me.Period(undos) = period
      Me.PeriodUnits(undos) = periodUnits
    Finally
      ' Re-enables notifications for exactly the four tags set above. fireResizeAtEnd decides
      ' whether the single final resize runs.
      ResumePropertyChangeEvents(INTERVAL_TAG, INT_UNITS_TAG, PERIOD_TAG, PER_UNITS_TAG)
      ResumeDataResizing(fireResizeAtEnd)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the single data set from parsed CSV rows by passing 0 to the base overload.
  ''' </summary>
  Public Overridable Overloads Sub PopulateDataFromList(csvData As Common.Collections.IList(Of Common.Collections.IList(Of Double))) _
    Implements ILoadContainer.PopulateDataFromList
    MyBase.PopulateDataFromList(csvData, 0)
  End Sub

  ''' <summary>
  ''' True only when all four settings match field by field. Equal spans in different units, such as
  ''' 1 DAYS against 24 HOURS, count as different.
  ''' </summary>
  Public Function TestSynchronicity(stlc As StoredTimePeriodDataSet) As Boolean Implements ILoadContainer.TestSynchronicity
    Return Interval = stlc.Interval AndAlso IntervalUnits = stlc.IntervalUnits AndAlso Period = stlc.Period AndAlso PeriodUnits = stlc.PeriodUnits
  End Function

  Public ReadOnly Property AllowedPeriodUnits As System.Collections.Generic.IEnumerable(Of Time.TimeAccumulation.Units) _
    Implements ILoadContainer.AllowedPeriodUnits
    Get
      Return ALLOWED_PERIOD_UNITS
    End Get
  End Property

  Public ReadOnly Property AllowedIntervalUnits As System.Collections.Generic.IEnumerable(Of Time.TimeAccumulation.Units) _
    Implements ILoadContainer.AllowedIntervalUnits
    Get
      Return ALLOWED_INTERVAL_UNITS
    End Get
  End Property

  ''' <summary>
  ''' Adds the stored configuration's file path, if there is one, to into (or to a new set when into
  ''' is Nothing) and returns that set. Passing one set across many loads gathers their paths
  ''' without duplicates.
  ''' </summary>
  Public Function GatherAllStoredLoadPaths(Optional into As Common.Collections.HashSet(Of String) = Nothing) As Common.Collections.HashSet(Of String) _
    Implements ILoadContainer.GatherAllStoredLoadPaths
    If into Is Nothing Then into = New Common.Collections.HashSet(Of String)(3)
    If StoredConfiguration IsNot Nothing Then into.Add(StoredConfiguration.FilePath)
    Return into
  End Function

#End Region 'Value Access and Modification

#End Region 'Members

#Region "Listener Functions"

#Region "Data Size Settings"

  ''' <summary>
  ''' Handles all four Changed timing events. Cached statistics are cleared first, even while
  ''' resizing is suspended, and the resize itself then waits. Each data set (only this load) is
  ''' resized to NumTimePeriods() in hours, filling new slots with 0.0. The new list is assigned
  ''' through the undo-aware LoadDataList(args.UndoPack).
  ''' </summary>
  Private Sub me_CausesDataListResize(sender As ILoadContainer, args As UndoPackEventArgs) _
    Handles Me.ChangedInterval, Me.ChangedIntervalUnits, Me.ChangedPeriod, Me.ChangedPeriodUnits
    ClearLoadStatCache()
    If _resizeSuspended Then Return
    For Each ldt As LoadDataWithTier In LoadDataSets
      ldt.LoadDataList(args.UndoPack) = ldt.ResizeDataList(NumTimePeriods(), 0.0)
    Next
  End Sub

#End Region 'Data Size Settings

  '''<summary>Cancels the addition of a data set if the max number of data sets has been reached.</summary>
  Private Sub me_AddingLoadDataSet(sender As ILoadContainer, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles Me.AddingLoadDataSet
    ' LoadDataSets is built around this load alone and MaxDataSets is 1, so an attempt to add
    ' another data set is canceled with an error-level reason.
    If LoadDataSets.Count >= MaxDataSets Then _
      args.CancelWithReason(FirstCharUpper(GetTypeAndIDString()) & " already has the maximum allowable number of data sets (" &
                            MaxDataSets.ToString & ").", LogCategories.Error)
  End Sub

#End Region 'Listener Functions

#End Region 'ILoadDataContainer Implementation

#Region "Construction"

  ''' <summary>
  ''' Shared field initializers, including ALLOWED_INTERVAL_UNITS and ALLOWED_PERIOD_UNITS, run
  ''' before this body, so both lists are filled when the messages below read them. Each prototype
  ''' pairs a format string with help text and one description per placeholder.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NEGATIVE_INTERVAL) = MakePrototype(LogCategories.Error,
                                                                 "{0} of {1} cannot have a zero or negative data interval.",
                                                                 "The data interval must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
                                                                 {"The type and name of this thermal load.",
                                                                  "The type and name of the owner of this thermal load."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_PERIOD) = MakePrototype(LogCategories.Error,
                                                               "{0} of {1} cannot have a zero or negative data period.",
                                                               "The data period must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
                                                               {"The type and name of this thermal load.",
                                                                "The type and name of the owner of this thermal load."})

    ' Joins the allowed unit names with ", ", which gives "DAYS, HOURS, MINUTES, SECONDS, YEARS"
    ' in list order. Starting at item 0 relies on the list not being empty.
    Dim intervalUnitList As String = ALLOWED_INTERVAL_UNITS(0).ToString
    Dim periodUnitList As String
    For i As Integer = 1 To ALLOWED_INTERVAL_UNITS.Count - 1
      intervalUnitList = intervalUnitList & ", " & ALLOWED_INTERVAL_UNITS(i).ToString
    Next
    ' Besides {0} and {1}, the format has a {2} placeholder that CheckIntervalUnits fills with the
    ' offending unit's name.
    LOGENTMGR.Prototype(ERRS.INVALID_INTERVAL_UNITS) = MakePrototype(LogCategories.Error,
                                                                      "{0} of {1} has invalid interval units assigned {2}.",
                                                                      "The data interval time units must be chosen from the list of allowable units.  They are: " & intervalUnitList & ".",
                                                                      {"The type and name of this thermal load.",
                                                                       "The type and name of the owner of this thermal load."})

    ' The same join for the period list, which gives "MONTHS, DAYS, HOURS".
    periodUnitList = ALLOWED_PERIOD_UNITS(0).ToString
    For i As Integer = 1 To ALLOWED_PERIOD_UNITS.Count - 1
      periodUnitList = periodUnitList & ", " & ALLOWED_PERIOD_UNITS(i).ToString
    Next
    LOGENTMGR.Prototype(ERRS.INVALID_PERIOD_UNITS) = MakePrototype(LogCategories.Error,
                                                                    "{0} of {1} has invalid period units assigned {2}.",
                                                                    "The data period time units must be chosen from the list of allowable units.  They are: " & periodUnitList & ".",
                                                                    {"The type and name of this thermal load.",
                                                                     "The type and name of the owner of this thermal load."})

    ' A single placeholder: CheckIsOwned passes only this load's type-and-ID text.
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error,
                                                       "{0} is not part of a microgrid or a microgrid design option.",
                                                       "This can happen when a thermal load is created but not explicitly added to a microgrid or microgrid design option.",
                                                       {"The type and name of the this thermal load."})
    LOGENTMGR.AssertEntityType(GetType(ThermalLoad))
  End Sub

  ''' <summary>
  ''' Creates an unnamed load for the given microgrid.
  ''' </summary>
  Public Sub New(forMg As Microgrid)
    Me.New(forMg, String.Empty)
  End Sub
  ''' <summary>
  ''' Starts from the base with the name, 0 and 0.0. It then sets the owners directly, with no undo
  ''' and no events, and sizes the data from the default timing fields. forMG may be Nothing, which
  ''' leaves both Microgrid and Site empty.
  ''' </summary>
  Public Sub New(forMG As Microgrid, name As String)
    MyBase.New(name, 0, 0.0)

    ResetOwner(Me)
    Me.myMicrogrid = forMG
    Me.mySite = forMG?.Site
    ' Sizes the data list from the default settings of a 1-year interval and a 1-hour period.
    ResizeDataList(Me.NumTimePeriods(), 0.0)
  End Sub
  ''' <summary>
  ''' Copies the load for the same microgrid as the source.
  ''' </summary>
  Public Sub New(copy As ThermalLoad, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub
  ''' <summary>
  ''' Copies the base first, then takes the owners from forMG and copies the six own fields. This
  ''' constructor makes no ResizeDataList call.
  ''' </summary>
  Public Sub New(copy As ThermalLoad, forMG As Microgrid, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    Me.myMicrogrid = forMG
    Me.mySite = forMG?.Site
    Me._interval = copy._interval
    Me._intervalUnits = copy._intervalUnits
    Me._period = copy._period
    Me._periodUnits = copy._periodUnits
    Me._startDay = copy._startDay
    Me._loc = copy._loc
    ResetOwner(Me)
  End Sub

#End Region 'Construction

#Region "IEquatable(ThermalLoad) Implementation"

  ''' <summary>
  ''' Value equality through the = operator; any object that is not a ThermalLoad is unequal.
  ''' </summary>
  Public Overloads Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As ThermalLoad = TryCast(obj, ThermalLoad)
    If other Is Nothing Then Return False
    Return Me = other
  End Function
  ''' <summary>
  ''' The base decides using idMap; then interval, its units, period, its units, location and start
  ''' day must all match. Microgrid and Site are not compared.
  ''' </summary>
  Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim oLs As ThermalLoad = TryCast(other, ThermalLoad)
    If oLs Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False

    If Not oLs._interval = _interval Then Return False
    If Not oLs._intervalUnits = _intervalUnits Then Return False
    If Not oLs._period = _period Then Return False
    If Not oLs._periodUnits = _periodUnits Then Return False
    If Not oLs._loc = _loc Then Return False
    If Not oLs._startDay = _startDay Then Return False

    Return True
  End Function
  ''' <summary>
  ''' The same six field checks as the ID-mapped Equals, with the base part delegated to
  ''' MyBase.NonGUIDEquals instead of an ID map.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.NonGUIDEquals
    If other Is Me Then Return True
    Dim oLs As ThermalLoad = TryCast(other, ThermalLoad)
    If oLs Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False

    If Not oLs._interval = _interval Then Return False
    If Not oLs._intervalUnits = _intervalUnits Then Return False
    If Not oLs._period = _period Then Return False
    If Not oLs._periodUnits = _periodUnits Then Return False
    If Not oLs._loc = _loc Then Return False
    If Not oLs._startDay = _startDay Then Return False

    Return True
  End Function

#End Region 'IEquatable(ThermalLoad) Implementation

  ''' <summary>
  ''' Reference-identical operands are equal, which includes two Nothing values. Otherwise the
  ''' base-class operator compares the inherited data, then the six own fields must match; owners
  ''' are ignored.
  ''' </summary>
  Public Overloads Shared Operator =(ByVal o1 As ThermalLoad, ByVal o2 As ThermalLoad) As Boolean
    If o1 Is o2 Then Return True
    If Not CType(o1, LoadDataWithTier) = CType(o2, LoadDataWithTier) Then Return False
    If Not o1._interval = o2._interval Then Return False
    If Not o1._intervalUnits = o2._intervalUnits Then Return False
    If Not o1._period = o2._period Then Return False
    If Not o1._periodUnits = o2._periodUnits Then Return False
    If Not o1._loc = o2._loc Then Return False
    If Not o1._startDay = o2._startDay Then Return False
    Return True
  End Operator
  ''' <summary>
  ''' Defined in terms of =, so the two operators always agree.
  ''' </summary>
  Public Overloads Shared Operator <>(ByVal o1 As ThermalLoad, ByVal o2 As ThermalLoad) As Boolean
    Return Not (o1 = o2)
  End Operator

#Region "ICustomSerializing Implementation"

  ''' <summary>
  ''' Writes base data first, then the start day as a byte and the location as an object. The four
  ''' timing fields are written only when there is no stored configuration. Deserialize reads in the
  ''' same order under the same condition, so the two methods must change together.
  ''' </summary>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As System.Version,
                                      Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddByte(START_DAY_TAG, CByte(_startDay))
    into.AddObject(LOC_TAG, _loc)
    If StoredConfiguration IsNot Nothing Then Return errLog 'Only keep data for non-stored loads in the file.
    into.AddInt32(INTERVAL_TAG, _interval)
    into.AddByte(INT_UNITS_TAG, CByte(_intervalUnits))
    into.AddInt32(PERIOD_TAG, _period)
    into.AddByte(PER_UNITS_TAG, CByte(_periodUnits))
    Return errLog
  End Function
  ''' <summary>
  ''' Reads in the same order as Serialize. Missing keys fall back to Monday and (-1, -1); for loads
  ''' without a stored configuration, missing timing keys fall back to interval 1 YEARS and period
  ''' 15 DAYS.
  ''' </summary>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    _startDay =
      CType(ExtractByte(from, START_DAY_TAG, CByte(DayTypeEnum.Monday), errLog, StringID,
                        GetEnumDisplayValue(Of DayTypeEnum)(DayTypeEnum.Monday, "Name")), DayTypeEnum)
    _loc = ExtractObject(Of PointF)(from, LOC_TAG, New PointF(-1, -1), errLog, StringID, "Unspecified")

    ' With a stored configuration, the timing fields keep their current values, since Serialize
    ' wrote none for such a load.
    If StoredConfiguration IsNot Nothing Then Return errLog
    _interval = ExtractInt32(from, INTERVAL_TAG, 1, errLog, StringID, "")
    _intervalUnits = CType(ExtractByte(from, INT_UNITS_TAG, CByte(Units.YEARS), errLog, StringID, ""), Units)
    _period = ExtractInt32(from, PERIOD_TAG, 15, errLog, StringID, "")
    _periodUnits = CType(ExtractByte(from, PER_UNITS_TAG, CByte(Units.DAYS), errLog, StringID, ""), Units)
    Return errLog
  End Function

  ''' <summary>
  ''' Writes directly, with no undo and no events. Location's undoable setter uses this method as
  ''' its apply step.
  ''' </summary>
  Protected Sub ResetLocation(toVal As PointF)
    Me._loc = toVal
  End Sub
  Protected Sub ResetStartDay(toVal As DayTypeEnum)
    Me._startDay = toVal
  End Sub

#End Region 'ICustomSerializing Implementation

#Region "Value Validation Messages"

  ''' <summary>
  ''' Keys for LOGENTMGR's prototypes; each Check or Test method adds entries under one of these.
  ''' </summary>
  Private Enum ERRS
    NEGATIVE_INTERVAL
    NEGATIVE_PERIOD
    INVALID_INTERVAL_UNITS
    INVALID_PERIOD_UNITS
    UNOWNED
  End Enum

  ''' <summary>
  ''' An undo pack that replays its steps with the ChangedLoadDataList handler detached, so undo and
  ''' redo do not re-enter me_ChangedLoadDataList, and reattaches the handler afterwards.
  ''' </summary>
  Private Class DetachedLoadDataReset
    Inherits UndoPack

    Private _thermLoad As ThermalLoad

    ''' <summary>
    ''' Detaches the handler, undoes through the base pack, reattaches the handler and returns the
    ''' base result.
    ''' </summary>
    Public Overrides Function Undo() As Boolean
      RemoveHandler _thermLoad.ChangedLoadDataList, AddressOf _thermLoad.me_ChangedLoadDataList
      Dim ret As Boolean = MyBase.Undo
      AddHandler _thermLoad.ChangedLoadDataList, AddressOf _thermLoad.me_ChangedLoadDataList
      Return ret
    End Function

    ''' <summary>
    ''' Same detach-and-reattach sequence around the base Redo.
    ''' </summary>
    Public Overrides Function Redo() As Boolean
      RemoveHandler _thermLoad.ChangedLoadDataList, AddressOf _thermLoad.me_ChangedLoadDataList
      Dim ret As Boolean = MyBase.Redo
      AddHandler _thermLoad.ChangedLoadDataList, AddressOf _thermLoad.me_ChangedLoadDataList
      Return ret
    End Function

    ''' <summary>
    ''' Starts an unnamed pack bound to the load whose handler it toggles.
    ''' </summary>
    Public Sub New(thermLoad As ThermalLoad)
      MyBase.New("")
      _thermLoad = thermLoad
    End Sub

  End Class

#End Region 'Value Validation Messages

#End Region 'Class Fields and Properties

End Class
