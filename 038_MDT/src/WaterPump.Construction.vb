' Sets up a water pump: the shared constructor resolves reflection handles and registers numbered
' log-message prototypes once, and the instance constructors either start a fresh pump on a
' network or bus, or deep-copy another pump. The copy path duplicates load tier data and keeps
' only the GUIDs of the copied pump's microgrid and source node in _resDat, not the objects
' themselves. Event handlers keep derived state consistent. Network node additions and removals
' re-point the water source node that sets flow direction. Interval and period changes clear the
' load-status cache and resize every tier's data list. Removing a spec from the driver drops it
' here and falls back to the null spec.
Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Time
Imports Common.Undoing
Imports Common.Util


''' <summary>
''' Represents a pump within a water network.
''' </summary>
Partial Public Class WaterPump
	Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
	Implements ILoadSection
	Implements IElevated

#Region "Attributes"

	''' <summary>
	''' Shared log entry manager keyed by integer; its message prototypes are registered in Shared
	''' Sub New.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterPump), False)

	''' <summary>Name of the property that gives the priority boost of this pump.</summary>
	Public Const PRIORITY_TAG As String = "Priority"
	''' <summary>Name of the property that gives the first day of the load data configured by this water pump.</summary>
	Public Const START_DAY_TAG As String = "Start Day"
	''' <summary>
	''' Name of the data interval length property; Shared Sub New also uses it to look up
	''' INTERVAL_PROP.
	''' </summary>
	Public Const INTERVAL_TAG As String = "Data Interval"
	''' <summary>
	''' Name of the interval units property; prototype 7 tells the user to choose from
	''' ALLOWED_INTERVAL_UNITS.
	''' </summary>
	Public Const INT_UNITS_TAG As String = "Data Interval Units"
	''' <summary>Name of the property that gives the length of a data period, i.e., a week or seasonal.</summary>
	Public Const PERIOD_TAG As String = "Data Period"
	''' <summary>
	''' Give the model units to which the period and period interval units apply, i.e., weeks, seasons, 
	''' hours, minutes, etc.
	''' </summary>
	Public Const PER_UNITS_TAG As String = "Data Period Units"

	''' <summary>Name of the elevation property; also its serialization tag.</summary>
	Public Const ELEV_TAG As String = "Elevation"
	''' <summary>Name of the initial status property; also its serialization tag.</summary>
	Public Const INIT_STAT_TAG As String = "InitialStatus"
	Private Const MG_ID_TAG As String = "MicrogridID"
	Private Const WTR_DIR_SRC_TAG As String = "WaterSourceNodeID"

	''' <summary>
	''' These handles are resolved by name in Shared Sub New. GetProperty returns Nothing when no
	''' public, non-indexed property of that name exists, so renaming a property leaves its handle
	''' Nothing without any error.
	''' </summary>
	Public Shared ReadOnly PRIORITY_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly STARTDAY_PROP As System.Reflection.PropertyInfo
	''' <summary>
	''' Resolved from the literal name "Bus" rather than from a tag constant.
	''' </summary>
	Public Shared ReadOnly BUS_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly ELEVATION_PROP As System.Reflection.PropertyInfo
	''' <summary>
	''' Include INTERVAL_PROP in PropertyChangedEventArgs to indicate that the interval has changed.
	''' </summary>
	Public Shared ReadOnly INTERVAL_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly INIT_STATUS_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly INTERVAL_UNITS_PROP As System.Reflection.PropertyInfo
	''' <summary>
	''' Include PERIOD_PROP in PropertyChangedEventArgs to indicate that the period has changed.
	''' </summary>
	Public Shared ReadOnly PERIOD_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly PERIOD_UNITS_PROP As System.Reflection.PropertyInfo
	''' <summary>
	''' Both this handle and the next are resolved from literal names ("Microgrid",
	''' "WaterSourceNode"), not from the private tags above.
	''' </summary>
	Public Shared ReadOnly MG_PROP As System.Reflection.PropertyInfo
	Public Shared ReadOnly WTR_SRC_NODE_PROP As System.Reflection.PropertyInfo


	''' <summary>Allowed model units for time or accumulation intervals for a load data record interval length.</summary>
	Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As Common.Collections.IList(Of TimeAccumulation.Units)
	''' <summary>Allowed model units for time or accumulation periods for a load data record period length.</summary>
	Public Shared ReadOnly ALLOWED_PERIOD_UNITS As Common.Collections.IList(Of TimeAccumulation.Units)

	''' <summary>This gives the specific control attributes that the expectations file must provide for a pump.</summary>
	Public Shared ReadOnly ATTRIBUTES() As WaterControlAttribute

	''' <summary>
	''' Declared WithEvents on the driver singleton so that myDriver_RemovedWaterPumpSpecification
	''' receives spec removals.
	''' </summary>
	Private WithEvents myDriver As Driver = Driver.INSTANCE
	Private _startDay As DayTypeEnum = DayTypeEnum.Monday
	''' <summary>
	''' Reference to the tier load data for this pump.
	''' </summary>
	Protected WithEvents myLoadConfigs As UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier) = New UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier)(8, SortType.Ascending)
	''' <summary>The length of the interval for which load data is measured.</summary>
	Private _interval As Integer = 1
	''' <summary>The units associated with interval.</summary>
	Private _intervalUnits As Common.Time.TimeAccumulation.Units = Common.Time.TimeAccumulation.Units.days
	''' <summary>The length of interval for which data is given.</summary>
	Private _period As Integer = 1
	''' <summary>
	''' With the defaults (1 day interval, 1 week period), a new pump describes one week of data at
	''' daily steps.
	''' </summary>
	Private _periodUnits As Common.Time.TimeAccumulation.Units = TimeAccumulation.Units.weeks
	''' <summary>
	''' When True, me_CausesDataListResize still clears the load-status cache but leaves the tier
	''' data lists at their current length.
	''' </summary>
	Private _resizeSuspended As Boolean = False
	''' <summary>
	''' Used to cache the load status of this pump based on its load data record.  Remove when ever a change
	''' is made to the load data record.
	''' </summary>
	Private _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double) = Nothing
	''' <summary>Define the elevation in [<see cref="PhysicalConverter.ElevationUnit"/>].</summary>
	Private _elevation As Double = 0
	''' <summary>Define the initial status for a water pump.  This is the WNTR definition.</summary>
	Private _initStatus As WNTRSettings.LinkStatusEnum = WNTRSettings.LinkStatusEnum.Open
	''' <summary>
	''' When True, OnNetworkRemovedNode and VerifySourceNode leave the source node alone;
	''' OnNetworkAddedNode still runs if a source node is already set.
	''' </summary>
	Private _suspendSrcNodeMgmt As Boolean = False
	''' <summary>The node water is drawn from, which sets the pump's flow direction.</summary>
	Private _wtrSrcNode As IWaterNode
	''' <summary>
	''' Holds the GUIDs of the copied pump's microgrid and source node, with Guid.Empty for either
	''' one that was absent; among the constructors, only the copy constructor fills it.
	''' </summary>
	Private _resDat As ResolveData

#End Region 'Attributes

#Region "Constructors"

	''' <summary>
	''' Runs once per type, before first use. ALLOWED_INTERVAL_UNITS and ALLOWED_PERIOD_UNITS must
	''' be filled before prototypes 7 and 8 are built, because those message texts list their
	''' contents.
	''' </summary>
	Shared Sub New()
		PRIORITY_PROP = GetType(WaterPump).GetProperty(PRIORITY_TAG, Type.EmptyTypes)
		STARTDAY_PROP = GetType(WaterPump).GetProperty(START_DAY_TAG, Type.EmptyTypes)
		BUS_PROP = GetType(WaterPump).GetProperty("Bus", Type.EmptyTypes)
		ELEVATION_PROP = GetType(WaterPump).GetProperty(ELEV_TAG, Type.EmptyTypes)
		INTERVAL_PROP = GetType(WaterPump).GetProperty(INTERVAL_TAG, Type.EmptyTypes)
		INIT_STATUS_PROP = GetType(WaterPump).GetProperty(INIT_STAT_TAG, Type.EmptyTypes)
		INTERVAL_UNITS_PROP = GetType(WaterPump).GetProperty(INT_UNITS_TAG, Type.EmptyTypes)
		PERIOD_PROP = GetType(WaterPump).GetProperty(PERIOD_TAG, Type.EmptyTypes)
		PERIOD_UNITS_PROP = GetType(WaterPump).GetProperty(PER_UNITS_TAG, Type.EmptyTypes)
		MG_PROP = GetType(WaterPump).GetProperty("Microgrid", Type.EmptyTypes)
		WTR_SRC_NODE_PROP = GetType(WaterPump).GetProperty("WaterSourceNode", Type.EmptyTypes)
		' The order of entries here sets the order in which units appear in prototype 7's message.
		ALLOWED_INTERVAL_UNITS = New Common.Collections.List(Of TimeAccumulation.Units)(2) From {
			TimeAccumulation.Units.QuarterYears,
			TimeAccumulation.Units.weeks,
			TimeAccumulation.Units.days,
			TimeAccumulation.Units.hours,
			TimeAccumulation.Units.minutes}
		ALLOWED_PERIOD_UNITS = New Common.Collections.List(Of TimeAccumulation.Units)(2) From {
			TimeAccumulation.Units.years,
			TimeAccumulation.Units.QuarterYears,
			TimeAccumulation.Units.weeks}

		' The numbers in braces are filled from message arguments, in the order given by the
		' description array. Prototypes 0–2 cover a wrong bus, no bus path and several bus paths.
		LOGENTMGR.Prototype(1) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} of {2}/{1} is connected by paths to {3} which is the wrong bus.",
		 "It is possible to create connections that attach an item to a bus to which it is not assigned.  This will cause errors in the simulation.",
		 New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset.", "The type and name of the wrongly connected bus."})
		LOGENTMGR.Prototype(0) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} of {2}/{1} is not connected to its bus by paths.",
		 "Tracing the graph of the asset indicates that the asset cannot be reached from its assigned bus.",
		 New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})
		LOGENTMGR.Prototype(2) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} of {2}/{1} is connected by paths to multiple busses.  Only 1 is allowed.",
		 "It is possible to create connections that attach a bus specific item to more than one bus.  This will cause errors in the simulation.",
		 New String() {"The type and name of this asset.", "The type and name of the owner of this asset.", "The type and name of the microgrid owner of this asset."})
		LOGENTMGR.Prototype(5) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} of {1} cannot have a zero or negative data interval.",
		 "The data interval must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
		 New String() {"The type and name of this pump specification."})
		LOGENTMGR.Prototype(6) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} of {1} cannot have a zero or negative data period.",
		 "The data period must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
		 New String() {"The type and name of this pump specification."})
		LOGENTMGR.Prototype(12) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} cannot be connected to more than two other water nodes.",
		 "Pumps can only be directly connected to two other water nodes.  If you wish to connect to multiple others, then add a junction connected to the pipe and connect multiple nodes to it.",
		 New String() {"The type and name of this pump specification."})
		LOGENTMGR.Prototype(13) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} must be connected to two other water nodes.",
		 "Pumps must be connected to two other water nodes in order to have both a source node and a sink node.",
		 New String() {"The type and name of this pump specification."})

		' Reads index 0 before the loop, so this assumes the list is not empty. Enum ToString
		' gives member names, so the result here is "QuarterYears, weeks, days, hours, minutes".
		Dim intUnitsList As String = ALLOWED_INTERVAL_UNITS(0).ToString()
		Dim perUnitsList As String
		For idx As Integer = 1 To ALLOWED_INTERVAL_UNITS.Count - 1
			intUnitsList = intUnitsList & ", " & ALLOWED_INTERVAL_UNITS(idx).ToString()
		Next idx
		LOGENTMGR.Prototype(7) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} has invalid interval units assigned {1}.",
		 "The data interval time units must be chosen from the list of allowable units.  They are: " & intUnitsList & ".",
		 New String() {"The type and name of this pump specification."})
		' Built the same way, this gives "years, QuarterYears, weeks".
		perUnitsList = ALLOWED_PERIOD_UNITS(0).ToString()
		For idx As Integer = 1 To ALLOWED_PERIOD_UNITS.Count - 1
			perUnitsList = perUnitsList & ", " & ALLOWED_PERIOD_UNITS(idx).ToString()
		Next idx
		LOGENTMGR.Prototype(8) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} has invalid period units assigned {1}.",
		 "The data period time units must be chosen from the list of allowable units.  They are: " & perUnitsList & ".",
		 New String() {"The type and name of this pump specification.", "The invalid units that are currently assigned."})
		LOGENTMGR.Prototype(9) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} has no load tiers defined.",
		 "The pump specification has no load tier data associated with it.  In order for the pump specification to have any effect, it must be given some load data.",
		 New String() {"The type and name of this pump specification."})
		LOGENTMGR.Prototype(10) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "Bus entity {0} is not connected/assigned to any bus.  ",
		 "All bus entities must be connected to 1 and only 1 bus.",
		 New String() {"The type and name of this asset."})
		LOGENTMGR.Prototype(11) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "A source node defining direction of water flow has not been assigned for {0}.",
		 "Direction of flow for a water pump is defined by assigning a source node.  This must be in place in order to perform a hydraulics analysis.",
		 New String() {})
		LOGENTMGR.Prototype(14) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		 "{0} is not part of a water network or a water network design option.",
		 "This can happen when a water pump is created but not explicitly added to a water network or water network design option.",
		 New String() {"The type and name of the this water pump."})
		LOGENTMGR.AssertEntityType(GetType(WaterPump))

		' The control attributes are FLOW and SETTING as Double, and STATUS as the WNTR link
		' status enum.
		ATTRIBUTES = New WaterControlAttribute() {
			New WaterControlAttribute("FLOW", GetType(Double)),
			New WaterControlAttribute("STATUS", GetType(WNTRSettings.LinkStatusEnum)),
			New WaterControlAttribute("SETTING", GetType(Double))}
	End Sub

	''' <summary>
	''' Chains to the (network, name) overload with an empty name, which sets the baseline spec to
	''' the driver's null pump spec.
	''' </summary>
	Public Sub New(ByVal wn As WaterNetwork)
		Me.New(wn, String.Empty)
	End Sub

	''' <summary>
	''' Builds a pump with no network. This path goes through the (network, bus, name) overload,
	''' which does not assign the null baseline spec.
	''' </summary>
	Public Sub New(ByVal forBus As Bus)
		Me.New(Nothing, forBus, String.Empty)
	End Sub

	Public Sub New(ByVal wn As WaterNetwork, ByVal forBus As Bus)
		Me.New(wn, forBus, String.Empty)
	End Sub

	''' <summary>
	''' The bus is assigned after base construction. me_ChangedBus handles ChangedBus by adopting
	''' the bus's microgrid.
	''' </summary>
	Public Sub New(ByVal wn As WaterNetwork, ByVal forBus As Bus, ByVal name As String)
		MyBase.New(wn, name)
		Me.Bus = forBus
	End Sub

	''' <summary>
	''' Of the non-copy constructors, only this path, and the network-only one that chains to it,
	''' sets BaselineSpecification to Driver.INSTANCE.NullWaterPumpSpec.
	''' </summary>
	Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
		MyBase.New(wn, name)
		Me.BaselineSpecification = Driver.INSTANCE.NullWaterPumpSpec
	End Sub

	''' <summary>
	''' The copy is placed in the source pump's own network.
	''' </summary>
	Public Sub New(ByVal copy As WaterPump, ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
		Me.New(copy, copy.WaterNetwork, forBus, copyUID)
	End Sub

	Public Sub New(ByVal copy As WaterPump, Optional ByVal copyUID As Boolean = False)
		Me.New(copy, copy.WaterNetwork, copyUID)
	End Sub

	''' <summary>
	''' Main copy constructor. Scalar settings are copied field by field, and load configurations
	''' are deep-cloned through DuplicateAll. The microgrid and source node are not assigned; only
	''' their GUIDs go into _resDat. _lStatCache and _resizeSuspended keep their defaults.
	''' </summary>
	Public Sub New(ByVal copy As WaterPump, ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False)
		MyBase.New(copy, forWN, copyUID)
		_priority = copy._priority
		_startDay = copy._startDay
		_interval = copy._interval
		_intervalUnits = copy._intervalUnits
		_period = copy._period
		_periodUnits = copy._periodUnits
		_elevation = copy._elevation
		_initStatus = copy._initStatus
		Me.DuplicateAll(Of LoadDataWithTier)(copy.myLoadConfigs, myLoadConfigs, copyUID)
		Me._resDat = New ResolveData With {
			.MicrogridID = If(copy.Microgrid IsNot Nothing, copy.Microgrid.GUID, Guid.Empty),
			.SrcNodeID = If(copy.WaterSourceNode IsNot Nothing, copy.WaterSourceNode.GUID, Guid.Empty)}
	End Sub

	''' <summary>
	''' Runs the full copy first, then assigns the bus, so the bus change happens on a fully
	''' initialised pump.
	''' </summary>
	Public Sub New(ByVal copy As WaterPump, ByVal forWN As WaterNetwork, ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
		Me.New(copy, forWN, copyUID)
		Me.Bus = forBus
	End Sub

#End Region 'Constructors

#Region "Properties"

	''' <summary>
	''' True when FindAllPipes returns at least one pipe between this pump and toNode.
	''' </summary>
	Private ReadOnly Property IsConnectedTo(ByVal toNode As IWaterNode) As Boolean
		Get
			Return UtilFuncs.FindAllPipes(Me, toNode).Count > 0
		End Get
	End Property

#End Region 'Properties

#Region "Methods"

	''' <summary>
	''' The add and remove handlers for valves, reservoirs, pumps and tanks all funnel into
	''' OnNetworkAddedNode or OnNetworkRemovedNode. They pass on the event's undo pack, so any
	''' source-node change is undone together with the list change.
	''' </summary>
	Private Sub myWaterNet_AddedWaterValve(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve))
		OnNetworkAddedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_RemovedWaterReservoir(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
		OnNetworkRemovedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_AddedWaterReservoir(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
		OnNetworkAddedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_RemovedWaterPump(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
		OnNetworkRemovedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_AddedWaterPump(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
		OnNetworkAddedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_RemovedWaterTank(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank))
		OnNetworkRemovedNode(args.Item, args.UndoPack)
	End Sub

	Private Sub myWaterNet_AddedWaterStorageTank(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank))
		OnNetworkAddedNode(args.Item, args.UndoPack)
	End Sub

	''' <summary>
	''' Only acts when the removed node is the current source. The source is then reassigned to
	''' whatever OtherNode(Nothing) returns, recorded in the same undo pack.
	''' </summary>
	Private Sub OnNetworkRemovedNode(ByVal removed As IWaterNode, ByVal undos As IUndoPack)
		If Not _suspendSrcNodeMgmt AndAlso _wtrSrcNode Is removed Then
			Me.WaterSourceNode(undos) = Me.OtherNode(Nothing)
		End If
	End Sub

	''' <summary>
	''' Adopts the added node as source only when the current source has no pipe to this pump and
	''' the new node does. Example: the pipe to source tank A was deleted, then reservoir B is added
	''' already piped to the pump, so B becomes the source.
	''' </summary>
	Private Sub OnNetworkAddedNode(ByVal added As IWaterNode, ByVal undos As IUndoPack)
		If Not _suspendSrcNodeMgmt OrElse _wtrSrcNode IsNot Nothing Then
			If Not Me.IsConnectedTo(WaterSourceNode) AndAlso Me.IsConnectedTo(added) Then
				Me.WaterSourceNode(undos) = added
			End If
		End If
	End Sub

	''' <summary>
	''' If there is no source, the field is written directly, without going through the
	''' WaterSourceNode property, so no undo entry is made. Otherwise the pipes are scanned for one
	''' that reaches the source. If none is found, the method falls through without changing
	''' anything.
	''' </summary>
	Private Sub VerifySourceNode()
		Dim pipes As Common.Collections.IList(Of WaterPipe)
		If Not _suspendSrcNodeMgmt Then
			If WaterSourceNode Is Nothing Then
				_wtrSrcNode = Me.OtherNode(Nothing)
				Exit Sub
			End If
			pipes = UtilFuncs.FindAllPipes(Me, False)
			For Each pipe As WaterPipe In pipes
				If pipe.ConnectsTo(WaterSourceNode) Then
					Exit Sub
				End If
			Next pipe
		End If
	End Sub

	''' <summary>
	''' Delegates validation of a load configuration's string ID change to the shared helper,
	''' labelled "Load Configuration" and checked against this pump's list.
	''' </summary>
	Private Sub tlConfig_ChangingStringID(ByVal who As Identified.IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String))
		UtilFuncs.entity_ChangingStringID(Of Guid, LoadDataWithTier)(who, Me, myLoadConfigs, "Load Configuration", args)
	End Sub

	''' <summary>
	''' Clones each item, with or without its UID, adds it to the target and absorbs it into
	''' IDMapManager. When UIDs are not copied, the original item is also mapped to the clone's new
	''' GUID.
	''' </summary>
	Private Sub DuplicateAll(Of ET As IEntity)(ByVal [from] As Common.Collections.IReadOnlyCollection(Of ET), ByVal into As IKeyedCollection(Of Guid, ET), ByVal copyUID As Boolean)
		For Each item As ET In [from]
			Dim dup As ET = CType(item.Clone(copyUID), ET)
			into.Add(dup)
			IDMapManager.AbsorbFrom(dup)
			If Not copyUID Then
				IDMapManager(item) = dup.GUID
			End If
		Next item
	End Sub

	''' <summary>
	''' When a removed microgrid line touched this pump, all paths are rebuilt. If the pump can no
	''' longer reach any bus but still has one, it leaves that bus's load sections and then its bus
	''' is cleared. The removal must come first, because Me.Bus is Nothing afterwards.
	''' </summary>
	Private Sub myMicrogrid_RemovedLine(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Line)) Handles myMicrogrid.RemovedLine
		If args.Item.ConnectsTo(Me) Then
			Dim allPaths As System.Collections.Generic.IList(Of Path) = sender.BuildAllPaths(False)
			If UtilFuncs.FindAnyConnectedBus(UtilFuncs.FindAllPaths(Me, allPaths), Nothing) Is Nothing AndAlso Me.Bus IsNot Nothing Then
				Me.Bus.LoadSections.Remove(Me, args.UndoPack)
				Me.Bus(args.UndoPack) = Nothing
			End If
		End If
	End Sub

#End Region 'Methods

#Region "ILoadSection implementation"

	''' <summary>
	''' Dropping the cached tuple makes the next load-status read recompute it from the load data.
	''' </summary>
	Private Sub ClearLoadStatCache()
		_lStatCache = Nothing
	End Sub

	''' <summary>
	''' A non-null new bus makes the pump adopt that bus's microgrid in the same undo pack; clearing
	''' the bus leaves the microgrid unchanged.
	''' </summary>
	Private Sub me_ChangedBus(ByVal sender As IBusEntity, ByVal args As Events.ModifiedValueWithUndoEventArgs(Of Bus)) Handles Me.ChangedBus
		If args.NewValue IsNot Nothing Then
			Me.Microgrid(args.UndoPack) = args.NewValue?.Microgrid
		End If
	End Sub

#Region "ILoadContainer Implementation"

	''' <summary>
	''' Any change to interval, interval units, period or period units clears the cache, even while
	''' resizing is suspended. It then resizes each tier's list to NumTimePeriods(weeks) entries,
	''' padding with 0, in the event's undo pack.
	''' </summary>
	Private Sub me_CausesDataListResize(ByVal sender As ILoadContainer, ByVal args As UndoPackEventArgs) _
	 Handles Me.ChangedInterval, Me.ChangedIntervalUnits, Me.ChangedPeriod, Me.ChangedPeriodUnits
		ClearLoadStatCache()
		If Not _resizeSuspended Then
			For Each dataTiers As LoadDataWithTier In myLoadConfigs
				dataTiers.LoadDataList(args.UndoPack) = dataTiers.ResizeDataList(Me.NumTimePeriods(TimeAccumulation.Units.weeks), 0)
			Next dataTiers
		End If
	End Sub

	''' <summary>
	''' Cancels the add with an error once the count reaches MaxDataSets. For example, with a
	''' maximum of 3 and 3 sets already present, a fourth is refused.
	''' </summary>
	Private Sub me_AddingLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles Me.AddingLoadDataSet
		If Me.LoadDataSets.Count >= Me.MaxDataSets() Then
			args.CancelWithReason(FirstCharUpper(Me.GetTypeAndIDString()) & _
			 "already has the maximum allowable number of data sets (" & Me.MaxDataSets().ToString & ").", LogCategories.Error)
		End If
	End Sub

#End Region

#End Region 'ILoadSection implementation

#Region "IWaterNodeLink Overrides"

	''' <summary>
	''' A spec removed from the driver is first removed from this pump's Specifications in the same
	''' undo pack. If it was the baseline, the baseline reverts to the null pump spec.
	''' </summary>
	Private Sub myDriver_RemovedWaterPumpSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPumpSpec)) _
	 Handles myDriver.RemovedWaterPumpSpecification
		Specifications.Remove(args.Item, args.UndoPack)
		If args.Item Is BaselineSpecification Then
			Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullWaterPumpSpec
		End If
	End Sub

#End Region

#Region "IElevated implementation"

	''' <summary>
	''' Pushes the new voltage to all voltage levels, using the event's undo pack.
	''' </summary>
	Private Sub me_ChangedVoltage(ByVal sender As IVoltageNode, ByVal args As ModifiedValueWithUndoEventArgs(Of System.Numerics.Complex)) _
	 Handles Me.ChangedVoltage
		Me.SetAllVoltageLevels(args.NewValue, args.UndoPack)
	End Sub

#End Region 'IElevated Implementation

#Region "ITransmitter Implementation"

	''' <summary>
	''' Adds one suboption per spec in Specifications; a Nothing target does nothing.
	''' </summary>
	Private Sub MakeAllSuboptions(ByVal into As WaterPumpOption)
		If into IsNot Nothing Then
			For Each opt As WaterPumpSpec In Specifications
				MakeSuboption(opt, into)
			Next opt
		End If
	End Sub

	''' <summary>
	''' Each suboption is built from the target option, this pump's water network and the given
	''' spec.
	''' </summary>
	Private Sub MakeSuboption(ByVal forSpec As WaterPumpSpec, ByVal into As WaterPumpOption)
		If into IsNot Nothing Then
			into.ModelSuboptions.Add(New WaterPumpSpecSuboption(into, Me.myWaterNet, forSpec))
		End If
	End Sub

#End Region 'ITransmitter Implementation

End Class
