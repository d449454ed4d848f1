Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports TMO.UtilFuncs

''' <summary>
''' Describes the type of a diesel generator.
''' </summary>
''' <remarks></remarks>
<TypeName("diesel generator")>
Public Class DieselGenerator
    Inherits FossilGenerator(Of DieselGeneratorSpec)

#Region "State Events"

    ''' <summary>
    ''' Signals when a element is about to be added to the collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shadows Event AddingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyingListEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals after a element is about to be added to the collection.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event AfterAddingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyingListEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals that an element as been added to the collection.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event AddedTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifiedListWithUndoEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals when the addition of an item is canceled.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event AddTankCanceled As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyListCanceledEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals that the items in a collection are about to be removed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shadows Event RemovingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyingListEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals when the items in a collection are about to be removed.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event AfterRemovingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyingListEventArgs(Of DieselTank))

    ''' <summary>
    ''' Signals that an element has been removed.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event RemovedTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifiedListWithUndoEventArgs(Of DieselTank))

    ''' <summary>
    ''' This event is raised if a removal of an item is canceled.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event RemoveTankCanceled As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, ModifyListCanceledEventArgs(Of DieselTank))

    ''' <summary>
    ''' This event is raised if a move of an element is about to occur.
    ''' </summary>
    ''' <remarks>Subscribers may pre-empt the move from occurring.</remarks>
    Public Shadows Event MovingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, MovingListItemEventArgs(Of DieselTank))

    ''' <summary>
    ''' This event is raised after an element has been okayed for a move but before the move
    ''' has actually been affected. It is also raised before the MovingElement event
    ''' is raised for all subsequent items (if any) in an anticipated move of a range of items.
    ''' </summary>
    ''' <remarks>Subscribers may not preempt the move.</remarks>
    Public Shadows Event AfterMovingTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, MovingListItemEventArgs(Of DieselTank))

    ''' <summary>
    ''' This event is raised if a move of an element has successfully occurred.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event MovedTank As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, MovedListItemWithUndoEventArgs(Of DieselTank))

    ''' <summary>
    ''' This events is raised if an anticipate move of elements was cancelled.
    ''' </summary>
    ''' <remarks>Subscribers cannot cancel this event.</remarks>
    Public Shadows Event MoveTankCanceled As Common.Events.UtilFuncs.EventHandler(Of DieselGenerator, MoveListItemCanceledEventArgs(Of DieselTank))

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Shared by all instances. It stays empty until the shared constructor assigns the
    ''' prototypes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(DieselGenerator), False)

#End Region

    ''' <summary>
    ''' Each member is the key of one prototype assigned in the shared constructor. A new member
    ''' needs its prototype assigned there too, or LOGENTMGR has no entry for it.
    ''' </summary>
    Private Enum ERRS
        ' This must correspond exactly with the logentrymanager above
        NO_TANKS  ' an error message that is always needed
        NULL_TANK_ONLY  ' an error message that is always needed
        CAN_HAVE_NULL_TANK  ' an warning message that is always needed
        UNRESOLVED_TANKS  ' an error message that is always needed
        UNOWNED ' an error message that is always needed
    End Enum

    ''' <summary>
    ''' Holds tank IDs that are waiting for resolution, filled by Deserialize or by a copy into
    ''' another microgrid. It is consumed by ResolveAllReferences and checked by
    ''' VerifyAllReferencesResolved.
    ''' </summary>
    Private Class ResolveData
        Public Property TankIDs As System.Collections.Generic.ICollection(Of Guid)
    End Class


    ''' <summary>
    ''' Serialize and Deserialize share this key, so renaming it stops previously saved tank
    ''' links from being read back.
    ''' </summary>
    Private Const TANK_IDS_TAG As String = "TankIDs"

#Region "Child Object Properties"

    ''' <summary>
    ''' WithEvents is required for the Handles clause on RemovedDieselGeneratorSpecification.
    ''' </summary>
    Protected WithEvents myDriver As Driver
    Private _resDat As ResolveData
    ''' <summary>
    ''' WithEvents is required for the Handles clause on the tank-removal handler.
    ''' </summary>
    Private WithEvents myTanks As UIDObservableKeyedBindingListWithUndo(Of DieselTank)

#End Region

#Region "Public Properties"

    ''' <inheritdoc />
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Loads this generator's statistics as entries the first four levels of depth in the 
    ''' property-entry tree.
    ''' </summary>
    ''' <param name="pe">The property-entry to which the property-entries related to this object
    ''' will be added.</param>
    ''' <param name="sr">A <see cref="SiteRealization">SiteRealization</see> to which the 
    ''' istember belongs.</param>
    ''' <remarks></remarks>
    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' sr is optional. When sr is Nothing or the bus has no realization, br and sdg are
        ' Nothing and only the base entries are loaded.
        Dim br As BusRealization = sr?(Microgrid)?.BusRealization(Bus)
        Dim sdg As FuelBasedGeneratorStatistics = br?.DieselGeneratorStatistics(Me)
        If (sdg IsNot Nothing) Then
            Dim sdgspec As DieselGeneratorSpec = br?.GetDieselGeneratorSpecification(Me)
            sdg.LoadFuelBasedGeneratorStatisticsPropertyEntries(pe, Me, sdgspec, sr, PropertyEntry.GAL_PER_OUTAGE_STYLE, PropertyEntry.ENERGY_PER_GAL_STYLE)
        End If
    End Sub

    ''' <inheritdoc />
    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullDieselGeneratorSpec
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.DieselGeneratorSpecifications
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property ComplexOption As IComplexOption
        Get
            Return FindBusEntityComplexOption(Of DieselGenerator)(Me, Function(bdo As BusDesignOption) bdo.DieselGenerators)
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides Sub Install(ByVal into As Bus, ByVal Optional undos As IUndoPack = Nothing)
        InstallBusEntity(Of DieselGenerator)(Me, into, Function(b As Bus) b.DieselGenerators, undos)
    End Sub

    ''' <inheritdoc />
    Public Overrides Sub Install(ByVal into As Microgrid, ByVal Optional undos As IUndoPack = Nothing)
        InstallBusEntity(Me, into, "Diesel Generator", undos)
    End Sub

    ''' <inheritdoc />
    Public Overrides Sub Install(ByVal into As Site, ByVal Optional undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Diesel Generator", undos)
    End Sub

    ''' <summary>
    ''' Gets the readonly dictionary of tanks into which this generator draws fuel.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The fuel tanks from which this diesel generator draws.")>
    Public ReadOnly Property Tanks As IKeyedCollectionWithUndo(Of Guid, DieselTank)
        Get
            Return myTanks
        End Get
    End Property

    ''' <summary>
    ''' Returns the display value used to present this property in the UI.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TanksDescription() As String
        Get
            Return GetDisplayValue(GetType(DieselGenerator), NameOf(Tanks))
        End Get
    End Property

    ''' <summary>
    ''' Ensures that this generator has at least one tank.
    ''' </summary>
    ''' <param name="errLog">The <see cref="Log">Log</see> to which any errors will be logged.</param>
    ''' <returns>A <see cref="Log">Log</see> in which errors are recorded.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckHasTanks(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If myTanks.Count = 0 Then
            ' The arguments follow the placeholders in order: {0} is this generator, {1} the
            ' bus and {2} the microgrid. The message reads as "microgrid/bus".
            LOGENTMGR.AddEntryIf(ERRS.NO_TANKS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString))
        End If

        ' An empty tank list passes both null-tank checks, because each loop finds nothing to
        ' reject and returns True. So the null-tank checks only run when at least one tank is
        ' assigned.
        If (myTanks.Count > 0 AndAlso Me.CheckForNullTankScenario() AndAlso Not IsNull) Then
            ' All tanks are the null tank, so no fuel can ever reach the generator. Otherwise
            ' at least one tank is non-null but could still become null, which only warrants a
            ' warning.
            If CanOnlyHaveNullTanks() Then
                LOGENTMGR.AddEntryIf(ERRS.NULL_TANK_ONLY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString))
            ElseIf Not IsInComplexOption Then
                LOGENTMGR.AddEntryIf(ERRS.CAN_HAVE_NULL_TANK, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString))

            End If
        End If

        Return errLog
    End Function

    ''' <inheritdoc />
    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A generator inside a complex option is owned by that option, so bus membership is
        ' not required.
        If IsInComplexOption Then Return errLog

        ' Having a Bus is not enough: the bus's DieselGenerators must actually hold this GUID.
        If (Bus IsNot Nothing AndAlso Bus.DieselGenerators.ContainsKey(GUID)) Then Return errLog
        LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        Return errLog
    End Function

    ''' <inheritdoc />
    ''' <remarks></remarks>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' The base checks run first, and their log is passed on so that all entries collect in
        ' one log.
        Return CheckHasTanks(MyBase.VerifyUsability(errLog))
    End Function

    ''' <summary>
    ''' Gets the specification selected in the input model for the bus of this generator in the realization
    ''' <paramref>fromSR</paramref>.
    ''' </summary>
    ''' <param name="fromSR">The realization.</param>
    ''' <returns>Returns the chosen specification if <paramref>fromSR</paramref> is not <c>Nothing</c>.  Returns
    ''' <c>Nothing</c> otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetChosenSpecification(ByVal fromSR As SiteRealization) As DieselGeneratorSpec
        Dim br As BusRealization = fromSR?(Microgrid)?.BusRealization(Bus)
        Return br?.GetDieselGeneratorSpecification(Me)
    End Function

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' With fewer than two specifications there is nothing to choose between, so no option
        ' is made. Callers must handle Nothing.
        If Specifications.Count < 2 Then Return Nothing

        Dim result = New DieselGeneratorOption(Microgrid, Me)
        ' The option is conditioned before its suboptions are added, one per specification in
        ' list order.
        ConditionTechnologyOption(result)
        MakeAllSuboptions(result)
        Return result
    End Function

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' This class's prototypes are appended after those of the base.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Generator(Of DieselGeneratorSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overrides ReadOnly Property GeneratorSpecifications As IReadOnlyList(Of GeneratorSpec)
        Get
            ' Each call wraps Specifications in a new base-typed read-only view.
            Return New ListBaseView(Of DieselGeneratorSpec, GeneratorSpec)(Specifications)
        End Get
    End Property

    Public Overrides ReadOnly Property FossilGeneratorSpecifications As IReadOnlyList(Of FossilGeneratorSpec)
        Get
            Return New ListBaseView(Of DieselGeneratorSpec, FossilGeneratorSpec)(Specifications)
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of DieselGenerator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
        myDriver = Driver.INSTANCE
        _resDat = Nothing

        ' The list must exist before TieAllCollections, which wires its events.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8)

        TieAllCollections()

        ' For the time being, we must give each generator a default type since all parameters are initially 0, making
        ' the baseline specification.
        BaselineSpecification = Driver.INSTANCE.NullDieselGeneratorSpec

    End Sub
    Public Sub New(ByVal b As Bus)
        ' The generator starts with an empty name.
        Me.New(b, String.Empty)
    End Sub

    Public Sub New(ByVal b As Bus, ByVal name As String)
        MyBase.New(b, name)
        myDriver = Driver.INSTANCE
        _resDat = Nothing

        ' The list must exist before TieAllCollections, which wires its events.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8)

        TieAllCollections()

        ' For the time being, we must give each generator a default type since all parameters are initially 0, making
        ' the baseline specification.
        BaselineSpecification = myDriver.NullDieselGeneratorSpec

    End Sub

    Public Sub New(ByVal copy As DieselGenerator, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    Public Sub New(ByVal copy As DieselGenerator, ByVal b As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)
        myDriver = Driver.INSTANCE
        _resDat = Nothing
        ' The list must exist before TieAllCollections and before any tanks are copied in.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8)
        TieAllCollections()

        ' Tank objects can be shared only within one microgrid. A copy into another microgrid
        ' keeps just the tank IDs, which ResolveAllReferences later matches against that
        ' microgrid's tanks. When the source has no tanks, _resDat stays Nothing and
        ' resolution is skipped.
        If (copy.Microgrid Is myMicrogrid) Then
            Common.Collections.UtilFuncs.CopyTo(copy.myTanks, myTanks)
        Else
            If (copy.myTanks.Count > 0) Then _resDat = New ResolveData() With {.TankIDs = copy.myTanks.ExtractUIDs(True)}
        End If

    End Sub

#End Region

#Region "Events' Handlers"

    Private Sub me_AddedItem(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank)) Handles Me.AddedTank
        ' Bound views of Tanks refresh on this notification, both when a tank is added and
        ' when one is removed.
        RaisePropertyChanged(NameOf(Tanks))
    End Sub
    Private Sub me_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank)) Handles Me.RemovedTank
        ' Bound views of Tanks refresh on this notification, both when a tank is added and
        ' when one is removed.
        RaisePropertyChanged(NameOf(Tanks))
    End Sub

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' True when every linked tank is null, and also when the list is empty.
    ''' </summary>
    Private ReadOnly Property CanOnlyHaveNullTanks() As Boolean
        Get
            For Each tank As DieselTank In myTanks
                If Not tank.IsNull Then Return False
            Next
            Return True
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' True when every linked tank can be null, and also when the list is empty.
    ''' </summary>
    Private Function CheckForNullTankScenario() As Boolean
        For Each tank As DieselTank In myTanks
            If Not tank.CanBeNull Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' This is the factory handed to the tied tank collection, and it always throws. Tanks can
    ''' only be linked as existing objects, never created through this generator.
    ''' </summary>
    Private Function OnCreateDieselTank() As DieselTank
        Throw New ApplicationError("Diesel tanks cannot be created by the DieselGenerator class.  The class " _
                 & "can only reference existing tanks.")
    End Function

    Private Overloads Sub TieAllCollections()
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me,
                                                myTanks,
                                                NameOf(Tanks),
                                                "Tank",
                                                AddressOf OnCreateDieselTank)

    End Sub

    Private Sub myDriver_RemovedDieselGeneratorSpecification(
        ByVal sender As Driver,
        ByVal args As ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec)
    ) Handles myDriver.RemovedDieselGeneratorSpecification
        ' The spec removal and this removal share one undo pack, so undoing the driver's
        ' change restores the spec here too. A removed baseline falls back to the null spec so
        ' that a baseline always stays set.
        Specifications.Remove(args.Item, args.UndoPack)
        If args.Item Is BaselineSpecification Then BaselineSpecification = myDriver.NullDieselGeneratorSpec
    End Sub

    Private Sub myMicrogrid_RemovedDieselTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs( _
        Of DieselTank)) Handles myMicrogrid.RemovedDieselTank
        ' A tank deleted from the microgrid is unlinked here within the same undo pack, so no
        ' link points to a tank that is gone, and undo restores both together.
        myTanks.Remove(args.Item, args.UndoPack)
    End Sub

    Private Sub MakeAllSuboptions(ByVal into As DieselGeneratorOption)
        If into IsNot Nothing Then
            For Each spec As DieselGeneratorSpec In Specifications
                MakeSuboption(spec, into)
            Next
        End If
    End Sub

    Private Sub MakeSuboption(ByVal forSpec As DieselGeneratorSpec, ByVal into As DieselGeneratorOption)
        If into IsNot Nothing Then into.ModelSuboptions.Add(New DieselGeneratorSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

#End Region


#Region "IEntity Implementation"

#Region "Constructors"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New DieselGenerator(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity
        Return New DieselGenerator(Me, forBus, copyUID)
    End Function

#End Region

#Region "Equality Services"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then Return True

        Dim other As DieselGenerator = TryCast(obj, DieselGenerator)
        ' The = operator compares tanks with the non-GUID comparer, so two generators linking
        ' equivalent tanks with different IDs count as equal here.
        Return (other IsNot Nothing AndAlso Me = other)

    End Function

    ''' <summary>
    ''' Declares equality with other <see cref="Entity">Entity</see> items.
    ''' </summary>
    ''' <param name="other">The <see cref="Entity">Entity</see> whose equality with this
    ''' entity is being queried.
    ''' </param>
    ''' <returns>Returns <c>True</c> if this entity equals <see cref="other"/>.</returns>
    ''' <remarks></remarks>
    Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True

        Dim o As DieselGenerator = TryCast(other, DieselGenerator)
        If (o Is Nothing) Then Return False

        ' Tanks are matched through idMap, unlike Equals(Object), which ignores their GUIDs.
        Return MyBase.Equals(other, idMap) AndAlso
            Common.Entities.UtilFuncs.ItemListEquality(Of DieselTank, DieselTank)(o.myTanks, myTanks, idMap, True)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) _
                                   As Boolean
        If other Is Me Then Return True
        Dim o As DieselGenerator = TryCast(other, DieselGenerator)
        If o Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(other) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of DieselTank, DieselTank)(o.myTanks, myTanks, IUniquelyIdentified.NonGUIDComparer(Of DieselTank).INSTANCE)
    End Function

    Public Shared Operator =(ByVal o1 As DieselGenerator, ByVal o2 As DieselGenerator) As Boolean
        Return (CType(o1, FossilGenerator(Of DieselGeneratorSpec)) = CType(o2, FossilGenerator(Of DieselGeneratorSpec))) AndAlso
        Common.Collections.UtilFuncs.ItemListEquality(Of DieselTank, DieselTank)(o1.myTanks,
                                                    o2.myTanks,
                                                    IUniquelyIdentified.NonGUIDComparer(Of DieselTank).INSTANCE)
    End Operator

    Public Shared Operator <>(ByVal o1 As DieselGenerator, ByVal o2 As DieselGenerator) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization Services"

    Public Overrides Function Serialize(ByVal typeTag As Object,
                      ByVal into As IOutputArchiveNode,
                      ByVal forAppVersion As Version,
                      Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' An empty tank list writes no tag at all, so a saved generator may lack TankIDs on
        ' reading.
        If (Not myTanks.IsNullOrEmpty) Then _
        into.AddObject(TANK_IDS_TAG, myTanks.ExtractUIDs(True))
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object,
                           ByVal from As IInputArchiveNode,
                           ByVal forAppVersion As Version,
                           Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' _resDat is set on every read, even when the archive holds no tank IDs. The empty and
        ' Nothing checks in ResolveAllReferences and VerifyAllReferencesResolved cover that
        ' case.
        _resDat = New ResolveData() With {.TankIDs = from.ExtractIDList(TANK_IDS_TAG,
                                                                        Nothing,
                                                                        Nothing,
                                                                        "Diesel Tank IDs")}

        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Specification links are resolved against the driver's list even when no tank IDs are
        ' pending.
        ResolveSpecificationReferences(Driver.INSTANCE.DieselGeneratorSpecifications)

        ' Nothing when this was built in the same microgrid, or when a copy had no tanks.
        If (_resDat Is Nothing) Then Return

        ' Tanks are looked up first in the microgrid's own tanks, then in each design option's
        ' tanks. Any IDs still left in TankIDs afterwards are reported by
        ' VerifyAllReferencesResolved as UNRESOLVED_TANKS.
        ResolveEntities(_resDat.TankIDs, myMicrogrid.DieselTanks, myTanks, Function(id As Guid) myMicrogrid.ResolveID(id))

        If (Not _resDat.TankIDs.IsNullOrEmpty()) Then
            ' need to check if any of the designs references any of these tanks.
            For Each opt As MicrogridDesignOption In myMicrogrid.DesignOptions
                ResolveEntities(_resDat.TankIDs, opt.DieselTanks, myTanks, Function(id As Guid) opt.ResolveID(id))
                ' Once TankIDs is empty, the remaining design options cannot resolve anything
                ' more, so the scan stops.
                If (_resDat.TankIDs.IsNullOrEmpty()) Then Exit For
            Next
        End If

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        If (_resDat Is Nothing) Then Return errLog

        If (_resDat.TankIDs IsNot Nothing AndAlso _resDat.TankIDs.Count > 0) Then
            ' {3} receives the listing of the IDs that are still unresolved.
            LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TANKS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myBus.GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString), MakeListing(_resDat.TankIDs, True))
        End If

        Return errLog
    End Function


#End Region

#End Region

#Region "Class Initializer"

    ''' <summary>
    ''' Prototypes are assigned per ERRS member. Their placeholders must match the argument
    ''' order used in the AddEntryIf calls.
    ''' </summary>
    Shared Sub New()
        Dim proto As LogEntryPrototype

        ' Setup the error log entries
        proto = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {2}/{1} does not have any assigned diesel fuel tanks.", _
                                        "A diesel generator must have at least 1 fuel tank assigned.  If multiple tanks " _
                                           & "serve fuel to the generator, then there should be multiple tanks assigned.  " _
                                           & Environment.NewLine & Environment.NewLine _
                                           & "If there are truly no tanks for it, use the null diesel tank but be warned " _
                                           & "that doing so may result in the generator being unusable in the analysis.", _
                                       New String() {"The type and name of this diesel generator.",
                                                     "The type and name of the owner of this diesel generator.",
                                                     "The type and name of the microgrid owner of this diesel generator."})
        LOGENTMGR.Prototype(ERRS.NO_TANKS) = proto

        proto = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} of {2}/{1} has only the null diesel fuel tank assigned.", _
                                        "This message is generated when the only fuel tank allowed for a diesel generator " _
                                           & "is the null fuel tank.  It indicates that there is no fuel available to the " _
                                           & "generator.  If this is the intention then this warning can be ignored but be " _
                                           & "warned that the generator may be unusable in any analyses.", _
                                       New String() {"The type and name of this diesel generator.",
                                                     "The type and name of the owner of this diesel generator.",
                                                     "The type and name of the microgrid owner of this diesel generator."})
        LOGENTMGR.Prototype(ERRS.NULL_TANK_ONLY) = proto

        proto = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} of {2}/{1} can be non-null and can be paired with the null tank.", _
                                        "This message is generated when it is possible for a non-null diesel generator " _
                                           & "to be paired with the null fuel tank.  For such configurations, no fuel will " _
                                           & "be available to the generator.  If this is the intention then this warning can " _
                                           & "be ignored but be warned that the generator may be unusable in any analyses.", _
                                       New String() {"The type and name of this diesel generator.",
                                                     "The type and name of the owner of this diesel generator.",
                                                     "The type and name of the microgrid owner of this diesel generator."})
        LOGENTMGR.Prototype(ERRS.CAN_HAVE_NULL_TANK) = proto

        proto = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} of {2}/{1} was unable to resolve all diesel tank references from the current microgrid input.  The ID(s) not found are:{3}.", _
                                        "This issue can only be the result of a bug in the application.  Unfortunately, " _
                                            & "beyond the unique identifier, no other information about the unresolved tanks " _
                                            & "is available.  Please contact the developers with this issue.  In the meantime, " _
                                            & "you will have to reassign the tanks to this generator.", _
                                       New String() {"The type and name of this diesel generator.",
                                                     "The type and name of the owner of this diesel generator.",
                                                     "The type and name of the microgrid owner of this diesel generator.",
                                                     "The unique identifier(s) of the tank(s) that cannot be found."})
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_TANKS) = proto

        proto = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} is not part of a bus or a bus design option.", _
                                        "This can happen when a generator is created but not explicitly added to a bus or bus design option.", _
                                       New String() {"The type and name of the this generator."})
        LOGENTMGR.Prototype(ERRS.UNOWNED) = proto

        ' Runs last, after every prototype is assigned.
        LOGENTMGR.AssertEntityType(GetType(DieselGenerator))
    End Sub

#End Region

End Class
