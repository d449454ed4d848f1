' Builds and maintains the realizations of a water network design option, where each realization
' picks one specification for every asset that offers more than one. LoadRealizationsNoMaxs,
' MakeRealization and AddRealizationParts turn index lists into realization objects, and
' ComputeEnumeratedSize counts how many such choices exist. A taboo list excludes realizations by
' name. Two realization caches and the fixed-pieces cache are shared state, dropped whenever the
' option's assets or its StringID change, and the taboo list is cleared in the same cases unless
' _tabooClearSuspended is set. Other helpers move pipes and pump-attached lines to the owning
' network, clone members, find realizations by name and build suboptions.
Imports C = Common
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports MDT.WaterNetwork
Imports Common.Collections
Imports Common.Numeric
Imports Common.Tuples
Imports Common.Databinding
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified
Imports System.Text.Json.Serialization
Imports System.Numerics
Imports libjegafe_m_r_mt_dl
Imports System.Runtime.CompilerServices
Imports MDT.MicroGrid
Imports System.Diagnostics.CodeAnalysis
Imports DRANONO

Partial Public Class WaterNetworkDesignOption
  Inherits WaterEntity


#Region "Fields"

  ''' <summary>
  ''' Shared log manager keyed by integer error codes; its message prototypes are registered in the
  ''' shared constructor below before any instance logs through it.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterNetworkDesignOption), False)

  ''' <summary>
  ''' Resolved once by reflection; Type.EmptyTypes restricts the lookup to a non-indexed property
  ''' named by COLOR_TAG, and the result is Nothing if no such property exists.
  ''' </summary>
  Private Shared ReadOnly COLOR_PROP As PropertyInfo = GetType(WaterNetworkDesignOption).GetProperty(COLOR_TAG, Type.EmptyTypes)

#End Region 'Fields

#Region "Constructors"

  ''' <summary>
  ''' Runs once before the type is first used, registering the four message prototypes this class
  ''' reports and then checking the manager's entity type after registration.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_REALIZATIONS) = C.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} does not have any allowed realizations.",
      "There must be a minimum of 1 realization allowed for a microgrid design option.  Without at least 1, there is no way for the solver to account it.  Generally, there should be at least 2 in order that the option really does represent a search ""option"".",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    LOGENTMGR.Prototype(ERRS.EMPTY_OPTION) = C.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} does not have any components.",
      "There must be a minimum of 1 component defined within a microgrid design option.  Without at least 1, no realizations can be formulated and there is nothing to do.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    ' Logged at Information rather than Error level, because a single allowed realization is still
    ' solvable and is only treated as a constant in the search.
    LOGENTMGR.Prototype(ERRS.ONLY_1_REALIZATION) = C.Logging.UtilFuncs.MakePrototype(LogCategories.Information,
      "{0} of {1} has only 1 allowed realization.",
      "Generally, there should be at least 2 realizations in a design option in order that it really does represent a search ""option"".  With only 1, the option is treated as a constant in the search." &
      Environment.NewLine & Environment.NewLine &
      "If this is the intent, you can safely ignore this message.  Otherwise, consider making the features of the allowed realization part of the fixed components of the microgrid.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    LOGENTMGR.Prototype(ERRS.RESOLVE_FAIL_CLEARING_REALS) = C.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} is clearing all taboo realizations due to the failure to resolve all references.",
      "The taboo realizations are no longer sensible if a failure to resolve references occurred b/c they are references to names within the enumeration.  The enumeration will proceed differently if the details of the option assets are different.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    LOGENTMGR.AssertEntityType(GetType(WaterNetworkDesignOption))
  End Sub

  Public Sub New(ByVal wn As WaterNetwork)
    Me.New(wn, String.Empty)
  End Sub

  ''' <summary>
  ''' The copy joins the same WaterNetwork as its source; copyUID defaults to False, so the copy
  ''' gets a new identity unless the caller asks otherwise.
  ''' </summary>
  Public Sub New(ByVal copy As WaterNetworkDesignOption, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub

#End Region 'Constructors

#Region "Enumeartion"

  ''' <summary>Gets the full collection of realizations to consider when possible realizing this option.</summary>
  ''' <param name="ignoreTaboo">True to disregard any currently applicable taboo settings as part of this 
  ''' process, false to remove all taboo names from the outputs.</param>
  ''' <returns>Never a nullref.</returns>
  <SuppressMessage("Microsoft.Performance", "CA1804"), SuppressMessage("Microsoft.Maintainability", "CA1502")>
  Private Function LoadRealizationsNoMaxs(ignoreTaboo As Boolean, ByVal maxs As IList(Of Integer),
                                          ByRef haveEmptyReal As Boolean) _
                                      As IList(Of WaterNetworkDesignOptionRealization)
    ' Result order is the empty realization (when inserted) at index 0, then realization 0;
    ' FindRealization's index guess depends on the empty realization sitting first.
    Dim realizations As New List(Of WaterNetworkDesignOptionRealization)(2)

    ' Realization names embed the option's StringID, which is why me_ChangedStringID has to
    ' rewrite stored taboo names.
    Dim firstRealName As String = StringID & " Realization " & 0
    ' Taboo membership is tested by the hash code of the name, so a taboo realization is left out
    ' unless ignoreTaboo is True.
    If ignoreTaboo OrElse Not myTabooReals.ContainsKey(firstRealName.GetHashCode()) Then
      ' maxs is passed straight to MakeRealization as the per-asset specification indices.
      Dim firstReal As WaterNetworkDesignOptionRealization = MakeRealization(maxs, firstRealName)
      realizations.Add(firstReal)
      ' haveEmptyReal is ByRef and may already be True on entry; it only ever becomes True here,
      ' never False.
      haveEmptyReal = haveEmptyReal OrElse firstReal.IsEmpty
    End If

    Dim emptyName As String = EmptyRealizationName
    ' Example: with no taboos and a non-empty realization 0 the result is [empty, realization 0];
    ' if realization 0 is itself empty, no separate empty realization is added and the result is
    ' just [realization 0].
    If Not haveEmptyReal Then
      If ignoreTaboo OrElse Not myTabooReals.ContainsKey(emptyName.GetHashCode()) Then
        realizations.Insert(0, New WaterNetworkDesignOptionRealization(Me, emptyName))
      End If
    End If

    '>>> We are going to cache only the list that contains taboos or the one without taboos as is appropriate.  The other
    '    list will be forcibly generated if needed.
    If ignoreTaboo Then
      _cachedReals = realizations 'Store all.
    Else
      _cachedNonTabooReals = realizations 'Store all non-taboo
    End If

    Return realizations
  End Function

  ''' <summary>
  ''' Records, for each item with more than one base specification, the highest zero-based
  ''' specification index; items with zero or one specification add nothing. Example: 3
  ''' specifications add 2, which ComputeEnumeratedSize turns back into 3 choices.
  ''' </summary>
  Private Shared Sub AppendToMaxsList(Of T As ISpecifiedBase) _
                                     (ByVal items As IEnumerable(Of T), ByVal maxs As List(Of Integer))
    For Each itm As T In items
      Dim bsi As IReadOnlyKeyedCollection(Of Guid, Specification) = itm.BaseSpecifications
      If bsi.Count > 1 Then
        maxs.Add(bsi.Count - 1)
      End If
    Next itm
  End Sub

  ''' <summary>
  ''' Smallest value of realTotGen over the realizations from EnumerateFull(False); an empty list
  ''' returns 0 rather than Double.MaxValue. Example: totals 5, 2, 7 give 2.
  ''' </summary>
  Private Function MinPossibleGeneration(ByVal realTotGen As Func(Of WaterNetworkDesignOptionRealization, Double)) As Double
    Dim valList As IReadOnlyList(Of WaterNetworkDesignOptionRealization) = EnumerateFull(False)
    'No realization has any generation
    If valList.Count = 0 Then Return 0.0

    Dim ret As Double = Double.MaxValue
    For Each real As WaterNetworkDesignOptionRealization In valList
      ret = Math.Min(ret, realTotGen(real))
    Next

    Return ret
  End Function

  ''' <summary>
  ''' Starting at 0 means an empty list returns 0 and negative totals never win. Example: totals -3
  ''' and -1 give 0.
  ''' </summary>
  Private Function MaxPossibleGeneration(ByVal realTotGen As Func(Of WaterNetworkDesignOptionRealization, Double)) As Double
    Dim ret As Double = 0.0
    For Each real As WaterNetworkDesignOptionRealization In EnumerateFull(False)
      ret = Math.Max(ret, realTotGen(real))
    Next
    Return ret
  End Function

  ''' <summary>
  ''' Returns the common total only when every realization gives the same value, otherwise 0.
  ''' Example: 4, 4, 4 gives 4; 4 then 5 returns 0 as soon as the mismatch is seen; no realizations
  ''' also gives 0.
  ''' </summary>
  Private Function FixedGeneration(ByVal realTotGen As Func(Of WaterNetworkDesignOptionRealization, Double)) As Double
    Dim ret As Double? = New Double?
    For Each real As WaterNetworkDesignOptionRealization In EnumerateFull(False)
      Dim nv As Double = realTotGen(real)
      If Not ret.HasValue Then
        ret = nv
      ElseIf ret.Value <> nv Then
        Return 0.0
      End If
    Next real

    Return If(ret.HasValue, ret.Value, 0.0)
  End Function

#End Region 'Enumeartion

#Region "Graph"

  ''' <summary>
  ''' Adds one graph node per asset, all sharing the caller's null status and carrying no
  ''' specification.
  ''' </summary>
  Private Shared Sub AddGraphNodes(Of T As IWaterNode) _
                                  (ByVal fromList As IEnumerable(Of T), ByVal intoGraph As WaterNetwork.Graph,
                                   ByVal nullStatus As INullable.NullStatusEnum)
    For Each asst As T In fromList
      intoGraph.Add(New WaterNetwork.GNode(asst, nullStatus, Nothing))
    Next asst
  End Sub

  Private Shared Sub AddSpecifiedGraphNodes(Of T As {ISpecifiedBase, IWaterNode}) _
                                           (ByVal fromList As IEnumerable(Of T), ByVal intoGraph As WaterNetwork.Graph)
    For Each asst As T In fromList
      ' Each node takes the asset's own null status and, only when the asset is fixed, its first
      ' base specification.
      intoGraph.Add(New WaterNetwork.GNode(asst, asst.NullStatus, If(asst.IsFixed, asst.BaseSpecifications(0), Nothing)))
    Next asst
  End Sub

#End Region 'Graph

#Region "Transfer"

  ''' <summary>
  ''' Moves every pipe from this option to the owning network inside one sequential, stacked undo
  ''' pack.
  ''' </summary>
  Private Sub TransferAllPipes(undos As IUndoPack)

    Dim cnt As Integer = 0
    Dim undopack As New UndoPack("Transfer all Pipes", ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}

    ' Iterates over a snapshot because removing from Me.Pipes while enumerating it directly would
    ' invalidate the enumerator.
    Dim PipeList As New List(Of WaterPipe)(Me.Pipes)
    For Each item As WaterPipe In PipeList
      ' Each pipe is added to the network before it is removed from the option, so undoing in
      ' reverse order takes it out of the network last.
      Me.myWaterNet.Pipes.Add(item, undopack)
      Me.Pipes.Remove(item, undopack)
      cnt += 1
    Next
    undopack.IsStacked = False

    ' An empty pack is not handed to the caller, so an option with no pipes leaves no undo step.
    If cnt > 0 Then
      undos.Add(undopack)
    End If

  End Sub

  ''' <summary>
  ''' Each tuple holds a line attached to one of this option's pumps, that pump, and the Boolean
  ''' from FindAttachedLines that TransferAllLines reads as whether to set the line's first node
  ''' (True) or second node (False).
  ''' </summary>
  Private Function MakeLineMap() As List(Of Tuple(Of Line, WaterPump, Boolean))
    Dim lineMap As New List(Of Tuple(Of Line, WaterPump, Boolean))(20)

    For Each pump As WaterPump In Pumps
      Dim asIs As List(Of Pair(Of Line, Boolean)) = FindAttachedLines(pump)
      For Each pir As Pair(Of Line, Boolean) In asIs
        lineMap.Add(Common.Tuples.UtilFuncs.MakeTuple(pir.First, pump, pir.Second))
      Next pir
    Next pump

    Return lineMap
  End Function

  ''' <summary>
  ''' Reconnects each mapped line end to its pump; the map is normally built by MakeLineMap before
  ''' the pumps or lines move.
  ''' </summary>
  Private Sub TransferAllLines(lineMap As ICollection(Of Tuple(Of Line, WaterPump, Boolean)),
                             undos As IUndoPack)

    '>>> We assume the lineMap is still correct...
    Dim cnt As Integer = 0
    Dim undopack As New UndoPack("Transfer all Lines", ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}

    For Each item As Tuple(Of Line, WaterPump, Boolean) In lineMap
      If item.Third Then
        ' Counts only ends that were not already on the pump, but the assignment is still made
        ' either way.
        cnt += If(item.First.FirstNode IsNot item.Second, 1, 0)
        item.First.FirstNode(undopack) = item.Second
      Else
        cnt += If(item.First.SecondNode IsNot item.Second, 1, 0)
        item.First.SecondNode(undopack) = item.Second
      End If
    Next
    undopack.IsStacked = False


    ' If every end was already connected, the pack is dropped even though assignments were
    ' recorded in it.
    If cnt > 0 Then
      undos.Add(undopack)
    End If
  End Sub

#End Region 'Transfer

#Region "Taboo"

  Private Sub me_NodeRemoved(Of T As C.Identified.IUniquelyIdentified) _
                            (ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of T))
    ' Passes the removed item and the change's undo pack on to OnPipeNodeRemoved so that work
    ' shares the caller's undo step.
    Me.OnPipeNodeRemoved(args.Item, args.UndoPack)
  End Sub

  Private Sub SetTaboo(ByVal taboo As Boolean, ByVal real As IComplexOptionRealization, undos As IUndoPack)
    Me.SetTaboo(taboo, real.StringID, undos)
  End Sub

  Private Sub SetTaboo(ByVal taboo As Boolean, ByVal realName As String, undos As IUndoPack)
    ' Only a real change in state touches the list, so repeated calls add no redundant undo
    ' entries.
    If taboo <> Me.IsTaboo(realName) Then
      If taboo Then
        myTabooReals.Add(realName, undos)
      Else
        myTabooReals.Remove(realName, undos)
      End If
    End If
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The pipe whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub pipe_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    ' Every ChangingStringID handler below follows this pattern: the helper gets the concrete
    ' asset type, this option's collection for that type and a display label; the DirectCast
    ' throws InvalidCastException if a sender of another type is wired here.
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterPipe)(DirectCast(who, WaterPipe), Me, myPipes, "WaterPipe", args)
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The valve whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub valve_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterValve)(DirectCast(who, WaterValve), Me, myValves, "Valve", args)
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The tank whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub tank_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterStorageTank)(DirectCast(who, WaterStorageTank), Me, myTanks, "Tank", args)
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The pump whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub pump_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterPump)(DirectCast(who, WaterPump), Me, myPumps, "Water Pump", args)
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The junction whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub junction_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterJunction)(DirectCast(who, WaterJunction), Me, myJunctions, "Junction", args)
  End Sub

  ''' <summary>Event handler invoked just prior to a change in the <see cref="IStringIdentified.StringID"/>
  ''' property; typically to take away sub-objects from this design option.</summary>
  ''' <param name="who">The reservoir whose name change is forthcoming.</param>
  ''' <param name="args">The change details.</param>
  Private Sub reservoir_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, WaterReservoir)(DirectCast(who, WaterReservoir), Me, myReservoirs, "Reservoir", args)
  End Sub

#End Region 'Taboo

#Region "Validation"

  ''' <summary>
  ''' Counts the possible realizations from the current max-index list.
  ''' </summary>
  Private Function ComputeEnumeratedSize(Optional ByVal accountTaboos As Boolean = True) As BigInteger
    Return ComputeEnumeratedSize(GetMaxValueList(), accountTaboos)
  End Function

  Private Function ComputeEnumeratedSize(ByVal valList As IList(Of Integer),
                                        Optional ByVal accountTaboos As Boolean = True) As BigInteger
    ' An option with no components has only the empty realization.
    If IsEmpty Then Return 1

    Dim ret As BigInteger = 1
    For Each idx As Integer In valList
      ' Each multi-spec asset multiplies the count by its number of choices (max index plus 1);
      ' BigInteger keeps large products from overflowing.
      ret *= (idx + 1)
    Next
    ret += 1 'for the empty realization

    '>>> Account for taboo realizations.
    If accountTaboos Then
      ' Example: max indices [2, 1] give 3 × 2 = 6, plus 1 for the empty realization is 7, and 2
      ' taboo names leave 5; an option with only fixed assets gives 1 + 1 = 2.
      ret -= myTabooReals.Count
    End If

    ' Clamped so more taboo entries than realizations never yields a negative count.
    Return If(ret < 0L, 0, ret)
  End Function

#End Region 'Validation

  ''' <summary>
  ''' Puts each pipe, valve, tank and pump with exactly one specification into the fixed pieces with
  ''' that specification; assets with zero or several specifications are left to the realizations.
  ''' </summary>
  Private Function GenerateFixedPieces() As FixedPieces
    Dim ret As New FixedPieces

    For Each pipe As WaterPipe In myPipes
      '>>> Install fixed pipes
      If pipe.Specifications.Count = 1 Then
        ret.Pipes.Add(pipe, pipe.Specifications(0))
      End If
    Next pipe
    For Each valve As WaterValve In myValves
      '>>> Install fixed valves
      If valve.Specifications.Count = 1 Then
        ret.Valves.Add(valve, valve.Specifications(0))
      End If
    Next valve
    For Each tank As WaterStorageTank In myTanks
      '>>> Install fixed tanks
      If tank.Specifications.Count = 1 Then
        ret.Tanks.Add(tank, tank.Specifications(0))
      End If
    Next tank
    For Each pump As WaterPump In myPumps
      '>>> Install fixed pumps
      If pump.Specifications.Count = 1 Then
        ret.Pumps.Add(pump, pump.Specifications(0))
      End If
    Next pump

    '>>> We just directly copy the entire list for these.
    ret.Reservoirs = myReservoirs
    ret.Junctions = myJunctions

    Return ret
  End Function

  ''' <summary>
  ''' Starts from FixedParts and adds one chosen specification per multi-spec asset, reading indices
  ''' in the order pipes, valves, pumps, tanks. Example: a pipe with 3 specifications, a single-spec
  ''' pipe and a valve with 2, given [2, 0], get the pipe's specification 2 and the valve's
  ''' specification 0.
  ''' </summary>
  Private Function MakeRealization(ByVal indices As IList(Of Integer), ByVal name As String) As WaterNetworkDesignOptionRealization
    Dim i As Integer = 0
    Dim ret As New WaterNetworkDesignOptionRealization(Me, Me.FixedParts, name)
    AddRealizationParts(Of WaterPipe, WaterPipeSpec)(Me.myPipes, indices, i,
                                                     Sub(ByVal p As WaterPipe, ByVal s As WaterPipeSpec) _
                                                         ret.AddPipe(p, s))
    AddRealizationParts(Of WaterValve, WaterValveSpec)(Me.myValves, indices, i,
                                                       Sub(ByVal v As WaterValve, ByVal s As WaterValveSpec) _
                                                           ret.AddValve(v, s))
    AddRealizationParts(Of WaterPump, WaterPumpSpec)(Me.myPumps, indices, i,
                                                     Sub(ByVal p As WaterPump, ByVal s As WaterPumpSpec) _
                                                         ret.AddPump(p, s))
    AddRealizationParts(Of WaterStorageTank, WaterStorageTankSpec)(Me.myTanks, indices, i,
                                                                  Sub(ByVal t As WaterStorageTank, ByVal s As WaterStorageTankSpec) _
                                                                      ret.AddStorageTank(t, s))

    Return ret
  End Function

  ''' <summary>
  ''' index is ByRef so the caller's counter keeps advancing across the calls for each asset kind;
  ''' indices must hold an entry for every multi-spec asset or indexing fails.
  ''' </summary>
  Private Shared Sub AddRealizationParts(Of AssetT As ISpecified(Of SpecT), SpecT As Specification) _
                                        (ByVal assets As IEnumerable(Of AssetT), ByVal indices As IList(Of Integer),
                                         ByRef index As Integer,
                                         ByVal addFunc As Action(Of AssetT, SpecT))
    For Each asset As AssetT In assets
      If asset.Specifications.Count > 1 Then
        Dim spec As SpecT = asset.Specifications(indices(index))
        addFunc(asset, spec)
        index += 1
      End If
    Next asset
  End Sub

#Region "Specialized Copy"

  ''' <summary>
  ''' Clones each item into this option's network and adds it to the target collection.
  ''' </summary>
  <SuppressMessage("Microsoft.Maintainability", "CA1502")>
  Private Sub DuplicateAll(Of ET As {C.Entities.Entity, IWaterEntity})(ByVal from As IReadOnlyCollection(Of ET),
                                                                    ByVal into As IKeyedCollection(Of Guid, ET),
                                                                    ByVal copyUID As Boolean)
    For Each itm As ET In from
      Dim newitm As ET = DirectCast(DirectCast(itm, IWaterEntity).Clone(Me.WaterNetwork, copyUID), ET)
      into.Add(newitm)
      ' The clone's ids are absorbed into the ID map; when a new GUID was made, the old item is
      ' also mapped to the clone's GUID.
      IDMapManager.AbsorbFrom(newitm)
      If Not copyUID Then IDMapManager(itm) = newitm.GUID
    Next itm
  End Sub

  ''' <summary>
  ''' Only adds a warning entry when taboo names exist, since adding an item will clear them.
  ''' </summary>
  Private Sub me_AddingItem_ClearTaboo(ByVal sender As C.Entities.IEntity, ByVal args As ReasonedCancelEventArgs)
    If myTabooReals.Count > 0 Then
      args.AddEntry("Addition of this item will result in the removal of all stored selection settings " &
                    "for the inclusion of the realizations of " & GetTypeAndIDString() & ".", LogCategories.Warning)
    End If
  End Sub

  ''' <summary>
  ''' Same check as for adding, but a removal is reported at Error level.
  ''' </summary>
  Private Sub me_RemovingItem_ClearTaboo(ByVal sender As C.Entities.IEntity, ByVal args As ReasonedCancelEventArgs)
    If myTabooReals.Count > 0 Then
      args.AddEntry("Removal of this item will result in the removal of all stored selection settings " &
                            "for the inclusion of the realizations of " & GetTypeAndIDString() & ".", LogCategories.Error)
    End If
  End Sub

  Private Sub me_AddedRemovedItem_ClearTaboo(ByVal sender As C.Entities.IEntity, ByVal args As UndoPackEventArgs)
    ' Taboos are cleared through the undo pack so undo restores them; _tabooClearSuspended skips
    ' this during bulk changes.
    If Not _tabooClearSuspended Then Me.myTabooReals.Clear(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Rewrites each taboo name by replacing every occurrence of the old StringID with the new one,
  ''' since realization names embed the option's StringID.
  ''' </summary>
  Private Sub me_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
    Dim newTaboos As New TabooList
    For Each s As String In Me.myTabooReals
      newTaboos.Add(s.Replace(args.OldValue, args.NewValue))
    Next
    ' Both caches hold realizations named with the old StringID, so they are dropped before the
    ' rebuilt taboo list is swapped in.
    _cachedReals = Nothing
    _cachedNonTabooReals = Nothing
    myTabooReals = newTaboos

    InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.OptionNameChanged)
  End Sub

  ''' <summary>
  ''' The asset argument is ignored; this overload only lets a handler typed by asset use the shared
  ''' logic.
  ''' </summary>
  Private Sub OnStructureChanged(Of AssetT)(ByVal asset As AssetT, ByVal args As UndoPackEventArgs)
    OnStructureChanged(args)
  End Sub

  ''' <summary>
  ''' Any change to the option's assets makes the fixed pieces, earlier realizations, taboo names
  ''' and both caches stale, so all are reset here.
  ''' </summary>
  Private Sub OnStructureChanged(ByVal args As UndoPackEventArgs)
    _fixedPieces = Nothing
    InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.OptionStructureChanged)
    If Not _tabooClearSuspended Then Me.myTabooReals.Clear(args.UndoPack)
    _cachedReals = Nothing
    _cachedNonTabooReals = Nothing
  End Sub

  ''' <summary>
  ''' A null specification removes the item; any other value makes it the item's only specification
  ''' before the item is added. A Nothing dictionary does nothing.
  ''' </summary>
  Private Shared Overloads Sub Install(Of ItemT As ISpecified(Of SpecT), SpecT As Specification) _
                            (ByVal fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                             ByVal intoCol As ICollection(Of ItemT))
    If fullCol IsNot Nothing Then
      For Each pr As KeyValuePair(Of ItemT, SpecT) In fullCol
        If pr.Value.IsNull Then
          intoCol.Remove(pr.Key)
        Else
          With pr.Key.Specifications
            .Clear()
            .Add(pr.Value)
          End With
          intoCol.Add(pr.Key)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Same null rule as the overload above, but adding and removing are left to the given delegates.
  ''' </summary>
  Private Shared Overloads Sub Install(Of ItemT, SpecT As Specification) _
                            (ByVal fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                             ByVal addMeth As Action(Of ItemT, SpecT),
                             ByVal removeMeth As Action(Of ItemT))
    If fullCol IsNot Nothing Then
      For Each pr As KeyValuePair(Of ItemT, SpecT) In fullCol
        If pr.Value.IsNull Then
          removeMeth(pr.Key)
        Else
          addMeth(pr.Key, pr.Value)
        End If
      Next
    End If
  End Sub

#End Region 'Specialized Copy

#Region "Lookup"

  ''' <summary>Finds the realization with the given name, starting the search at the index suggested by the name.</summary>
  ''' <param name="realName">The name of the realization to find.</param>
  ''' <returns>The matching realization, or Nothing if none has that name.</returns>
  Public Function FindRealization(ByVal realName As String) As WaterNetworkDesignOptionRealization
    ' The guess is one past the index in the name, because the empty realization occupies position
    ' 0.
    Dim startIdx As Integer = GuessAtIndex(realName)
    Dim reals As IReadOnlyList(Of WaterNetworkDesignOptionRealization) = EnumerateFull(True)
    ' Clamped to the last position; with no realizations startIdx becomes -1, both loops are
    ' skipped and Nothing is returned.
    startIdx = Math.Min(startIdx, reals.Count - 1)

    ' Searches downward from the guess first, then upward; if IndexInName yields 3, the search
    ' begins at position 4.
    For idx As Integer = startIdx To 0 Step -1
      If reals(idx).StringID = realName Then Return reals(idx)
    Next idx
    For idx As Integer = startIdx + 1 To reals.Count - 1
      If reals(idx).StringID = realName Then Return reals(idx)
    Next idx

    Return Nothing
  End Function

  Private Function GuessAtIndex(ByVal realizationName As String) As Integer
    Return WaterNetworkDesignOptionRealization.IndexInName(realizationName) + 1
  End Function

#End Region 'Lookup

#Region "To other representation"

  ''' <summary>
  ''' Adds one suboption per realization from EnumerateFull(False); a Nothing target is ignored.
  ''' </summary>
  Private Sub MakeAllSuboptions(into As WaterDesignOptionOption)
    If into IsNot Nothing Then
      For Each r As WaterNetworkDesignOptionRealization In EnumerateFull(False)
        MakeSuboption(r, into)
      Next
    End If
  End Sub

  Private Sub MakeSuboption(forReal As WaterNetworkDesignOptionRealization, into As WaterDesignOptionOption)
    If into IsNot Nothing Then
      into.ModelSuboptions.Add(New WaterDesignOptionRealizationSuboption(into, Me.myWaterNet, forReal))
    End If
  End Sub

#End Region 'To other representation

#Region "Guts"

  ''' <summary>
  ''' When the option is removed, all of its assets are cleared into the same undo pack.
  ''' </summary>
  Private Sub me_OnRemoved(ByVal sender As ISiteEntity, ByVal args As UndoPackEventArgs)
    ClearAllItems(args.UndoPack)
  End Sub

  Private Sub ClearAllItems(undos As IUndoPack)
    myPumps.Clear(undos)
    myPipes.Clear(undos)
    myJunctions.Clear(undos)
    myValves.Clear(undos)
    myReservoirs.Clear(undos)
    myTanks.Clear(undos)
  End Sub

  ''' <summary>
  ''' The name is generated from the base "Pipe" and a counter starting at 1, checked against the
  ''' existing pipes.
  ''' </summary>
  Private Function CreateNewPipe() As WaterPipe
    Dim nameIdx As Integer = 1
    Return New WaterPipe(Me.WaterNetwork,
                         C.Identified.UtilFuncs.GenerateTempName(Of WaterPipe)("Pipe", nameIdx, myPipes, False, False))
  End Function

  Private Function CreateNewReservoir() As WaterReservoir
    Dim nameIdx As Integer = 1
    Return New WaterReservoir(Me.WaterNetwork,
                              C.Identified.UtilFuncs.GenerateTempName(Of WaterReservoir)("Reservoir", nameIdx, myReservoirs, False, False))
  End Function

#End Region 'Guts

End Class
