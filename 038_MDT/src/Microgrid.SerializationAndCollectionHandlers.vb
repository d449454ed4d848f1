' Microgrid-wide queries, archive persistence, reference resolution, specification-cache upkeep
' and list-event handling for the microgrid's child collections (lines, nodes, busses, switches,
' transformers, tanks, thermal loads, design options, dependencies and groups). Serialize writes
' the base model, then each collection, then two scalar settings. Deserialize reads those same
' items back with name checking suspended. ResolveAllReferences and VerifyAllReferencesResolved
' then link and check cross-references across the collections. The Adding handlers enforce unique
' StringIDs while _validateNames is set; the Added and Removed handlers attach and detach rename
' handlers and pass the removal's undo pack to OnDeleted.
Imports System.ComponentModel.DataAnnotations
Imports DRANONO
Imports TMO.Scenarios
Imports Common
Imports MDT.BaseDataSet
Imports Common.Analysis
Imports Common.ComponentModel.Design
Imports Common.Collections
Imports Common.Databinding
Imports Common.Design
Imports Common.Design.Analysis
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Properties
Imports Common.Serialization
Imports Common.Units
Imports Common.Units.Conversion
Imports Common.Undoing
Imports Common.Entities.UtilFuncs
Imports Common.Validation
Imports Common.Numerics
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports SpecificationKey = System.String
Imports SpecificationValue = System.String

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Methods"

    ''' <summary>
    ''' Collects connectivity errors for every node-like item. It visits free nodes first, then each
    ''' bus and the assets attached to it, then switches and transformers. The errors all go into
    ''' one dictionary keyed by item, which FindNodeErrors and FindAllNodeErrors fill.
    ''' </summary>
    Public Function FindDanglingNodes(g As Graph) As Dictionary(Of IMicrogridNode, IList(Of ERRS))
        ' The bus count is only an initial capacity hint; the dictionary grows as needed when
        ' nodes, assets, switches or transformers add entries.
        Dim danglingNodeErrors As New Dictionary(Of IMicrogridNode, IList(Of ERRS))(myBusses.Count)
        ' Passing Nothing builds a fresh graph; a caller that already holds one can pass it in to
        ' avoid rebuilding.
        If g Is Nothing Then
            g = BuildGraph()
        End If
        For Each n In myNodes
            FindNodeErrors(g(n), n, danglingNodeErrors)
        Next
        For Each b In myBusses
            FindNodeErrors(g(b), b, danglingNodeErrors)
            ' Every asset list of the bus is passed in one call, so each kind of attached
            ' equipment is checked against the same graph and dictionary.
            FindAllNodeErrors(g, danglingNodeErrors, b.DieselGenerators, b.SolarGenerators, b.WindGenerators, b.HydroGenerators, b.PropaneGenerators, b.NaturalGasGenerators, b.LoadSections, b.Batteries, b.Inverters, b.UninterruptiblePowerSupplies)
        Next
        FindAllNodeErrors(g, danglingNodeErrors, Switches, Transformers)
        Return danglingNodeErrors
    End Function

    Public Overridable ReadOnly Property CostConstraint As MicrogridCostConstraint
        Get
            Return myCostConstraint
        End Get
    End Property

    ''' <summary>
    ''' Takes the largest MaxLoadTierPriority over all busses. The -1 seed means a microgrid with no
    ''' busses reports -1. Busses reporting 2 and 5 give 5.
    ''' </summary>
    Public ReadOnly Property MaxLoadTierPriority As Integer
        Get
            Dim maxPriority As Integer = -1
            For Each b In myBusses
                Dim p As Integer = b.MaxLoadTierPriority
                If p > maxPriority Then
                    maxPriority = p
                End If
            Next
            Return maxPriority
        End Get
    End Property

    ''' <summary>
    ''' Takes the smallest MinNonZeroTierPriority over the Busses property. With no busses the
    ''' Integer.MaxValue seed is returned unchanged, so callers must treat that value as "none".
    ''' </summary>
    Public ReadOnly Property MinNonZeroTierPriority As Integer
        Get
            Dim minPriority As Integer = Integer.MaxValue
            For Each b In Busses
                Dim p As Integer = b.MinNonZeroTierPriority
                If p < minPriority Then
                    minPriority = p
                End If
            Next
            Return minPriority
        End Get
    End Property

    ''' <summary>
    ''' Accumulates into a caller-supplied set when one is given, so several Gather calls can merge
    ''' their paths into one collection. Because a HashSet is used, a path stored by more than one
    ''' bus appears once.
    ''' </summary>
    Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
        If into Is Nothing Then
            ' A fresh set, with a small initial capacity, is created only when the caller passed
            ' none; the same instance is returned either way.
            into = New HashSet(Of String)(3)
        End If
        For Each b In myBusses
            b.GatherAllStoredLoadPaths(into)
        Next
        Return into
    End Function

    ''' <summary>
    ''' Same accumulation pattern as the load paths, delegating to each bus for its solar paths.
    ''' </summary>
    Public Function GatherAllStoredSolarPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
        If into Is Nothing Then
            into = New HashSet(Of String)(3)
        End If
        For Each b In myBusses
            b.GatherAllStoredSolarPaths(into)
        Next
        Return into
    End Function

    ''' <summary>
    ''' Same accumulation pattern, delegating to each bus for its wind paths.
    ''' </summary>
    Public Function GatherAllStoredWindPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
        If into Is Nothing Then
            into = New HashSet(Of String)(3)
        End If
        For Each b In myBusses
            b.GatherAllStoredWindPaths(into)
        Next
        Return into
    End Function

    ''' <summary>
    ''' Same accumulation pattern, delegating to each bus for its hydro paths.
    ''' </summary>
    Public Function GatherAllStoredHydroPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
        If into Is Nothing Then
            into = New HashSet(Of String)(3)
        End If
        For Each b In myBusses
            b.GatherAllStoredHydroPaths(into)
        Next
        Return into
    End Function

    ''' <summary>
    ''' Unlike the other Gather methods, this walks the thermal loads rather than the busses,
    ''' calling each load's GatherAllStoredLoadPaths.
    ''' </summary>
    Public Function GatherAllStoredThermalPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
        If into Is Nothing Then
            into = New HashSet(Of String)(3)
        End If
        For Each l In myThermLoads
            l.GatherAllStoredLoadPaths(into)
        Next
        Return into
    End Function
#End Region

#Region "Serialization Methods and Constants"

    ''' <summary>
    ''' Writes the base model first, then each child collection, then spin reserve and the minimum
    ''' running fossil generator count under their tags. The log returned by the base call collects
    ''' the problems from every later write.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
        Dim log = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        SerializeEntities(Of Line)(into, myLines, typeTag, log)
        SerializeEntities(Of Node)(into, myNodes, typeTag, log)
        SerializeEntities(Of Bus)(into, myBusses, typeTag, log)
        SerializeEntities(Of [Switch])(into, mySwitches, typeTag, log)
        SerializeEntities(Of Transformer)(into, myTransformers, typeTag, log)
        SerializeEntities(Of MicrogridDesignOption)(into, myDesOpts, typeTag, log)
        SerializeEntities(Of DieselTank)(into, myDieselTanks, typeTag, log)
        SerializeEntities(Of PropaneTank)(into, myPropaneTanks, typeTag, log)
        SerializeEntities(Of ThermalLoad)(into, myThermLoads, typeTag, log)
        SerializeEntities(Of MicrogridNecessitationDependency)(into, myNecDeps, typeTag, log)
        SerializeEntities(Of MicrogridNodeGroup)(into, myGroups, typeTag, log)
        ' These two scalars are read back in Deserialize with defaults of 0.15 and 1 when their
        ' tags are absent.
        into.AddDouble(SPIN_RESERVE_TAG, _spinReserve)
        into.AddUInt32(MIN_FOSSIL_GEN_TAG, _minRunningFossilGens)
        Return log
    End Function

    ''' <summary>
    ''' Reads the base model and then the child collections. The whole load runs between
    ''' SuspendNameChecking and ResumeNameChecking, and the Finally block guarantees the resume runs
    ''' even when a read throws.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        SuspendNameChecking()
        Try
            errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

            DeserializeEntities(typeTag, from, errLog, myLines, False, Me)
            ' Nodes are the only collection read with True as the flag argument; every other
            ' collection passes False.
            DeserializeEntities(typeTag, from, errLog, myNodes, True, Me)
            DeserializeEntities(typeTag, from, errLog, myBusses, False, Me)
            DeserializeEntities(typeTag, from, errLog, mySwitches, False, Me)
            DeserializeEntities(typeTag, from, errLog, myTransformers, False, Me)
            DeserializeEntities(typeTag, from, errLog, myDesOpts, False, Me)
            DeserializeEntities(typeTag, from, errLog, myDieselTanks, False, Me)
            DeserializeEntities(typeTag, from, errLog, myPropaneTanks, False, Me)
            DeserializeEntities(typeTag, from, errLog, myThermLoads, False, Me)
            ' Necessitation dependencies are not read straight into myNecDeps here.
            ' DeserializeDependencies reads them into a temporary list and adds them to the Site
            ' instead.
            DeserializeDependencies(typeTag, from, forAppVersion, errLog)
            DeserializeEntities(typeTag, from, errLog, myGroups, False, Me)
            ' When the tag is missing, 0.15 is used; the StringID and the text "15%" are handed to
            ' the extractor together with errLog.
            _spinReserve = ExtractDouble(from, SPIN_RESERVE_TAG, 0.15, errLog, StringID, "15%")
            _minRunningFossilGens = ExtractUInt32(from, MIN_FOSSIL_GEN_TAG, 1UI, errLog, StringID, "")

            ' UseTechnologyAreas is forced off after every load, whatever the base deserialization
            ' set.
            MyBase.UseTechnologyAreas = False
        Finally
            ResumeNameChecking()
        End Try
        Return errLog
    End Function

    ''' <summary>
    ''' Deserializes all necessitation dependencies and creates corresponding necessitation dependencies in the Site.
    ''' </summary>
    ''' <param name="typeTag"></param>
    ''' <param name="from"></param>
    ''' <param name="forAppVersion"></param>
    ''' <param name="errLog"></param>
    ''' <remarks>This method is required in order to support older invalid serializations of logical necessitation dependencies and to correct those
    ''' dependencies.</remarks>
    Private Sub DeserializeDependencies(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Log = Nothing)
        ' Entities are read into a throwaway list, wrapped, and added to the Site's collection, so
        ' after loading they live on the Site.
        Dim tmpNec = New List(Of MicrogridNecessitationDependency)
        ' Archives from PRE_NEC_VAR or earlier are read with MicrogridDependency as the stored
        ' type and MicrogridNecessitationDependency as the target. Newer archives are read
        ' directly as necessitation dependencies.
        If forAppVersion <= PRE_NEC_VAR Then
            DeserializeEntities(Of MicrogridDependency, MicrogridNecessitationDependency)(typeTag, from, errLog, tmpNec, False, Me)
        Else
            DeserializeEntities(Of MicrogridNecessitationDependency)(typeTag, from, errLog, tmpNec, False, Me)
        End If
        For Each ep In tmpNec
            ' Each loaded dependency is wrapped in a new SiteNecessitationDependency before being
            ' added to the Site.
            Site.NecessitationDependencies.Add(New SiteNecessitationDependency(ep))
        Next
    End Sub

    ''' <summary>
    ''' Lines resolve first, against a bus-asset set built from this microgrid. The remaining
    ''' collections resolve through the shared helper, and the base model resolves last.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        ' Building the bus-asset set is skipped entirely when there are no lines to use it.
        If myLines.Count > 0 Then
            Dim ba = Line.MakeBusAssetSet(Me)
            For Each l In myLines
                l.ResolveAllReferences(ba)
            Next
        End If

        Common.Entities.UtilFuncs.ResolveAllReferences(myBusses, myNodes, mySwitches, myThermLoads, myTransformers, myDieselTanks, myDesOpts, myNecDeps, myGroups, myPropaneTanks)

        MyBase.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' The base model is checked first, then every child collection, including lines. All problems
    ''' are appended to the same log, which is returned.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myLines, myBusses, myNodes, mySwitches, myThermLoads, myTransformers,
                                    myDieselTanks, myDesOpts, myNecDeps, myGroups, myPropaneTanks)
        Return errLog
    End Function

#End Region

#Region "Specification Methods"

    ''' <summary>
    ''' Lines, switches, transformers and tanks are cleared through the shared helper. Busses and
    ''' design options are told to clear their own caches.
    ''' </summary>
    Public Sub ClearStoreSpecificationCaches()
        UtilFuncs.ClearStoreSpecificationCaches(myLines, mySwitches, myTransformers, myDieselTanks, myPropaneTanks)
        For Each b In myBusses
            b.ClearStoreSpecificationCaches()
        Next
        For Each o In myDesOpts
            o.ClearStoreSpecificationCaches()
        Next
    End Sub

    ''' <summary>
    ''' Appends to the caller's list when given, otherwise to a new list with an initial capacity of
    ''' 24. The same list is returned as a read-only view. Entries appear in the order lines,
    ''' switches, transformers, tanks, then each bus, then each design option.
    ''' </summary>
    Public Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing) _
                    As IReadOnlyList(Of UnresolvedSpecInfo)
        If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
        UtilFuncs.GatherUnresolvedSpecifications(specList, myLines, mySwitches, myTransformers, myDieselTanks, myPropaneTanks)
        For Each b In myBusses
            b.GatherUnresolvedSpecifications(specList)
        Next
        For Each o In myDesOpts
            o.GatherUnresolvedSpecifications(specList)
        Next
        Return specList
    End Function

#End Region

#Region "Constraints"

    ''' <summary>
    ''' The fossil-off time percentage metric for this microgrid, if it exists.
    ''' </summary>
    ''' <returns></returns>
    Protected Function FindFossilOffTimeMetric() As Constraint
        ' Matches on the exact TypeName text and returns the first matching constraint; Nothing is
        ' returned when none matches.
        For Each c In MyBase.Constraints
            If c.TypeName = "fossil-off time percentage metric" Then Return c
        Next
        Return Nothing
    End Function

#End Region

#Region "Constants and Properties"

    ''' <summary>
    ''' Stores the value into the spin-reserve field with no range check; that field is what
    ''' Serialize writes under SPIN_RESERVE_TAG.
    ''' </summary>
    Protected Sub ResetSpinningReserve(ByVal delay As Double)
        _spinReserve = delay
    End Sub

    ''' <summary>
    ''' Stores the count directly; Serialize writes it under MIN_FOSSIL_GEN_TAG.
    ''' </summary>
    Protected Sub ResetMinRunningFossilGenerators(ByVal value As UInteger)
        _minRunningFossilGens = value
    End Sub

#End Region

#Region "Event Handlers"

#Region "Necessitation Dependencies"
    ''' <summary>
    ''' Cancels the add only when name validation is on and another dependency already holds the
    ''' StringID. With validation off, duplicates are accepted.
    ''' </summary>
    Private Sub me_AddingNecessitationDependency(sender As Microgrid, args As ModifyingListEventArgs(Of MicrogridNecessitationDependency)) Handles Me.AddingNecessitationDependency
        ' For an existing item named "A", the reason reads: the type name, then names must be
        ' unique and one with the name "A" already exists in the microgrid.
        If _validateNames AndAlso Not CheckIDUniqueness(Of MicrogridNecessitationDependency)(args.Item.StringID, myNecDeps) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedNecessitationDependency(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency)) Handles Me.AddedNecessitationDependency
        ' Subscribing here lets necDep_ChangingStringID see later renames of this dependency; the
        ' matching RemoveHandler runs when it leaves the list.
        AddHandler args.Item.ChangingStringID, AddressOf necDep_ChangingStringID
    End Sub

    Private Sub me_RemovedNecessitationDependency(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency)) Handles Me.RemovedNecessitationDependency
        ' Unsubscribing first stops a removed item from still calling this microgrid's handler. It
        ' also stops the item's event from keeping a reference to the microgrid.
        RemoveHandler args.Item.ChangingStringID, AddressOf necDep_ChangingStringID
        ' The removal's undo pack is passed along so the item's own deletion work is recorded with
        ' the same undo step.
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Microgrid's Grouping"
    Private Sub me_AddingNodeGroup(sender As Microgrid, args As ModifyingListEventArgs(Of MicrogridNodeGroup)) Handles Me.AddingNodeGroup
        ' The item is cast to NodeGroup to read TypeName for the rejection message; uniqueness is
        ' checked against myGroups.
        If _validateNames AndAlso Not CheckIDUniqueness(args.Item.StringID, myGroups) Then args.CancelWithReason(DirectCast(args.Item, NodeGroup).TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedNodeGroup(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup)) Handles Me.AddedNodeGroup
        ' Renames of a group are routed to nodeGroup_ChangingStringID while the group stays in the
        ' list.
        AddHandler args.Item.ChangingStringID, AddressOf nodeGroup_ChangingStringID
    End Sub

    Private Sub me_RemovedNodeGroup(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup)) Handles Me.RemovedNodeGroup
        RemoveHandler args.Item.ChangingStringID, AddressOf nodeGroup_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Lines"

    Private Sub me_AddingLine(sender As Microgrid, args As ModifyingListEventArgs(Of Line)) Handles Me.AddingLine
        ' Rejects a line whose StringID already exists in myLines while name validation is on.
        If _validateNames AndAlso Not CheckIDUniqueness(Of Line)(args.Item.StringID, myLines) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedLine(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Line)) Handles Me.AddedLine
        AddHandler args.Item.ChangingStringID, AddressOf line_ChangingStringID
    End Sub

    Private Sub me_RemovedLine(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Line)) Handles Me.RemovedLine
        ' Detaches the rename handler before OnDeleted runs for the removed line.
        RemoveHandler args.Item.ChangingStringID, AddressOf line_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Nodes"
    Private Sub me_AddingNode(sender As Microgrid, args As ModifyingListEventArgs(Of Node)) Handles Me.AddingNode
        ' Uniqueness for nodes is checked only against myNodes, not against busses or other
        ' collections.
        If _validateNames AndAlso Not CheckIDUniqueness(Of Node)(args.Item.StringID, myNodes) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedNode(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Node)) Handles Me.AddedNode
        AddHandler args.Item.ChangingStringID, AddressOf node_ChangingStringID
    End Sub

    Private Sub me_RemovedNode(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Node)) Handles Me.RemovedNode
        RemoveHandler args.Item.ChangingStringID, AddressOf node_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

#Region "Bus"

    Private Sub me_AddingBus(sender As Microgrid, args As ModifyingListEventArgs(Of Bus)) Handles Me.AddingBus
        ' Busses are checked against myBusses only, with the same rejection message pattern as the
        ' other collections.
        If _validateNames AndAlso Not CheckIDUniqueness(Of Bus)(args.Item.StringID, myBusses) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles Me.AddedBus
        ' Besides the rename handler, the bus gets its other handlers through AddBusHandlers, and
        ' the load-statistics cache is cleared because the set of busses changed.
        AddHandler args.Item.ChangingStringID, AddressOf bus_ChangingStringID
        AddBusHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    Private Sub me_RemovedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles Me.RemovedBus
        ' Mirrors the added handler in order: detach the rename and bus handlers, clear the
        ' load-statistics cache, then run OnDeleted with the undo pack.
        RemoveHandler args.Item.ChangingStringID, AddressOf bus_ChangingStringID
        RemoveBusHandlers(args.Item)
        ClearLoadStatCache()
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Switch"
    Private Sub me_AddingSwitch(sender As Microgrid, args As ModifyingListEventArgs(Of [Switch])) Handles Me.AddingSwitch

        ' Rejects a switch whose StringID already exists in mySwitches while name validation is
        ' on.
        If _validateNames AndAlso Not CheckIDUniqueness(Of [Switch])(args.Item.StringID, mySwitches) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")

    End Sub

    Private Sub me_AddedSwitch(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of [Switch])) Handles Me.AddedSwitch
        ' Routes later renames of the switch to switch_ChangingStringID.
        AddHandler args.Item.ChangingStringID, AddressOf switch_ChangingStringID

    End Sub

    Private Sub me_RemovedSwitch(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of [Switch])) Handles Me.RemovedSwitch
        'Handle the remove to clean up any events
        RemoveHandler args.Item.ChangingStringID, AddressOf switch_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Transformer"

    Private Sub me_AddingTransformer(sender As Microgrid, args As ModifyingListEventArgs(Of Transformer)) Handles Me.AddingTransformer
        'Handle any adding actions, reject add if name is not unique
        If _validateNames AndAlso Not CheckIDUniqueness(Of Transformer)(args.Item.StringID, myTransformers) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

    Private Sub me_AddedTransformer(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Transformer)) Handles Me.AddedTransformer
        ' Routes later renames of the transformer to trans_ChangingStringID.
        AddHandler args.Item.ChangingStringID, AddressOf trans_ChangingStringID

    End Sub

    Private Sub me_RemovedTransformer(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Transformer)) Handles Me.RemovedTransformer
        'Handle the remove to clean up any events
        RemoveHandler args.Item.ChangingStringID, AddressOf trans_ChangingStringID
        ' OnDeleted runs after the rename handler is detached, using the removal's undo pack.
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region
#End Region

#Region "Tank"
#Region "DieselTank"
    Private Sub me_AddingDieselTank(sender As Microgrid, args As ModifyingListEventArgs(Of DieselTank)) Handles Me.AddingDieselTank
        ' Diesel tank names are checked against myDieselTanks only, so a propane tank may share a
        ' name with a diesel tank.
        If _validateNames AndAlso Not CheckIDUniqueness(args.Item.StringID, myDieselTanks) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub


    Private Sub me_AddedDieselTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of DieselTank)) Handles Me.AddedDieselTank
        ' Routes later renames of the diesel tank to dTank_ChangingStringID.
        AddHandler args.Item.ChangingStringID, AddressOf dTank_ChangingStringID
    End Sub

    Private Sub me_RemovedDieselTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of DieselTank)) Handles Me.RemovedDieselTank
        RemoveHandler args.Item.ChangingStringID, AddressOf dTank_ChangingStringID
        ' Detaches the rename handler, then runs OnDeleted with the removal's undo pack.
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "PropaneTank"
    Private Sub me_AddingPropaneTank(sender As Microgrid, args As ModifyingListEventArgs(Of PropaneTank)) Handles Me.AddingPropaneTank
        ' Propane tanks follow the same rule, checked against myPropaneTanks while name validation
        ' is on.
        If _validateNames AndAlso Not CheckIDUniqueness(args.Item.StringID, myPropaneTanks) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End Sub

#End Region
#End Region

#End Region

End Class
