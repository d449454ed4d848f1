Imports System.ComponentModel
Imports System.XML
Imports MDT.MicrogridDesignOption
Imports DRANONO

Imports Common
Imports Common.Util
Imports Common.ArgumentChecking
Imports Common.Collections
Imports Common.Logging
Imports Common.Entities
Imports Common.Units
Imports Common.DataManagement
Imports Common.Numerics
Imports Common.Events
Imports Common.Databinding
Imports Common.Identified
Imports Common.Tuples
Imports Common.Reflection
Imports Common.Undoing

Partial Public Class Microgrid
    Inherits Model
    Implements ISiteEntity

#Region "Collection Event Listeners"

    Private Sub me_AddedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles Me.AddedPropaneTank
        ' This must stay paired with the RemoveHandler in me_RemovedPropaneTank. Otherwise a
        ' removed tank would keep raising name changes into this microgrid.
        AddHandler args.Item.ChangingStringID, AddressOf pTank_ChangingStringID
    End Sub

    Private Sub me_RemovedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles Me.RemovedPropaneTank
        RemoveHandler args.Item.ChangingStringID, AddressOf pTank_ChangingStringID
        ' Deletion is enlisted in the same undo pack as the removal, so undoing the removal
        ' can restore both.
        args.Item.OnDeleted(args.UndoPack)
    End Sub


    ''' <summary>
    ''' Default handler for a node's Adding event.
    ''' Prevents adding a design option with name conflicts
    ''' </summary>
    Private Sub me_AddingDesignOption(sender As Microgrid, args As ModifyingListEventArgs(Of MicrogridDesignOption)) Handles Me.AddingDesignOption
        ' Uniqueness is checked only when _validateNames is set, and only against other design
        ' options.
        If (_validateNames AndAlso Not CheckIDUniqueness(args.Item.StringID, Me.myDesOpts)) Then _
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ &
                                  args.Item.StringID & """ already exists in the microgrid.", LogCategories.Information)
    End Sub


    ''' <summary>
    ''' Default handler for a node's Added event.
    ''' establishes a listener for name changes for the new option.
    ''' </summary>
    Private Sub me_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles Me.AddedDesignOption
        AddHandler args.Item.ChangingStringID, AddressOf desOpt_ChangingStringID
    End Sub

    ''' <summary>
    ''' Default handler for a node's Removed event.
    ''' disconnects from name change events on the removed item.
    ''' </summary>
    Private Sub me_RemovedDesignOption(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles Me.RemovedDesignOption
        RemoveHandler args.Item.ChangingStringID, AddressOf desOpt_ChangingStringID
        ' Deletion shares the removal's undo pack.
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Default handler for a node's Adding event.
    ''' Prevents adding a thermal load with name conflicts
    ''' </summary>
    Private Sub me_AddingThermalLoad(sender As Microgrid, args As ModifyingListEventArgs(Of ThermalLoad)) Handles Me.AddingThermalLoad
        ' Uniqueness is checked only when _validateNames is set, and only against other
        ' thermal loads.
        If (_validateNames AndAlso Not CheckIDUniqueness(args.Item.StringID, Me.myThermLoads)) Then _
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ &
                                  args.Item.StringID & """ already exists in the microgrid.", LogCategories.Information)
    End Sub


    ''' <summary>
    ''' Default handler for a node's Added event.
    ''' establishes a listener for name changes for the new option.
    ''' </summary>
    Private Sub me_AddedThermalLoad(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles Me.AddedThermalLoad
        AddHandler args.Item.ChangingStringID, AddressOf thermLoad_ChangingStringID
    End Sub

    ''' <summary>
    ''' Default handler for a node's Removed event.
    ''' disconnects from name change events on the removed item.
    ''' </summary>
    Private Sub me_RemovedThermalLoad(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles Me.RemovedThermalLoad
        RemoveHandler args.Item.ChangingStringID, AddressOf thermLoad_ChangingStringID
        ' Deletion shares the removal's undo pack.
        args.Item.OnDeleted(args.UndoPack)
    End Sub

#End Region 'Collection Event Listeners

#Region "Extended Collection Creation Functions"

    ''' <summary>Tie all of the collections that contain entities to their owner.</summary>
    Private Sub TieAllCollections()
        'Undoable Entity lists
        'dependencies
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, MicrogridNecessitationDependency)(Me, Me.myNecDeps, "Dependencies", "NecessitationDependency", Function() New MicrogridNecessitationDependency(Me, Common.Identified.UtilFuncs.GenerateTempName(Of MicrogridNecessitationDependency)("Dependency", 1, Me.myNecDeps, False, False)))
        'groups
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, MDT.MicrogridNodeGroup)(Me, Me.myGroups, "NodeGroups", "NodeGroup", Function() New MDT.MicrogridNodeGroup(Me, Common.Identified.UtilFuncs.GenerateTempName(Of MDT.MicrogridNodeGroup)("Node Group", 1, Me.myGroups, False, False)))
        'lines
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, Line)(Me, Me.myLines, "Lines", "Line", Function() New Line(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Line)("Line", 1, Me.myLines, False, False)))
        'nodes
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, Node)(Me, Me.myNodes, "Nodes", "Node", Function() New Node(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Node)("Node", 1, Me.myNodes, False, False)))
        'busses
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, Bus)(Me, Me.myBusses, "Busses", "Bus", Function() New Bus(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("Bus", 1, Me.myBusses, False, False)))
        'transformers
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, Transformer)(Me, Me.myTransformers, "Transformers", "Transformer", Function() New Transformer(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Transformer)("Transformer", 1, Me.myTransformers, False, False)))
        'design options
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, MicrogridDesignOption)(Me, Me.myDesOpts, "MicrogridDesignOptions", "DesignOption", Function() New MicrogridDesignOption(Me, Common.Identified.UtilFuncs.GenerateTempName(Of MicrogridDesignOption)("Design Option", 1, Me.myDesOpts, False, False)))
        'switches
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, Switch)(Me, Me.mySwitches, "Switches", "Switch", Function() New Switch(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Switch)("Switch", 1, Me.mySwitches, False, False)))
        'thermal loads
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, ThermalLoad)(Me, Me.myThermLoads, "ThermalLoads", "ThermalLoad", Function() New ThermalLoad(Me, Common.Identified.UtilFuncs.GenerateTempName(Of ThermalLoad)("Thermal Load", 1, Me.myThermLoads, False, False)))
        'diesel tanks
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, DieselTank)(Me, Me.myDieselTanks, "DieselTanks", "DieselTank", Function() New DieselTank(Me, Common.Identified.UtilFuncs.GenerateTempName(Of DieselTank)("Diesel Tank", 1, Me.myDieselTanks, False, False)))
        'propane tanks
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Microgrid, PropaneTank)(Me, Me.myPropaneTanks, "PropaneTanks", "PropaneTank", Function() New PropaneTank(Me, Common.Identified.UtilFuncs.GenerateTempName(Of PropaneTank)("Propane Tank", 1, Me.myPropaneTanks, False, False)))
    End Sub

#End Region 'Extended Collection Creation Functions

#Region "Identified Collection Index Functions"

    Private Shared Function NGC(Of T As {IUniquelyIdentified})() As IUniquelyIdentified.NonGUIDComparer(Of T)
        ' Every call returns the same shared comparer instance for T, so nothing is allocated
        ' per call.
        Return IUniquelyIdentified.NonGUIDComparer(Of T).INSTANCE
    End Function

#End Region 'Identified Collection Index Functions

#Region "Asset Path Cache"

    Private Sub AddAssetPathCachEntry(ByVal asset As IUniquelyIdentified, ByVal pth As Path)
        Dim mapped As Common.Collections.IReadOnlyList(Of Path) = Nothing
        ' An asset that lies on several paths keeps one list and gains one element per call.
        ' Calling twice with the same path stores it twice, since nothing here checks for
        ' duplicates.
        If (Not _assetPthCache.TryGetValue(asset, mapped)) Then
            ' if the asset hasn't been mapped, add a new entry
            mapped = New Common.Collections.List(Of Path)(2)
            Call _assetPthCache.Add(asset, mapped)
        End If
        Call DirectCast(mapped, Common.Collections.List(Of Path)).Add(pth)
    End Sub

    Private Function MakeAssetColWithDesOptAssets(Of AssetT As IUniquelyIdentified)(ByVal assetCol As IReadOnlyKeyedCollection(Of Guid, AssetT), ByVal mdoExtractor As Func(Of MicrogridDesignOption, IEnumerable(Of AssetT))) As IReadOnlyKeyedCollection(Of Guid, AssetT)
        ' With no design options, the given collection itself is returned, not a copy. Callers
        ' must not rely on getting a separate instance.
        If (IsNullOrEmpty(myDesOpts)) Then Return assetCol
        Dim rVal As New UIDObservableKeyedBindingListWithUndo(Of AssetT)(assetCol, 0) ' create the copy of the collection
        For Each mdo As MicrogridDesignOption In Me.myDesOpts
            ' Each design option's assets are copied into the new collection, so assetCol
            ' itself is not extended.
            Common.Collections.UtilFuncs.CopyTo(Of AssetT, UIDObservableKeyedBindingListWithUndo(Of AssetT))(mdoExtractor(mdo), rVal)
        Next
        Return rVal
    End Function

    ''' <summary>
    ''' Every path in the list is processed. The same asset on several paths simply gets the
    ''' same tag again.
    ''' </summary>
    Private Shared Sub TagNullPathNodes(ByVal paths As Common.Collections.List(Of Path), ByVal g As Graph, Optional ByVal tag As Integer = 2)
        For Each pth As Path In paths
            ' loop through the switchs and transformers and nodes in the paths
            ' and prevent traversing them
            For Each s As Switch In pth.Switches
                ' Assets on a path that are not in this graph come back as Nothing and are
                ' skipped.
                Dim swtch As GNode = g(s)
                If (Not swtch Is Nothing) Then swtch.Tag = tag
            Next
            For Each trans As Transformer In pth.Transformers
                Dim trasNode As GNode = g(trans)
                If (Not trasNode Is Nothing) Then trasNode.Tag = tag
            Next
            For Each inv As Inverter In pth.Inverters
                Dim invNode As GNode = g(inv)
                If (Not invNode Is Nothing) Then invNode.Tag = tag
            Next
            For Each ups As UninterruptiblePowerSupply In pth.UPSs
                Dim upsNode As GNode = g(ups)
                If (Not upsNode Is Nothing) Then upsNode.Tag = tag
            Next
            ' Path ends are tagged only when the path has them.
            If (pth.HasNode1) Then
                Dim n1Node As GNode = g(pth.Node1)
                If (Not n1Node Is Nothing) Then n1Node.Tag = tag
            End If
            If (pth.HasNode2) Then
                Dim n2Node As GNode = g(pth.Node2)
                If (Not n2Node Is Nothing) Then n2Node.Tag = tag
            End If
        Next
    End Sub

    ''' <summary>Adds the given path's elements to this list.</summary>
    Private Sub AddAllItems(ByVal fromPth As Path, ByVal ignore As Common.Collections.ICollection(Of IUniquelyIdentified))
        ' add both nodes into the ignore list
        If (fromPth.HasNode1 AndAlso Not ignore.Contains(fromPth.Node1)) Then ignore.Add(fromPth.Node1)
        If (fromPth.HasNode2 AndAlso Not ignore.Contains(fromPth.Node2)) Then ignore.Add(fromPth.Node2)
        ' The Contains checks keep each element in ignore only once, even when paths share
        ' switches, transformers or nodes.
        For Each sw As Switch In fromPth.Switches
            If (Not ignore.Contains(sw)) Then ignore.Add(sw)
        Next
        For Each trans As Transformer In fromPth.Transformers
            If (Not ignore.Contains(trans)) Then ignore.Add(trans)
        Next
        For Each ups As UninterruptiblePowerSupply In fromPth.UPSs
            If (Not ignore.Contains(ups)) Then ignore.Add(ups)
        Next
        ' Only the path's single Inverter is added, and only when HasInverter is set.
        If (fromPth.HasInverter AndAlso Not ignore.Contains(fromPth.Inverter)) Then ignore.Add(fromPth.Inverter)
    End Sub

#End Region 'Asset Path Cache

#Region "UI Helper methods"

    ''' <summary>
    ''' Creates a new path somewhere between the bus and the load
    ''' and adds it to the microgrid.
    ''' </summary>
    ''' <param name="fromBus">not null. The place to start</param>
    ''' <param name="toLS">not null. A load to hook into</param>
    ''' <param name="undos">If not null, enlists add commands for the created paths in this list, otherwise the commands are executed directly.</param>
    Private Sub CreateLoadPathWithoutSwitch(ByVal fromBus As Bus, ByVal toLS As ILoadSection, ByVal undos As IUndoPack)
        Dim n As String
        Dim ln As Line
        ' The base name joins both endpoint IDs. For example, bus "B1" and load "L1" give Line
        ' "B1 - L1".
        n = GenerateTempName(String.Concat("Line """, fromBus.StringID, " - ", toLS.StringID, """"), 1, Me.myLines, True, False)
        ' FirstNode(undos) links the bus as one end. The load
        ' becomes the second node.
        ln = New Line(Me, n) With {.Length = 1} : ln.FirstNode(undos) = fromBus : ln.SecondNode(undos) = DirectCast(toLS, IMicrogridNode)
        ' With undos not Nothing, the add is enlisted there rather than executed directly, as
        ' described for the undos parameter.
        Me.myLines.Add(ln, undos)
    End Sub

    ''' <summary>
    ''' Creates a new path with a switch somewhere between the bus and the load
    ''' and adds it to the microgrid.
    ''' </summary>
    ''' <param name="fromBus">not null. The place to start</param>
    ''' <param name="toLS">not null. A load to hook into</param>
    ''' <param name="undos">If not null, enlists add commands for the created paths in this list, otherwise the commands are executed directly.</param>
    Private Sub CreateLoadPathWithSwitch(ByVal fromBus As Bus, ByVal toLS As ILoadSection, ByVal undos As IUndoPack)
        Dim n As String
        Dim swtch1 As Switch
        Dim ln As Line

        n = GenerateTempName(String.Concat("Switch """, fromBus.StringID, " - ", toLS.StringID, """"), 1, Me.mySwitches, True, False)
        ' The new load path starts with its switch open.
        swtch1 = New Switch(Me, n) With {.DefaultState = Switch.DefaultStateEnum.NormallyOpen}
        ' The switch goes into the microgrid before the lines that reference it are created.
        Me.mySwitches.Add(swtch1, undos)   'create the switch for the load

        n = GenerateTempName(String.Concat("Line """, fromBus.StringID, " - ", toLS.StringID, """ A"), 1, Me.myLines, True, False) 'create a line from the bus to the critload
        ' Line A runs from the bus to the switch. Its link to the new switch is set in the
        ' initializer, while the link to the existing bus goes through undos.
        ln = New Line(Me, n) With {.Length = 1, .SecondNode = swtch1} : ln.FirstNode(undos) = fromBus
        Me.myLines.Add(ln, undos)   'create the line for the load and link to the switch
        n = GenerateTempName(String.Concat("Line """, fromBus.StringID, " - ", toLS.StringID, """ B"), 1, Me.myLines, True, False)
        ' Line B runs from the switch to the load. Again the switch link is set directly, and
        ' the load link goes through undos.
        ln = New Line(Me, n) With {.Length = 1, .FirstNode = swtch1} : ln.SecondNode(undos) = DirectCast(toLS, IMicrogridNode)
        Me.myLines.Add(ln, undos)   'create the other line for the load
    End Sub

    ''' <summary>
    ''' Builds the list of other contained assets either directly or through design options if requested
    ''' </summary>
    ''' <typeparam name="ItemT">The type of items to collect</typeparam>
    ''' <param name="includeComplexOpts">True to include assets in complex microgrid design options,
    ''' false to just include assets directly in this container.</param>
    ''' <param name="rawGetFunc">A function to get a collection of raw assets from a bus.</param>
    ''' <param name="mdoGetFunc">A function to get a collection of design option assets
    ''' from a microgrid design option.</param>
    ''' <returns>The bus items gathered with rawGetFunc, extended with the items of every
    ''' design option if includeComplexOpts is true.</returns>
    Private Function GetAllBusItems(Of ItemT As IUniquelyIdentified)(ByVal includeComplexOpts As Boolean,
                                                                    ByVal rawGetFunc As Func(Of Bus, IKeyedCollectionWithUndo(Of Guid, ItemT)),
                                                                    ByVal mdoGetFunc As Func(Of MicrogridDesignOption, IReadOnlyKeyedCollection(Of Guid, ItemT))) _
            As IReadOnlyKeyedCollection(Of Guid, ItemT)
        ' The bus items collection is extended in place with design option items.
        Dim rVal As UIDKeyedCollection(Of ItemT) = Me.GetBusItems(Of ItemT)(rawGetFunc)
        If (includeComplexOpts) Then
            ' This covers every design option in the microgrid, not a chosen subset.
            For Each mdo As MicrogridDesignOption In Me.myDesOpts
                Common.Collections.UtilFuncs.CopyTo(Of ItemT, UIDKeyedCollection(Of ItemT))(mdoGetFunc(mdo), rVal)
            Next
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' Resets the default path cache to include all the paths in the graph, returning
    ''' True if the cach was reset, and false if it was not reset (if <paramref name="onlyIfNull"/> is true
    ''' and the cache has non-null entries in it.) The <paramref name="onlyIfNull"/> option is provided
    '''  to avoid re-building the cache if it already exists.
    ''' </summary>
    ''' <param name="g">Not null, the graph to seearch in.</param>
    ''' <param name="onlyIfNull">False to always reset the cache, True to only reset it if there's
    ''' nothing in it.</param>
    ''' <returns>A pair: True if the default path cache was re-built, and False if it wasn't.
    ''' The second item is the given path cache.</returns>
    Private Function ResetDefaultPathCache(ByVal g As Graph, Optional ByVal onlyIfNull As Boolean = False) As Common.Util.Pair(Of Boolean, IEnumerable(Of Path))
        ' build the list
        ' if we're allowed to, build up the default path list
        Dim reBuild As Boolean = False
        ' Only a Nothing cache counts as absent. An empty but non-null cache is kept as it is
        ' and reports False.
        If (onlyIfNull) Then
            ' if we should only build the new cache if the old one is null,
            ' AND it IS null, set the flag to build the default
            If (Me._defPthCache Is Nothing) Then
                Me._defPthCache = BuildAllPaths(g, False)
                reBuild = True
            End If
        Else
            ' The user doesn't care if the old cache's empty or not, just build a new one
            Me._defPthCache = BuildAllPaths(g, False)
            reBuild = True
        End If
        ' The second item is always the current cache, whether it was rebuilt or not. With
        ' onlyIfNull True and an existing cache, the result is (False, existing cache).
        Return MakePair(reBuild, CType(Me._defPthCache, IEnumerable(Of Path)))
    End Function

#End Region 'UI Helper methods

#Region "Solving"

#Region "PF Solving"

    Private Function CountPowerflowConstraints() As Integer
        Return CountConstraints(GetType(MicrogridPowerflowConstraint))
    End Function

    Private Function CountConstraints(ByVal ofType As Type) As Integer
        Dim rVal As Integer = 0
        For Each cnst As ModelConstraint In MyBase.Constraints
            ' This counts each constraint whose runtime type passes IsA against ofType. The
            ' result is zero when the model has no constraints.
            If (Common.Reflection.UtilFuncs.IsA(cnst.GetType, ofType, False)) Then rVal += 1
        Next
        Return rVal
    End Function
#End Region 'PF Solving

#End Region 'Solving

#Region "Graph Building"

    ''' <summary>Builds a graph with the nodes, groups, loads, and dgus in this object,
    ''' but does not connect edges / create a topology.</summary>
    Private Function BuildGraphNodesOnly() As Graph
        ' True here versus False in BuildTransformerBrokenGraphNodesOnly is the only
        ' difference between the two node-only builds.
        Return BuildGraphNodesOnly(True)
    End Function

    Private Function BuildTransformerBrokenGraphNodesOnly() As Graph
        Return BuildGraphNodesOnly(False)
    End Function

#Region "Default options"

    ''' <summary>Gets the graph of this microgrid without opening transformers.</summary>
    Public Function BuildTransformerBrokenGraph() As Graph
        ' Nodes are built first, and the edge pass then connects them.
        Return BuildTransformerBrokenGraphEdgesOnly(BuildTransformerBrokenGraphNodesOnly())
    End Function

#End Region 'Default options

#Region "Graph Building with design options"

    ''' <summary>Gets the graph of this microgrid without opening transformers, and with the given design
    ''' options enabled.</summary>
    ''' <param name="withOptions">The options to incorporate into this graph</param>
    ''' <returns>Not null.</returns>
    Public Function BuildTransformerBrokenGraph(ByVal withOptions As IEnumerable(Of MicrogridDesignOption)) As Graph
        Dim rVal As Graph = BuildTransformerBrokenGraphNodesOnly()
        'add in nodes from design options
        If (Not IsNullOrEmpty(withOptions)) Then
            For Each opt As MicrogridDesignOption In withOptions
                ' False is passed for every design option's nodes, matching the
                ' transformer-broken node build.
                opt.AppendNodesIntoGraph(rVal, False)
            Next
        End If
        'add in the links for design options
        If (Not IsNullOrEmpty(withOptions)) Then
            For Each opt As MicrogridDesignOption In withOptions
                opt.AppendEdgesIntoGraph(rVal)
            Next
        End If
        Return BuildTransformerBrokenGraphEdgesOnly(rVal)
    End Function

    ''' <summary>
    ''' Gets the graph of this microgrid without opening transformers, and with the given options enabled.
    ''' </summary>
    ''' <param name="withReals">Realized design options that should be in the graph.</param>
    ''' <returns>Not null, does not open transformers.</returns>
    Public Function BuildTransformerBrokenGraph(ByVal withReals As IEnumerable(Of MicrogridDesignOptionRealization)) As Graph
        Dim rVal As Graph = BuildTransformerBrokenGraphNodesOnly()
        'add in nodes from design options
        If (Not IsNullOrEmpty(withReals)) Then
            For Each optR As MicrogridDesignOptionRealization In withReals
                optR.AppendNodesIntoGraph(rVal, False)
            Next
        End If
        'add in the links for design options
        If (Not IsNullOrEmpty(withReals)) Then
            For Each optR As MicrogridDesignOptionRealization In withReals
                optR.AppendEdgesIntoGraph(rVal)
            Next
        End If
        Return BuildTransformerBrokenGraphEdgesOnly(rVal)
    End Function

    ''' <summary>
    ''' Gets the graph of this microgrid without opening transformers, and with the given options enabled.
    ''' </summary>
    ''' <param name="withOptions">The design options that need to be in the graph.</param>
    ''' <param name="withReals">Realized design options that should be in the graph.</param>
    ''' <returns>Not null, does not open transformers.</returns>
    Public Function BuildTransformerBrokenGraph(ByVal withOptions As IEnumerable(Of MicrogridDesignOption),
                                       ByVal withReals As IEnumerable(Of MicrogridDesignOptionRealization)) As Graph
        ' Options already realized in withReals are dropped. This keeps a realized option from
        ' being appended twice, once raw and once through its realization. withOptions must
        ' not be Nothing, because ReduceOptList calls Count on it.
        Dim fltOpts As IEnumerable(Of MicrogridDesignOption) = ReduceOptList(withOptions, withReals)
        Dim rVal As Graph = BuildTransformerBrokenGraphNodesOnly()
        'add in nodes from design options
        If (Not IsNullOrEmpty(withReals)) Then
            For Each optR As MicrogridDesignOptionRealization In withReals
                optR.AppendNodesIntoGraph(rVal, False)
            Next
        End If
        If (Not IsNullOrEmpty(fltOpts)) Then
            For Each opt As MicrogridDesignOption In fltOpts
                opt.AppendNodesIntoGraph(rVal, False)
            Next
        End If
        'add in the links for design options
        If (Not IsNullOrEmpty(withReals)) Then
            For Each optR As MicrogridDesignOptionRealization In withReals
                optR.AppendEdgesIntoGraph(rVal)
            Next
        End If
        If (Not IsNullOrEmpty(fltOpts)) Then
            For Each opt As MicrogridDesignOption In fltOpts
                opt.AppendEdgesIntoGraph(rVal)
            Next
        End If
        Return BuildTransformerBrokenGraphEdgesOnly(rVal)
    End Function

#End Region 'Graph Building with design options

#Region "Graph Building Helpers"

    ''' <summary>
    ''' Given a list of complex options and realized complex options, returns a list of the complex options in withOpts
    ''' that are not realized in withReals.
    ''' </summary>
    ''' <param name="withOpts">Not null.</param>
    ''' <param name="withReals">Not null.</param>
    ''' <returns>Not null.</returns>
    Public Function ReduceOptList(ByVal withOpts As IEnumerable(Of MicrogridDesignOption),
                                  ByVal withReals As IEnumerable(Of MicrogridDesignOptionRealization)) _
        As IEnumerable(Of MicrogridDesignOption)
        ' Count may enumerate withOpts once more here. The capacity is an upper bound, since
        ' realized options are skipped.
        Dim rVal As New Common.Collections.List(Of MicrogridDesignOption)(withOpts.Count)
        For Each opt As MicrogridDesignOption In withOpts
            'if the given opt is realized, don't incoprorate those nodes
            Dim isReal As Boolean = False
            For Each realOpt As MicrogridDesignOptionRealization In withReals
                ' Matching is by reference. A different instance describing the same option is
                ' not treated as realized.
                If (realOpt.Option Is opt) Then
                    isReal = True
                    Exit For
                End If
            Next
            ' Unrealized options keep their order from withOpts, and duplicates in withOpts
            ' are kept. For example, options A, B, C with only B realized yield A, C.
            If (Not isReal) Then rVal.Add(opt)
        Next
        Return rVal
    End Function

#End Region 'Graph Building Helpers

#End Region 'Graph Building

End Class
