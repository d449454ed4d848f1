Imports MDT.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Numeric
Imports Common.Random
Imports Common.Serialization
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel
Imports System.Numerics

''' <summary>
''' A model of a water pump.
''' </summary>
Partial Public Class WaterPump
  Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
  Implements ILoadSection, IElevated


#Region "Member Variables"

#End Region


#Region "Implementing ILoadContainer"

#Region "Undoable Properties"

  ''' <summary>
  ''' Change command for <see cref="ILoadSection.InitialStatus"></see>.
  ''' </summary>
  ''' <param name="undos">Where to register undos</param>
  Public WriteOnly Overloads Property InitialStatus(undos As IUndoPack) As WNTRSettings.LinkStatusEnum
    Set(value As WNTRSettings.LinkStatusEnum)
      ' _initStatus is passed as the old value and ResetInitialStatus as the way to apply a
      ' value, so the undo manager owns the change and its events.
      UndoManager.ExecuteUndoablePropertyChange(Of WaterPump, ILoadSection, WNTRSettings.LinkStatusEnum)(Me, Me, INIT_STAT_TAG, _initStatus, value, Sub(v As WNTRSettings.LinkStatusEnum) ResetInitialStatus(v), ChangingInitialStatusEvent, AfterChangingInitialStatusEvent,
                                  ChangedInitialStatusEvent, ChangeInitialStatusCanceledEvent, Sub(s As String) RaisePropertyChanged(s), INIT_STATUS_PROP,
                                  "initial status", Common.Entities.UtilFuncs.BuildChangeDescription(Of WNTRSettings.LinkStatusEnum)("Initial Status", Me, _initStatus, value), undos)
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Checks the <see cref="ILoadSection.InitialStatus"/> of this <see cref="WaterPump"/>.
  ''' No issues are currently reported, so <paramref name="errLog"/> is returned with no additional entries.
  ''' </summary>
  ''' <param name="errLog">Where to record the error entries to. If <c>null</c>
  ''' a new <see cref="Log"/> will be created and returned.
  ''' </param>
  ''' <returns>
  ''' <paramref name="errLog"/> or a new Log, appended with any discovered issues</returns>
  Public Overridable Function CheckInitialStatus(Optional errLog As Log = Nothing) As Log
    ' This always returns the log with no added entries.
    Return ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' Checks that the list of <see cref="LoadDataWithTier"/> this has is not empty.
  ''' If the list is empty, an explanatory entry is added to <paramref name="errLog"/>, 
  ''' otherwise <paramref name="errLog"/> is returned with no additional entries.
  ''' </summary>
  ''' <param name="errLog">Where to record the error entries to. If <c>null</c>
  ''' a new <see cref="Log"/> will be created and returned.
  ''' </param>
  ''' <returns>
  ''' <paramref name="errLog"/> or a new Log, appended with any discovered issues</returns>
  Public Overridable Function CheckHasLoadConfigurations(Optional errLog As Log = Nothing) As Log _
    Implements ILoadSection.CheckHasLoadConfigurations
    ValidateLog(errLog)
    ' Entry 9 is logged only when there are no load configurations at all.
    If myLoadConfigs.Count = 0 Then _
      LOGENTMGR.AddEntryIf(Of String)(9, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  ''' <summary>
  ''' Verifies each of the <see cref="LoadDataWithTier"/> configurations this has.
  ''' Any issues found are added to <paramref name="errLog"/>, 
  ''' otherwise <paramref name="errLog"/> is returned with no additional entries.
  ''' </summary>
  ''' <param name="errLog">Where to record the error entries to. If <c>null</c>
  ''' a new <see cref="Log"/> will be created and returned.
  ''' </param>
  ''' <returns>
  ''' <paramref name="errLog"/> or a new Log, appended with any discovered issues</returns>
  Public Overridable Function CheckLoadConfigurations(Optional errLog As Log = Nothing) As Log _
    Implements ILoadSection.CheckLoadConfigurations
    ValidateLog(errLog)
    Return Common.Entities.UtilFuncs.VerifyEntities(myLoadConfigs, errLog)
  End Function

  ''' <summary>
  ''' Sets the <see cref="Period"/> and <see cref="Interval"/> for the <see cref="LoadDataWithTier"/>
  ''' configurations of this <see cref="WaterPump"/>.
  ''' All the inputs must be valid values, in that, for the given time units, the period must be 
  ''' less than 1 [Day] and greater than 0 [Week], and the interval must be less than the full period. All inputs are also rounded
  ''' to the nearest step as set by the appropriate <see cref="Management.TimePeriodManager"/> of the <see cref="Driver.INSTANCE"/>.
  ''' The magnitude of the arrays will then be adjusted to reflect the new 
  ''' <see cref="Period"/>, <see cref="Interval"/> and <see cref="Individual"/> setting.
  ''' </summary>
  ''' <param name="period">The new period setting.</param>
  ''' <param name="periodUnits">The units for the period setting.</param>
  ''' <param name="interval">The new interval setting.</param>
  ''' <param name="intervalUnits">The units for the Interval setting.</param>
  ''' <param name="undos">Optional to register the change for undo. If <c>Nothing</c>, the 
  ''' change will not be Undoable.</param>
  ''' <param name="fireResizeAtEnd">If period/interval differs, should the data lists be
  ''' resized immediately at end of this operation (<c>True</c>) or after the entire undo/redo operation 
  ''' (if any) is complete (False})? Default is True. Ignored if period/interval unaffected.</param>
  Public Sub SetPeriodAndInterval(period As Integer, periodUnits As TimeAccumulation.Units,
                                  interval As Integer, intervalUnits As TimeAccumulation.Units,
                                  Optional undos As IUndoPack = Nothing, Optional fireResizeAtEnd As Boolean = True) _
    Implements ILoadSection.SetPeriodAndInterval
    ' Without a caller-supplied pack a local one is created, so the setters below always receive
    ' a pack. That local pack is not handed back to the caller.
    If undos Is Nothing Then undos = New UndoPack($"Change the interval and period settings of {GetTypeAndIDString()}")
    ' Both suspensions keep the four setters below from each raising events and resizing the
    ' data lists for a half-applied combination of interval and period.
    SuspendPropertyChangeEvents()
    SuspendDataResizing()
    Try
      Me.Interval(undos) = interval
      Me.IntervalUnits(undos) = intervalUnits
      Me.Period(undos) = period
      Me.PeriodUnits(undos) = periodUnits
    Finally
      ' Only these four tags are re-raised, one per property set above.
      ResumePropertyChangeEvents(INTERVAL_TAG, INT_UNITS_TAG, PERIOD_TAG, PER_UNITS_TAG)
      ' Resizing happens at most once, here, and only when fireResizeAtEnd is True.
      ResumeDataResizing(fireResizeAtEnd)
    End Try
  End Sub

  ''' <summary>
  ''' Always False, whatever the tier.
  ''' </summary>
  Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean _
    Implements ILoadSection.HasLoadOfType

    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property LoadData(forConfig As LoadDataWithTier) As IListWithUndo(Of Double)

    Get
      Return forConfig.LoadDataList
    End Get
  End Property

  Public ReadOnly Property MaxDataSets As Integer Implements ILoadSection.MaxDataSets
    Get
      Return Integer.MaxValue  'initially, can have as many as user wants
    End Get
  End Property

  Public ReadOnly Property MaxLoadTierPriority As Integer _
    Implements ILoadSection.MaxLoadTierPriority

    Get
      ' The configuration ranked highest by LTP_COMP_FUNC supplies the priority.
      Return MathExt.Max(myLoadConfigs, LTP_COMP_FUNC).LoadTier.Priority
    End Get
  End Property

  Public ReadOnly Property MinNonZeroTierPriority As Integer _
    Implements ILoadSection.MinNonZeroTierPriority

    Get
      ' Takes the lowest tier priority among configurations whose priority is not zero.
      Return myLoadConfigs.Select(Function(c) c.LoadTier.Priority).Where(Function(p) p <> 0).DefaultIfEmpty(0).Min()
    End Get
  End Property

  ''' <summary>
  ''' Retrieve the aggregated demand or supply profile for all tiers as key-value pair list. Key is time in hours; 
  ''' value is loading in kW.
  ''' </summary>
  ''' <returns></returns>
  Public Overloads ReadOnly Property AggregatedLoadProfile As Dictionary(Of Double, Double)

    Get
      ' A one-element array lets the shared multi-container routine aggregate this pump alone.
      Return ComputeAggregatedLoadProfile({Me})
    End Get
  End Property

  ''' <summary>
  ''' Retrieve the aggregated demand or supply profile for the given tier as key-value pair list. There may be only one
  ''' <see cref="LoadDataWithTier"/> with the given <paramref name="ofTier"/> or none. Key is time in hours; 
  ''' value is loading in kW.
  ''' </summary>
  ''' <returns></returns>
  Public Overloads ReadOnly Property AggregatedLoadProfile(ofTier As LoadTier) _
    As Dictionary(Of Double, Double)
    Get
      Return ComputeAggregatedLoadProfile({Me}, ofTier)
    End Get
  End Property

  ''' <summary>
  ''' Call to suppress processing of data list length change whenever a period, interval or individuality change is 
  ''' requested for this <see cref="WaterPump"/>. Use of this function should be cojoined with a call to
  ''' <see cref="ResumeDataResizing"></see> after the change
  ''' in data set period, interval or individuality setting is made to this and processing of data list resize is desired.
  ''' </summary>
  Public Sub SuspendDataResizing() Implements ILoadContainer.SuspendDataResizing
    ' This only sets a flag. Nothing is counted, so one ResumeDataResizing call ends any number
    ' of earlier suspensions.
    _resizeSuspended = True
  End Sub

  ''' <summary>
  ''' Call to resume processing of data list length change whenever a period, interval or individuality change is 
  ''' requested for this <see cref="ILoad"/>. Use of this function should be cojoined with a previous call to
  ''' <see cref="SuspendDataResizing"></see> before a set of property changes, after the change
  ''' in data set period, interval or individuality setting is made to this and processing of data list resize is desired.
  ''' If <paramref name="executeResize"/> is <c>True</c>, a subsequent call is made to <see cref="me_CausesDataListResize"/>.
  ''' </summary>
  Public Sub ResumeDataResizing(Optional executeResize As Boolean = False) Implements ILoadContainer.ResumeDataResizing
    ' The flag is cleared before the optional resize, so DataResizingSuspended already reads
    ' False while the resize handler runs.
    _resizeSuspended = False
    ' The empty event args carry no undo pack description.
    If executeResize Then me_CausesDataListResize(Me, New UndoPackEventArgs(""))
  End Sub

  Public ReadOnly Property DataResizingSuspended As Boolean Implements ILoadContainer.DataResizingSuspended
    Get
      Return _resizeSuspended
    End Get
  End Property

  Public ReadOnly Property IsInComplexOption As Boolean Implements ILoadSection.IsInComplexOption
    Get
      ' The option lookup runs on every read.
      Return ComplexOption IsNot Nothing
    End Get
  End Property


#End Region

#Region "Member Variables and Base Implementation"

  ''' <summary>Backer for <see cref="Priority"/>.</summary>
  Private _priority As Integer

  ''' <summary>
  ''' Gets or sets the priority for this <see cref="ILoadSection"/>. Priority is utilized by the 
  ''' TDX algorithm to prioritize generators and loads during performance of dispatch and thus effects
  ''' the sequence in which the generators and loads are accessed in the iterative solveing processes.
  ''' </summary>
  Public Overloads Property Priority As Integer _
    Implements ILoadSection.Priority
    Get
      Return _priority
    End Get
    Set(value As Integer)
      ' Plain assignment still goes through the undoable path, using an unnamed throwaway pack.
      Priority(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the priority for this <see cref="ILoadSection"/>. Priority is utilized by the 
  ''' TDX algorithm to prioritize generators and loads during performance of dispatch and thus effects
  ''' the sequence in which the generators and loads are accessed in the iterative solveing processes.
  ''' </summary>
  Public WriteOnly Overloads Property Priority(undos As IUndoPack) As Integer _
    Implements ILoadSection.Priority
    Set(value As Integer)
      ' Setting the current value is a no-op: no events are raised and no undo entry is
      ' recorded.
      If value <> Priority Then
        UndoManager.ExecuteUndoablePropertyChange(Of ILoadSection, Integer)(Me, StringID, PRIORITY_TAG, _priority, value,
                                                                            Sub(v As Integer) ResetPriority(v), ChangingPriorityEvent,
                              AfterChangingPriorityEvent, ChangedPriorityEvent, ChangePriorityCanceledEvent,
                              Sub(s As String) RaisePropertyChanged(s), PRIORITY_PROP, "priority change",
                              Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)(PRIORITY_TAG, Me, Priority, value), undos)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets the description of <see cref="Priority"/>.
  ''' </summary>
  ''' <returns>the description found in the attribute <see cref="DescriptionAttribute"/> assigned to <see cref="Priority"/>.</returns>
  Public Shared ReadOnly Property PriorityDescription As String
    Get
      ' The text comes from the attribute found through PRIORITY_TAG on this type.
      Return GetDisplayValue(GetType(WaterPump), PRIORITY_TAG)
    End Get
  End Property

#End Region

#Region "Working values"

  ''' <summary>
  ''' Retrieves he fixed load characteristic of this <see cref="WaterPump"/> aggregated over all <see cref="LoadTier"/>.
  ''' </summary>
  ''' <returns><c>nothing</c> if no <see cref="LoadDataWithTier"/> are defined for this <see cref="ILoadContainer"/> or 
  ''' all values for <see cref="MaxDemand"/>, <see cref="FullLoadHours"/>, and <see cref="Volume"/>. Units are defined on the properties.</returns>
  Public Overloads ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
    Get
      ' FixedLoadValues and LoadValues fill and read the same _lStatCache, so whichever is read
      ' first computes the aggregate for both. The per-tier overloads are never cached.
      If _lStatCache IsNot Nothing Then Return _lStatCache
      _lStatCache = ComputeLoadStats(New ILoadContainer() {Me})
      Return _lStatCache
    End Get
  End Property

  ''' <summary>
  ''' Retrieves he fixed load characteristic of this given tier of a <see cref="WaterPump"/>.There may be only one
  ''' <see cref="LoadDataWithTier"/> with the given <paramref name="ofTier"/> or none.
  ''' </summary>
  ''' <returns><c>nothing</c> if no <see cref="LoadDataWithTier"/> with tier = <paramref name="ofTier"/> are defined for this <see cref="ILoadContainer"/>, or 
  ''' all values for <see cref="MaxDemand"/>, <see cref="FullLoadHours"/>, and <see cref="Volume"/> for the given tier. Units are defined on the properties.</returns>
  Public Overloads ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
    Get
      ' Recomputed on every read.
      Return ComputeLoadStats({Me}, ofTier)
    End Get
  End Property

  ''' <summary>
  ''' The set of <see cref="LoadTier"/> for which this <see cref="WaterPump"/> has data.
  ''' </summary>
  ''' <returns><c>nothing</c> if there is no driver instance.</returns>
  Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
    Get
      ' When the the driver end this is called, it causes re-creation of the circular load tiers
      ' So return nothing
      If Driver.INSTANCE Is Nothing Then
        ' Callers must handle Nothing here once the driver is gone.
        Return Nothing
      Else
        Return GetUsedLoadTiers({Me})
      End If
    End Get
  End Property

  Public Overloads ReadOnly Property LoadValues As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
    Get
      ' Same cache as FixedLoadValues; see the note there.
      If _lStatCache IsNot Nothing Then Return _lStatCache
      _lStatCache = ComputeLoadStats(New ILoadContainer() {Me})
      Return _lStatCache
    End Get
  End Property

  Public Overloads ReadOnly Property LoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
    Get
      Return ComputeLoadStats({Me}, ofTier)
    End Get
  End Property

#End Region

#Region "Installation and Logging"

  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
    Get
      ' The path search runs on every read.
      Return FindFirstPath(Me.Microgrid, Me, True) IsNot Nothing
    End Get
  End Property

  Public Overloads Sub Install(into As Bus, Optional undos As IUndoPack = Nothing) Implements IBusEntity.Install
    InstallBusEntity(Of ILoadSection)(Me, into, Function(b As Bus) b.LoadSections, undos)
  End Sub

  Public Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install
    InstallBusEntity(Me, into, "Load Section", undos)
  End Sub

  Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
    ' StringID is reassigned from the names already in into.Pumps before the add, so a pump's ID
    ' can change on install.
    StringID = GenerateTempName(Of WaterPump)(StringID, 1, into.Pumps, True, False)
    into.Pumps.Add(Me, undos)
  End Sub

  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Load Section", undos)
  End Sub

  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' Base prototypes come first, then this class's own.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' The base class registers its entries first, then this class adds its own from LOGENTMGR.
    SpecifiedUnreliableFragileSiteEntity(Of WaterPumpSpec).RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

#End Region

#Region "IWaterEntity Implementation"

  ''' <summary>
  ''' Performs all verifications applied to the base <see cref="IUniquelyIdentified"/> then those for <see cref="ILoadSection"/> and
  ''' for this <see cref="LoadSection"/> sub-class.
  ''' </summary>
  ''' <param name="errLog">The log to place error messages into. If null,
  ''' a new log is created and returned. Otherwise, this parameter is returned.</param>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' errLog is reassigned from the base result, so every check below appends to that same log.
    errLog = MyBase.VerifyUsability(errLog)

    ' Check device voltage level is not "mixed"
    CheckVoltage(errLog)

    'check bus connection
    CheckHasBus(errLog)

    ' CheckPriority currently adds nothing; see its summary.
    CheckPriority(errLog)

    ' The time settings are checked one by one, and each may add its own entry.
    CheckStartDay(errLog)
    CheckInterval(errLog)
    CheckIntervalUnits(errLog)
    CheckPeriod(errLog)
    CheckPeriodUnits(errLog)

    ' The emptiness check runs before the per-configuration verification, so an empty pump
    ' reports entry 9 and has nothing to verify.
    CheckHasLoadConfigurations(errLog)
    CheckLoadConfigurations(errLog)

    ' Check if the pump only has one direction
    CheckFlowDirection(errLog)

    'Check the number of connections - pump can only have two
    CheckNumberOfConnections(errLog)

    CheckIsSinglyConnected(errLog)

    CheckIsOwned(errLog)

    Return errLog

  End Function

  Public Overridable Function CheckHasBus(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If myBus Is Nothing Then
      ' Entry 10: no bus is assigned.
      LOGENTMGR.AddEntryIf(Of String)(10, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overridable Function CheckFlowDirection(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Only the presence of WaterSourceNode is tested here, not which way the flow actually runs.
    If WaterSourceNode Is Nothing Then
      LOGENTMGR.AddEntryIf(Of String)(11, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overridable Function CheckNumberOfConnections(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A pump must join exactly two nodes. The two checks below cannot both fire. For example, 3
    ' connected nodes give entry 12 only, and 1 node gives entry 13 only.
    Dim nodes As ICollection(Of IWaterNode) = FindAllConnectedNodes(Me, Nothing, True)
    If nodes.Count > 2 Then
      LOGENTMGR.AddEntryIf(Of String)(12, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    End If
    If nodes.Count < 2 Then
      LOGENTMGR.AddEntryIf(Of String)(13, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overridable Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
    ValidateLog(errLog)
    ' A pump held by a complex option is not required to be listed in a network. Any other pump
    ' must appear in its WaterNetwork's Pumps under its GUID, or entry 14 is logged.
    If IsInComplexOption Then
      Return errLog
    ElseIf Me.WaterNetwork IsNot Nothing AndAlso Me.WaterNetwork.Pumps.ContainsKey(Me.GUID) Then
      Return errLog
    Else
      LOGENTMGR.AddEntryIf(Of String)(14, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
      Return errLog
    End If
  End Function

  ''' <summary>
  ''' Gathers and returns the connection status of this <see cref="WaterPump"/>.  E.g., if the
  ''' only one or fewer <see cref="Bus"/> is not connected to this <see cref="WaterPump"/>, then 
  ''' it is unconnected so the error will be addedd to errLog
  ''' </summary>
  ''' <returns>errLog possibly appended with empty line entry.</returns>
  Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log _
  Implements IBusEntity.CheckIsSinglyConnected
    ValidateLog(errLog)
    ' The buses reachable from this pump are compared with its assigned bus to pick at most one
    ' of the three entries below. No entry is written when nothing is reachable and no bus is
    ' assigned, or when exactly one bus is reachable and it is the assigned one.
    Dim buses As IReadOnlyCollection(Of Bus) = FindAllConnectedBusses(Of WaterPump)(Me, True, True)
    ' These strings feed the entry text: an empty bus string when no bus is assigned, and
    ' "<unassigned>" when no microgrid is set.
    Dim busStr As String = If(myBus Is Nothing, "", myBus.GetTypeAndIDString)
    Dim mgStr As String = If(myMicrogrid Is Nothing, "<unassigned>", FirstCharUpper(myMicrogrid.GetTypeAndIDString))
    If buses.Count = 0 AndAlso myBus IsNot Nothing Then
      ' If the node has not been assigned a bus, don't report it as unconnected -- we can assume it's
      ' just not set
      LOGENTMGR.AddEntryIf(Of String)(0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(busStr), mgStr)
    ElseIf buses.Count = 1 AndAlso buses.First IsNot Me.Bus Then
      ' Exactly one bus is reachable, but it is not the one assigned to this pump.
      LOGENTMGR.AddEntryIf(Of String)(1, errLog, Me, Driver.LogEntryRegistry,
                   FirstCharUpper(GetTypeAndIDString), FirstCharUpper(busStr), mgStr, buses.First.GetTypeAndIDString)
    ElseIf buses.Count > 1 Then  ' don't allow initialization of the network if multiple buses are connect to the node
      ' recall that a bus can connect to a node which is considered inside the bus
      LOGENTMGR.AddEntryIf(Of String)(2, errLog, Me, Driver.LogEntryRegistry,
                   FirstCharUpper(GetTypeAndIDString), FirstCharUpper(busStr), mgStr, buses.First.GetTypeAndIDString)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Verifies the <see cref="IWaterEntity.Priority"/> is set to a value.
  ''' Note <see cref="Priority"/> can be set to zero.  However, this check seems
  ''' to be necessary in the convert method which we want to updatet not just fix.
  '''  Suggest remove after convert is phased out.
  ''' </summary>
  ''' <param name="errLog">Where to record the error entries to. If <c>null</c>
  ''' a new <see cref="Log"/> will be created and returned.
  ''' </param>
  ''' <returns>
  ''' <paramref name="errLog"/> or a new Log, appended with any discovered issues</returns>
  Public Overridable Function CheckPriority(Optional errLog As Log = Nothing) As Log _
  Implements ILoadSection.CheckPriority

    ' This always returns the log with no added entries.
    Return ValidateLog(errLog)
  End Function

#End Region

#Region "Voltage and PF"

  Public Overloads Property Voltage As Complex Implements IVoltageNode.Voltage
    Get
      ' The value is determined on each read rather than stored on the pump.
      Return DetermineVoltageLevel()
    End Get
    Set(value As Complex)
      Dim desc As String = MakeVoltageChangeUndoDesc(Of WaterPump)(Me, value)
      Voltage(New UndoPack(desc)) = value
    End Set
  End Property

  Public WriteOnly Overloads Property Voltage(undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
    Set(value As Complex)
      ' The empty lambda means no local field is reset by this setter.
      SetVoltage(Of WaterPump)(UndoManager, Me, value, ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent,
                               ChangeVoltageCanceledEvent, Sub(s As String) RaisePropertyChanged(s), undos,
                               Sub(v As Complex)
                               End Sub, False)
    End Set
  End Property

  Public Overridable Function CheckVoltage(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Mixed voltage is only an error when a power flow will be computed. This requires
    ' Driver.INSTANCE to be set.
    If Driver.INSTANCE.PRMSettings.WillComputePowerflow AndAlso VoltageCompare(Voltage, MIXED_VOLTAGE) Then
      LOGENTMGR.AddEntryIf(Of String)(4, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overloads Property RealVoltage As Double Implements IVoltageNode.RealVoltage
    Get
      Return Voltage.Real
    End Get
    Set(value As Double)
      RealVoltage(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Overloads Property RealVoltage(undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
    Set(value As Double)
      ' The current reactive part is kept. For example, with a voltage of (480, 10), setting
      ' RealVoltage to 240 gives (240, 10).
      Voltage(undos) = New Complex(value, ReactiveVoltage)
    End Set
  End Property

  Public Overloads Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
    Get
      Return Voltage.Imaginary
    End Get
    Set(value As Double)
      ReactiveVoltage(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Overloads Property ReactiveVoltage(undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
    Set(value As Double)
      ' The current real part is kept. For example, with a voltage of (480, 10), setting
      ' ReactiveVoltage to 5 gives (480, 5).
      Voltage(undos) = New Complex(RealVoltage, value)
    End Set
  End Property

  Public Function TestSynchronicity(stlc As StoredTimePeriodDataSet) As Boolean _
      Implements ILoadSection.TestSynchronicity
    ' All four time settings must match. The start day is not compared.
    Return Interval = stlc.Interval AndAlso IntervalUnits = stlc.IntervalUnits AndAlso
            Period = stlc.Period AndAlso PeriodUnits = stlc.PeriodUnits
  End Function

  ''' <summary>
  ''' <inheritdoc/>
  ''' <para>This interfaces requirement is fulfilled here by returning all values in <see cref="TimeAccumulation.Units"/>
  ''' that are less than or equal to <see cref="TimeAccumulation"/>.Day.</para>
  ''' </summary>
  Public ReadOnly Property AllowedPeriodUnits As IEnumerable(Of TimeAccumulation.Units) _
    Implements ILoadSection.AllowedPeriodUnits
    Get
      Return ALLOWED_PERIOD_UNITS
    End Get
  End Property

  ''' <summary>
  ''' <inheritdoc/>
  ''' <para>This interfaces requirement is fulfilled here by returning all values in <see cref="TimeAccumulation.Units"/>
  ''' that are less than or equal to <see cref="TimeAccumulation"/>.Day.</para>
  ''' </summary>
  Public ReadOnly Property AllowedIntervalUnits As IEnumerable(Of TimeAccumulation.Units) _
    Implements ILoadSection.AllowedIntervalUnits
    Get
      Return ALLOWED_INTERVAL_UNITS
    End Get
  End Property

#End Region

#Region "Ownership"

  Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      Return FindWaterEntityComplexOption(Of WaterPump)(Me, Function(wndo As WaterNetworkDesignOption) wndo.Pumps)
    End Get
  End Property

  Public Overloads Property Bus As Bus Implements IBusEntity.Bus
    Get
      Return myBus
    End Get
    Set(b As Bus)
      Bus(New UndoPack("")) = b
    End Set
  End Property

  Public WriteOnly Overloads Property Bus(undos As IUndoPack) As Bus Implements IBusEntity.Bus
    Set(b As Bus)
      ' Reference comparison: assigning the same bus does nothing.
      If b IsNot Me.Bus Then
        UndoManager.ExecuteUndoablePropertyChange(Of IBusEntity, Bus)(Me, StringID, "Bus", myBus, b, ChangingBusEvent,
                              AfterChangingBusEvent, ChangedBusEvent, ChangeBusCanceledEvent,
                              Sub(s As String) RaisePropertyChanged(s), BUS_PROP, "Bus",
                              Common.Undoing.UtilFuncs.BuildChangeDescription(Of Bus)("bus", TypeName, Me.Bus, b), undos)
      End If
    End Set
  End Property

  Public Overloads Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
    Get
      Return myMicrogrid
    End Get
    Set(mg As Microgrid)
      Microgrid(New UndoPack("")) = mg
    End Set
  End Property

  Public WriteOnly Overloads Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(mg As Microgrid)
      ' Reference comparison: assigning the same microgrid does nothing.
      If mg IsNot Me.Microgrid Then
        UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, "Microgrid", myMicrogrid, mg, ChangingMicrogridEvent,
                              AfterChangingMicrogridEvent, ChangedMicrogridEvent, ChangeMicrogridCanceledEvent,
                              Sub(s As String) RaisePropertyChanged(s), MG_PROP, "Microgrid",
                              Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", TypeName, Me.Microgrid, mg), undos)
      End If
    End Set
  End Property

  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' With fewer than two specifications there is nothing to choose between, so no option is
    ' made.
    If Specifications.Count < 2 Then Return Nothing
    Dim opt As New WaterPumpOption(myWaterNet, Me)
    ' The option is conditioned before its suboptions are built.
    ConditionTechnologyOption(opt)
    MakeAllSuboptions(opt)
    Return opt
  End Function

  Public Overrides ReadOnly Property IsTerminal As Boolean Implements IMicrogridNode.IsTerminal
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property IsBlank As Boolean Implements IMicrogridNode.IsBlank
    Get
      Return False
    End Get
  End Property

  Public Sub PopulateDataFromList(csvData As IList(Of IList(Of Double))) Implements ILoadContainer.PopulateDataFromList
    ' Configurations and CSV rows are paired by index. Extra rows or extra configurations beyond
    ' the shorter count are ignored.
    For i As Integer = 0 To Math.Min(myLoadConfigs.Count, csvData.Count) - 1
      Dim dataList As IListWithUndo(Of Double) = myLoadConfigs(i).LoadDataList
      Dim newData As IList(Of Double) = csvData(i)
      ' Incoming rows longer than the existing list are trimmed in place, which changes the
      ' caller's csvData. Each row must therefore be a resizable list: a fixed-size array row
      ' throws on RemoveAt.
      While dataList.Count < newData.Count
        newData.RemoveAt(newData.Count - 1)
      End While
      ' The incoming values overwrite the front of the existing data and the tail is kept. For
      ' example, with 24 existing values, a 10-value row replaces values 0 to 9 and keeps the
      ' last 14. A 30-value row is trimmed to 24 and replaces them all.
      Dim merged As New List(Of Double)(dataList)
      merged.RemoveRange(0, newData.Count)
      merged.InsertRange(0, newData)
      myLoadConfigs(i).LoadDataList = New ObservableBindingListWithUndo(Of Double)(merged, 0, SortType.Unsorted)
      ' The merged list is then resized to one day's worth of time periods, padding with 0.0,
      ' and this replaces the list assigned just above.
      myLoadConfigs(i).LoadDataList = myLoadConfigs(i).ResizeDataList(NumTimePeriods(TimeAccumulation.Units.Days), 0.0)
    Next
  End Sub

  Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
    Get
      Return ATTRIBUTES
    End Get
  End Property

  Public Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone
    ' This overload always throws; clone with a bus instead.
    Throw New ApplicationError("A water pump cannot be cloned without a bus.")
  End Function

  Public Overloads Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone
    ' The copy is made for the given bus and keeps the GUID only if copyUID is True.
    Return New WaterPump(Me, forBus, copyUID)
  End Function

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New WaterPump(Me, copyUID)
  End Function

  Public Overrides Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity
    Return New WaterPump(Me, forWN, copyUID)
  End Function

#End Region

#Region "BranchNodeEntity overrides"

  ''' <summary>
  '''Normalizes the <see cref="BranchWaterNodeEntity.Pipes"></see> of this node so that the network model is more visually
  ''' appealing and readable. Does nothing if this <see cref="BusEntity"/> is not part of a <see cref="Path"/>.
  ''' </summary>
  ''' <param name="undos">Listing of operations to undos for later re-do if not null.</param>
  Public Overloads Sub NormalizePipes(Optional undos As IUndoPack = Nothing)
    UtilFuncs.NormalizePipes(Me, undos)
  End Sub

  ''' <summary>
  ''' Normalizes the <see cref="BranchWaterNodeEntity.Pipes"></see> of this node so that the network model is more visually
  ''' appealing and readable. Does nothing if this <see cref="BusEntity"/> is not part of a <see cref="Path"/>.
  ''' </summary>
  ''' <param name="newPipeHint"><paramref name="newPipeHint"/> is used as a hint to help limit searching for the main path to the
  ''' <see cref="Path"/> of which <paramref name="newPipeHint"/> is a member. This is used for optimization during loading
  ''' when the <see cref="Path"/> has not been fully built.</param>
  ''' <param name="undos">Listing of operations to undos for later re-do if not null.</param>
  Public Overloads Sub NormalizePipes(newPipeHint As WaterPipe, Optional undos As IUndoPack = Nothing)
    UtilFuncs.NormalizePipes(Me, newPipeHint, undos)
  End Sub

  ''' <summary>
  ''' Gets the other <see cref="WaterNodeEntity"/> for the given node.  Assuming
  ''' the given node is one of two <see cref="WaterNodeEntity"/> connected by a single
  ''' <see cref="WaterPipe"/>.  The other node is defined to be "reachable" via the only
  ''' <see cref="WaterPipe"/> which connects the node and "this" node.
  ''' </summary>
  ''' <param name="otherThan">Another <see cref="WaterNodeEntity"/></param>
  ''' <returns>The other <see cref="WaterNodeEntity"/> or Nothing if his node has more than
  ''' one <see cref="WaterPipe"/>.</returns>
  Public ReadOnly Property OtherNode(otherThan As IWaterNode) As IWaterNode
    Get
      ' All pipes are searched on every read.
      Dim allPipes As IList(Of WaterPipe) = FindAllPipes(Me, True)
      Return OtherPipeNode(otherThan, allPipes)
    End Get
  End Property

  Public Sub SwitchFlowDirection(Optional undos As IUndoPack = Nothing)
    UtilFuncs.SwitchFlowDirection(Me, undos)
  End Sub

  Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String) _
    Implements ILoadContainer.GatherAllStoredLoadPaths
    ' Paths are collected into a set, so a file shared by several configurations appears once.
    If into Is Nothing Then into = New HashSet(Of String)(3)
    For Each tgt In LoadDataSets
      ' Configurations without a stored configuration contribute nothing.
      If tgt.StoredConfiguration IsNot Nothing Then into.Add(tgt.StoredConfiguration.FilePath)
    Next
    Return into
  End Function


#End Region

  ''' <summary>
  ''' <inheritdoc/>
  ''' Here, <see cref="ILoadSection.WNTRTypeName"/> is set to Pump.
  ''' </summary>
  Public Overrides ReadOnly Property WNTRTypeName As String
    Get
      Return "Pump"
    End Get
  End Property

  Public Overrides Function Equals(obj As Object) As Boolean
    ' Identity short-circuits. Any other WaterPump is compared with the = operator declared for
    ' this type, and non-pumps are never equal.
    If obj Is Me Then Return True
    Dim other As WaterPump = TryCast(obj, WaterPump)
    Return other IsNot Nothing AndAlso Me = other
  End Function

End Class
