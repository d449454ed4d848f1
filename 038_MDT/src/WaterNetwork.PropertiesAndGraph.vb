Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Reflection.BindingFlags
Imports System.Numerics

Imports MDT.BasicDamageModeResources

Imports Common
Imports Common.Time
Imports Common.Tuples
Imports Common.Units
Imports Common.Units.Managed
Imports Common.Util.UtilFuncs
Imports Common.Events.UtilFuncs
Imports Common.Logging.UtilFuncs
Imports Common.Logging
Imports Common.Entities
Imports Common.Identified
Imports Common.Databinding
Imports Common.Collections
Imports Common.Numeric.MathExt
Imports Common.Exceptions
Imports Common.Scenarios
Imports Common.Serialization
Imports Common.Distributions.FailureModes
Imports Common.Undoing
Imports Common.Distributions

Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Events"

#Region "Unit-system-conversion Event broadcasters"

#End Region

#Region "ISiteEntity Event broadcasters"

    Private Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

#End Region

#End Region

#Region "Shared Properties"


#End Region 'Shared Properties

#Region "Private Properties"

    Private WithEvents myJunctions As UIDObservableKeyedBindingListWithUndo(Of WaterJunction)

    Private WithEvents myDesOpts As UIDObservableKeyedBindingListWithUndo(Of WaterNetworkDesignOption)

#End Region ' Properties

#Region "Public Properties"

    Public ReadOnly Property TemporaryJunctions As IList(Of TemporaryWaterJunction)
        Get
            Return _TemporaryJunctions
        End Get
    End Property

    Public Property FreezePipeNames As Boolean
        Get
            Return _FreezePipeNames
        End Get
        Set(value As Boolean)
            _FreezePipeNames = value
        End Set
    End Property

#End Region

    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
        pe.AddSubProperty("Fixed Cost", FixedCost, "Cost", GetDisplayValue(Of WaterNetwork)(Me, "FixedCost"), PropertyEntry.COST_STYLE)
        pe.AddSubProperty("Fixed Weight", FixedWeight, "Weight", GetDisplayValue(Of WaterNetwork)(Me, "FixedWeight"), PropertyEntry.WEIGHT_STYLE)
        pe.AddSubProperty("Fixed Volume", FixedVolume, "Volume", GetDisplayValue(Of WaterNetwork)(Me, "FixedVolume"), PropertyEntry.VOLUME_STYLE)

        Dim demUnit As Unit = UnitSystem.UnitOf(Driver.Units.Demand)
        Dim rStyle As New PropertyStyle("WaterDemand", "#,##0.##", demUnit.ToUnitString)

        GetLoadProperties(pe, FixedLoadValues, UsedLoadTiers, Function(t As LoadTier) FixedLoadValues(t), rStyle, "Demand")
    End Sub

    Public ReadOnly Property FixedLoadValues() As Tuple(Of Double, Double, Double)
        Get
            ' The first read computes the pump load statistics and caches them in _lStatCache;
            ' later reads return that same tuple without recomputing.
            If _lStatCache IsNot Nothing Then Return _lStatCache

            _lStatCache = ComputeLoadStats(Pumps)
            Return _lStatCache
        End Get
    End Property

    Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
        Get
            ' The per-tier overload is not cached, so ComputeLoadStats runs on every read.
            Return ComputeLoadStats(Pumps, ofTier)
        End Get
    End Property

    Public Shared ReadOnly Property AllowedUnitSystems As IReadOnlyList(Of Managed.System)
        Get
            Return ALLOWED_UNIT_SYSTEMS
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the <see cref="Common.Parts.Site">Site</see>
    ''' upon which the <see cref="WaterNetwork"/> is installed.
    ''' </summary>
    ''' <value>The <see cref="Common.Parts.Site">Site</see> that this item is
    ''' to associate itself with.</value>
    ''' <remarks>The <see cref="WaterNetwork"/> cannot change its site.</remarks>
    Public Property Site As Site Implements ISiteEntity.Site
        Get
            ' The site is held in the inherited mySOS field and cast on read.
            Return DirectCast(mySOS, Site)
        End Get
        Set(s As Site)
            ' The site is fixed once set, so assigning it always throws, even when the same site
            ' is assigned again.
            Throw New ApplicationError("Cannot reset the site on a water network.")
        End Set
    End Property

    Public WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
        Set(s As Site)
            ' This undoable overload always throws too, so no undo pack ever records a site
            ' change.
            Throw New ApplicationError("Cannot reset the site on a water network.")
        End Set
    End Property

    <EventAffiliatedValue()>
    <Description("The current system of units being used by this water network.")>
    Public Property UnitSystem() As Common.Units.Managed.System
        Get
            Return _unitSys
        End Get
        Set(value As Common.Units.Managed.System)
            ' A plain assignment always goes through the undoable setter, with a new UndoPack that
            ' has an empty name.
            Me.UnitSystem(New UndoPack("")) = value
        End Set
    End Property

    Public Shared ReadOnly Property UnitSystemDescription As String
        Get
            Return GetDisplayValue(GetType(WaterNetwork), UNIT_SYS_TAG)
        End Get
    End Property

#Region "Undoable/Redoable Property Accessors -- Methods to Set Values"

    ''' <summary>
    ''' Sets the <see cref="UnitSystem"/> property within the <see cref="UndoManager"/> / Undo system.
    ''' </summary>
    ''' <param name="value">The desired <see cref="UnitSystem"/> value.</param>
    ''' <param name="undos">The <see cref="IUndoPack" /> within which to place the action creating this change,
    ''' if applicable.  If <paramref name="undos"/> = Nothing, then the change will be executed but not
    ''' placed inside the <see cref="UndoManager"/></param>
    ''' <remarks></remarks>
    Public WriteOnly Property UnitSystem(undos As IUndoPack) As Common.Units.Managed.System
        Set(value As Common.Units.Managed.System)
            ' The check compares by reference, so assigning the current system raises no events
            ' and records no undo step.
            If value Is UnitSystem Then Return

            ' The old value is read from _unitSys before the change. ResetUnitSystem is the only
            ' action passed in for applying a value.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, UNIT_SYS_TAG, _unitSys, value,
                                                      Sub(v As Common.Units.Managed.System)
                                                          ResetUnitSystem(v)
                                                      End Sub,
                                                      ChangingUnitSystemEvent, AfterChangingUnitSystemEvent, ChangedUnitSystemEvent, ChangeUnitSystemCanceledEvent,
                                                      Sub(s As String) RaisePropertyChanged(s), UNIT_SYS_PROP, "Unit System",
                                                      Common.Undoing.UtilFuncs.BuildChangeDescription(Of Common.Units.Managed.System)("unit system", TypeName, UnitSystem, value),
                                                      undos)
        End Set
    End Property

#End Region

#Region "Unit System Support Functions"

    Public Overridable Function CheckUnitSystem(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function
#End Region 'Unit System support functions

#Region "Functions to know about"

    ''' <summary>
    ''' Gets the type name for a WaterNetwork (typically the word "Water network").
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

#End Region ' ToString generator and TypeName

#Region "Graph Building"

    Public Function BuildGraph() As WaterNetwork.Graph
        ' Nodes are built first because the edge pass works on the graph that already holds the
        ' nodes.
        Return BuildGraphEdgesOnly(BuildGraphNodesOnly)
    End Function

    Public Function BuildGraph(withOptions As IEnumerable(Of WaterNetworkDesignOption)) As WaterNetwork.Graph
        ' All option nodes go in before any option edge, so an edge added by one option can refer
        ' to a node added by any option.
        Dim g As WaterNetwork.Graph = BuildGraphNodesOnly()

        ' nodes only
        If Not withOptions.IsNullOrEmpty Then
            For Each opt As WaterNetworkDesignOption In withOptions
                opt.AppendNodesIntoGraph(g)
            Next
        End If

        ' edges only
        If Not withOptions.IsNullOrEmpty Then
            For Each opt As WaterNetworkDesignOption In withOptions
                opt.AppendEdgesIntoGraph(g)
            Next
        End If

        Return BuildGraphEdgesOnly(g)
    End Function

    Public Function BuildGraph(withReals As IEnumerable(Of WaterNetworkDesignOptionRealization)) As WaterNetwork.Graph
        Dim g As WaterNetwork.Graph = BuildGraphNodesOnly()

        ' network nodes only
        If Not withReals.IsNullOrEmpty Then
            For Each real As WaterNetworkDesignOptionRealization In withReals
                real.AppendNodesIntoGraph(g, True)
            Next
        End If

        ' network edges only
        If Not withReals.IsNullOrEmpty Then
            For Each real As WaterNetworkDesignOptionRealization In withReals
                real.AppendEdgesIntoGraph(g)
            Next
        End If

        ' Only this overload passes the realizations on to the final edge pass.
        Return BuildGraphEdgesOnly(g, withReals)
    End Function

    Public Function BuildGraph(withOptions As IEnumerable(Of WaterNetworkDesignOption),
                           withReals As IEnumerable(Of WaterNetworkDesignOptionRealization)) As WaterNetwork.Graph
        ' Options that already have a realization are dropped here, so each of them enters the
        ' graph once, through its realization.
        Dim reducedList As IEnumerable(Of WaterNetworkDesignOption) = ReduceOptList(withOptions, withReals)
        Dim g As WaterNetwork.Graph = BuildGraphNodesOnly()

        ' network nodes only
        If Not withReals.IsNullOrEmpty Then
            For Each real As WaterNetworkDesignOptionRealization In withReals
                real.AppendNodesIntoGraph(g, True)
            Next
        End If

        ' option nodes only
        If Not reducedList.IsNullOrEmpty Then
            For Each opt As WaterNetworkDesignOption In reducedList
                opt.AppendNodesIntoGraph(g)
            Next
        End If

        ' network edges only
        If Not withReals.IsNullOrEmpty Then
            For Each real As WaterNetworkDesignOptionRealization In withReals
                real.AppendEdgesIntoGraph(g)
            Next
        End If

        ' option edges only
        If Not reducedList.IsNullOrEmpty Then
            For Each opt As WaterNetworkDesignOption In reducedList
                opt.AppendEdgesIntoGraph(g)
            Next
        End If

        Return BuildGraphEdgesOnly(g)
    End Function

    ''' <summary>
    ''' Options are matched to realizations by reference (real.Option Is opt), not by ID. Input
    ''' order is kept. This costs one pass over withReals for each option.
    ''' </summary>
    Public Function ReduceOptList(withOpts As IEnumerable(Of WaterNetworkDesignOption), withReals As IEnumerable(Of WaterNetworkDesignOptionRealization)) As IEnumerable(Of WaterNetworkDesignOption)
        Dim lst As New List(Of WaterNetworkDesignOption)(withOpts.Count)

        For Each opt As WaterNetworkDesignOption In withOpts
            Dim usedByReal As Boolean = False
            For Each real As WaterNetworkDesignOptionRealization In withReals
                If real.Option Is opt Then
                    usedByReal = True
                    Exit For
                End If
            Next

            If Not usedByReal Then lst.Add(opt)
        Next

        Return lst
    End Function

#End Region ' Build Graph and Branch

#Region "Fragility"

    ''' <summary>
    ''' Gets a boolean value indicating whether this <see cref="WaterNetwork"/> has
    ''' any <see cref="Common.Distributions.Fragility">Fragility</see> in its
    ''' <see cref="WaterPipe"/>s, <see cref="WaterValve"/>s, <see cref="WaterPump"/>s,
    ''' or <see cref="WaterStorageTank"/>s.
    ''' </summary>
    Public ReadOnly Property HasAnyFragility() As Boolean
        Get
            ' This checks pipes, pumps, tanks and valves, then each design option, and returns on
            ' the first hit. Reservoirs and junctions are not checked.
            If UtilFuncs.HasAnyFragility(New IEnumerable(Of IFragile)() {myPipes, myPumps, myTanks, myValves}) Then Return True

            For Each desOpt In myDesOpts
                If desOpt.HasAnyFragility Then Return True
            Next
            Return False
        End Get
    End Property

#End Region

#Region "FailureMode"

    ''' <summary>
    ''' Gets a boolean value indicating whether this <see cref="WaterNetwork"/> has any <see cref="FailureMode"/> 
    ''' in any of its parts.
    ''' </summary>
    Public ReadOnly Property HasAnyFailureModes() As Boolean
        Get
            ' Same part set as HasAnyFragility. The checks stop at the first collection that
            ' reports a failure mode.
            If UtilFuncs.HasAnyFailureModes(myPipes) Then Return True
            If UtilFuncs.HasAnyFailureModes(myPumps) Then Return True
            If UtilFuncs.HasAnyFailureModes(myTanks) Then Return True
            If UtilFuncs.HasAnyFailureModes(myValves) Then Return True

            For Each desOpt In myDesOpts
                If desOpt.HasAnyFailureModes Then Return True
            Next
            Return False
        End Get
    End Property

#End Region

#Region "Bounds"

    ''' <summary>
    ''' Computes the aggregated <see cref="RectangleF"/> bounding structure that is necessary to encompass
    ''' all <see cref="ILocated"/>s contained in this <see cref="WaterNetwork"/>.
    ''' </summary>
    ''' <returns>A <see cref="RectangleF"/> structure necessary to encompass all <see cref="ILocated"/>s contained in
    ''' this <see cref="WaterNetwork"/> to modeling precision.</returns>
    ''' <remarks></remarks>
    Public Overridable Function ComputeBounds() As RectangleF
        ' Pipes are not in this list. The bounds come from pumps, tanks, valves, reservoirs and
        ' junctions, and then each design option's bounds are merged in.
        Dim bnds As RectangleF = UtilFuncs.ComputeBounds(New IEnumerable(Of ILocated)() {myPumps, myTanks, myValves, myReservoirs, myJunctions})
        For Each desOpt As WaterNetworkDesignOption In myDesOpts
            bnds = UtilFuncs.ComputeBounds(bnds, desOpt.ComputeBounds())
        Next

        If bnds = RectangleF.Empty Then bnds = New RectangleF(0, 0, 0, 0)

        Return bnds
    End Function

#End Region ' Bounds

#Region "Scenario Support"

    ''' <summary>
    ''' Gets a value indicating the size of the search space for this <see cref="WaterNetwork"/>.
    ''' </summary>
    Public Overridable Function ComputeSizeOfSearchSpace() As BigInteger
        ' Compute the size of possibilities
        Dim solSpace As New BigInteger(1)

        ' The product starts at 1, and options whose EnumeratedSize is 0 or less are skipped so
        ' they do not zero it. For example, sizes 3, 0 and 4 give 12. BigInteger keeps large
        ' products from overflowing.
        For Each desOpt As WaterNetworkDesignOption In myDesOpts
            Dim nValsOf As BigInteger = desOpt.EnumeratedSize
            If nValsOf > 0 Then solSpace *= nValsOf
        Next

        ' Only pipes, pumps, tanks and valves are passed here. Reservoirs and junctions add
        ' nothing to the count.
        AccountSolutionSpaceSize(solSpace, New IEnumerable(Of ISpecifiedBase)() {myPipes, myPumps, myTanks, myValves})

        Return solSpace
    End Function

#End Region ' Scenario Support

#Region "Logging Support"

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' The base prototypes come first, then this class's own entries.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shadows the base shared method. It registers the base model entries before this class's
    ''' entries.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        DRANONO.Model.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region ' Logging Support

#Region "Sub Items"

#Region "Observable Properties to Read"

    Public ReadOnly Property Pipes() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterPipe)
        Get
            Return myPipes
        End Get
    End Property

    Public ReadOnly Property Pumps() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterPump)
        Get
            Return myPumps
        End Get
    End Property

    Public ReadOnly Property Tanks() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterStorageTank)
        Get
            Return myTanks
        End Get
    End Property

    Public ReadOnly Property Valves() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterValve)
        Get
            Return myValves
        End Get
    End Property

    Public ReadOnly Property Reservoirs() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterReservoir)
        Get
            Return myReservoirs
        End Get
    End Property

    Public ReadOnly Property Junctions() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterJunction)
        Get
            Return myJunctions
        End Get
    End Property

    ''' <summary>
    ''' Gets a readonly collection of <see cref="WaterNetworkDesignOption"/>s.
    ''' </summary>
    Public ReadOnly Property DesignOptions() As Databinding.IKeyedCollectionWithUndo(Of Guid, WaterNetworkDesignOption)
        Get
            Return myDesOpts
        End Get
    End Property

#End Region

#End Region 'Sub Items

#Region "ISiteEntity Interface Functions"

    ''' <summary>
    ''' Installs the <see cref="WaterNetwork"/> into the <see cref="Common.Parts.Site">Site's</see> collection
    ''' of pipes or tanks or whatever.  The <see cref="WaterNetwork"/> only accepts creation as part of the site, so
    ''' this function is not implemented in the <see cref="WaterNetwork"/> class.
    ''' </summary>
    ''' <param name="into">The <see cref="Common.Parts.Site">Site</see> into which to install this entity.</param>
    ''' <param name="undos">The <see cref="IUndoPack" /> within which to place the action creating this change,
    ''' if applicable.  If <paramref name="undos"/> = Nothing, then the change will be executed but not
    ''' placed inside the <see cref="UndoManager"/></param>
    ''' <remarks>Children of <see cref="WaterNetwork"/> may not be installed individually.</remarks>
    Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
        ' This does nothing on purpose. The network is created only as part of a site, and its
        ' children cannot be installed one by one.
        Return
    End Sub

    ''' <summary>
    ''' This IEntity is being permanently removed, so disentangle it from every other entity.  After calling,
    ''' this entity should have absolutely no references to; or from other entities.
    ''' </summary>
    ''' <param name="undos">The <see cref="IUndoPack" /> within which to place the action creating this change,
    ''' if applicable.  If <paramref name="undos"/> = Nothing, then the change will be executed but not
    ''' placed inside the <see cref="UndoManager"/></param>
    ''' <remarks>Treat this function as an extension of the ISiteEntity.Remove function; after
    ''' calling it, the entity should be unreferenced by any other and will soon be disposed 
    ''' of if not saved within one of the many undo/redo packs.</remarks>
    Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
        ' This only raises OnRemoved with the caller's undo pack. Any detaching is left to the
        ' event handlers.
        RaiseEvent OnRemoved(Me, New Common.Events.UndoPackEventArgs(undos))
    End Sub

#End Region ' ISiteEntity Interface Functions

#Region "Temporary SystemEntity and load properties"

    Public ReadOnly Property SystemEntity() As WaterSystemEntity
        Get
            Return _systemEnt
        End Get
    End Property

#End Region

#Region "Naming conventions"

    Public Sub ResetAllPipeNames(Optional undos As IUndoPack = Nothing)
        ' One pack is created for the whole call, so every rename, including those inside design
        ' options, becomes a single undo step. A pack from the caller is used as given.
        If undos Is Nothing Then undos = New UndoPack("Reset all pipe names to default in " & Me.GetTypeAndIDString)

        Dim p As WaterPipe
        For Each p In Pipes
            p.StringID(undos) = p.DefaultName
        Next

        ' Pipes inside design options are reset through each option, using the same pack.
        For Each de As WaterNetworkDesignOption In DesignOptions
            de.ResetAllPipeNames(undos)
        Next
    End Sub

#End Region

#Region " ToDo Checker(s) and Local ToDo Checkers "

    Public Overridable Function CheckDesignOptionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDesOpts, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckPipeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myPipes, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckPumpNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myPumps, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckTankNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTanks, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckValveNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myValves, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckReservoirNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myReservoirs, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckJunctionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myJunctions, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckHasUsableTimePatterns(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function

#End Region ' ToDo Checker Functions and Local ToDo Checkers

#Region "Load Tier Utils -- used in Filter preparation"

    ''' <summary>
    ''' Recovers the <see cref="ILoadContainer"/> accepting a continuous time series of loads 
    ''' and containing the least number of data for each of the <see cref="LoadTier"/>s.
    ''' </summary>
    Public Function FindLeastPeriodDataContainer() As ILoadContainer
        ' The search starts at Integer.MaxValue, so if no junction has demand and there are no
        ' reservoirs, the result is Nothing.
        Dim pVal As Integer = Integer.MaxValue
        Dim dmdCont As ILoadContainer = Nothing

        Dim nVal As Integer
        For Each node As WaterJunction In Junctions
            If node.HasDemand Then
                ' CInt throws OverflowException for a period longer than Integer.MaxValue seconds,
                ' which is about 68 years.
                nVal = CInt(node.PeriodInUnits(TimeAccumulation.Units.Seconds))
                ' The strict "<" keeps the first container on a tie. Junctions are scanned before
                ' reservoirs, so a junction wins a tie with a reservoir.
                If nVal < pVal Then
                    pVal = nVal
                    dmdCont = node
                End If
            End If
        Next

        ' Unlike junctions, reservoirs are not filtered by HasDemand.
        For Each rsv As WaterReservoir In Reservoirs
            nVal = CInt(rsv.PeriodInUnits(TimeAccumulation.Units.Seconds))
            If nVal < pVal Then
                pVal = nVal
                dmdCont = rsv
            End If
        Next

        Return dmdCont
    End Function

    ''' <summary>
    ''' Retrieves a <see cref="TimeAccumulation"/> value indicating the most extended common period that 
    ''' still splits all the (hydraulic) analysis periods for this water network.  The periods rounds to entire 
    ''' <see cref="TimeAccumulation.Units">units</see>; that is to say, to distinct time frames that can be 
    ''' expressed as whole numbers of units.
    ''' </summary>
    ''' <returns></returns>
    Public Function FindGreatestCommonFactorPeriod() As TimeAccumulation
        ' With no junctions and no reservoirs, the result is a default TimeAccumulation.
        If Junctions.Count = 0 AndAlso Reservoirs.Count = 0 Then Return New TimeAccumulation()

        ' Check demand periods of all junctions and reservoirs
        Dim currPeriod As New MultiEnumerableView(Of ILoadContainer)(Junctions, Reservoirs)
        ' The seed is the first container's period. Its GCF with itself leaves it unchanged, so
        ' the loop can safely include it again.
        Dim pVal As Long = CLng(currPeriod.First.PeriodInUnits(TimeAccumulation.Units.Seconds))

        For Each cont As ILoadContainer In currPeriod
            ' For example, periods of 900 s, 3600 s and 1800 s give 900 s.
            pVal = GCF(pVal, CLng(cont.PeriodInUnits(TimeAccumulation.Units.Seconds)))
        Next

        ' Limit the period to whole minutes
        Dim tst As New TimeAccumulation(pVal, TimeAccumulation.Units.Seconds)
        Dim pV As Double = tst.InMinutes
        ' If the period is not a whole number of minutes, it is returned in seconds.
        If Not Common.Numeric.UtilFuncs.IsWhole(pV) Then Return tst

        ' capture an evenly distributed time amount, if available
        If pV < 60 Then Return New TimeAccumulation(pV, TimeAccumulation.Units.Minutes)

        Dim pr As Double = tst.InHours
        ' For example, 5400 s is 90 minutes but 1.5 hours, so it stays in minutes.
        If Not Common.Numeric.UtilFuncs.IsWhole(pr) Then Return New TimeAccumulation(pV, TimeAccumulation.Units.Minutes)

        ' capture an evenly distributed time amount, if available
        If pr < 24 Then Return New TimeAccumulation(pr, TimeAccumulation.Units.Hours)

        Dim prr As Double = tst.InDays
        ' For example, 129600 s is 36 hours but 1.5 days, so it stays in hours.
        If Not Common.Numeric.UtilFuncs.IsWhole(prr) Then Return New TimeAccumulation(pr, TimeAccumulation.Units.Hours)

        ' capture an evenly distributed time amount, if available
        If prr < 7 Then Return New TimeAccumulation(prr, TimeAccumulation.Units.Days)

        ' A whole number of days that is 7 or more (for example, 604800 s) is returned as a
        ' day count.
        Return New TimeAccumulation(prr, TimeAccumulation.Units.Days)
    End Function

    ''' <summary>
    ''' Recovers the <see cref="ILoadContainer"/> containing a continuous time series of most coarse support using
    ''' the most coarse <see cref="TimeAccumulation.Units">units of time</see>.
    ''' </summary>
    ''' <returns></returns>
    Public Function FindLeastPeriodUnitDataContainer() As ILoadContainer
        ' This keeps the container whose PeriodUnits has the lowest enum value. Starting at
        ' Undefined (the highest value) means that if every unit is Undefined, the result is Nothing.
        Dim dUnit As TimeAccumulation.Units = TimeAccumulation.Units.Undefined
        Dim dUV As TimeAccumulation.Units
        Dim dmdCont As ILoadContainer = Nothing

        For Each node As WaterJunction In Junctions
            dUV = node.PeriodUnits
            ' The strict "<" keeps the first container on a tie, and junctions come before
            ' reservoirs. Junctions are not filtered by HasDemand here.
            If dUV < dUnit Then
                dUnit = dUV
                dmdCont = node
            End If
        Next

        For Each rsv As WaterReservoir In Reservoirs
            dUV = rsv.PeriodUnits
            If dUV < dUnit Then
                dUnit = dUV
                dmdCont = rsv
            End If
        Next

        Return dmdCont
    End Function

#End Region ' Load Tier Utils -- used in Filter preparation

#Region "Equality"

    Public Overrides Function Equals(obj As Object) As Boolean
        ' This is a reference shortcut. Any other WaterNetwork is handed to the "=" operator.
        If obj Is Me Then Return True
        Dim other As WaterNetwork = TryCast(obj, WaterNetwork)

        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim [oN] As WaterNetwork = TryCast(other, WaterNetwork)
        If [oN] Is Nothing Then Return False

        ' The base model fields are compared first, so the part lists are compared only when those
        ' fields match.
        If Not MyBase.Equals([oN], idMap) Then Return False

        ' UnitSystem is compared by reference. The part lists are compared through idMap, so parts
        ' with different GUIDs can still count as equal when they are mapped. The cost constraint
        ' is compared last.
        Return [oN].UnitSystem Is Me.UnitSystem AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterPipe, WaterPipe)([oN].myPipes, myPipes, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterPump, WaterPump)([oN].myPumps, myPumps, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterStorageTank, WaterStorageTank)([oN].myTanks, myTanks, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterValve, WaterValve)([oN].myValves, myValves, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterReservoir, WaterReservoir)([oN].myReservoirs, myReservoirs, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterJunction, WaterJunction)([oN].myJunctions, myJunctions, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of TemporaryWaterJunction, TemporaryWaterJunction)([oN].TemporaryJunctions, TemporaryJunctions, idMap) AndAlso
               Common.Entities.UtilFuncs.ItemListEquality(Of WaterNetworkDesignOption, WaterNetworkDesignOption)([oN].myDesOpts, myDesOpts, idMap) AndAlso
               myCostConstraint.Equals([oN].myCostConstraint, idMap)
    End Function

#End Region

End Class ' WaterNetwork
