' Provides a water junction's elevation, emitter coefficient, demand statistics and demand-timing
' settings: interval, period, their units and start day. Each editable value has a plain property
' whose setter wraps the value in a new empty-named UndoPack. It then forwards to an indexed
' write-only overload that routes the change through UndoManager.ExecuteUndoablePropertyChange.
' Demand statistics come from ComputeLoadStats over the myDemands collection, and the all-tier
' results are memoized in _mlStatCache and _lStatCache. Unit conversions take the owning network's
' unit system as the default source. The Check and Test functions report problems by adding
' entries to a log, not by throwing.
Imports MDT
Imports MELVARIA.ExtensionMethods
Imports Common.IDHandling
Imports Common.Collections
Imports Common.Distributions
Imports Common.Numeric
Imports Common.Units.Managed
Imports Common.Databinding
Imports Common.Events
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util.UtilFuncs
Imports Common.Entities.UtilFuncs
Imports Common.Logging.UtilFuncs
Imports Common.Reflection
Imports Common.Time
Imports Common.Logging

Namespace Global.MDT
  Partial Public Class WaterJunction
    Inherits WaterNodeEntity
    Implements IElevated
    Implements ILoadContainer
    Implements IGridComponent

#Region "Property Changed Methods"

    ''' <summary>
    ''' Adds this junction's entries to the property tree after the base class's entries. Every
    ''' demand figure uses one style built from DemandUnits, so all values show in the network's
    ''' demand unit.
    ''' </summary>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
      MyBase.LoadPropertyEntries(pe, sr)
      Dim lu As Unit = DemandUnits
      Dim lStg As PropertyStyle = PropertyEntry.MakeStyle(lu)

      'Load Demand Data
      If LoadDataSets.Count > 1 Then
        ' Aggregate statistics appear only when there are two or more data sets. The tuple is read
        ' as First = min, Second = average, Third = max, and comes from the cached
        ' MultipliedDemandValues.
        Dim myDemandForAllTiers = MultipliedDemandValues
        With pe.AddSubProperty("Aggregated Demands", , "Demand",
                               "Statistics for demands of all tiers aggregated into a single profile.")
          .AddSubProperty("Min", myDemandForAllTiers.First, , , lStg)
          .AddSubProperty("Average", myDemandForAllTiers.Second, , , lStg)
          .AddSubProperty("Max", myDemandForAllTiers.Third, , , lStg)
        End With
      End If

      ' Interval and period appear only when at least one data set exists. Both go under the "Data
      ' Samples" category, each styled with its own time unit.
      If LoadDataSets.Count > 0 Then
        Dim lTStg As PropertyStyle = PropertyEntry.MakeStyle(IntervalUnits.ToString)
        pe.AddSubProperty(INTERVAL_TAG, Interval, "Data Samples", , lTStg)
        Dim pTStg As PropertyStyle = PropertyEntry.MakeStyle(PeriodUnits.ToString)
        pe.AddSubProperty(PERIOD_TAG, Period, "Data Samples", , pTStg)
      End If

      'Get a list of which tiers have more than one demand data series...these will receive special treatment
      Dim tDict As New UIDDictionary(Of LoadTier, Integer)(5)
      For Each demand As WaterDemand In LoadDataSets
        ' A demand without a tier is skipped completely: it is not counted and gets no property
        ' node of its own.
        If demand.LoadTier Is Nothing Then Continue For
        ' Counts demands per tier. For example, demands on tiers A, A, B leave tDict as {A: 2, B:
        ' 1}.
        If Not tDict.ContainsKey(demand.LoadTier) Then
          tDict.Add(demand.LoadTier, 1)
        Else
          tDict(demand.LoadTier) += 1
        End If

        ' Each tiered demand gets its own node, keyed by its StringID under "Demand", and
        ' GetDemandsProperties fills it in using the shared demand-unit style.
        Dim demandPE = pe.AddSubProperty(demand.StringID, , "Demand")
        GetDemandsProperties(demand, demandPE, lStg)
      Next

      ' Tiers with exactly one demand are first gathered into a list and then removed in a
      ' separate loop, so tDict is not changed while it is being enumerated.
      Dim defTiers As New List(Of LoadTier)(tDict.Count)
      For Each kvp As KeyValuePair(Of LoadTier, Integer) In tDict
        If kvp.Value = 1 Then defTiers.Add(kvp.Key)
      Next

      'Remove those with only one demand
      For Each tier As LoadTier In defTiers
        tDict.Remove(tier)
      Next
      ' Only tiers with two or more demands remain. In the A, A, B example, only A gets a
      ' Min/Average/Max node; B's single demand is shown only by its own node.
      If tDict.Count > 0 Then
        For Each tier As LoadTier In tDict.Keys
          Dim demandPE = pe.AddSubProperty(tier.StringID, , "Demand")
          ' The per-tier overload is not cached, so each tier's statistics are recomputed here on
          ' every call.
          Dim dv = MultipliedDemandValues(tier)
          demandPE.AddSubProperty("Min", dv.First, , , lStg)
          demandPE.AddSubProperty("Average", dv.Second, , , lStg)
          demandPE.AddSubProperty("Max", dv.Third, , , lStg)
        Next
      End If

    End Sub

#End Region '  Property Changed Methods

#Region "Properties"

    ''' <summary>
    ''' A junction is valid with as few as one connection.
    ''' </summary>
    Public Overrides ReadOnly Property MinConnections As Integer
      Get
        Return 1
      End Get
    End Property
#End Region

#Region "IElevated"

    ''' <summary>
    ''' Always False for a plain junction; the member is Overridable, so derived types can report
    ''' True.
    ''' </summary>
    Public Overridable ReadOnly Property IsTemporaryJunction As Boolean
      Get
        Return False
      End Get
    End Property

#End Region

#Region "Elevation"

    ''' <summary>
    ''' Each assignment through this setter creates its own empty-named UndoPack. To group an
    ''' elevation change with other edits, use the indexed overload with a shared pack.
    ''' </summary>
    Public Property Elevation As Double Implements IElevated.Elevation
      Get
        Return _elevation
      End Get
      Set(value As Double)
        Elevation(New UndoPack("")) = value
      End Set
    End Property

    Public WriteOnly Property Elevation(undos As IUndoPack) As Double Implements IElevated.Elevation
      Set(value As Double)
        ' Hands UndoManager the old and new values, the ResetElevation callback, the four
        ' change-lifecycle events, a property-changed raiser, and a description built from the old
        ' and new elevation.
        UndoManager.ExecuteUndoablePropertyChange(Me, Me, ELEV_TAG,
                                          _elevation,
                                          value,
                                          AddressOf ResetElevation,
                                          ChangingElevationEvent,
                                          AfterChangingElevationEvent,
                                          ChangedElevationEvent,
                                          ChangeElevationCanceledEvent,
                                          Sub(s As String) RaisePropertyChanged(s),
                                          ELEVATION_PROP,
                                          "elevation change",
                                          BuildChangeDescription(ELEV_TAG, Me, _elevation, value),
                                          undos)
      End Set
    End Property

    ''' <summary>
    ''' The display text is looked up from WaterJunction's type metadata by ELEV_TAG, so it needs no
    ''' instance.
    ''' </summary>
    Public Shared ReadOnly Property ElevationDescription As String
      Get
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), ELEV_TAG)
      End Get
    End Property

    ''' <summary>
    ''' Adds no entries; it only returns the log from ValidateLog, so any elevation value passes
    ''' this check.
    ''' </summary>
    Public Overridable Function CheckElevation(Optional errLog As Log = Nothing) As Log Implements IElevated.CheckElevation
      Return ValidateLog(errLog)
    End Function

    Public ReadOnly Property ElevationUnits As Unit Implements IElevated.ElevationUnits
      Get
        ' Elevation uses the length unit of the owning network's current unit system.
        Return Me.ElevationUnits(myWaterNet.UnitSystem)
      End Get
    End Property

    Public Shared ReadOnly Property ElevationUnits(fromSys As Common.Units.Managed.System) As Unit
      Get
        Return fromSys.Length
      End Get
    End Property

#End Region

#Region "IComplexOptionEntity"

    Public Overridable ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
      Get
        ' Runs the full complex-option lookup on every call, through ComplexOption.
        Return ComplexOption IsNot Nothing
      End Get
    End Property

    Public Overridable ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
      Get
        ' The lookup gets a selector that exposes each design option's Junctions collection, which
        ' is where this junction is searched for.
        Return UtilFuncs.FindWaterEntityComplexOption(Of WaterJunction)(Me, Function(wndo As WaterNetworkDesignOption) wndo.Junctions)
      End Get
    End Property

#End Region

#Region "ILoadContainer"

    Public ReadOnly Property HasDemand As Boolean
      Get
        ' Counts every entry in myDemands, including demands with no tier, which
        ' LoadPropertyEntries skips.
        Return myDemands.Count > 0
      End Get
    End Property

    Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean Implements ILoadContainer.HasLoadOfType
      Get
        ' Stops at the first demand that reports the tier; an empty demand collection gives False.
        For Each demand As WaterDemand In myDemands
          If demand.HasLoadOfType(tier) Then Return True
        Next
        Return False
      End Get
    End Property

#Region "Multiplied"

    ''' <summary>
    ''' Multiplier times minimum, average, and max demands
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultipliedDemandValues As Tuple(Of Double, Double, Double)
      Get
        ' Computed on first access and then returned from _mlStatCache for as long as that field
        ' is non-null.
        If _mlStatCache IsNot Nothing Then Return _mlStatCache
        _mlStatCache = ComputeLoadStats({Me})
        Return _mlStatCache
      End Get
    End Property

    Public ReadOnly Property MultipliedDemandValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
      Get
        ' The tier-specific statistics are not cached and are recomputed on every access.
        Return ComputeLoadStats({Me}, ofTier)
      End Get
    End Property

#End Region

#Region "Raw"

    Public ReadOnly Property LoadValues As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
      Get
        ' Cached separately in _lStatCache. Unlike MultipliedDemandValues, it passes a List(Of
        ' ILoadContainer) instead of an array to ComputeLoadStats.
        If _lStatCache IsNot Nothing Then Return _lStatCache
        _lStatCache = ComputeLoadStats(New List(Of ILoadContainer)(1) From {Me})
        Return _lStatCache
      End Get
    End Property

    Private ReadOnly Property LoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
      Get
        ' Private, but still satisfies the interface member. It makes the same ComputeLoadStats
        ' call as MultipliedDemandValues(ofTier) and is likewise uncached.
        Return ComputeLoadStats({Me}, ofTier)
      End Get
    End Property


#End Region

    Public ReadOnly Property DemandUnits As Unit
      Get
        Return DemandUnits(myWaterNet.UnitSystem)
      End Get
    End Property

    Public Shared ReadOnly Property DemandUnits(inSys As Common.Units.Managed.System) As Unit
      Get
        ' The demand unit is the unit the given system assigns to Driver.Units.Demand.
        Return inSys.UnitOf(Driver.Units.Demand)
      End Get
    End Property

    ''' <summary>
    ''' Converts elevation, then each demand, then the emitter coefficient, and records every change
    ''' in one undo pack. The source values are treated as being in fromSys, not necessarily the
    ''' network's current system.
    ''' </summary>
    Public Overloads Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System,
                                                   toSys As Common.Units.Managed.System,
                                                   Optional undos As IUndoPack = Nothing)
      ' When no pack is supplied, the default one is named after both unit systems.
      If undos Is Nothing Then undos = New UndoPack("Convert all units from system " & fromSys.ToString &
                                                    " to system " & toSys.ToString & ".")
      ' Computes the converted value from the current Elevation first, then assigns it through the
      ' undoable overload so the change is recorded in undos.
      Elevation(undos) = ConvertElevation(fromSys, toSys)

      For Each demand As WaterDemand In myDemands
        demand.ConvertAllUnits(fromSys, toSys, undos)
      Next

      EmitterCoefficient(undos) = ConvertEmitterCoefficient(fromSys, toSys)

    End Sub

#Region "Elevation Unit Conversion"

    ''' <summary>
    ''' Convert the elevation to the units of toSys.
    ''' </summary>
    ''' <param name="toSys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ConvertElevation(toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
      ' Takes the network's current unit system as the source.
      Return ConvertElevation(myWaterNet.UnitSystem, toSys)
    End Function

    ''' <summary>
    ''' Convert the Elevation from the units of the fromSys to the units of the toSys.
    ''' </summary>
    ''' <param name="fromSys"></param>
    ''' <param name="toSys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ConvertElevation(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double _
      Implements IElevated.ConvertElevation
      ' Reads the current Elevation and converts it with the shared static routine.
      Return ConvertElevationValue(Elevation, fromSys, toSys)
    End Function

    ''' <summary>
    ''' Converts a value from the fromSys's units of elevation to the toSys's units of elevation.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="fromSys"></param>
    ''' <param name="toSys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ConvertElevationValue(value As Double,
                                                           fromSys As Common.Units.Managed.System,
                                                           toSys As Common.Units.Managed.System) As Double
      ' The selector picks each system's length unit, so the conversion goes from one system's
      ' length unit to the other's.
      Return ConvertValue(value, fromSys, toSys, Function(s As Common.Units.Managed.System) s.Length, 6)
    End Function

#End Region

#End Region

#Region "Methods"

#Region "IHasLoadData"

    Public Sub SuspendDataResizing() Implements ILoadContainer.SuspendDataResizing
      ' Only sets the flag; no resize happens here.
      _resizeSuspended = True
    End Sub

    Public Sub ResumeDataResizing(Optional executeResize As Boolean = False) Implements ILoadContainer.ResumeDataResizing
      ' The flag is a simple Boolean, not a counter: one Resume clears it however many Suspend
      ' calls came before. When executeResize is True, the resize handler runs right away with an
      ' empty-named pack.
      _resizeSuspended = False
      If executeResize Then me_CausesDataListResize(Me, New UndoPackEventArgs(""))
    End Sub

    Public ReadOnly Property DataResizingSuspended As Boolean Implements ILoadContainer.DataResizingSuspended
      Get
        Return _resizeSuspended
      End Get
    End Property

#Region "Interval"

    ''' <summary>
    ''' Gets or sets the time interval that the data will cover.
    ''' </summary>
    ''' <value>The Interval.</value>
    ''' <remarks></remarks>
    Public Property Interval As Integer Implements ILoadContainer.Interval
      Get
        Return _interval
      End Get
      Set(value As Integer)
        ' Same pattern as Elevation: each assignment here gets its own empty-named pack.
        Interval(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed Methods"

    Public WriteOnly Property Interval(undos As IUndoPack) As Integer Implements ILoadContainer.Interval
      Set(value As Integer)
        ' Unlike Elevation, this passes the literal "Water Junction" as the second argument and
        ' has no reset callback.
        UndoManager.ExecuteUndoablePropertyChange(Me, "Water Junction", INTERVAL_TAG,
                                                  _interval,
                                                  value,
                                                  ChangingIntervalEvent,
                                                  AfterChangingIntervalEvent,
                                                  ChangedIntervalEvent,
                                                  ChangeIntervalCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  INTERVAL_PROP,
                                                  "interval change",
                                                  BuildChangeDescription(INTERVAL_TAG, Me, _interval, value),
                                                  undos)
      End Set
    End Property
#End Region '  Property Changed Methods

    Public Shared ReadOnly Property IntervalDescription As String
      Get
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), INTERVAL_TAG)
      End Get
    End Property

    Public Overridable Function CheckInterval(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckInterval
      ' Checks the stored value through TestInterval, so stored and candidate values follow the
      ' same rule.
      Return TestInterval(_interval, errLog)
    End Function

    Public Overridable Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestInterval
      ' Any value of zero or less adds a NEGATIVE_INTERVAL entry naming the junction and its site;
      ' for example, 0 is reported and 15 is not. The log is returned either way.
      errLog = ValidateLog(errLog)
      If potential <= 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_INTERVAL,
                             errLog, Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             FirstCharUpper(Site.GetTypeAndIDString))
      Return errLog
    End Function

#End Region '  Interval

#Region "IntervalUnits"

    Public Property IntervalUnits As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
      Get
        Return _intervalUnits
      End Get
      Set(value As TimeAccumulation.Units)
        IntervalUnits(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed"

    Public WriteOnly Property IntervalUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
      Set(value As TimeAccumulation.Units)
        ' The change description uses the literal label "Interval Units" rather than the tag.
        UndoManager.ExecuteUndoablePropertyChange(Me, "Water Junction", INT_UNITS_TAG,
                                                  _intervalUnits,
                                                  value,
                                                  ChangingIntervalUnitsEvent,
                                                  AfterChangingIntervalUnitsEvent,
                                                  ChangedIntervalUnitsEvent,
                                                  ChangeIntervalUnitsCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  INTERVAL_UNITS_PROP,
                                                  "interval units change",
                                                  BuildChangeDescription("Interval Units", Me, _intervalUnits, value),
                                                  undos)
      End Set
    End Property

#End Region '  Property Changed Methods

    Public Shared ReadOnly Property IntervalUnitsDescription As String
      Get
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), INT_UNITS_TAG)
      End Get
    End Property

    Public Overridable Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckIntervalUnits
      errLog = ValidateLog(errLog)
      ' A unit not in ALLOWED_INTERVAL_UNITS is logged, and the offending unit's name is added to
      ' the entry.
      If Not ALLOWED_INTERVAL_UNITS.Contains(_intervalUnits) Then _
        LOGENTMGR.AddEntryIf(ERRS.INVALID_INTERVAL_UNITS,
                             errLog, Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             FirstCharUpper(Site.GetTypeAndIDString),
                             _intervalUnits.ToString)
      Return errLog
    End Function

    Public ReadOnly Property IntervalInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.IntervalInUnits
      Get
        ' Converts the stored interval from its stored units into the requested units on every
        ' read.
        Return TimeAccumulation.Convert(_intervalUnits, units, _interval)
      End Get
    End Property

    Public ReadOnly Property IntervalAccumulation As TimeAccumulation Implements ILoadContainer.IntervalAccumulation
      Get
        ' Builds a new TimeAccumulation object from the current fields on every access.
        Return New TimeAccumulation(_interval, _intervalUnits)
      End Get
    End Property

#End Region 'Interval Units

#Region "Period"

    ''' <summary>
    '''   Gets or sets the actual time, or "period", represented by each sample.  For example, a period of
    '''   5 minutes shows that each data sample represents data for 5 minutes of elapsed time.
    ''' </summary>
    ''' <value>The Period.</value>
    ''' <remarks></remarks>
    Public Property Period As Integer Implements ILoadContainer.Period
      Get
        Return _period
      End Get
      Set(value As Integer)
        ' Each assignment creates its own undo pack; SetPeriodAndInterval shows how to group it
        ' with related changes.
        Period(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed Methods"

    Public WriteOnly Property Period(undos As IUndoPack) As Integer Implements ILoadContainer.Period
      Set(value As Integer)
        ' Follows the same undo routing as Interval, with no reset callback.
        UndoManager.ExecuteUndoablePropertyChange(Me, "Water Junction", PERIOD_TAG,
                                                  _period,
                                                  value,
                                                  ChangingPeriodEvent,
                                                  AfterChangingPeriodEvent,
                                                  ChangedPeriodEvent,
                                                  ChangePeriodCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  PERIOD_PROP,
                                                  "period change",
                                                  BuildChangeDescription(PERIOD_TAG, Me, _period, value),
                                                  undos)
      End Set
    End Property

#End Region '  Property Changed Methods

    Public Shared ReadOnly Property PeriodDescription As String
      Get
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), PERIOD_TAG)
      End Get
    End Property

    Public Overridable Function CheckPeriod(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriod
      ' Checks the stored period with the same rule TestPeriod applies to candidate values.
      Return TestPeriod(_period, errLog)
    End Function

    Public Overridable Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestPeriod
      errLog = ValidateLog(errLog)
      ' A period of zero or less is logged as NEGATIVE_PERIOD. Positive values add nothing.
      If potential <= 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_PERIOD,
                             errLog, Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             FirstCharUpper(Site.GetTypeAndIDString))
      Return errLog
    End Function

    ''' <summary>
    '''   Gets or sets the units of Period.
    ''' </summary>
    ''' <value>The unit of the period.</value>
    ''' <remarks></remarks>
    Public Property PeriodUnits As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
      Get
        Return _periodUnits
      End Get
      Set(value As TimeAccumulation.Units)
        PeriodUnits(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed Methods"

    Public WriteOnly Property PeriodUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
      Set(value As TimeAccumulation.Units)
        ' The change description uses the literal label "Period Units".
        UndoManager.ExecuteUndoablePropertyChange(Me, "Water Junction", PER_UNITS_TAG,
                                                  _periodUnits,
                                                  value,
                                                  ChangingPeriodUnitsEvent,
                                                  AfterChangingPeriodUnitsEvent,
                                                  ChangedPeriodUnitsEvent,
                                                  ChangePeriodUnitsCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  PERIOD_UNITS_PROP,
                                                  "period units change",
                                                  BuildChangeDescription("Period Units", Me, _periodUnits, value),
                                                  undos)
      End Set
    End Property

#End Region '  Property Changed Methods

    Public Shared ReadOnly Property PeriodUnitsDescription As String
      Get
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), PER_UNITS_TAG)
      End Get
    End Property

    Public Overridable Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriodUnits
      errLog = ValidateLog(errLog)
      ' A unit outside ALLOWED_PERIOD_UNITS is logged together with its name.
      If Not ALLOWED_PERIOD_UNITS.Contains(_periodUnits) Then _
        LOGENTMGR.AddEntryIf(ERRS.INVALID_PERIOD_UNITS,
                             errLog, Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             FirstCharUpper(Site.GetTypeAndIDString),
                             _periodUnits.ToString)
      Return errLog
    End Function

    Public ReadOnly Property PeriodInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.PeriodInUnits
      Get
        ' Converts the stored period from its stored units into the requested units.
        Return TimeAccumulation.Convert(_periodUnits, units, _period)
      End Get
    End Property

    Public ReadOnly Property PeriodAccumulation As TimeAccumulation Implements ILoadContainer.PeriodAccumulation
      Get
        ' Builds a new object from _period and _periodUnits on each access.
        Return New TimeAccumulation(_period, _periodUnits)
      End Get
    End Property

#End Region 'Period

#Region "StartDay"

    ''' <summary>
    '''   Gets or sets the day upon which the data starts.  
    ''' </summary>
    ''' <value>The DayType.</value>
    ''' <remarks></remarks>
    Public Property StartDay As DayTypeEnum Implements ILoadContainer.StartDay
      Get
        Return _startDay
      End Get
      Set(value As DayTypeEnum)
        ' Like the other plain setters, this wraps the value in a fresh empty-named pack.
        StartDay(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed Methods"

    Public WriteOnly Property StartDay(undos As IUndoPack) As DayTypeEnum Implements ILoadContainer.StartDay
      Set(value As DayTypeEnum)
        ' Unlike the other setters in this file, assigning the current value returns early, so no
        ' undo entry is recorded and no events are raised.
        If value = _startDay Then Return
        ' The description shows the enum "Name" display values. StartDay is read before the
        ' change, so it gives the old day.
        UndoManager.ExecuteUndoablePropertyChange(Me, StringID, START_DAY_TAG,
                                                  _startDay,
                                                  value,
                                                  ChangingStartDayEvent,
                                                  AfterChangingStartDayEvent,
                                                  ChangedStartDayEvent,
                                                  ChangeStartDayCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  STARTDAY_PROP,
                                                  "Start Day",
                                                  BuildChangeDescription("start day", Me,
                                                                         GetEnumDisplayValue(StartDay, "Name"),
                                                                         GetEnumDisplayValue(value, "Name")),
                                                  undos)
      End Set
    End Property

#End Region '  Property Changed Methods

#End Region 'StartDay

#End Region 'IHasLoadData

#Region "Emitter Coefficient"
    ''' <summary>
    ''' The Description attribute contains a {0} placeholder that is filled in wherever this
    ''' description is formatted.
    ''' </summary>
    <EventAffiliatedValue>
    <System.ComponentModel.Description("The emitter coefficient of this junction ({0}).")>
    Public Property EmitterCoefficient As Double
      Get
        Return _emitterCoeff
      End Get
      Set(value As Double)
        EmitterCoefficient(New UndoPack("")) = value
      End Set
    End Property

#Region "Property Changed Methods"

    Public WriteOnly Property EmitterCoefficient(undos As IUndoPack) As Double
      Set(value As Double)
        ' Like Elevation, it passes a reset callback, here ResetEmitterCoefficient, along with the
        ' four change-lifecycle events.
        UndoManager.ExecuteUndoablePropertyChange(Me, Me, EMIT_COEFF_TAG,
                                                  _emitterCoeff,
                                                  value,
                                                  AddressOf ResetEmitterCoefficient,
                                                  ChangingEmitterCoefficientEvent,
                                                  AfterChangingEmitterCoefficientEvent,
                                                  ChangedEmitterCoefficientEvent,
                                                  ChangeEmitterCoefficientCanceledEvent,
                                                  Sub(s As String) RaisePropertyChanged(s),
                                                  EMITTER_COEFF_PROP,
                                                  "emitter coefficient change",
                                                  BuildChangeDescription("Emitter Coefficient", Me, _emitterCoeff, value),
                                                  undos)
      End Set
    End Property

#End Region '  Property Changed Methods

    Public Shared ReadOnly Property EmitterCoefficientDescription As String
      Get
        ' The display text is looked up by EMIT_COEFF_TAG on the WaterJunction type.
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), EMIT_COEFF_TAG)
      End Get
    End Property

    Public ReadOnly Property EmitterCoefficientUnits As Unit
      Get
        Return EmitterCoefficientUnits(myWaterNet.UnitSystem)
      End Get
    End Property

    Public Shared ReadOnly Property EmitterCoefficientUnits(fromSys As Common.Units.Managed.System) As Unit
      Get
        ' The unit is whatever the given system assigns to Driver.Units.EmitterCoefficient.
        Return fromSys.UnitOf(Driver.Units.EmitterCoefficient)
      End Get
    End Property

    Public Overloads Function ConvertEmitterCoefficient(toSys As Common.Units.Managed.System) As Double
      ' Takes the network's current unit system as the source.
      Return ConvertEmitterCoefficient(myWaterNet.UnitSystem, toSys)
    End Function

    Public Overloads Function ConvertEmitterCoefficient(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
      ' Reads the current EmitterCoefficient and passes it to the static converter.
      Return ConvertEmitterCoefficientValue(EmitterCoefficient, fromSys, toSys)
    End Function

    Public Overloads Shared Function ConvertEmitterCoefficientValue(value As Double,
                                                                    fromSys As Common.Units.Managed.System,
                                                                    toSys As Common.Units.Managed.System) As Double
      ' The selector picks each system's emitter-coefficient unit, which is not a plain length
      ' unit as it is for elevation.
      Return ConvertValue(value, fromSys, toSys, Function(s As Common.Units.Managed.System) s.UnitOf(Driver.Units.EmitterCoefficient), -1)
    End Function

    Public Overridable Function CheckEmitterCoefficient(Optional errLog As Log = Nothing) As Log
      ' Adds no entries, so any emitter coefficient passes.
      Return ValidateLog(errLog)
    End Function

#End Region

    Public Overridable Function CheckStartDay(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckStartDay
      ' Checks the stored day through TestStartDay.
      Return TestStartDay(_startDay, errLog)
    End Function

    Public Overridable Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestStartDay
      ' Adds no entries, so every DayTypeEnum value passes.
      errLog = ValidateLog(errLog)
      Return errLog
    End Function

    Public Shared ReadOnly Property StartDayDescription As String
      Get
        ' The display text is looked up by START_DAY_TAG on the WaterJunction type.
        Return UtilFuncs.GetDisplayValue(GetType(WaterJunction), START_DAY_TAG)
      End Get
    End Property

#Region "Details"

    ''' <summary>
    '''   The number of time periods represented by the time interval.
    ''' </summary>
    ''' <param name="inUnits">The units'</param>
    ''' <value>
    '''   The number of time steps for which loadings are computed.  In general, unless the interval ends just before
    '''   midnight or begins just after, some time steps will be long than others, and so mean loadings in time steps
    '''   must be computed differently than if all time steps were equal in duration.
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumTimePeriods(Optional inUnits As TimeAccumulation.Units = TimeAccumulation.Units.HOURS) _
      As Integer Implements ILoadContainer.NumTimePeriods
      Get
        ' Divides the interval by the period, both converted to the same units, and then rounds
        ' with CInt, which rounds halves to even. For example, a 24-hour interval with a 15-minute
        ' period gives 24 / 0.25 = 96, and a 10-minute interval with a 4-minute period gives 2.5,
        ' which becomes 2. A zero period divides to infinity, and CInt throws an
        ' OverflowException.
        Return CInt(IntervalInUnits(inUnits) / PeriodInUnits(inUnits))
      End Get
    End Property

#End Region ' Details

#End Region ' Methods

#Region "ILoadContainer"

    Public ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) _
      Implements ILoadContainer.LoadDataSets
      Get
        ' Returns myDemands itself, the same collection that HasDemand, HasLoadOfType and the
        ' tier-priority properties read.
        Return myDemands
      End Get
    End Property

    Public Sub SetPeriodAndInterval(period As Integer, periodUnits As TimeAccumulation.Units, interval As Integer,
                                    intervalUnits As TimeAccumulation.Units, Optional undos As IUndoPack = Nothing,
                                    Optional fireResizeAtEnd As Boolean = True) Implements ILoadContainer.SetPeriodAndInterval
      ' The default pack is named after this junction, so all four changes share one pack.
      If undos Is Nothing Then undos = New UndoPack("Change the interval and period settings of " & GetTypeAndIDString())
      ' Both event and resize suspension are set before any value changes. Otherwise each setter
      ' could fire its own property-changed notification or resize partway through the update.
      SuspendPropertyChangeEvents()
      SuspendDataResizing()
      Try
        ' Sets interval, interval units, period, then period units, in that order, even though the
        ' parameters list period first.
        Me.Interval(undos) = interval
        Me.IntervalUnits(undos) = intervalUnits
        Me.Period(undos) = period
        Me.PeriodUnits(undos) = periodUnits
      Finally
        ' Runs in Finally, so events and resizing are resumed even if a setter throws. The four
        ' tags are passed so their change notifications are raised at this point, and the resize
        ' runs only if fireResizeAtEnd is True.
        ResumePropertyChangeEvents(New String() {INTERVAL_TAG, INT_UNITS_TAG, PERIOD_TAG, PER_UNITS_TAG})
        ResumeDataResizing(fireResizeAtEnd)
      End Try

    End Sub

    ''' <summary>
    ''' There is no maximum number of tiers allowed for a water junction...the returned value will be MaxValue of Int32.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxDataSets() As Integer Implements ILoadContainer.MaxDataSets
      Get
        ' Returns Integer.MaxValue, so a junction places no practical limit on the number of data
        ' sets.
        Return Integer.MaxValue
      End Get
    End Property

    Public ReadOnly Property MaxLoadTierPriority As Integer Implements ILoadContainer.MaxLoadTierPriority
      Get
        ' Picks the demand that ranks highest under LTP_COMP_FUNC, then reads its tier's priority,
        ' which is recomputed over all demands on each access.
        Return MathExt.Max(myDemands, UtilFuncs.LTP_COMP_FUNC).LoadTier.Priority
      End Get
    End Property

    'Useful for assigning a valid LTP for container attachment
    Public ReadOnly Property MinNonZeroTierPriority As Integer Implements ILoadContainer.MinNonZeroTierPriority
      Get
        ' Uses the same comparer as MaxLoadTierPriority, but picks the lowest-ranked demand.
        Return MathExt.Min(myDemands, UtilFuncs.LTP_COMP_FUNC).LoadTier.Priority
      End Get
    End Property


    Public ReadOnly Property AggregatedDemandProfile As Dictionary(Of Double, Double)
      Get
        ' Built fresh from this junction's demands on every access; it is not cached like the
        ' statistics tuples.
        Return UtilFuncs.ComputeAggregatedLoadProfile({Me})
      End Get
    End Property

    Public ReadOnly Property AggregatedDemandProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
      Get
        ' Builds the profile from the demands of the given tier only, and recomputes it on every
        ' call.
        Return UtilFuncs.ComputeAggregatedLoadProfile({Me}, ofTier)
      End Get
    End Property

#End Region

  End Class
End Namespace
