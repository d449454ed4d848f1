Imports Common.Collections
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Imports System.Numerics

Imports Common

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity

    Implements IOptionalEntity, IComplexOption

#Region "Logging"
#Region "Property change messages."
    ''' <summary>
    ''' Base-class prototypes are added first, then this class's own.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#End Region

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' This is Shared and not inherited, so the Entity entries are registered explicitly
        ' before this class's own.
        Entities.Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region

#Region "Scan Fragility"

    ''' <summary>
    ''' Collects all <see cref="T:IXVORA.IFragile"></see> elements into the <paramref name="into"></paramref> collection
    ''' or a new <see cref="Common.Collections.List(Of T)"></see> if none is provided.
    ''' </summary>
    ''' <param name="into">The (optional) collection into which the list of all fragile elements will be written.</param>
    ''' <returns>The <paramref name="into"></paramref> collection or a new one if none was
    ''' provided, containing all elements of the node or system that implement the <see cref="T:IXVORA.IFragile"></see>
    ''' interface.</returns>
    ''' <remarks>Includes all internal objects that have their own <see cref="T:IXVORA.IFragile"></see>
    ''' implementation if those objects aren't <see cref="P:IXVORA.IFragile.IsFragile"></see>. For example,
    ''' a <see cref="T:IXVORA.DistributionLine"></see> that has a <see cref="T:IXVORA.FailureMode"></see>
    ''' would be returned for the line, but may also be returned by the owning system object if the
    ''' line <see cref="P:IXVORA.IFragile.IsValuable"></see>.</remarks>
    Public Function GatherAllFragileElements(Optional ByVal into As ICollection(Of IFragile) = Nothing) As IEnumerable(Of IFragile)

        ' With no target given, a new list is used. The 64 is only an initial capacity.
        If into Is Nothing Then into = New List(Of IFragile)(64)

        UtilFuncs.GatherAllFragileElements(into, _
                                           myLines,
                                           mySwitches,
                                           myTransformers)

        ' The fixed pieces may be absent; in that case only lines, switches, transformers and
        ' bus options are scanned.
        If _fixedPieces IsNot Nothing Then _fixedPieces.GatherAllFragileElements(into)

        For Each bopt In myBusOpts
            bopt.GatherAllFragileElements(into)
        Next

        Return into
    End Function

    ''' <summary>
    ''' Gets whether or not there is any fragility in the complex node or system.
    ''' </summary>
    ''' <remarks>Simply checks to see if any of the elements in the complex system have a failure mode.</remarks>
    Public ReadOnly Property HasAnyFragility() As Boolean Implements IComplexOption.HasAnyFragility
        Get
            ' Returns on the first fragile element found; later groups are not examined.
            If UtilFuncs.HasAnyFragility(myLines, _
                                         mySwitches, _
                                         myTransformers) Then _
                Return True

            ' The fixed pieces may be absent, so they are checked for Nothing before being
            ' asked.
            If _fixedPieces IsNot Nothing AndAlso _
               _fixedPieces.HasAnyFragility Then _
                Return True

            For Each bopt In myBusOpts
                If bopt.HasAnyFragility Then Return True
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Collects all <see cref="T:IXVORA.FailureMode"></see> ignoring their optional states if the elements
    ''' are <see cref="T:IXVORA.IFragile"></see> into the <paramref name="into"></paramref> collection
    ''' or a new <see cref="Common.Collections.List(Of T)"></see> if none is provided.
    ''' </summary>
    ''' <param name="into">The (optional) collection into which the list of all failure modes will be written.</param>
    ''' <returns>The <paramref name="into"></paramref> collection or a new one if none was
    ''' provided, containing all <see cref="T:IXVORA.FailureMode"></see> objects for this
    ''' object.</returns>
    ''' <remarks>Acquires all <see cref="T:IXVORA.FailureMode"></see> objects for those objects 
    ''' within the complex that implement the <see cref="T:IXVORA.IFragile"></see>
    ''' interface and are not <see cref="P:IXVORA.IFragile.IsFragile"></see>.</remarks>
    Public Function GatherAllFailureElements(
        Optional ByVal into As ICollection(Of IUnreliable(Of FailureMode)) = Nothing) _
        As IEnumerable(Of IUnreliable(Of FailureMode))

        ' With no target given, a new list is used. The 64 is only an initial capacity.
        If into Is Nothing Then into = New List(Of IUnreliable(Of FailureMode))(64)
        UtilFuncs.GatherAllFailureElements(into, myLines)
        UtilFuncs.GatherAllFailureElements(into, mySwitches)
        UtilFuncs.GatherAllFailureElements(into, myTransformers)

        ' The fixed pieces may be absent; in that case they add no failure elements.
        If _fixedPieces IsNot Nothing Then _
           _fixedPieces.GatherAllFailureElements(into)


        For Each bopt In myBusOpts
            bopt.GatherAllFailureElements(into)
        Next

        Return into
    End Function

    Public ReadOnly Property HasAnyFailureModes() As Boolean
        Get
            ' Returns on the first group found with a failure mode; later groups are not
            ' examined.
            If UtilFuncs.HasAnyFailureModes(myLines) Then Return True
            If UtilFuncs.HasAnyFailureModes(mySwitches) Then Return True
            If UtilFuncs.HasAnyFailureModes(myTransformers) Then Return True

            If _fixedPieces IsNot Nothing AndAlso _
               _fixedPieces.HasAnyFailureModes Then _
                Return True


            For Each bopt In myBusOpts
                If bopt.HasAnyFailureModes Then Return True
            Next

            Return False
        End Get
    End Property

#End Region

#Region "Color"

    ''' <summary>
    ''' Gets or sets the color of this option.
    ''' </summary>
    Public Property Color() As System.Drawing.Color _
        Implements IComplexOption.Color
        Get
            Return _color
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Setting without a pack uses a fresh pack with an empty description, so the
            ' change is not recorded in any caller's pack.
            Me.Color(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property Color(ByVal undos As IUndoPack) As System.Drawing.Color _
        Implements IComplexOption.Color
        Set(ByVal value As System.Drawing.Color)
            ' Raises the changing, after-changing, changed or canceled events and records the
            ' old and new colour in the given undo pack.
            UndoManager.ExecuteUndoablePropertyChange(Of IComplexOption, System.Drawing.Color)(Me, COLOR_TAG, _color, value, _
                                                                                               Me.ChangingColorEvent,
                                                                                               Me.AfterChangingColorEvent,
                                                                                               Me.ChangedColorEvent,
                                                                                               Me.ChangeColorCanceledEvent, _
                                                                                               AddressOf MyBase.RaisePropertyChanged, COLOR_PROP, _
                                                                                               "color change", _
                                                                                               Common.Entities.UtilFuncs.BuildChangeDescription(COLOR_TAG, Me, _color, value), undos)
        End Set
    End Property

#End Region


#Region "Superclass realization"
    ''' <summary>
    ''' Gets whether or not the given name is a proper variant realization name for variants of
    ''' this option.
    ''' </summary>
    ''' <param name="realName">The name to test.  Should be made unique through the 
    ''' <see cref="P:IXVORA.MET.DieselGenerationOptionRealization.EmptyRealizationName"></see>
    ''' or <see cref="M:IXVORA.MET.DieselGenerationOptionRealization.GetUniqueRealizationName(System.Numerics.BigInteger)"></see>
    ''' functions.</param>
    ''' <returns><c>True</c> if the name is a proper name or <c>False</c> otherwise.</returns>
    Public ReadOnly Property IsProperRealizationName(ByVal realName As String) As Boolean
        Get
            ' A proper name is "<StringID> Empty Realization" or "<StringID> Realization N",
            ' where N parses as a BigInteger below FullEnumeratedSize. With StringID "A" and
            ' size 8, "A Realization 7" passes and "A Realization 8" fails.
            If realName = StringID & " Empty Realization" Then Return True
            Dim prefix As String = StringID & " Realization "
            If Not realName.StartsWith(prefix) Then Return False
            Dim suffix As String = realName.Substring(prefix.Length)
            Dim res As BigInteger = -1
            ' A suffix that does not parse as an integer is rejected.
            If Not BigInteger.TryParse(suffix, res) Then Return False
            Return res < FullEnumeratedSize
        End Get
    End Property
#End Region

#Region "Fixed Costs, etc."
    Public ReadOnly Property FixedCost() As Decimal Implements IComplexOption.FixedCost
        Get
            ' A fixed cost is reported only when the empty realization is taboo, meaning the
            ' option must be built. Otherwise this returns Nothing, which for Decimal is 0D.
            If Not IsTaboo(EmptyRealizationName) Then Return Nothing
            Dim res As Decimal = If(_fixedPieces Is Nothing, 0D, _fixedPieces.FixedCost)
            ' Every bus option's fixed parts are added. With no bus options, the
            ' result is just the fixed pieces' cost, or 0D when there are none.
            For Each bopt In myBusOpts
                res += bopt.FixedParts.FixedCost
            Next
            Return res
        End Get
    End Property

#End Region

#Region "unmaking / remaking "
    Public Function MakeTechnologyOption() As ModelTechnologyOption Implements IOptionalEntity.MakeTechnologyOption
        ' With fewer than two realizations there is no choice to model, so no technology
        ' option is made.
        If EnumeratedSize < 2 Then Return Nothing

        Dim newOpt As New MicrogridDesignOptionOption(Me.myMicrogrid, Me)

        Call UtilFuncs.ConditionTechnologyOption(newOpt)

        MakeAllSuboptions(newOpt)

        Return newOpt

    End Function

    Public Sub Unmake(Optional ByVal undos As IUndoPack = Nothing) Implements IComplexOption.Unmake
        ' Without a pack, a new one is made with KeepAllParents behaviour, so the whole unmake
        ' forms one undo entry.
        If undos Is Nothing Then undos = New UndoPack("Unmake " + GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)

        ' Added before any part moves, so the taboo set is restored through the same pack as
        ' the transfers.
        undos.Add(New TabooRealizationUndoer(Me))

        'Remembering those parts that will be transferred back is handled here
        Dim dgToTankMap As Dictionary(Of DieselTank, List(Of DieselGenerator)) = MakeDieselGenTankMap()
        ' This is a copy because unloading the tanks below changes DieselTanks.
        Dim diesTanks As New List(Of DieselTank)(DieselTanks)

        Dim pgToTankMap As Dictionary(Of PropaneTank, List(Of PropaneGenerator)) = MakePropaneGenTankMap()
        Dim propTanks As New List(Of PropaneTank)(PropaneTanks)

        ' The previous value is kept and restored in Finally, so a caller that already froze
        ' names keeps that setting, even if a transfer throws.
        Dim oldFreezeValue As Boolean = myMicrogrid.FreezeLineNames
        myMicrogrid.FreezeLineNames = True

        Try
            'return all items
            UtilFuncs.UnloadItemsFromMicrogridOption(myMicrogrid.Switches, Switches, undos)
            UtilFuncs.UnloadItemsFromMicrogridOption(myMicrogrid.Transformers, Transformers, undos)

            ' Tanks are handed back before the bus options are unmade. Their earlier generator
            ' links are restored from the saved maps below.
            UtilFuncs.UnloadItemsFromMicrogridOption(myMicrogrid.DieselTanks, DieselTanks, undos)
            UtilFuncs.UnloadItemsFromMicrogridOption(myMicrogrid.PropaneTanks, PropaneTanks, undos)

            ' Each bus option writes its own changes into the same pack, so one undo reverses
            ' the whole unmake.
            For Each bopt In BusOptions
                bopt.Unmake(undos)
            Next

            'now, disconnect and transfer and reinsert all.
            For Each nd In Nodes
                ' Attached lines are recorded with their flags before disconnecting, so the
                ' node can be added to the microgrid and the same lines reattached afterward.
                Dim nodeLines As List(Of Pair(Of Line, Boolean)) = UtilFuncs.FindAttachedLines(nd)
                UtilFuncs.DisconnectAllLines(nodeLines, undos) 'disconnect the lines, so it can be added back in.

                myMicrogrid.Nodes.Add(nd, undos)

                UtilFuncs.ReconnectAllLines(nd, nodeLines, undos)
            Next

            'clear all buses, as they are the entities that hold the fixed costs, etc.
            BusOptions.Clear(undos)

            ' Lines are transferred while line names are still frozen.
            Call Me.TransferAllLines(undos)
        Finally
            myMicrogrid.FreezeLineNames = oldFreezeValue
        End Try

        ' Tanks are reapplied after every item is back in the microgrid, with line-name
        ' freezing restored, so they can be relinked to their generators.
        ReApplyDieselTanks(diesTanks, dgToTankMap, undos)

        ReApplyPropaneTanks(propTanks, pgToTankMap, undos)


        ' Removed last, after all parts have been handed back to the microgrid.
        myMicrogrid.DesignOptions.Remove(Me, undos)

    End Sub

#End Region

#Region "Line name reset"
    Public Sub ResetAllLineNames(Optional ByVal undos As IUndoPack = Nothing)
        ' Without a pack, a new one is made whose description names this option.
        If undos Is Nothing Then undos = New UndoPack("Reset all line names to default in " & GetTypeAndIDString())

        ' The fixed pieces may be absent. When present, their lines are reset too, in the same
        ' pack as this option's lines.
        If _fixedPieces IsNot Nothing Then _
           _fixedPieces.ResetAllLineNames(undos)

        For Each lin In Lines
            lin.StringID(undos) = lin.DefaultName
        Next
    End Sub
#End Region

#Region "Microgrid Entities"
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridDesignOption)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Gets this option's <see cref="Line"></see>s.
    ''' </summary>
    Public ReadOnly Property Lines() As IKeyedCollectionWithUndo(Of Guid, Line)
        Get
            Return myLines
        End Get
    End Property

    ''' <summary>
    ''' Gets this option's <see cref="Node"></see>s.
    ''' </summary>
    Public ReadOnly Property Nodes() As IKeyedCollectionWithUndo(Of Guid, Node)
        Get
            Return myNodes
        End Get
    End Property

    ''' <summary>
    ''' Gets all <see cref="BusDesignOption"/>s that underpin each realization.
    ''' </summary>
    Public ReadOnly Property BusOptions() As IKeyedCollectionWithUndo(Of Bus, BusDesignOption)
        Get
            Return myBusOpts
        End Get
    End Property

    Public ReadOnly Property Busses() As IReadOnlyCollection(Of Bus)
        Get
            ' This is a UID set, so a bus shared by several bus options appears once.
            Dim res As New UIDHashSet(Of Bus)(myBusOpts.Count)
            For Each pr In myBusOpts
                res.Add(pr.Bus)
            Next
            Return res
        End Get
    End Property

    Public ReadOnly Property UniqueBusses() As IReadOnlyCollection(Of Bus)
        Get
            Dim res As New UIDHashSet(Of Bus)(myBusOpts.Count)
            ' A bus counts as unique when its GUID is not in the microgrid's own bus
            ' collection, so it exists only within this option.
            Dim busColl = Me.Microgrid.Busses
            For Each pr In myBusOpts
                If Not busColl.ContainsKey(pr.Bus.GUID) Then res.Add(pr.Bus)
            Next
            Return res
        End Get
    End Property

    Public ReadOnly Property Switches() As IKeyedCollectionWithUndo(Of Guid, Switch)
        Get
            Return mySwitches
        End Get
    End Property

    Public ReadOnly Property DieselTanks() As IKeyedCollectionWithUndo(Of Guid, DieselTank)
        Get
            Return myDieselTanks
        End Get
    End Property

    Public ReadOnly Property PropaneTanks() As IKeyedCollectionWithUndo(Of Guid, PropaneTank)
        Get
            Return myPropaneTanks
        End Get
    End Property

    Public ReadOnly Property ThermalLoads() As IKeyedCollectionWithUndo(Of Guid, ThermalLoad)
        Get
            Return myThermalLoads
        End Get
    End Property

    Public ReadOnly Property Transformers() As IKeyedCollectionWithUndo(Of Guid, Transformer)
        Get
            Return myTransformers
        End Get
    End Property


    Public ReadOnly Property NodeInsertions() As IKeyedCollectionWithUndo(Of Guid, MicrogridDesignOptionNodeInsertion)
        Get
            Return myInsertions
        End Get
    End Property


#Region "Stuff gathered from buses"

    Public ReadOnly Property Inverters() As IReadOnlyKeyedCollection(Of Guid, Inverter)
        Get
            ' These collections are merged from every bus option, so they reflect the current
            ' bus options and are read-only here.
            Return AllBusAssets(Function(opt) opt.Inverters)
        End Get
    End Property

    Public ReadOnly Property UPSs() As IReadOnlyKeyedCollection(Of Guid, UninterruptiblePowerSupply)
        Get
            Return AllBusAssets(Function(opt) opt.UninterruptiblePowerSupplies)
        End Get
    End Property

    Public ReadOnly Property DieselGenerators() As IReadOnlyKeyedCollection(Of Guid, DieselGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.DieselGenerators)
        End Get
    End Property

    Public ReadOnly Property PropaneGenerators() As IReadOnlyKeyedCollection(Of Guid, PropaneGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.PropaneGenerators)
        End Get
    End Property
    Public ReadOnly Property SolarGenerators() As IReadOnlyKeyedCollection(Of Guid, SolarGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.SolarGenerators)
        End Get
    End Property
    Public ReadOnly Property WindGenerators() As IReadOnlyKeyedCollection(Of Guid, WindGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.WindGenerators)
        End Get
    End Property

    Public ReadOnly Property HydroGenerators() As IReadOnlyKeyedCollection(Of Guid, HydroGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.HydroGenerators)
        End Get
    End Property

    Public ReadOnly Property NaturalGasGenerators() As IReadOnlyKeyedCollection(Of Guid, NaturalGasGenerator)
        Get
            Return AllBusAssets(Function(opt) opt.NaturalGasGenerators)
        End Get
    End Property

    Public ReadOnly Property Batteries() As IReadOnlyKeyedCollection(Of Guid, Battery)
        Get
            Return AllBusAssets(Function(opt) opt.Batteries)
        End Get
    End Property

    Public ReadOnly Property LoadSections() As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
        Get
            Return AllBusAssets(Function(opt) opt.LoadSections)
        End Get
    End Property

#End Region

#End Region

#Region "Realization Tabooing"

#Region "Taboos"

    Public Property IsTaboo(ByVal realization As IComplexOptionRealization) As Boolean _
        Implements IComplexOption.IsTaboo
        Get
            ' DirectCast throws InvalidCastException if the realization does not implement
            ' IStringIdentified. Taboos are keyed by the realization's StringID.
            Return IsTaboo(DirectCast(realization, IStringIdentified).StringID)
        End Get
        Set(ByVal value As Boolean)
            ' Goes through the string-keyed setter, so it also uses a fresh pack with an empty
            ' description.
            IsTaboo(DirectCast(realization, IStringIdentified).StringID) = value
        End Set
    End Property

    Public WriteOnly Property IsTaboo(ByVal realization As IComplexOptionRealization,
                                      ByVal undos As IUndoPack) As Boolean _
        Implements IComplexOption.IsTaboo
        Set(ByVal value As Boolean)
            SetTaboo(value, realization, undos)
        End Set
    End Property


    Public Property IsTaboo(ByVal realizationName As String) As Boolean Implements IComplexOption.IsTaboo
        Get
            ' Membership is tested by the name's hash code, so two names with equal hash codes
            ' share one taboo entry.
            Return myTabooReals.ContainsKey(realizationName.GetHashCode)
        End Get
        Set(ByVal value As Boolean)
            ' Setting without a pack uses a fresh pack with an empty description, so the
            ' change is not recorded in any caller's pack.
            IsTaboo(realizationName, New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property IsTaboo(ByVal realizationName As String,
                                      ByVal undos As IUndoPack) As Boolean Implements IComplexOption.IsTaboo
        Set(ByVal value As Boolean)
            SetTaboo(value, realizationName, undos)
        End Set
    End Property

    ''' <summary>
    ''' Forces every realization of this option to be tabooed, eliminating all possibilities for release.
    ''' </summary>
    Public Sub MakeAllRealizationsTaboo() Implements IComplexOption.MakeAllRealizationsTaboo
        ' The default pack's description names this option.
        MakeAllRealizationsTaboo(New UndoPack("Make all realizations of " + GetTypeAndIDString() + " taboo."))
    End Sub

    ''' <summary>
    ''' Forces every realization of this option to be tabooed, eliminating all possibilities for release.
    ''' </summary>  
    ''' <param name="undos">The undo pack to which undo events will be written.</param>
    Public Sub MakeAllRealizationsTaboo(ByVal undos As IUndoPack) Implements IComplexOption.MakeAllRealizationsTaboo
        ' The realizations are copied to a list first, so setting taboos does not alter the
        ' sequence while it is being walked.
        For Each real In Me.Enumerate(False).ToList
            IsTaboo(real, undos) = True
        Next
    End Sub

#End Region

    Public ReadOnly Property TabooRealizationTags() As IKeyedCollectionWithUndo(Of Integer, String) Implements IComplexOption.TabooRealizationTags
        Get
            Return myTabooReals
        End Get
    End Property


#End Region

#Region "Generation Statistics"


    ''' <summary>
    ''' Gets the fixed generation from diesel generators.
    ''' </summary>
    Public ReadOnly Property FixedDieselGeneration() As Double
        Get
            ' Each generation statistic passes a selector that reads one fuel's total from a
            ' realization.
            Return FixedGeneration(Function(real) real.TotalDieselGeneration)
        End Get
    End Property

    Public ReadOnly Property MaxPossibleDieselGeneration() As Double
        Get
            Return MaxPossibleGeneration(Function(real) real.TotalDieselGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossibleDieselGeneration() As Double
        Get
            Return MinPossibleGeneration(Function(real) real.TotalDieselGeneration)
        End Get
    End Property

    Public ReadOnly Property FixedNaturalGasGeneration() As Double
        Get
            Return FixedGeneration(Function(real) real.TotalNaturalGasGeneration)
        End Get
    End Property

    Public ReadOnly Property MaxPossibleNaturalGasGeneration() As Double
        Get
            Return MaxPossibleGeneration(Function(real) real.TotalNaturalGasGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossibleNaturalGasGeneration() As Double
        Get
            Return MinPossibleGeneration(Function(real) real.TotalNaturalGasGeneration)
        End Get
    End Property

    Public ReadOnly Property FixedPropaneGeneration() As Double
        Get
            Return FixedGeneration(Function(real) real.TotalPropaneGeneration)
        End Get
    End Property

    Public ReadOnly Property MaxPossiblePropaneGeneration() As Double
        Get
            Return MaxPossibleGeneration(Function(real) real.TotalPropaneGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossiblePropaneGeneration() As Double
        Get
            Return MinPossibleGeneration(Function(real) real.TotalPropaneGeneration)
        End Get
    End Property


    Public ReadOnly Property FixedSolarGeneration() As Double
        Get
            Return FixedGeneration(Function(real) real.TotalSolarGeneration)
        End Get
    End Property

    Public ReadOnly Property MaxPossibleSolarGeneration() As Double
        Get
            Return MaxPossibleGeneration(Function(real) real.TotalSolarGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossibleSolarGeneration() As Double
        Get
            Return MinPossibleGeneration(Function(real) real.TotalSolarGeneration)
        End Get
    End Property

    Public ReadOnly Property FixedWindGeneration() As Double
        Get
            Return FixedGeneration(Function(real) real.TotalWindGeneration)
        End Get
    End Property

    Public ReadOnly Property MaxPossibleWindGeneration() As Double
        Get
            Return MaxPossibleGeneration(Function(real) real.TotalWindGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossibleWindGeneration() As Double
        Get
            Return MinPossibleGeneration(Function(real) real.TotalWindGeneration)
        End Get
    End Property


    Public ReadOnly Property FixedHydroGeneration() As Double
        Get
            Return FixedGeneration(Function(real) real.TotalHydroGeneration)
        End Get
    End Property


#End Region

End Class
