' Gives a water network design option its complex-option behaviour over six keyed collections
' (pipes, tanks, junctions, valves, reservoirs, pumps) and a set of fixed parts
' (FixedParts/_fixedPieces). Queries for emptiness, bounds, fragility, failure modes, demand and
' note to-dos walk those collections in turn. Realizations are named from StringID, and taboo ones
' are held in myTabooReals, keyed by the hash code of the realization name. Size counts come from
' cached realization lists when they exist and are computed otherwise. Color and taboo changes,
' and Unmake, record their steps in undo packs; Unmake captures several maps, moves contents with
' pipe and line names frozen, replays the maps, then removes the option from its network.
Imports System.Drawing
Imports System.Numerics
Imports System.Reflection
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common
Imports Common.Util
Imports Common.Identified

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Change color event"

#Region "User color change events"

    ''' <summary>
    ''' The compiler-generated ChangingColorEvent-style delegate fields behind these events are
    ''' handed to ExecuteUndoablePropertyChange in the indexed Color setter; that call raises them
    ''' around each color change.
    ''' </summary>
    Public Event ChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) Implements IComplexOption.ChangingColor
    Public Event AfterChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) Implements IComplexOption.AfterChangingColor
    Public Event ChangedColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedValueWithUndoEventArgs(Of Color)) Implements IComplexOption.ChangedColor
    Public Event ChangeColorCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyValueCanceledEventArgs(Of Color)) Implements IComplexOption.ChangeColorCanceled

#End Region

#End Region

    ''' <summary>
    ''' Checks to see if this option is presently empty, for example
    ''' due to a fixed option like a storage group with no choices.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean Implements IComplexOption.IsEmpty
        Get
            ' Empty only when the fixed parts are empty and all six collections have no members,
            ' so a single junction is enough to make the option non-empty.
            Return FixedParts.IsEmpty AndAlso
                ((myPipes.Count = 0) AndAlso
                (myTanks.Count = 0) AndAlso
                (myJunctions.Count = 0) AndAlso
                (myValves.Count = 0) AndAlso
                (myReservoirs.Count = 0) AndAlso
                (myPumps.Count = 0))
        End Get
    End Property

    Public ReadOnly Property Owner As IEntity Implements IComplexOption.Owner
        Get
            ' The owner is the network exposed by WaterNetwork, the network whose collections
            ' Unmake unloads into.
            Return WaterNetwork
        End Get
    End Property

    Public Shared Function MakeRuleMap() _
        As List(Of Pair(Of WaterCondition, IWaterEntity))

        ' Returns an empty list that starts with room for 24 pairs and grows as needed; when
        ' Unmake replays an empty map, ReApplyRuleMap does nothing.
        Return New List(Of Pair(Of WaterCondition, IWaterEntity))(24)
    End Function

    Public Shared Sub ReApplyRuleMap(ruleMap As List(Of Pair(Of WaterCondition, IWaterEntity)),
                                     undos As IUndoPack)

        ' Pairs are replayed in list order, and each one points its condition's Target back at the
        ' stored entity, with the change recorded in undos.
        For Each aRule In ruleMap
            aRule.First.Target(undos) = aRule.Second
        Next
    End Sub

    Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(ByVal asset As AssetT) As Boolean

        ' The fixed parts are searched first, so a match there skips the six collection scans.
        If FixedParts.ContainsAsset(asset) Then Return True
        ' The AssetT constraint guarantees the DirectCast succeeds; the search covers pipes,
        ' tanks, junctions, valves, reservoirs and pumps, in that order.
        Return FindAsset(DirectCast(asset, IUniquelyIdentified),
                         {myPipes, myTanks, myJunctions, myValves, myReservoirs, myPumps})
    End Function

    Public Overridable Function ComputeBounds() As RectangleF Implements IComplexOption.ComputeBounds
        ' The fixed-part bounds are merged with pumps, tanks, valves, reservoirs and junctions;
        ' pipes are not passed in, so their extent counts only through the other members.
        Return UtilFuncs.ComputeBounds(FixedParts.ComputeBounds(),
                                       myPumps, myTanks, myValves, myReservoirs, myJunctions)
    End Function

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))

        ' Base-class prototypes go in first, and this option's manager prototypes are appended
        ' after them.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

        ' Generic entity entries are registered before this type's own entries in the same
        ' registry.
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overrides Sub ConvertAllUnits(fromSys As Units.Managed.System,
                                         toSys As Units.Managed.System,
                                         Optional undos As IUndoPack = Nothing)

        ' Converts units on the six local collections only; the fixed parts are not part of this
        ' call.
        UtilFuncs.ConvertAllUnits(fromSys, toSys, undos,
                                  Pipes, Pumps, Valves, Reservoirs, Junctions, Tanks)
    End Sub

    Public ReadOnly Property HasAnyFragility() As Boolean _
        Implements IComplexOption.HasAnyFragility

        Get
            ' Only pipes, pumps, valves and tanks are checked; a fragility on the fixed pieces
            ' also counts, but only when _fixedPieces exists.
            If UtilFuncs.HasAnyFragility(myPipes, myPumps, myValves, myTanks) Then Return True
            If (_fixedPieces IsNot Nothing) AndAlso _fixedPieces.HasAnyFragility Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property HasAnyFailureModes As Boolean

        Get
            ' Checks the same four kinds as HasAnyFragility, one collection at a time, and returns
            ' True at the first collection that reports failure modes.
            If UtilFuncs.HasAnyFailureModes(myPipes) Then Return True
            If UtilFuncs.HasAnyFailureModes(myPumps) Then Return True
            If UtilFuncs.HasAnyFailureModes(myValves) Then Return True
            If UtilFuncs.HasAnyFailureModes(myTanks) Then Return True
            If (_fixedPieces IsNot Nothing) AndAlso _fixedPieces.HasAnyFailureModes Then Return True
            Return False
        End Get
    End Property



    ''' <summary>
    ''' Gets or sets the color with which to display this option
    ''' </summary>
    Public Property Color As Color Implements IComplexOption.Color
        Get

            Return _color
        End Get
        Set(value As Color)

            ' The plain setter wraps the change in a fresh undo pack with an empty description, so
            ' both setters share one path for raising events and recording undo.
            Color(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property Color(undos As IUndoPack) As Color Implements IComplexOption.Color
        Set(value As Color)

            ' The description is built from the old _color before the change, because _color holds
            ' the new value afterwards.
            Dim desc = Entities.UtilFuncs.BuildChangeDescription(COLOR_TAG, Me, _color, value)
            ' Passes the old and new values, the four color event delegates, the base
            ' property-changed raiser and the property tag, so the helper can notify, allow
            ' cancelling and record the change in undos.
            UndoManager.ExecuteUndoablePropertyChange(Of IComplexOption, Color)(Me, COLOR_TAG,
                                                                                  _color, value, ChangingColorEvent,
                                                                                  AfterChangingColorEvent,
                                                                                  ChangedColorEvent,
                                                                                  ChangeColorCanceledEvent,
                                                                                  AddressOf MyBase.RaisePropertyChanged,
                                                                                  COLOR_PROP, "color change",
                                                                                  desc, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Accepts "&lt;StringID&gt; Empty Realization" or "&lt;StringID&gt; Realization &lt;n&gt;"
    ''' where n parses as an integer below FullEnumeratedSize; for StringID "D1" and a full size of
    ''' 4, "D1 Realization 3" passes while "D1 Realization 4" and "D1 Realization x" fail.
    ''' </summary>
    Public ReadOnly Property IsProperRealizationName(realName As String) As Boolean

        Get
            If realName = (StringID + " Empty Realization") Then Return True

            Dim pref As String = (StringID + " Realization ")
            If Not realName.StartsWith(pref) Then Return False

            Dim sub1 As String = realName.Substring(pref.Length)

            ' The initial -1 is overwritten whenever TryParse succeeds, and a failed parse returns
            ' False before the value is read.
            Dim result As BigInteger = -1

            If Not (BigInteger.TryParse(sub1, result)) Then Return False

            Return (result < FullEnumeratedSize)
        End Get
    End Property

    Public ReadOnly Property FixedCost As Decimal Implements IComplexOption.FixedCost
        Get
            ' Fixed cost applies only when the empty realization is taboo; while the option may
            ' still be left empty, its fixed cost reads as 0.
            If Not IsTaboo(EmptyRealizationName) Then Return 0

            Return If((_fixedPieces Is Nothing), 0, _fixedPieces.FixedCost)
        End Get
    End Property

    Public Function MakeTechnologyOption() As ModelTechnologyOption _
        Implements IOptionalEntity.MakeTechnologyOption

        ' With fewer than two non-taboo realizations there is no choice to model, so no technology
        ' option is built.
        If (EnumeratedSize < 2) Then Return Nothing

        Dim result As _
            New WaterDesignOptionOption(myWaterNet, Me)

        ' The option is conditioned before its suboptions are generated into it.
        UtilFuncs.ConditionTechnologyOption(result)

        MakeAllSuboptions(result)

        Return result
    End Function

    Public Sub Unmake(Optional ByVal undos As IUndoPack = Nothing) Implements IComplexOption.Unmake

        ' Without a caller pack, a new pack named after this option is created with sequential
        ' compound behaviour, so the whole unmake is grouped as one undo unit.
        If (undos Is Nothing) Then _
            undos = New UndoPack("Unmake " + GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)

        ' The taboo undoer is the first step added, ahead of every transfer.
        undos.Add(New TabooRealizationUndoer(Me))

        ' Source-node management stays suspended from here until the option has been removed from
        ' the network.
        SuspendAllSourceNodeManagement()

        ' The rule, line, pump-source and valve-source maps are captured before any item moves, so
        ' they can be replayed once the items are back in the network.
        Dim ruleMap = MakeRuleMap()

        Dim lineMap = MakeLineMap()

        Dim pumpToSource = MakePumpSourceMap()

        Dim valveToSource = MakeValveSourceMap()

        ' The earlier freeze state is saved so the Finally block restores it rather than forcing
        ' it off.
        Dim oldFreezePipeNames = myWaterNet.FreezePipeNames
        myWaterNet.FreezePipeNames = True
        ' The returned value is what UnfreezeAllMicrogridLineNames later needs to undo exactly
        ' these freezes.
        Dim lineNamesFreezeThings = FreezeNecessaryMicrogridLineNames()

        Try
            ' Node-like items (tanks, valves, pumps, reservoirs, junctions) are unloaded before
            ' pipes and lines are transferred.
            UtilFuncs.UnloadItemsFromWaterNetworkOption(myWaterNet.Tanks, Tanks, undos)
            UtilFuncs.UnloadItemsFromWaterNetworkOption(myWaterNet.Valves, Valves, undos)
            UtilFuncs.UnloadItemsFromWaterNetworkOption(myWaterNet.Pumps, Pumps, undos)
            UtilFuncs.UnloadItemsFromWaterNetworkOption(myWaterNet.Reservoirs, Reservoirs, undos)
            UtilFuncs.UnloadItemsFromWaterNetworkOption(myWaterNet.Junctions, Junctions, undos)

            TransferAllPipes(undos)

            TransferAllLines(lineMap, undos)

            ' Pump and valve source nodes are reapplied only after all items and connections have
            ' been transferred.
            ReApplyPumpSourceNodes(pumpToSource, undos)
            ReApplyValveSourceNodes(valveToSource, undos)

            ' Conditions are repointed last, after every target entity has been moved.
            ReApplyRuleMap(ruleMap, undos)
        Finally
            ' Runs even when a transfer throws, so pipe-name and line-name freezing never stays in
            ' force after this block.
            myWaterNet.FreezePipeNames = oldFreezePipeNames
            UnfreezeAllMicrogridLineNames(lineNamesFreezeThings)
        End Try

        ' Removing the option goes into the same undo pack, after its contents have been handed
        ' back.
        myWaterNet.DesignOptions.Remove(Me, undos)

        ResumeAllSourceNodeManagement()
    End Sub

    Public Sub ResetAllPipeNames(Optional undos As IUndoPack = Nothing)

        If undos Is Nothing Then _
            undos = New UndoPack(
                "Reset all pipe names to default in " + GetTypeAndIDString)

        ' Fixed-piece pipes are renamed first, then every local pipe gets its DefaultName, each
        ' rename recorded in undos.
        If _fixedPieces IsNot Nothing Then _fixedPieces.ResetAllPipeNames(undos)

        For Each p In Pipes
            p.StringID(undos) = p.DefaultName
        Next
    End Sub

    Public Sub OnPipeNodeRemoved(Of T As IUniquelyIdentified) _
        (node As T, ByVal undos As IUndoPack)

        ' Clears each pipe end whose node matches by GUID, so a pipe with both ends on the removed
        ' node loses both; pipes held in the fixed pieces are not visited.
        For Each p In myPipes
            If p.HasFirstNode Then
                If (node.GUIDEquals(p.FirstNode)) Then
                    p.FirstNode(undos) = Nothing
                End If
            End If
            If p.HasSecondNode Then
                If (node.GUIDEquals(p.SecondNode)) Then
                    p.SecondNode(undos) = Nothing
                End If
            End If
        Next
    End Sub

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Util.UtilFuncs.GetTypeName(Of WaterNetworkDesignOption)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Returns the live field, not a copy, so changes made through this collection change the
    ''' option directly; the other five collection properties behave the same way.
    ''' </summary>
    Public ReadOnly Property Pipes As IKeyedCollectionWithUndo(Of Guid, WaterPipe)
        Get
            Return myPipes
        End Get
    End Property

    Public ReadOnly Property Valves As IKeyedCollectionWithUndo(Of Guid, WaterValve)
        Get
            Return myValves
        End Get
    End Property

    Public ReadOnly Property Pumps As IKeyedCollectionWithUndo(Of Guid, WaterPump)
        Get
            Return myPumps
        End Get
    End Property

    Public ReadOnly Property Reservoirs As IKeyedCollectionWithUndo(Of Guid, WaterReservoir)
        Get
            Return myReservoirs
        End Get
    End Property

    Public ReadOnly Property Junctions As IKeyedCollectionWithUndo(Of Guid, WaterJunction)
        Get
            Return myJunctions
        End Get
    End Property

    Public ReadOnly Property Tanks As IKeyedCollectionWithUndo(Of Guid, WaterStorageTank)
        Get
            Return myTanks
        End Get
    End Property


    Public ReadOnly Property HasDemands() As Boolean
        Get
            ' Stops at the first junction with a demand; with no junctions the answer is False.
            For Each aJunc In Junctions
                If aJunc.HasDemand Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasEffectivelyZeroDemand() As Boolean
        Get
            ' With no junctions this returns True, so an empty option has both no demands and
            ' effectively zero demand.
            For Each aJunc In Junctions
                If Not aJunc.HasEffectivelyZeroDemand Then Return False
            Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' gets or sets whether the named realization is taboo(True) or whether it may, from the user's 
    ''' perspective, actually exist in the network({Me}) as opposed to being only internally allowable.
    ''' </summary>
    Public Property IsTaboo(ByVal realization As IComplexOptionRealization) As Boolean _
        Implements IComplexOption.IsTaboo
        Get
            ' Forwards by StringID, so realization-object and name overloads share one taboo set.
            Return IsTaboo(realization.StringID)
        End Get
        Set(value As Boolean)
            IsTaboo(realization.StringID) = value
        End Set
    End Property
    Public WriteOnly Property IsTaboo(ByVal realization As IComplexOptionRealization,
                                      ByVal undos As IUndoPack) As Boolean _
        Implements IComplexOption.IsTaboo
        Set(value As Boolean)
            ' The undo-aware overload goes straight to SetTaboo with the caller's pack.
            SetTaboo(value, realization, undos)
        End Set
    End Property

    Public Overrides ReadOnly Property ControlAttributes() As _
        IEnumerable(Of WaterControlAttribute)
        Get
            ' A new empty array is built on each call, so design options expose no control
            ' attributes.
            Return New WaterControlAttribute() {}
        End Get
    End Property

    ''' <summary>
    ''' gets or sets whether the named realization is taboo(True) or whether it may, from the user's 
    ''' perspective, actually exist in the network({Me}) as opposed to being only internally allowable.
    ''' </summary>
    Public Property IsTaboo(realizationName As String) As Boolean _
        Implements IComplexOption.IsTaboo
        Get
            ' The lookup uses the name's hash code rather than the name itself, which is why
            ' TabooRealizationTags is keyed by Integer.
            Return myTabooReals.ContainsKey(realizationName.GetHashCode)
        End Get
        Set(value As Boolean)
            ' The undo-less setter supplies a pack with an empty description and goes through the
            ' undo-aware overload.
            IsTaboo(realizationName, New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property IsTaboo(realizationName As String, ByVal undos As IUndoPack) As Boolean _
        Implements IComplexOption.IsTaboo
        Set(value As Boolean)
            SetTaboo(value, realizationName, undos)
        End Set
    End Property


    ''' <summary>
    ''' Makes all possible realizations of this option taboo.
    ''' </summary>
    Public Sub MakeAllRealizationsTaboo() Implements IComplexOption.MakeAllRealizationsTaboo
        MakeAllRealizationsTaboo(New UndoPack(
            "Make all realizations of " & Me.GetTypeAndIDString & " taboo."))
    End Sub

    ''' <summary>
    ''' Makes all possible realizations of this option taboo.
    ''' </summary>
    Public Sub MakeAllRealizationsTaboo(undos As IUndoPack) Implements IComplexOption.MakeAllRealizationsTaboo
        ' ToList gathers the whole enumeration before any realization is marked, so the marking
        ' loop does not iterate a live sequence.
        For Each aReal In Enumerate(False).ToList
            Me.IsTaboo(aReal, undos) = True
        Next
    End Sub

    ''' <summary>
    ''' Gets a list of all realization tags on which `{Me}` is taboo, as a list of integers.
    ''' </summary>
    Public ReadOnly Property TabooRealizationTags As IKeyedCollectionWithUndo(Of Integer, String) _
        Implements IComplexOption.TabooRealizationTags
        Get
            ' Exposes the live taboo collection, keyed by the same name hash codes IsTaboo reads.
            Return myTabooReals
        End Get
    End Property

#Region "Decoder Ring Overloading"
    ''' -------------------------------------------------------------------------------------
    ''' <summary>
    ''' Builds a graph based upon the content of Me.
    ''' </summary>
    ''' <returns>The graph</returns>
    Public Overloads Function BuildGraph() As WaterNetwork.Graph
        ' Each call starts from a new, empty graph.
        Return AppendIntoGraph(New WaterNetwork.Graph)
    End Function

    ''' -------------------------------------------------------------------------------------
    ''' <summary>
    ''' Appends the nodes and edges of Me into the provided graph.
    ''' </summary>
    ''' <param name="g">The graph to append into</param>
    Public Overloads Function AppendIntoGraph _
        (ByVal g As WaterNetwork.Graph) As WaterNetwork.Graph
        ' Nodes must be added before edges, because edge building looks endpoints up with
        ' g(p.FirstNode) and g(p.SecondNode).
        AppendNodesIntoGraph(g)
        AppendEdgesIntoGraph(g)
        Return g
    End Function
    Public Overloads Sub AppendNodesIntoGraph _
        (ByVal g As WaterNetwork.Graph)

        ' Junctions and reservoirs are added with the cannot-be-null status, while tanks, valves
        ' and pumps go through the specified-node helper.
        Const nullStatus As INullable.NullStatusEnum =
            INullable.NullStatusEnum.CannotBeNull

        AddGraphNodes(myJunctions, g, nullStatus)
        AddSpecifiedGraphNodes(myTanks, g)
        AddSpecifiedGraphNodes(myValves, g)
        AddSpecifiedGraphNodes(myPumps, g)
        AddGraphNodes(myReservoirs, g, nullStatus)
    End Sub

    Public Overloads Sub AppendEdgesIntoGraph _
        (ByVal g As WaterNetwork.Graph)

        For Each p In myPipes
            ' Null pipes get no edge.
            If p.IsNull Then Continue For

            ' A fixed pipe carries its first specification on the edge; other pipes carry Nothing.
            Dim e As New WaterNetwork.GEdge(p, If(p.IsFixed, p.Specifications(0), Nothing)) With
                {
                    .Node1 = g(p.FirstNode),
                    .Node2 = g(p.SecondNode)
                    }
            ' Edges are directed from FirstNode to SecondNode: an out-edge of Node1 and an in-edge
            ' of Node2.
            e.Node1.OutEdges.Add(e)
            e.Node2.InEdges.Add(e)
        Next
    End Sub
#End Region

    Public Overrides ReadOnly Property WNTRTypeName As String
        Get
            Return "Design Option"
        End Get
    End Property

    Public Overridable Function CheckDesignOptionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log _
        Implements IComplexOption.CheckDesignOptionNotesForToDos

        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckPipeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myPipes, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckPumpNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myPumps, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckTankNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myTanks, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckReservoirNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myReservoirs, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckJunctionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myJunctions, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckValveNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        Return Entities.UtilFuncs.CheckNotesForToDos(Me.myValves, toDoLog, ignoreCase)
    End Function

    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log

        ' Only this first call's returned log is kept, so a log it creates when none was passed is
        ' the one the later calls append into; their return values are ignored.
        toDoLog = CheckPumpNotesForToDos(toDoLog, ignoreCase)

        CheckTankNotesForToDos(toDoLog, ignoreCase)

        CheckJunctionNotesForToDos(toDoLog, ignoreCase)

        CheckReservoirNotesForToDos(toDoLog, ignoreCase)

        CheckPipeNotesForToDos(toDoLog, ignoreCase)

        CheckValveNotesForToDos(toDoLog, ignoreCase)

        ' The option's own notes are checked last, through the base class, and its returned log is
        ' the result.
        Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

    End Function

    ''' <summary>
    ''' Installs `{Me}` into a network, specifically the network of a Site.
    ''' </summary>
    ''' <param name="into">The newly desired owner.</param>
    ''' <param name="undos">The undo pack to which to attach this action.</param>
    ''' ----------------------------------------------------------------------------------------
    Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
        ' A design option is always refused here; this overload always throws.
        Throw New ApplicationError(
            "Cannot install a water network design option directly into a water network.")
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        ' Installing into a site is refused in the same way, so neither Install overload ever
        ' completes.
        Throw New ApplicationError(
            "Cannot install a water network design option directly into a site.")
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Clones through the copy constructor; copyUID decides whether the identifier is carried
        ' over.
        Return New WaterNetworkDesignOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forMG As WaterNetwork,
                                    Optional copyUID As Boolean = False) As IWaterEntity
        Return New WaterNetworkDesignOption(Me, forMG, copyUID)
    End Function

    Public ReadOnly Property EnumeratedSize As BigInteger _
        Implements IComplexOption.EnumeratedSize

        Get
            ' Counts non-taboo realizations from the cache when it exists; otherwise computes the
            ' size with the True argument.
            If _cachedNonTabooReals IsNot Nothing Then _
                Return _cachedNonTabooReals.Count

            Return ComputeEnumeratedSize(True)
        End Get
    End Property

    Public Shared ReadOnly Property EnumeratedSizeDescription As String

        Get
            Return UtilFuncs.GetDisplayValue(GetType(WaterNetworkDesignOption), "EnumeratedSize")
        End Get
    End Property

    Public ReadOnly Property FullEnumeratedSize As BigInteger _
        Implements IComplexOption.FullEnumeratedSize

        Get
            ' The full size uses the separate all-realizations cache, or
            ' ComputeEnumeratedSize(False) when there is none.
            If _cachedReals IsNot Nothing Then Return _cachedReals.Count

            Return ComputeEnumeratedSize(False)
        End Get
    End Property

    Public Overridable Function CheckHasRealizations(Optional errLog As Log = Nothing) As Log _
        Implements IComplexOption.CheckHasRealizations

        Logging.UtilFuncs.ValidateLog(errLog)

        ' Uses the non-taboo count, so taboo realizations cannot satisfy this check.
        Dim size As BigInteger = EnumeratedSize

        ' A size of 0 logs NO_REALIZATIONS and a size of 1 logs ONLY_1_REALIZATION; two or more
        ' add nothing.
        If (size = CType(0, BigInteger)) Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_REALIZATIONS, errLog,
                                 Me, Driver.LogEntryRegistry,
                                 Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(myWaterNet.GetTypeAndIDString))

        If (size = CType(1, BigInteger)) Then _
            LOGENTMGR.AddEntryIf(ERRS.ONLY_1_REALIZATION, errLog,
                                 Me, Driver.LogEntryRegistry,
                                 Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(myWaterNet.GetTypeAndIDString))

        Return errLog
    End Function

    Public Function GetMaxValueList() As IList(Of Integer)

        ' Capacity 100 is only the initial size; entries are appended for pipes, valves, tanks and
        ' pumps in that order, with no entries from junctions or reservoirs.
        Dim result As New List(Of Integer)(100)

        AppendToMaxsList(Me.myPipes, result)
        AppendToMaxsList(Me.myValves, result)
        AppendToMaxsList(Me.myTanks, result)
        AppendToMaxsList(Me.myPumps, result)

        Return result
    End Function

End Class
