' Keeps track of a water pump's water source node as pipes are added to or removed from its owner,
' and supplies the pump's property entries, specification choices, elevation with unit conversion,
' and load timing settings (interval, period, their units, start day). Each plain property setter
' wraps the value in a new undo pack and passes it to the matching indexed setter. The indexed
' setters route the change through the undo manager, which raises the changing, after-changing,
' changed and canceled events and a property-changed notice. The Check and Test functions add
' entries to an error log that is validated first and then returned. A suspend flag lets callers
' stop both pipe handlers from touching the source node.
Option Strict On

Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Time
Imports Common.Units.Managed
Imports Common.Util
Imports Common.Undoing
Imports Common.Entities


''' <summary>
''' A class that represents a water pump
''' </summary>
Partial Public Class WaterPump
  Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
  Implements ILoadSection, IElevated

#Region "Construction"

  ''' <summary>
  ''' Event whose arguments carry a cancelled change of the initial link status; the sender is typed
  ''' as ILoadSection.
  ''' </summary>
  Public Event ChangeInitialStatusCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, ModifyValueCanceledEventArgs(Of WNTRSettings.LinkStatusEnum))

  ''' <summary>
  ''' Declared WithEvents so that any Handles clauses for this object are rewired automatically
  ''' whenever the field is reassigned.
  ''' </summary>
  Protected WithEvents myBus As Bus
  Protected WithEvents myMicrogrid As Microgrid

#End Region

#Region "Properties"

  ''' <summary>
  ''' Defines the type of element
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' Gets the type name through GetTypeName with the "Name" key instead of a fixed string.
      Return GetTypeName(Of WaterPump)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Indicates that this node is a water pump.
  ''' </summary>
  Public ReadOnly Property IsWaterPump As Boolean Implements ILoadSection.IsWaterPump
    Get
      ' Always True for this class, so ILoadSection callers can tell a pump apart from other load
      ' sections without a type test.
      Return True
    End Get
  End Property

#End Region

#Region "Methods"

  ''' <summary>
  ''' Prevent the management of the source node.
  ''' </summary>
  Public Sub SuspendSourceNodeManagement()
    ' While this flag is set, both pipe handlers below do nothing, so adding or removing pipes
    ' leaves the source node as it is until ResumeSourceNodeManagement is called.
    _suspendSrcNodeMgmt = True
  End Sub

  ''' <summary>
  ''' Restart the management of the source node.
  ''' </summary>
  Public Sub ResumeSourceNodeManagement()
    ' Clears the flag; source-node changes that happened while suspended are not replayed.
    _suspendSrcNodeMgmt = False
  End Sub

  ''' <summary>
  ''' Set the water source node when a pipe connecting to this pump is added.
  ''' </summary>
  ''' <param name="args">The argument</param>
  Public Sub OnWaterPipeAddedToOwner(args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    ' Only pipes that touch this pump count. The first connected pipe whose far end exists becomes
    ' the source, and later pipes never replace it.
    If Not _suspendSrcNodeMgmt AndAlso args.Item.ConnectsTo(Me) Then
      '  Set if not already set.
      Dim otherNode As IWaterNode = args.Item.OtherNode(Me)
      If otherNode IsNot Nothing AndAlso _wtrSrcNode Is Nothing Then
        ' Writes through the indexed setter with the pipe event's undo pack, so the assignment is
        ' recorded in the same undo pack as the pipe addition.
        WaterSourceNode(args.UndoPack) = otherNode
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reset the water source node when a pipe is removed.
  ''' </summary>
  ''' <param name="args">The argument</param>
  Public Sub OnWaterPipeRemovedFromOwner(args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    ' Runs on every pipe removal, even for pipes that do not touch this pump, so a source that has
    ' become disconnected elsewhere is still noticed.
    If Not _suspendSrcNodeMgmt Then
      If Not IsConnectedTo(_wtrSrcNode) Then
        ' Called only when the current source is no longer connected; it can change _wtrSrcNode,
        ' which is why the connection is tested again below.
        VerifySourceNode()
      End If
      If args.Item.ConnectsTo(Me) Then
        ' If the removed pipe touched this pump and the source is still disconnected, the source
        ' becomes OtherNode of the old source, using the same undo pack as the removal.
        If Not IsConnectedTo(_wtrSrcNode) Then
          WaterSourceNode(args.UndoPack) = OtherNode(_wtrSrcNode)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Load the properties entries for this
  ''' </summary>
  ''' <param name="pe">The collection of properties for adding properties</param>
  ''' <param name="sr">The site realization</param>
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    ' Base entries are loaded first, and the shared load-section entries are appended after them.
    MyBase.LoadPropertyEntries(pe, sr)
    LoadLoadSectionPropertyEntries(Me, pe)
  End Sub

  ''' <summary>
  ''' Get the specification applicable to the object
  ''' </summary>
  Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As WaterPumpSpec
    ' Returns Nothing for any site realization.
    Return Nothing
  End Function

  ''' <summary>
  ''' A water pump must have one suction and one discharge head.
  ''' </summary>
  Public Overrides ReadOnly Property MinConnections As Integer
    Get
      ' Connection checks that use MinConnections treat a pump with fewer than 2 links as
      ' incomplete.
      Return 2
    End Get
  End Property

  ''' <summary>
  ''' Return a log if the other node cannot connect to this node.
  ''' </summary>
  Public Overridable ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log Implements IMicrogridNode.TestCanBeConnectedToByPath
    Get
      ' Any node other than this pump gets the empty log, meaning no objection; only a
      ' self-connection is rejected.
      If other IsNot Me Then
        Return EMPTY_LOG
      Else
        '  A water pump cannot connect to itself.
        Return GetRejectSelfConnectLog(Me)
      End If
    End Get
  End Property
#End Region

#Region "SpecifiedTrait"

  ''' <summary>
  ''' Get the specification that signifies no choice has been made.
  ''' </summary>
  Public Overrides ReadOnly Property NullSpecification As Specification
    Get
      ' Taken from the Driver.INSTANCE singleton.
      Return Driver.INSTANCE.NullWaterPumpSpec
    End Get
  End Property

  ''' <summary>
  ''' Get all of the possible choices.
  ''' </summary>
  Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
    Get
      ' Comes from the Driver.INSTANCE singleton, so every pump offers the same list.
      Return Driver.INSTANCE.WaterPumpSpecifications
    End Get
  End Property

#End Region

#Region "Elevation"

  Public Property Elevation As Double Implements IElevated.Elevation
    Get
      Return _elevation
    End Get
    Set(value As Double)
      ' A fresh undo pack with an empty description is used, so even a plain assignment is
      ' recorded by the undo manager.
      Elevation(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Elevation(undos As IUndoPack) As Double Implements IElevated.Elevation
    Set(value As Double)
      ' The undo manager gets the old and new values plus ResetElevation to store a value; that
      ' callback is what undo and redo use to restore _elevation.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WaterPump, IElevated, Double)(Me, Me, ELEV_TAG, _elevation, value,
        Sub(v As Double) ResetElevation(v),
        ChangingElevationEvent, AfterChangingElevationEvent, ChangedElevationEvent, ChangeElevationCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        ELEVATION_PROP, "elevation change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(ELEV_TAG, Me, _elevation, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property ElevationDescription As String
    Get
      ' Returns the display text registered for ELEV_TAG on the WaterPump type.
      Return GetDisplayValue(GetType(WaterPump), ELEV_TAG)
    End Get
  End Property

  Public Overridable Function CheckElevation(Optional errLog As Log = Nothing) As Log Implements IElevated.CheckElevation
    ' No elevation-specific rule is checked; the validated log comes back unchanged.
    Return ValidateLog(errLog)
  End Function

  Public ReadOnly Property ElevationUnits As Unit Implements IElevated.ElevationUnits
    Get
      ' Uses the unit system of this pump's water network, so the unit follows that network's
      ' setting.
      Return WaterPump.ElevationUnits(myWaterNet.UnitSystem)
    End Get
  End Property

  Public Shared ReadOnly Property ElevationUnits(fromSys As Common.Units.Managed.System) As Unit
    Get
      ' Elevation is a length, so it uses whatever length unit the given system defines.
      Return fromSys.Length
    End Get
  End Property

  Public Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
    ' Elevation is the only value converted here. The result is written through the undoable
    ' setter with the caller's undos, which may be Nothing.
    Elevation(undos) = ConvertElevation(fromSys, toSys)
  End Sub

  Public Function ConvertElevation(toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
    ' The source system is taken to be the network's current unit system.
    Return ConvertElevation(myWaterNet.UnitSystem, toSys)
  End Function

  Public Function ConvertElevation(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
    Return ConvertElevationValue(Elevation, fromSys, toSys)
  End Function

  Public Shared Function ConvertElevationValue(value As Double, fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
    ' The selector gives ConvertValue the length unit of each system, so the value moves from
    ' fromSys's length unit to toSys's length unit.
    Return ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) ElevationUnits(sys), 6)
  End Function

#End Region

#Region "Load"

  Public Property Interval As Integer Implements ILoadContainer.Interval
    Get
      Return _interval
    End Get
    Set(value As Integer)
      Interval(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Interval(undos As IUndoPack) As Integer Implements ILoadContainer.Interval
    Set(value As Integer)
      ' This overload takes no reset callback, unlike the elevation setter.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, "Water Pump Specification", INTERVAL_TAG, _interval, value,
        ChangingIntervalEvent, AfterChangingIntervalEvent, ChangedIntervalEvent, ChangeIntervalCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        INTERVAL_PROP, "interval change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)(INTERVAL_TAG, Me, _interval, value), undos, Nothing, True)
    End Set
  End Property

  Public Overridable Function CheckInterval(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckInterval
    ' Checks the stored value; TestInterval can also vet a candidate value before it is assigned.
    Return TestInterval(_interval, errLog)
  End Function

  Public Overridable Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestInterval
    ValidateLog(errLog)
    ' Zero and negative intervals add registry entry 5, filled in with the capitalised type-and-ID
    ' string.
    If potential <= 0 Then
      LOGENTMGR.AddEntryIf(Of String)(5, errLog, Me, CType(Driver.LogEntryRegistry, LogEntryRegistry(Of Integer, String)), New Object() {FirstCharUpper(GetTypeAndIDString())})
    End If
    Return errLog
  End Function

  Public Property IntervalUnits As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Get
      Return _intervalUnits
    End Get
    Set(value As TimeAccumulation.Units)
      IntervalUnits(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property IntervalUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Set(value As TimeAccumulation.Units)
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, "Water Pump Specification", INT_UNITS_TAG, _intervalUnits, value,
        ChangingIntervalUnitsEvent, AfterChangingIntervalUnitsEvent, ChangedIntervalUnitsEvent, ChangeIntervalUnitsCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        INTERVAL_UNITS_PROP, "interval units change", Common.Entities.UtilFuncs.BuildChangeDescription(Of TimeAccumulation.Units)("Interval Units", Me, _intervalUnits, value), undos, Nothing, True)
    End Set
  End Property

  Public Overridable Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckIntervalUnits
    ValidateLog(errLog)
    ' The cast gives access to Contains. A unit outside ALLOWED_INTERVAL_UNITS adds entry 7, which
    ' names both the pump and the offending unit.
    If Not CType(ALLOWED_INTERVAL_UNITS, Common.Collections.IReadOnlyCollection(Of TimeAccumulation.Units)).Contains(_intervalUnits) Then
      LOGENTMGR.AddEntryIf(Of String)(7, errLog, Me, CType(Driver.LogEntryRegistry, LogEntryRegistry(Of Integer, String)), New Object() {FirstCharUpper(GetTypeAndIDString()), _intervalUnits.ToString()})
    End If
    Return errLog
  End Function

  Public ReadOnly Property IntervalInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.IntervalInUnits
    Get
      ' Converts _interval from _intervalUnits into the requested units; the stored fields are not
      ' changed.
      Return TimeAccumulation.Convert(_intervalUnits, units, _interval)
    End Get
  End Property

  Public ReadOnly Property IntervalAccumulation As TimeAccumulation Implements ILoadContainer.IntervalAccumulation
    Get
      ' A new TimeAccumulation is built on each call, so it is a snapshot that later edits do not
      ' update.
      Return New TimeAccumulation(_interval, _intervalUnits)
    End Get
  End Property

  Public Property Period As Integer Implements ILoadContainer.Period
    Get
      Return _period
    End Get
    Set(value As Integer)
      Period(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Period(undos As IUndoPack) As Integer Implements ILoadContainer.Period
    Set(value As Integer)
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, "Water Pump Specification", PERIOD_TAG, _period, value,
        ChangingPeriodEvent, AfterChangingPeriodEvent, ChangedPeriodEvent, ChangePeriodCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        PERIOD_PROP, "period change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)(PERIOD_TAG, Me, _period, value), undos, Nothing, True)
    End Set
  End Property

  Public Overridable Function CheckPeriod(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriod
    ' Same pattern as CheckInterval: it delegates to TestPeriod with the stored value.
    Return TestPeriod(_period, errLog)
  End Function

  Public Overridable Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestPeriod
    ValidateLog(errLog)
    ' Zero and negative periods add registry entry 6.
    If potential <= 0 Then
      LOGENTMGR.AddEntryIf(Of String)(6, errLog, Me, CType(Driver.LogEntryRegistry, LogEntryRegistry(Of Integer, String)), New Object() {FirstCharUpper(GetTypeAndIDString())})
    End If
    Return errLog
  End Function

  Public Property PeriodUnits As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Get
      Return _periodUnits
    End Get
    Set(value As TimeAccumulation.Units)
      PeriodUnits(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property PeriodUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Set(value As TimeAccumulation.Units)
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, "Water Pump Specification", PER_UNITS_TAG, _periodUnits, value,
        ChangingPeriodUnitsEvent, AfterChangingPeriodUnitsEvent, ChangedPeriodUnitsEvent, ChangePeriodUnitsCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        PERIOD_UNITS_PROP, "period units change", Common.Entities.UtilFuncs.BuildChangeDescription(Of TimeAccumulation.Units)("Period Units", Me, _periodUnits, value), undos, Nothing, True)
    End Set
  End Property

  Public Overridable Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriodUnits
    ValidateLog(errLog)
    ' A unit outside ALLOWED_PERIOD_UNITS adds entry 8, which names the pump and the unit.
    If Not CType(ALLOWED_PERIOD_UNITS, Common.Collections.IReadOnlyCollection(Of TimeAccumulation.Units)).Contains(_periodUnits) Then
      LOGENTMGR.AddEntryIf(Of String)(8, errLog, Me, CType(Driver.LogEntryRegistry, LogEntryRegistry(Of Integer, String)), New Object() {FirstCharUpper(GetTypeAndIDString()), _periodUnits.ToString()})
    End If
    Return errLog
  End Function

  Public ReadOnly Property PeriodInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.PeriodInUnits
    Get
      ' Converts _period from _periodUnits into the requested units.
      Return TimeAccumulation.Convert(_periodUnits, units, _period)
    End Get
  End Property

  Public ReadOnly Property PeriodAccumulation As TimeAccumulation Implements ILoadContainer.PeriodAccumulation
    Get
      Return New TimeAccumulation(_period, _periodUnits)
    End Get
  End Property

  Public ReadOnly Property NumTimePeriods(Optional inUnits As TimeAccumulation.Units = TimeAccumulation.Units.Hours) As Integer Implements ILoadContainer.NumTimePeriods
    Get
      ' Both values are converted to the same units before dividing, and CInt rounds half to even.
      ' For example, an interval of 10 hours and a period of 4 hours give 2.5, which CInt rounds
      ' to 2.
      Return CInt(IntervalInUnits(inUnits) / PeriodInUnits(inUnits))
    End Get
  End Property

  Public ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) Implements ILoadContainer.LoadDataSets
    Get
      ' Returns the myLoadConfigs field itself, so callers edit this pump's load data sets through
      ' it.
      Return myLoadConfigs
    End Get
  End Property

  Public Property StartDay As DayTypeEnum Implements ILoadContainer.StartDay
    Get
      Return _startDay
    End Get
    Set(value As DayTypeEnum)
      StartDay(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property StartDay(undos As IUndoPack) As DayTypeEnum Implements ILoadContainer.StartDay
    Set(value As DayTypeEnum)
      ' Assigning the current day records no undo step and raises no events.
      If value <> _startDay Then
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, DayTypeEnum)(Me, "Water Pump", START_DAY_TAG, _startDay, value,
          ChangingStartDayEvent, AfterChangingStartDayEvent, ChangedStartDayEvent, ChangeStartDayCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          STARTDAY_PROP, "Start Day", Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("start day", Me, GetEnumDisplayValue(Of DayTypeEnum)(StartDay, "Name"), GetEnumDisplayValue(Of DayTypeEnum)(value, "Name")), undos, Nothing, True)
      End If
    End Set
  End Property

  Public Overridable Function CheckStartDay(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckStartDay
    Return TestStartDay(_startDay, errLog)
  End Function

  Public Overridable Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestStartDay
    ' No rule is checked, so every day passes.
    ValidateLog(errLog)
    Return errLog
  End Function

#End Region

#Region "WaterSourceNode"

  <EventAffiliatedValue>
  Public Property WaterSourceNode As IWaterNode
    Get
      Return _wtrSrcNode
    End Get
    Set(value As IWaterNode)
      ' Like the other plain setters, it goes through the undoable indexed setter with a fresh
      ' pack.
      WaterSourceNode(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property WaterSourceNode(undos As IUndoPack) As IWaterNode
    Set(value As IWaterNode)
      ' ResetWaterSourceNode stores the value; the pipe handlers above go through this setter with
      ' their event's undo pack.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WaterPump, WaterPump, IWaterNode)(Me, Me, "WaterSourceNode", _wtrSrcNode, value,
        Sub(v As IWaterNode) ResetWaterSourceNode(v),
        ChangingWaterSourceNodeEvent, AfterChangingWaterSourceNodeEvent, ChangedWaterSourceNodeEvent, ChangeWaterSourceNodeCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        WTR_SRC_NODE_PROP, "water source node", Common.Entities.UtilFuncs.BuildChangeDescription(Of IWaterNode)("Water Source Node", Me, _wtrSrcNode, value), undos, Nothing, True)
    End Set
  End Property

  Public Overridable Function CheckWaterSourceNode(Optional errLog As Log = Nothing) As Log
    ' No source-node rule is checked; the validated log is returned as is.
    Return ValidateLog(errLog)
  End Function

#End Region

#Region "InitialStatus"

  <EventAffiliatedValue>
  Public Overloads Property InitialStatus As WNTRSettings.LinkStatusEnum
    Get
      ' Overloads the base InitialStatus and reads the value stored on this pump.
      Return _initStatus
    End Get
    Set(value As WNTRSettings.LinkStatusEnum)
      ' Sends the assignment through the indexed InitialStatus setter with a fresh undo pack, like
      ' the other plain setters.
      InitialStatus(New UndoPack("")) = value
    End Set
  End Property

#End Region

End Class
