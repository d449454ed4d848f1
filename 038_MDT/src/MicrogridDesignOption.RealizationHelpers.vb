' Supports a microgrid design option's enumeration of realizations, where each realization picks
' one specification per asset that offers several, and assets with exactly one specification are
' gathered as fixed pieces. MakeRealization reads a flat list of choice indices in a set asset
' order and hands each bus option its slice of that list; FindRealization searches the enumerated
' list from a position guessed from the name. A list of taboo realization names sits beside cached
' realization lists, and structure, name and membership events invalidate realizations, drop the
' caches and clear the taboo list unless clearing is suspended. Helpers also map tanks to
' generators so tank links can be restored, move lines to the microgrid, and install chosen
' specifications back onto assets.
Imports MDT.Exceptions
Imports MDT.ExceptionUtility
Imports System.Math
Imports MDT.UtilFuncs
Imports MDT.Assets

Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Data.DatabaseTypes
Imports Common.Data.SelectStatementParts
Imports Common.Database.DBUtilities
Imports Common.Database.TransactionUtilities
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Progress
Imports Common.Structures
Imports Common.Structures.StructureUtil
Imports Common.Streaming
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.EnumerableUtilities
Imports Common.Util.SequenceUtilities
Imports Common.Util.PrimitiveUtilities
Imports Common.Util.StringUtils
Imports Common.Util.ReflectionUtils
Imports Common.Util.DateAndTimeUtilities
Imports Common.Util.DataBindingUtilties

Imports System.Numerics

Imports Common.Distributions.DistributionUtilities
Imports Common.Util.RandomUtilities
Imports Common.Util.RandomUtilities.Probability
Imports DRANONO
Imports TMO.BooleanExpressions
Imports Common.IO

Imports Common.Logging
Imports Common.Util.StreamingUtilities

Partial Public Class MicrogridDesignOption
  Inherits MicrogridEntity

  ''' <summary>
  ''' Adds one graph node per item with its null status; only fixed items pass their first base
  ''' specification, and non-fixed items pass Nothing.
  ''' </summary>
  Private Shared Sub AddSpecifiedGraphNodes(Of T As {ISpecifiedBase, IMicrogridNode})(ByVal fromList As IEnumerable(Of T),
                                                                                      ByVal intoGraph As Microgrid.Graph)
    For Each itm In fromList
      intoGraph.Add(New Microgrid.GNode(itm, itm.NullStatus, If(itm.IsFixed, itm.BaseSpecifications(0), Nothing)))
    Next
  End Sub

#Region "Functions to De-Dupe Diesel Generators and Tanks"
  ''' <summary>
  ''' Builds a reverse index from each diesel tank to every generator that lists it, scanning the
  ''' microgrid's own busses and then every bus option of every design option, this one included. A
  ''' generator reached twice, or one listing a tank twice, appears twice in that tank's list.
  ''' </summary>
  Private Function MakeDieselGenTankMap() As Dictionary(Of DieselTank, List(Of DieselGenerator))
    Dim ret = New UIDDictionary(Of DieselTank, List(Of DieselGenerator))(20)

    For Each bs In myMicrogrid.Busses
      AddDieselTanksToMap(bs.DieselGenerators, ret)
    Next
    For Each mg In myMicrogrid.DesignOptions
      For Each bo In mg.BusOptions
        AddDieselTanksToMap(bo.DieselGenerators, ret)
      Next
    Next

    Return ret
  End Function
  ''' <summary>
  ''' Appends each generator to the list of every tank it holds, creating the list on the tank's
  ''' first sighting; e.g. generators G1 with tanks {T1} and G2 with {T1, T2} give T1 → [G1, G2] and
  ''' T2 → [G2].
  ''' </summary>
  Private Shared Sub AddDieselTanksToMap(ByVal gens As IEnumerable(Of DieselGenerator),
                                         ByVal ret As Dictionary(Of DieselTank, List(Of DieselGenerator)))
    For Each gn In gens
      For Each t In gn.Tanks
        If Not ret.ContainsKey(t) Then
          ret.Add(t, New List(Of DieselGenerator)(5) From {gn})
        Else
          ret(t).Add(gn)
        End If
      Next
    Next
  End Sub
  ''' <summary>
  ''' Restores tank links from a map built earlier by MakeDieselGenTankMap: each affected tank is
  ''' added back to the Tanks of every generator that held it, recorded on undos. Tanks absent from
  ''' the map are skipped.
  ''' </summary>
  Private Shared Sub ReApplyDieselTanks(ByVal effectedTanks As IEnumerable(Of DieselTank),
                                        ByVal dtMap As Dictionary(Of DieselTank, List(Of DieselGenerator)),
                                        ByVal undos As IUndoPack)
    For Each t In effectedTanks
      Dim lst As List(Of DieselGenerator) = Nothing
      If Not dtMap.TryGetValue(t, lst) Then Continue For
      For Each gn As DieselGenerator In lst
        gn.Tanks.Add(t, undos)
      Next
    Next
  End Sub

  ''' <summary>
  ''' Propane counterpart of MakeDieselGenTankMap, with the same scan order over busses and bus
  ''' options.
  ''' </summary>
  Private Function MakePropaneGenTankMap() As Dictionary(Of PropaneTank, List(Of PropaneGenerator))
    Dim ret = New UIDDictionary(Of PropaneTank, List(Of PropaneGenerator))(20)

    For Each bs In myMicrogrid.Busses
      AddPropaneTanksToMap(bs.PropaneGenerators, ret)
    Next
    For Each mg In myMicrogrid.DesignOptions
      For Each bo In mg.BusOptions
        AddPropaneTanksToMap(bo.PropaneGenerators, ret)
      Next
    Next

    Return ret
  End Function
  ''' <summary>
  ''' Same as AddDieselTanksToMap, for propane generators and their tanks.
  ''' </summary>
  Private Shared Sub AddPropaneTanksToMap(ByVal gens As IEnumerable(Of PropaneGenerator),
                                          ByVal ret As Dictionary(Of PropaneTank, List(Of PropaneGenerator)))
    For Each gn In gens
      For Each t In gn.Tanks
        If Not ret.ContainsKey(t) Then
          ret.Add(t, New List(Of PropaneGenerator)(5) From {gn})
        Else
          ret(t).Add(gn)
        End If
      Next
    Next
  End Sub
  ''' <summary>
  ''' Propane counterpart of ReApplyDieselTanks; tanks missing from ptMap are ignored.
  ''' </summary>
  Private Shared Sub ReApplyPropaneTanks(ByVal effectedTanks As IEnumerable(Of PropaneTank),
                                         ByVal ptMap As Dictionary(Of PropaneTank, List(Of PropaneGenerator)),
                                         ByVal undos As IUndoPack)
    For Each t In effectedTanks
      Dim lst As List(Of PropaneGenerator) = Nothing
      If Not ptMap.TryGetValue(t, lst) Then Continue For
      For Each gn As PropaneGenerator In lst
        gn.Tanks.Add(t, undos)
      Next
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Moves every line of this option into the microgrid's line collection. The undos argument only
  ''' receives the inner pack, and only when at least one line moved.
  ''' </summary>
  Private Sub TransferAllLines(ByVal undos As IUndoPack)
    Dim ct = 0

    ' now I need to wrap all these up in an undo pack.  at this point, we are committed to doing it.
    Dim pak As New UndoPack("Transfer all Lines") With {.IsStacked = True}
    ' Snapshot copy, because lines are removed from Lines inside the loop and enumerating the live
    ' collection while it changes would fail.
    Dim lns As New List(Of Line)(Lines)
    For Each l In lns
      ' The line is added to the microgrid before it is removed here, and both steps go on the
      ' same stacked pack so one undo reverses the pair.
      myMicrogrid.Lines.Add(l, pak)

      Lines.Remove(l, pak)

      ct += 1
    Next
    ' Unstacked before being handed over; an empty pack is dropped so no no-op undo entry is
    ' recorded.
    pak.IsStacked = False
    If ct > 0 Then undos.Add(pak)
  End Sub

#Region " Taboo Implementation"
  ''' <summary>
  ''' Marks or unmarks a realization by its StringID.
  ''' </summary>
  Private Sub SetTaboo(ByVal taboo As Boolean, ByVal real As IComplexOptionRealization, ByVal undos As IUndoPack)
    SetTaboo(taboo, real.StringID, undos)
  End Sub
  ''' <summary>
  ''' Adds or removes a realization name in the taboo list on undos; when the name already has the
  ''' requested state nothing is recorded, so repeated calls neither pile up undo entries nor add
  ''' duplicates.
  ''' </summary>
  Private Sub SetTaboo(ByVal taboo As Boolean, ByVal realName As String, ByVal undos As IUndoPack)
    If taboo = IsTaboo(realName) Then Return

    If taboo Then
      myTabooReals.Add(realName, undos)
    Else
      myTabooReals.Remove(realName, undos)
    End If
  End Sub
#End Region

#Region " Other complex event-handling and other Methods"
  ''' <summary>
  ''' Each handler below forwards a pending rename of a member to entity_ChangingStringID, with the
  ''' keyed collection that holds that kind of member and the label used for it; bus options are
  ''' keyed by Bus, the rest by Guid.
  ''' </summary>
  Private Sub insertion_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, MicrogridDesignOptionNodeInsertion)(who, Me, myInsertions, "Microgrid Design Option Node Insertion", args)
  End Sub
  Private Sub line_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, Line)(who, Me, myLines, "Line", args)
  End Sub
  Private Sub node_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, Node)(who, Me, myNodes, "Node", args)
  End Sub
  Private Sub busOpt_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Bus, BusDesignOption)(who, Me, myBusOpts, "Bus Design Option", args)
  End Sub
  Private Sub trans_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, Transformer)(who, Me, myTransformers, "Transformer", args)
  End Sub
  Private Sub switch_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, Switch)(who, Me, mySwitches, "Switch", args)
  End Sub
  Private Sub dTank_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, DieselTank)(who, Me, myDieselTanks, "Diesel Tank", args)
  End Sub
  Private Sub pTank_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, PropaneTank)(who, Me, myPropaneTanks, "Propane Tank", args)
  End Sub
  Private Sub tLoad_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, ThermalLoad)(who, Me, myThermalLoads, "Thermal Load", args)
  End Sub
#End Region

#Region " Enumeration"

  ''' <summary>
  ''' Sizes the enumeration using the first list returned by GetMaxValueList.
  ''' </summary>
  Private Function ComputeEnumeratedSize(Optional ByVal accountTaboos As Boolean = True) As BigInteger
    Return ComputeEnumeratedSize(GetMaxValueList().First, accountTaboos)
  End Function
  ''' <summary>
  ''' Counts realizations as the product of (v + 1) over the value list plus one, less the taboo
  ''' names when accountTaboos is set, floored at zero; an empty option counts as 1. E.g. values {2,
  ''' 1} give 3 × 2 + 1 = 7, and with two taboo names the result is 5. BigInteger keeps large
  ''' products from overflowing.
  ''' </summary>
  Private Function ComputeEnumeratedSize(ByVal valList As IList(Of Int32),
                                         Optional ByVal accountTaboos As Boolean = True) As BigInteger
    If IsEmpty Then Return 1

    Dim ret As BigInteger = 1
    For Each v In valList
      ret *= v + 1
    Next
    ret += 1

    'the count ret includes all of the taboo'ed things if we look at the MD alone.
    'MDM will have a say in it, based on the parts that are also taboo in the locations.
    If accountTaboos Then ret -= myTabooReals.Count
    ' Clamp for when the taboo list holds more names than the count.
    Return If(ret < 0, 0, ret)
  End Function

  ''' <summary>
  ''' Collects the assets that have exactly one specification, each paired with that specification.
  ''' Assets with none or with several are left out; the several-spec ones are those MakeRealization
  ''' chooses among. Nodes, thermal loads and insertions are passed on as whole collections.
  ''' </summary>
  Private Function GenerateFixedPieces() As FixedPieces
    Dim ret = New FixedPieces

    For Each l In myLines
      If l.Specifications.Count = 1 Then ret.Lines.Add(l, l.Specifications(0))
    Next
    For Each t In myTransformers
      If t.Specifications.Count = 1 Then ret.Transformers.Add(t, t.Specifications(0))
    Next
    For Each s In mySwitches
      If s.Specifications.Count = 1 Then ret.Switches.Add(s, s.Specifications(0))
    Next
    For Each dt In myDieselTanks
      If dt.Specifications.Count = 1 Then ret.DieselTanks.Add(dt, dt.Specifications(0))
    Next
    For Each pt In myPropaneTanks
      If pt.Specifications.Count = 1 Then ret.PropaneTanks.Add(pt, pt.Specifications(0))
    Next

    ret.Nodes = myNodes
    ret.ThermalLoads = myThermalLoads
    ret.Insertions = myInsertions

    Return ret
  End Function

  ''' <summary>
  ''' Builds one realization from a flat list of choice indices. The shared cursor ind walks indices
  ''' across asset kinds in the order lines, transformers, switches, diesel tanks, propane tanks, so
  ''' indices must hold one entry per several-spec asset in exactly that order; changing the call
  ''' order would pair choices with the wrong assets. E.g. lines L1 (3 specs) and L2 (1 spec) plus
  ''' transformer X (2 specs) with indices {2, 0} give L1 its spec 2 and X its spec 0, while L2
  ''' comes from the fixed parts.
  ''' </summary>
  Private Function MakeRealization(ByVal indices As IList(Of Int32),
                                   ByVal bdoMap As IDictionary(Of BusDesignOption, Pair(Of Int32, Int32)),
                                   ByVal name As String) As MicrogridDesignOptionRealization
    Dim ret As New MicrogridDesignOptionRealization(Me, FixedParts, name)

    Dim ind = 0

    AddRealizationParts(Of Line, LineSpec)(myLines, indices, ind, AddressOf ret.AddLineSpec)
    AddRealizationParts(Of Transformer, TransformerSpec)(myTransformers, indices, ind, AddressOf ret.AddTransformerSpec)
    AddRealizationParts(Of Switch, SwitchSpec)(mySwitches, indices, ind, AddressOf ret.AddSwitchSpec)
    AddRealizationParts(Of DieselTank, DieselTankSpec)(myDieselTanks, indices, ind, AddressOf ret.AddDieselTankSpec)
    AddRealizationParts(Of PropaneTank, PropaneTankSpec)(myPropaneTanks, indices, ind, AddressOf ret.AddPropaneTankSpec)

    ' Bus options do not use the cursor; bdoMap gives each one its range of indices as a pair,
    ' passed to Sublist as its two bounds. Every bus option needs an entry in bdoMap, or the
    ' lookup throws.
    For Each bo In myBusOpts
      Dim rng = bdoMap(bo)
      ' The name suffix is the number of bus realizations already added, or 0 when that collection
      ' is Nothing, so if it starts empty the bus options are numbered 0, 1, 2… in enumeration
      ' order.
      ret.AddBusOptionRealization(bo.MakeRealization(New Sublist(Of Int32)(indices,
                                                                           rng.First,
                                                                           rng.Second),
                                                     bo.StringID & " Realization " & If(ret.BusRealizations?.Count, 0)))
    Next


    Return ret
  End Function
  ''' <summary>
  ''' Picks the indexed specification for each asset with more than one specification and advances
  ''' the caller's index. The index is ByRef, so the next call continues where this one stopped.
  ''' Single-spec and spec-less assets consume no index.
  ''' </summary>
  Private Shared Sub AddRealizationParts(Of AssetT As ISpecified(Of SpecT), SpecT As Specification)(ByVal assets As IEnumerable(Of AssetT),
                                                                                                    ByVal indices As IList(Of Int32),
                                                                                                    ByRef index As Int32,
                                                                                                    ByVal addFunc As Action(Of AssetT, SpecT))
    For Each lin In assets
      If lin.Specifications.Count > 1 Then
        Dim spc As SpecT = lin.Specifications(indices(index))
        addFunc(lin, spc)
        index += 1
      End If
    Next
  End Sub

  ''' <summary>
  ''' Clones each entity into this option's microgrid, adds the copy to into, then registers it with
  ''' IDMapManager. When UIDs are not copied, the original is mapped to the clone's new GUID, so the
  ''' map records which new GUID stands for each original.
  ''' </summary>
  Private Sub DuplicateAll(Of ET As {Entity, IMicrogridEntity})(ByVal from As IReadOnlyCollection(Of ET),
                                                                ByVal into As IKeyedCollection(Of Guid, ET),
                                                                ByVal copyUID As Boolean)
    For Each f In from
      Dim cl = DirectCast(CType(f, IMicrogridEntity).Clone(Me.Microgrid, copyUID), ET)
      into.Add(cl)
      IDMapManager.AbsorbFrom(cl)
      If Not copyUID Then
        IDMapManager(f) = cl.GUID
      End If
    Next
  End Sub

#End Region

#Region " Event Handlers"
  ''' <summary>
  ''' This handler and the adding handlers below all defer to WarnAboutItemAdd, so any addition to
  ''' this option or its bus options is flagged while taboo names exist.
  ''' </summary>
  Private Sub busOpt_AddingItem(Of T As IEntity)(ByVal sender As BusDesignOption, ByVal args As ModifyingListEventArgs(Of T))
    WarnAboutItemAdd(args.Item, args)
  End Sub

  Private Sub me_AddingLine(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of Line))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingBusDesignOption(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of BusDesignOption))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingSwitch(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of Switch))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingDieselTank(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of DieselTank))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingPropaneTank(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of PropaneTank))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingNode(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of Node))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingNodeInsertion(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  Private Sub me_AddingTransformer(ByVal sender As IEntity, ByVal args As ModifyingListEventArgs(Of Transformer))
    WarnAboutItemAdd(args.Item, args)
  End Sub
  ''' <summary>
  ''' Attaches a warning to the cancelable add event only when taboo names exist, because a
  ''' completed add clears the taboo list in me_AddedRemovedItem_ClearTaboo.
  ''' </summary>
  Private Sub WarnAboutItemAdd(ByVal item As IEntity, ByVal args As ReasonedCancelEventArgs)
    If myTabooReals.Count > 0 Then
      args.AddEntry("Addition of a new " & item.TypeName &
                    " will result in the removal of all selections of allowed realizations for " &
                    GetTypeAndIDString() & ".", LogCategories.WARNING)
    End If
  End Sub

  ''' <summary>
  ''' Removal counterpart of WarnAboutItemAdd, logged at Information rather than warning level.
  ''' </summary>
  Private Sub me_RemovingItem_ClearTaboo(ByVal sender As IEntity, ByVal args As ReasonedCancelEventArgs)
    If myTabooReals.Count > 0 Then
      args.AddEntry("Removal of this item will result in the removal of all stored selection settings for the inclusion " &
                    "of the realizations of " & GetTypeAndIDString() & ".", LogCategories.Information)
    End If
  End Sub
  ''' <summary>
  ''' After an add or removal, the taboo list is cleared on the event's undo pack unless
  ''' _tabooClearSuspended is set.
  ''' </summary>
  Private Sub me_AddedRemovedItem_ClearTaboo(ByVal sender As IEntity, ByVal args As UndoPackEventArgs)
    If Not _tabooClearSuspended Then myTabooReals.Clear(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Invalidating a bus option's realizations counts as a structure change of this option: its own
  ''' realizations are invalidated, the taboo list is cleared unless suspended, and both realization
  ''' caches are dropped.
  ''' </summary>
  Private Sub bdo_RealizationsInvalidated(ByVal bdo As BusDesignOption,
                                          ByVal args As UndoPackEventArgs)
    InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.OptionStructureChanged)
    If Not _tabooClearSuspended Then myTabooReals.Clear(args.UndoPack)
    _cachedReals = Nothing
    _cachedNonTabooReals = Nothing
  End Sub

  ''' <summary>
  ''' After a rename, every occurrence of the old StringID in each taboo name is replaced by the new
  ''' one; e.g. renaming "Opt A" to "Opt B" turns "Opt A Realization 3" into "Opt B Realization 3".
  ''' The realization caches are dropped before realizations are invalidated for the name change.
  ''' </summary>
  Private Sub me_ChangedStringID(ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String))
    ' this should always go on the undo pack, so that it's processed in the expected order with other modifications.
    ' moreover, the undo pack should take care of all stacking issues with undos.  there should be no need for
    ' stacking to be injected in here independently.

    ' fix taboo reals, if necessary.
    Dim newTaboo As New TabooList
    For Each ts In myTabooReals
      newTaboo.Add(ts.Replace(args.OldValue, args.NewValue))
    Next
    _cachedReals = Nothing
    _cachedNonTabooReals = Nothing
    myTabooReals = newTaboo

    ' all existing realizations need to be remembered and then invalidated and made to lose their connection to this option container,
    ' and anything depending on them should be invalidated.
    InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.OptionNameChanged)
  End Sub

  ''' <summary>
  ''' The generic form ignores the asset, so one method can handle change events for any asset type.
  ''' </summary>
  Private Sub OnStructureChanged(Of AssetT)(ByVal asset As AssetT, ByVal args As UndoPackEventArgs)
    OnStructureChanged(args)
  End Sub
  ''' <summary>
  ''' Drops the cached fixed pieces, because a structural change can alter which assets have exactly
  ''' one specification. It then invalidates realizations, clears the taboo list unless suspended,
  ''' and drops both realization caches.
  ''' </summary>
  Private Sub OnStructureChanged(ByVal args As UndoPackEventArgs)
    _fixedPieces = Nothing

    ' all existing realizations need to be remembered and then invalidated and made to lose their connection to this option container,
    ' and anything depending on them should be invalidated.
    InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.OptionStructureChanged)
    If Not _tabooClearSuspended Then myTabooReals.Clear(args.UndoPack)
    _cachedReals = Nothing
    _cachedNonTabooReals = Nothing
  End Sub


#End Region

#Region " Utility Functions"
  ''' <summary>
  ''' Writes realization choices back onto assets. A null specification removes the asset from
  ''' intoCol, which does nothing if the asset is already absent. Any other specification replaces
  ''' the asset's whole specification list with that single entry before the asset is added. A
  ''' Nothing map does nothing.
  ''' </summary>
  Private Shared Overloads Sub Install(Of ItemT As ISpecified(Of SpecT), SpecT As Specification)(ByVal fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                                                                                       ByVal intoCol As ICollection(Of ItemT))
    If fullCol Is Nothing Then Return
    For Each kvp In fullCol
      If kvp.Value.IsNull Then
        intoCol.Remove(kvp.Key)   'this is a nice thing.  if something is intended to be a null setting and it is
      Else                      'already not present in the realization, then this will do nothing at all.
        Dim spcCol = kvp.Key.Specifications
        spcCol.Clear()
        spcCol.Add(kvp.Value)
        intoCol.Add(kvp.Key)
      End If
    Next
  End Sub
  ''' <summary>
  ''' Same routing as the other Install, but it delegates to the given add and remove actions
  ''' instead of touching assets directly.
  ''' </summary>
  Private Shared Overloads Sub Install(Of ItemT, SpecT As Specification)(ByVal fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                                                               ByVal addMeth As Action(Of ItemT, SpecT),
                                                               ByVal removeMeth As Action(Of ItemT))
    If fullCol Is Nothing Then Return
    For Each kvp In fullCol
      If kvp.Value.IsNull Then
        removeMeth(kvp.Key)
      Else
        addMeth(kvp.Key, kvp.Value)
      End If
    Next
  End Sub

#End Region

#Region " Interface Functions"
  ''' <summary>
  ''' Finds a realization by name, starting at the index guessed from the name and clamped to the
  ''' last entry. It scans down to 0 and then up from just past the guess, e.g. a guess of 5 checks
  ''' 5, 4, …, 0, then 6 onward. Returns Nothing when nothing matches or the list is empty, since
  ''' both loops then have no iterations.
  ''' </summary>
  Public Function FindRealization(ByVal realName As String) As MicrogridDesignOptionRealization
    Dim ind = GuessAtIndex(realName)
    Dim lst = EnumerateFull()
    ind = Min(ind, lst.Count - 1)
    For i = ind To 0 Step -1
      If lst(i).StringID = realName Then Return lst(i)
    Next
    For i = ind + 1 To lst.Count - 1
      If lst(i).StringID = realName Then Return lst(i)
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' Adds one suboption to into for each realization from EnumerateFull(False); a Nothing target is
  ''' ignored.
  ''' </summary>
  Private Sub MakeAllSuboptions(ByVal into As MicrogridDesignOptionOption)
    If into Is Nothing Then Return
    For Each real In EnumerateFull(False)
      MakeSuboption(real, into)
    Next
  End Sub
  Private Sub MakeSuboption(ByVal forReal As MicrogridDesignOptionRealization,
                            ByVal into As MicrogridDesignOptionOption)
    If into Is Nothing Then Return
    into.ModelSuboptions.Add(New MicrogridDesignOptionRealizationSuboption(into, myMicrogrid, forReal))
  End Sub
  ''' <summary>
  ''' One more than the index that IndexInName reads from the name.
  ''' </summary>
  Private Function GuessAtIndex(ByVal realizationName As String) As Integer
    Return MicrogridDesignOptionRealization.IndexInName(realizationName) + 1
  End Function

#End Region

#Region " Blanker and Modifiers"

  ''' <summary>
  ''' On removal of this option, all its items are cleared on the removal's undo pack, so undoing
  ''' the removal reverses the clearing as well.
  ''' </summary>
  Private Sub me_OnRemoved(ByVal sender As ISiteEntity, ByVal args As UndoPackEventArgs)
    ClearAllItems(args.UndoPack)
  End Sub

#End Region

End Class
