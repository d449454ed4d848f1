Imports System.ComponentModel
Imports System.Drawing
Imports System.Numerics
Imports System.Runtime.CompilerServices
Imports MDT.BusDesignOption
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Events"

#End Region 'Events

#Region "Class Level Declarations"

#End Region 'Class Level Declarations

#Region "Properties"

    ''' <summary>
    ''' Gets a flag indicating whether or not there are any renewable generators in any realization of the given
    ''' <see cref="BusDesignOption"/>. To know for sure which realizations have renewables, you will need
    ''' to made those realizaitons via <see cref="GetRealization(IEnumerable(Of Integer))"/>, etc.
    ''' </summary>
    ''' <returns>A flag indicating whether or not there are any renewable generators in any realization of the given
    ''' <see cref="BusDesignOption"/>.</returns>
    Public ReadOnly Property HasRenewableGenerators As Boolean
        Get

            ' Any entry counts here, including entries whose IsNull is true, unlike
            ' NumberNonNullFossilGenerators.
            Return SolarGenerators.Count > 0 OrElse WindGenerators.Count > 0 OrElse HydroGenerators.Count > 0

        End Get
    End Property

    ''' <summary>
    ''' Gets a flag indicating whether or not there are any fossil generators in any realization of the given
    ''' <see cref="BusDesignOption"/>. To know for sure which realizations have fossil fuel generators, you will need
    ''' to made those realizaitons via <see cref="GetRealization(IEnumerable(Of Integer))"/>, etc.
    ''' </summary>
    ''' <returns>A flag indicating whether or not there are any renewable generators in any realization of the given
    ''' <see cref="BusDesignOption"/>.</returns>
    Public ReadOnly Property HasFossilGenerators As Boolean
        Get

            ' As with renewables, null placeholder generators still make this True.
            Return DieselGenerators.Count > 0 OrElse _
                   NaturalGasGenerators.Count > 0 OrElse _
                   PropaneGenerators.Count > 0

        End Get
    End Property

    ''' <summary>
    ''' Checks if the bus design option has nothing important in it.
    ''' </summary>
    ''' <returns>Flag indicating whether or not we have anything of importance in us or
    ''' if we're just an empty shell.</returns>
    Public ReadOnly Property IsEmpty As Boolean
        Get

            ' The option is empty only if FixedParts is empty and every one of the ten lists, load
            ' sections included, is null or has no items.
            Return FixedParts.IsEmpty AndAlso _
                   IsNullOrEmpty(myLoadSects, myDGens,
                                 myNGGens, myWGens,
                                 myHGens, mySGens,
                                 myBats, myInverters,
                                 myUPSs, myPGens)

        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Tells whether we know about the given asset.
    ''' </summary>
    ''' <returns>Whether or not the given asset is "contained" in
    ''' this scenario.</returns>
    Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(asset As AssetT) As Boolean

        ' Load sections are searched here, even though they are left out of the fragility and
        ' failure gathering below.
        Return FixedParts.ContainsAsset(asset) OrElse _
               FindAsset(asset, myLoadSects,
                         myDGens, myNGGens,
                         myWGens, myHGens,
                         mySGens, myBats,
                         myInverters, myUPSs, myPGens)

    End Function

    ''' <see cref="ILocated.ComputeBounds"/>
    Public Overridable Function ComputeBounds() As RectangleF

        ' The fixed parts' bounds are the starting rectangle, and every list, load sections
        ' included, is merged into it.
        Return UtilFuncs.ComputeBounds(FixedParts.ComputeBounds(), _
                                       myLoadSects, myDGens, _
                                       myNGGens, myWGens, _
                                       myHGens, mySGens, _
                                       myBats, myInverters, _
                                       myUPSs, myPGens)

    End Function

    ''' <summary>
    ''' Gathers up every <see cref="IFragile"/> from the bus design option.
    ''' Let <paramref name="into"/> be nothing to have a new collection created and returned.
    ''' </summary>
    ''' <param name="into">Let be nothing to create a new collection and return that.</param>
    ''' <returns>The collection with all of them in it.</returns>
    Public Function GatherAllFragileElements(Optional into As ICollection(Of IFragile) = Nothing) As IEnumerable(Of IFragile)

        ' The 64 is only an initial capacity. A collection passed in by the caller is appended to
        ' without being cleared, and that same instance is returned.
        If into Is Nothing Then into = New List(Of IFragile)(64)
        ' Load sections are not gathered. Keep this set of lists in step with HasAnyFragility.
        UtilFuncs.GatherAllFragileElements(into, myBats, myDGens, myNGGens, myWGens, myHGens, mySGens, myInverters, myUPSs, myPGens)
        ' _fixedPieces may be Nothing here, so it is checked before use.
        If _fixedPieces IsNot Nothing Then _fixedPieces.GatherAllFragileElements(into)

        Return into

    End Function

    Public ReadOnly Property HasAnyFragility As Boolean
        Get

            ' This uses the same lists as GatherAllFragileElements and stops at the first one that
            ' reports fragility.
            If UtilFuncs.HasAnyFragility(myBats, myDGens, myNGGens,
                                         myWGens, myHGens, mySGens,
                                         myInverters, myUPSs, myPGens) Then

                Return True

            ElseIf _fixedPieces IsNot Nothing AndAlso _fixedPieces.HasAnyFragility Then

                Return True

            Else

                Return False

            End If

        End Get
    End Property

    ''' <summary>
    ''' Gathers up every <see cref="IUnreliable(Of FailureMode)"/> from the bus design option.
    ''' Let <paramref name="into"/> be nothing to have a new collection created and returned.
    ''' </summary>
    ''' <param name="into">Let be nothing to create a new collection and return that.</param>
    ''' <returns>The collection with all of them in it.</returns>
    Public Function GatherAllFailureElements(Optional into As ICollection(Of IUnreliable(Of FailureMode)) = Nothing) As IEnumerable(Of IUnreliable(Of FailureMode))

        If into Is Nothing Then
            into = New List(Of IUnreliable(Of FailureMode))(64)
        End If

        ' The call order fixes the order of the result: batteries first, propane generators last,
        ' then the fixed pieces.
        UtilFuncs.GatherAllFailureElements(into, myBats)
        UtilFuncs.GatherAllFailureElements(into, myDGens)
        UtilFuncs.GatherAllFailureElements(into, myNGGens)
        UtilFuncs.GatherAllFailureElements(into, myWGens)
        UtilFuncs.GatherAllFailureElements(into, myHGens)
        UtilFuncs.GatherAllFailureElements(into, mySGens)
        UtilFuncs.GatherAllFailureElements(into, myInverters)
        UtilFuncs.GatherAllFailureElements(into, myUPSs)
        UtilFuncs.GatherAllFailureElements(into, myPGens)
        If _fixedPieces IsNot Nothing Then _fixedPieces.GatherAllFailureElements(into)

        Return into

    End Function

    Public ReadOnly Property HasAnyFailureModes As Boolean
        Get

            ' Returns on the first list with failure modes. Keep the lists the same as in
            ' GatherAllFailureElements.
            If UtilFuncs.HasAnyFailureModes(myBats) Then Return True
            If UtilFuncs.HasAnyFailureModes(myDGens) Then Return True
            If UtilFuncs.HasAnyFailureModes(myNGGens) Then Return True
            If UtilFuncs.HasAnyFailureModes(myWGens) Then Return True
            If UtilFuncs.HasAnyFailureModes(myHGens) Then Return True
            If UtilFuncs.HasAnyFailureModes(mySGens) Then Return True
            If UtilFuncs.HasAnyFailureModes(myInverters) Then Return True
            If UtilFuncs.HasAnyFailureModes(myUPSs) Then Return True
            If UtilFuncs.HasAnyFailureModes(myPGens) Then Return True
            If _fixedPieces IsNot Nothing AndAlso _fixedPieces.HasAnyFailureModes Then Return True

            Return False

        End Get
    End Property

    ''' <summary>
    ''' Going to call this when the analysis model is changed
    ''' to clear out the realization cache.
    ''' </summary>
    Public Sub ClearRealizationCache()

        ' Every cached realization is dropped, not only those affected by the change.
        _realCache.Clear()

    End Sub

    ''' <summary>
    ''' Gets a string that uniquely identifies the type of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Overrides ReadOnly Property TypeName As String
        Get
            ' The "Name" string is passed by text, so it is not updated if the property is
            ' renamed.
            Return GetTypeName(Of BusDesignOption)(Me, "Name")

        End Get
    End Property

    ''' <value>Tells whether or not the bus has loads 
    ''' in <see cref="LoadSections"/></value>
    ''' <remarks>Useful for data bindings.</remarks>
    Public ReadOnly Property HasLoads As Boolean
        Get

            ' Only LoadSections is counted. Loads among the fixed parts do not make this True.
            Return myLoadSects.Count > 0

        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property LoadSections As IKeyedCollectionWithUndo(Of Guid, ILoadSection)
        Get
            Return myLoadSects
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property DieselGenerators As IKeyedCollectionWithUndo(Of Guid, DieselGenerator)
        Get
            Return myDGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property NaturalGasGenerators As IKeyedCollectionWithUndo(Of Guid, NaturalGasGenerator)
        Get
            Return myNGGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property PropaneGenerators As IKeyedCollectionWithUndo(Of Guid, PropaneGenerator)
        Get
            Return myPGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property WindGenerators As IKeyedCollectionWithUndo(Of Guid, WindGenerator)
        Get
            Return myWGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property HydroGenerators As IKeyedCollectionWithUndo(Of Guid, HydroGenerator)
        Get
            Return myHGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property SolarGenerators As IKeyedCollectionWithUndo(Of Guid, SolarGenerator)
        Get
            Return mySGens
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property Batteries As IKeyedCollectionWithUndo(Of Guid, Battery)
        Get
            Return myBats
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of generators in the option that are not null.
    ''' </summary>
    Public ReadOnly Property NumberNonNullFossilGenerators As Integer
        Get
            ' Entries whose IsNull is true count as zero. For example, two diesel generators (one
            ' null), one natural gas and no propane gives 2.
            NumberNonNullFossilGenerators =
                myDGens.Sum(Function(g) If(g.IsNull, 0, 1)) +
                myNGGens.Sum(Function(g) If(g.IsNull, 0, 1)) +
                myPGens.Sum(Function(g) If(g.IsNull, 0, 1))
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property Inverters As IKeyedCollectionWithUndo(Of Guid, Inverter)
        Get
            Return myInverters
        End Get
    End Property

    ''' <value>
    ''' Gives access to all the controllable assets of the microgrid.
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property UninterruptiblePowerSupplies As IKeyedCollectionWithUndo(Of Guid, UninterruptiblePowerSupply)
        Get
            Return myUPSs
        End Get
    End Property

    ''' <value>
    ''' The size of the bus design option when enumerated out minus any deselected
    ''' realizations.
    ''' </value>
    ''' <remarks></remarks>
    <Description("The size of the bus design option when enumerated out minus any deselected realizations.")>
    Public ReadOnly Property EnumeratedSize As BigInteger
        Get
            ' This is recomputed on every read with no caching here, so hold the value in a local
            ' when it is used repeatedly.
            Return ComputeEnumeratedSize()
        End Get
    End Property

    Public Shared ReadOnly Property EnumeratedSizeDescription As String
        Get
            ' This reads the Description attribute text by the property name given as a string.
            ' Renaming EnumeratedSize without updating this string breaks the lookup.
            Return UtilFuncs.GetDisplayValue(GetType(BusDesignOption), "EnumeratedSize")
        End Get
    End Property

    ''' <see cref="IMicrogridEntity.IsPartOfPath"/>
    Public Overrides ReadOnly Property IsPartOfPath As Boolean
        Get
            ' A design option that has no Bus is never part of a path.
            Return Bus IsNot Nothing AndAlso Bus.IsPartOfPath
        End Get
    End Property

#End Region 'Methods

#Region "Entity"

    ''' <summary>
    ''' Checks to see if this entity is completely connected to the network.
    ''' </summary>
    ''' <returns>The log of errors found or the given log if it was non null.</returns>
    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If MicrogridDesignOption Is Nothing Then
            ' Log entry 1 is added only when the option is not attached to a
            ' MicrogridDesignOption. The returned log is the one checked by ValidateLog.
            LOGENTMGR.AddEntryIf(Of String)(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    Public Overrides Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)
        ' All three Install overloads always throw, so a bus design option can never be installed
        ' through them.
        Throw New ApplicationError("Cannot install a bus design option directly into a bus.")
    End Sub

    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a bus design option directly into a microgrid.")
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a bus design option directly into a site.")
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' The base class's prototypes come first, followed by this class's own.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Shadows hides the base method, so the base registration has to be called explicitly
        ' before this class's entries are added.
        BusEntity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'Entity

#Region "Bus Design Option"

    ''' <summary>
    ''' This will remove all assets of this option in the <see cref="Bus"/>
    ''' it was in. If it is in a <see cref="ComplexBusDesignOption"/>, then
    ''' it will simply be removed from the complex bus design option.
    ''' </summary>
    ''' <param name="undos">Let be nothing to not record undo data.</param>
    Public Sub Unmake(undos As IUndoPack)
        ' Unload runs before the early return below, so the option's assets are removed whatever
        ' that flag says.
        Dim inComplex = Not Bus.IsInComplexOption
        Unload(undos)

        If inComplex Then Return

        ' The caller's FreezeLineNames setting is saved here and put back in the Finally block,
        ' even if a step below throws. Line names stay fixed while lines are detached from the bus
        ' and attached again.
        Dim freeze = myMicrogrid.FreezeLineNames
        myMicrogrid.FreezeLineNames = True
        Try
            ' The attached lines must be collected before DisconnectAllLines detaches them. This
            ' saved list is the only thing ReconnectAllLines has to work from.
            Dim lines = FindAttachedLines(Bus)
            DisconnectAllLines(lines, undos)
            ' The bus goes into the microgrid's bus collection while it has no lines, and only
            ' then are the saved lines reconnected to it. Every step records into the same undos
            ' pack, so one undo reverses all of them.
            myMicrogrid.Busses.Add(Bus, undos)
            ReconnectAllLines(Bus, lines, undos)
        Finally
            myMicrogrid.FreezeLineNames = freeze
        End Try

    End Sub

    ''' <see cref="IBusEntity.Clone"/>
    Public Overrides Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity

        Return New BusDesignOption(Me, forBus, copyUID)

    End Function

    ''' <see cref="IMicrogridEntity.Clone"/>
    Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity

        Return New BusDesignOption(Me, forMG, copyUID)

    End Function

    ''' <summary>
    ''' This creates a clone of this instance.  
    ''' </summary>
    ''' <returns>An <see cref="IEntity"/> copy of this instance.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New BusDesignOption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Gets the maximum set of parameter settings you could get for
    ''' any <see cref="BusDesignOptionRealization"/> in this bus design option.
    ''' </summary>
    ''' <returns>As described but only the ISpecified classes of the 
    ''' classes of this instance that would require a setting
    ''' in the <see cref="BusDesignOptionRealization"/> are included here.</returns>
    Public Function GetMaxValueList() As IList(Of Integer)

        ' The 100 is only an initial capacity.
        Dim toReturn As New List(Of Integer)(100)
        ' The order of the lists fixes the index each maximum setting occupies in the returned
        ' list. Reordering them moves every later entry. Load sections are not included.
        AppendToMaxsList(toReturn, myDGens, myNGGens, myWGens, myHGens, mySGens, myBats, myInverters, myUPSs, myPGens)

        Return toReturn

    End Function

#End Region 'Bus Design Option

End Class
