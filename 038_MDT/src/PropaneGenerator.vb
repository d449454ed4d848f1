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
Imports DRANONO

''' <summary>
''' Represents a propane generator.
''' </summary>
<TypeNameAttribute("propane generator")>
Public Class PropaneGenerator
    Inherits FossilGenerator(Of PropaneGeneratorSpec)

    Public Event AddingTank As EventHandler(Of PropaneGenerator, ModifyingListEventArgs(Of PropaneTank))
    Public Event AfterAddingTank As EventHandler(Of PropaneGenerator, ModifyingListEventArgs(Of PropaneTank))
    Public Event AddedTank As EventHandler(Of PropaneGenerator, ModifiedListWithUndoEventArgs(Of PropaneTank))
    Public Event AddTankCanceled As EventHandler(Of PropaneGenerator, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event RemovingTank As EventHandler(Of PropaneGenerator, ModifyingListEventArgs(Of PropaneTank))
    Public Event AfterRemovingTank As EventHandler(Of PropaneGenerator, ModifyingListEventArgs(Of PropaneTank))
    Public Event RemovedTank As EventHandler(Of PropaneGenerator, ModifiedListWithUndoEventArgs(Of PropaneTank))
    Public Event RemoveTankCanceled As EventHandler(Of PropaneGenerator, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event MovingTank As EventHandler(Of PropaneGenerator, MovingListItemEventArgs(Of PropaneTank))
    Public Event AfterMovingTank As EventHandler(Of PropaneGenerator, MovingListItemEventArgs(Of PropaneTank))
    Public Event MovedTank As EventHandler(Of PropaneGenerator, MovedListItemWithUndoEventArgs(Of PropaneTank))
    Public Event MoveTankCanceled As EventHandler(Of PropaneGenerator, MoveListItemCanceledEventArgs(Of PropaneTank))

    ''' <summary>
    ''' Enumerates deserialization log entries.
    ''' </summary>
    Private Enum ERRS

        ''' <summary>
        ''' Issued when a propane generator has no tanks.
        ''' <para>Log message format fields:</para>
        ''' <list type="number">
        ''' <item>The type and name of this propane generator.</item>
        ''' <item>The type and name of the owner of this propane generator.</item>
        ''' <item>The type and name of the microgrid owner of this propane generator.</item>
        ''' </list>
        ''' </summary>
        NO_TANKS

        ''' <summary>
        ''' Issued when a propane generator is only paired with the null tank.
        ''' <para>Log message format fields:</para>
        ''' <list type="number">
        ''' <item>The type and name of this propane generator.</item>
        ''' <item>The type and name of the owner of this propane generator.</item>
        ''' <item>The type and name of the microgrid owner of this propane generator.</item>
        ''' </list>
        ''' </summary>
        NULL_TANK_ONLY

        ''' <summary>
        ''' Issued when a non-null propane generator can be paired with the null tank.
        ''' <para>Log message format fields:</para>
        ''' <list type="number">
        ''' <item>The type and name of this propane generator.</item>
        ''' <item>The type and name of the owner of this propane generator.</item>
        ''' <item>The type and name of the microgrid owner of this propane generator.</item>
        ''' </list>
        ''' </summary>
        CAN_HAVE_NULL_TANK

        ''' <summary>
        ''' Issued when one or more tank references could not be resolved.
        ''' <para>Log message format fields:</para>
        ''' <list type="number">
        ''' <item>The type and name of this propane generator.</item>
        ''' <item>The type and name of the owner of this propane generator.</item>
        ''' <item>The type and name of the microgrid owner of this propane generator.</item>
        ''' <item>The unique identifier(s) of the tank(s) that cannot be found.</item>
        ''' </list>
        ''' </summary>
        UNRESOLVED_TANKS

        ''' <summary>
        ''' Issued when a generator is not part of a bus or bus design option.
        ''' <para>Log message format fields:</para>
        ''' <list type="number">
        ''' <item>The type and name of the this generator.</item>
        ''' </list>
        ''' </summary>
        UNOWNED
    End Enum

    ''' <summary>
    ''' <see cref="LogEntryManager(Of Int32)"/> instance for this and derived classes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(PropaneGenerator), False)

    ''' <summary>
    ''' Sets up the log entry prototypes for this type.
    ''' </summary>
    Shared Sub New()

        ' In every message in this group, {0} is the generator, {1} its bus and {2} its microgrid.
        ' The text shows microgrid before bus, so "{0} of {2}/{1}" reads as generator of
        ' microgrid/bus. NO_TANKS and UNOWNED are result notes, while the other entries are input
        ' warnings.
        LOGENTMGR.Prototype(ERRS.NO_TANKS) = MakePrototype(LogCategories.Error Or LogCategories.Verbose,
            "{0} of {2}/{1} does not have any assigned propane fuel tanks.",
            "A propane generator must have at least 1 fuel tank assigned.  If multiple tanks serve fuel to the generator, then there should be multiple tanks assigned.  " & Environment.NewLine & Environment.NewLine &
                "If there are truly no tanks for it, use the null propane tank but be warned that doing so may result in the generator being unusable in the analysis.",
            {"The type and name of this propane generator.",
             "The type and name of the owner of this propane generator.",
             "The type and name of the microgrid owner of this propane generator."})

        LOGENTMGR.Prototype(ERRS.NULL_TANK_ONLY) = MakePrototype(LogCategories.Error Or LogCategories.Warning,
            "{0} of {2}/{1} has only the null propane fuel tank assigned.",
            "This message is generated when the only fuel tank allowed for a propane generator is the null fuel tank.  It indicates that there is no fuel available to the generator.  If this is the intention then this warning can be ignored but be warned that the generator may be unusable in any analyses.",
            {"The type and name of this propane generator.",
             "The type and name of the owner of this propane generator.",
             "The type and name of the microgrid owner of this propane generator."})

        LOGENTMGR.Prototype(ERRS.CAN_HAVE_NULL_TANK) = MakePrototype(LogCategories.Error Or LogCategories.Warning,
            "{0} of {2}/{1} can be non-null and can be paired with the null tank.",
            "This message is generated when it is possible for a non-null propane generator to be paired with the null fuel tank.  For such configurations, no fuel will be available to the generator.  If this is the intention then this warning can be ignored but be warned that the generator may be unusable in any analyses.",
            {"The type and name of this propane generator.",
             "The type and name of the owner of this propane generator.",
             "The type and name of the microgrid owner of this propane generator."})

        ' {3} is filled with a listing of the tank IDs that were left over after resolution.
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_TANKS) = MakePrototype(LogCategories.Error Or LogCategories.Warning,
            "{0} of {2}/{1} was unable to resolve all propane tank references from the current microgrid input.  The ID(s) not found are:{3}.",
            "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved tanks is available.  Please contact the developers with this issue.  In the meantime, you will have to reassign the tanks to this generator.",
            {"The type and name of this propane generator.",
             "The type and name of the owner of this propane generator.",
             "The type and name of the microgrid owner of this propane generator.",
             "The unique identifier(s) of the tank(s) that cannot be found."})

        LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error Or LogCategories.Verbose,
            "{0} is not part of a bus or a bus design option.",
            "This can happen when a generator is created but not explicitly added to a bus or bus design option.",
            {"The type and name of the this generator."})

        ' Runs after every prototype above has been assigned.
        LOGENTMGR.AssertEntityType(GetType(PropaneGenerator))

    End Sub

    ''' <summary>
    ''' Holds identifiers for items to be resolved during input processing.
    ''' </summary>
    Private Class ResolveData

        ''' <summary>
        ''' Gets or sets the tank identifiers that are to be resolved.
        ''' </summary>
        Public Property TankIDs As System.Collections.Generic.ICollection(Of Guid)

    End Class

    ''' <summary>
    ''' Holds a reference to the driver for this device.
    ''' </summary>
    Protected WithEvents myDriver As Driver

    ''' <summary>
    ''' The fuel tanks from which this propane generator may draw.
    ''' </summary>
    Private WithEvents myTanks As UIDObservableKeyedBindingListWithUndo(Of PropaneTank)

    ''' <summary>
    ''' Gets the name of the type of this instance translated to the local language.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of PropaneGenerator)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Gets the null/missing propane generator specification that indicates the lack of a
    ''' propane generator in the analysis.
    ''' </summary>
    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullPropaneGeneratorSpec
        End Get
    End Property

    ''' <summary>
    ''' Gets all specifications that pertain to this <see cref="Generator(Of PropaneGeneratorSpec)"/>.
    ''' </summary>
    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.PropaneGeneratorSpecifications
        End Get
    End Property

#Region "Property Editor Support"

    ''' <summary>
    ''' Loads the specified property entry with updated server data if possible, otherwise
    ''' just with data stored locally.
    ''' </summary>
    ''' <param name="pe">The property entry to load.</param>
    ''' <param name="sr">
    ''' The site realization from which to pull data
    ''' (if possible - only the current stored data is pulled if <paramref name="sr"/>=<c>Nothing</c>).
    ''' Default is Nothing.
    ''' </param>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry,
                                             Optional sr As SiteRealization = Nothing)

        MyBase.LoadPropertyEntries(pe, sr)

        ' When sr is Nothing, the null-conditional chain yields Nothing, statistics are skipped,
        ' and only the entries loaded by the base class remain.
        Dim br = sr?(Microgrid)?.BusRealization(Bus)
        Dim gs = br?.PropaneGeneratorStatistics(Me)
        If gs IsNot Nothing Then
            Dim pgs = br?.PropaneGeneratorSpecification(Me)
            gs.LoadFuelBasedGeneratorStatisticsPropertyEntries(pe, Me, pgs, sr, PropertyEntry.GAL_PER_OUTAGE_STYLE, PropertyEntry.ENERGY_PER_GAL_STYLE)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Gets the complex option that directly or indirectly contains this bus entity, if any.
    ''' </summary>
    Public Overrides ReadOnly Property ComplexOption As IComplexOption
        Get
            Return FindBusEntityComplexOption(Of PropaneGenerator)(Me,
                                                                   Function(bdo) bdo.PropaneGenerators)
        End Get
    End Property

    ''' <summary>
    ''' Gets the specification that matches the current state of the device, if possible.
    ''' </summary>
    ''' <param name="fromSR">The site realization from which the chosen specification is to be extracted.</param>
    ''' <returns>The matching specification or <c>Nothing</c> if not possible.</returns>
    Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As PropaneGeneratorSpec

        ' Returns Nothing when fromSR is Nothing, or when the site realization has no entry for
        ' this bus's microgrid.
        If myBus Is Nothing Then Return Nothing
        Dim br = fromSR?(myBus.Microgrid)?.BusRealization(myBus)
        Return br?.PropaneGeneratorSpecification(Me)

    End Function

    ''' <summary>
    ''' Gets the collection of <see cref="GeneratorSpecifications"/> associated with this instance.
    ''' </summary>
    Public Overrides ReadOnly Property GeneratorSpecifications As Common.Collections.IReadOnlyList(Of GeneratorSpec)
        Get
            Return New ListBaseView(Of PropaneGeneratorSpec, GeneratorSpec)(Specifications)
        End Get
    End Property

    ''' <summary>
    ''' Gets the collection of <see cref="FossilGeneratorSpecifications"/> associated with this instance.
    ''' </summary>
    Public Overrides ReadOnly Property FossilGeneratorSpecifications As Common.Collections.IReadOnlyList(Of FossilGeneratorSpec)
        Get
            Return New ListBaseView(Of PropaneGeneratorSpec, FossilGeneratorSpec)(Specifications)
        End Get
    End Property

    ''' <summary>
    ''' Makes a technology option that describes how the technologies for
    ''' this generator may be chosen/varied.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="TMO.ModelTechnologyOption"/> that contains suboptions for each
    ''' generator configuration, or <c>Nothing</c> if the generator does not offer choices.
    ''' </returns>
    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption

        ' With zero or one specification there is nothing to choose between, so no option is made.
        ' For example, a single specification returns Nothing and the analysis treats the
        ' generator as fixed.
        If Specifications.Count < 2 Then
            Return Nothing
        Else
            Dim result = New PropaneGeneratorOption(myMicrogrid, Me)
            ' The option is conditioned before any suboptions are added to it.
            ConditionTechnologyOption(result)
            MakeAllSuboptions(result)
            Return result
        End If

    End Function

    ''' <summary>
    ''' Installs this propane generator into the specified bus.
    ''' </summary>
    ''' <param name="into">The bus into which this propane generator is to be installed.</param>
    ''' <param name="undos">An optional undo pack to encapsulate any changes in state.</param>
    Public Overrides Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)
        InstallBusEntity(Of PropaneGenerator)(Me, into, Function(b) b.PropaneGenerators, undos)
    End Sub

    ''' <summary>
    ''' Installs this propane generator into the specified microgrid so that the
    ''' generator is available within the microgrid.
    ''' </summary>
    ''' <param name="into">The microgrid into which this propane generator is to be installed.</param>
    ''' <param name="undos">An optional undo pack to encapsulate any changes in state.</param>
    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        InstallBusEntity(Me, into, "Propane Generator", undos)
    End Sub

    ''' <summary>
    ''' Installs this propane generator into the specified site so that the
    ''' generator is available within the site.
    ''' </summary>
    ''' <param name="into">The site into which this propane generator is to be installed.</param>
    ''' <param name="undos">An optional undo pack to encapsulate any changes in state.</param>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Propane Generator", undos)
    End Sub

    ''' <summary>
    ''' Gets the fuel tanks from which this propane generator may draw.
    ''' </summary>
    ''' <value>From which fuel may be drawn by this generator.</value>
    <Description("The fuel tanks from which this propane generator draws.")>
    Public ReadOnly Property Tanks As IKeyedCollectionWithUndo(Of Guid, PropaneTank)
        Get
            ' This returns the generator's own tank list, not a snapshot. Edits made through it go
            ' through the undo-aware collection and raise the tank events above.
            Return myTanks
        End Get
    End Property

    ''' <summary>
    ''' Obtains a string that describes the <see cref="Tanks"/> property to
    ''' the user.
    ''' <seealso cref="DescriptionAttribute"/>
    ''' </summary>
    ''' <value>A non-empty string.</value>
    Public Shared ReadOnly Property TanksDescription() As String
        Get
            Return GetDisplayValue(GetType(PropaneGenerator), NameOf(Tanks))
        End Get
    End Property

    ''' <summary>
    ''' Verifies that all tanks are provided to this propane generator.
    ''' </summary>
    ''' <param name="errLog">Current error log.</param>
    ''' <returns>An error log; the supplied <paramref name="errLog"/> or, if 
    ''' <paramref name="errLog"></paramref> is Nothing, a default log.</returns>
    Public Overridable Function CheckHasTanks(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        If myTanks.Count = 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NO_TANKS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
                                 FirstCharUpper(myBus.GetTypeAndIDString),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString))
        End If

        ' Generators that are themselves null get no null-tank warnings. With an empty tank list,
        ' both CheckForNullTankScenario and CanOnlyHaveNullTanks return True, so the null-tank
        ' checks only run when at least one tank is assigned.
        If myTanks.Count > 0 AndAlso CheckForNullTankScenario() AndAlso Not IsNull Then
            If CanOnlyHaveNullTanks Then
                LOGENTMGR.AddEntryIf(ERRS.NULL_TANK_ONLY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
                                     FirstCharUpper(myBus.GetTypeAndIDString),
                                     FirstCharUpper(myMicrogrid.GetTypeAndIDString))
            ElseIf Not IsInComplexOption Then
                LOGENTMGR.AddEntryIf(ERRS.CAN_HAVE_NULL_TANK, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
                                     FirstCharUpper(myBus.GetTypeAndIDString),
                                     FirstCharUpper(myMicrogrid.GetTypeAndIDString))
            End If
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Checks whether this generator is owned.
    ''' </summary>
    ''' <param name="errLog">Current error log. Default is Nothing.</param>
    ''' <returns><paramref name="errLog"/>, or a new log if it is Nothing.</returns>
    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        ' Generators inside a complex option are owned by that option, so they are never reported
        ' as unowned, even without a bus.
        If IsInComplexOption Then
            Return errLog
        End If

        ' Having Bus set is not enough to count as owned. The bus's propane generator collection
        ' must actually contain this generator's GUID.
        If Bus IsNot Nothing AndAlso Bus.PropaneGenerators.ContainsKey(GUID) Then
            Return errLog
        Else
            LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
            Return errLog
        End If

    End Function

    ''' <summary>
    ''' Verifies that required inputs are available to
    ''' use of this propane generator.
    ''' </summary>
    ''' <param name="errLog">Current error log. Default is Nothing.</param>
    ''' <returns><paramref name="errLog"/>, or a new log if it is Nothing.</returns>
    ''' <seealso cref="CheckHasTanks"/>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' Base usability checks run first, and the tank checks then append to the same log.
        Return CheckHasTanks(MyBase.VerifyUsability(errLog))
    End Function

    ''' <summary>
    ''' Gets the entry prototypes for possible log results for 
    ''' current type.
    ''' <seealso cref="Entity.GetEntryPrototypes"/>
    ''' </summary>
    ''' <param name="into">As a side-effect, will hold the prototypes for the object 
    ''' upon return.</param>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))

        ' Base prototypes come first in the list, followed by this type's prototypes.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)

    End Sub

    ''' <summary>
    ''' Registers all log entries in the specified registry.
    ''' </summary>
    ''' <param name="reg">The registry in which to register.</param>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

        ' Base generator entries are registered before this type's entries. Since this method
        ' shadows rather than overrides, only callers that go through PropaneGenerator register
        ' the propane-specific entries.
        Generator(Of PropaneGeneratorSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)

    End Sub

    ''' <summary>
    ''' Makes a copy of this entity.
    ''' </summary>
    ''' <param name="copyUID">If set to <c>True</c>, specifies that the copy's 
    ''' <see cref="Identified.GUID"/> should equal the original's upon return.
    ''' <para>If False, a new GUID is generated for the copy.</para>
    ''' </param>
    ''' <returns>The copy</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New PropaneGenerator(Me, copyUID)
    End Function

    ''' <summary>
    ''' Makes a copy of this generator that is owned by the specified bus.
    ''' </summary>
    ''' <param name="forBus">The bus that will own the copy.</param>
    ''' <param name="copyUID">
    ''' If <c>False</c>, specifies that the copy is to have a new globally unique identifier (UID);
    ''' otherwise the UID of this object is set to the copy.
    ''' Default is False.</param>
    ''' <returns>The copy.</returns>
    Public Overrides Overloads Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
        Return New PropaneGenerator(Me, forBus, copyUID)
    End Function

    ''' <summary>
    ''' Compares this propane generator to the supplied one.
    ''' </summary>
    ''' <param name="obj">The object to compare.</param>
    ''' <returns><c>True</c> if the two object are considered equal, <c>False</c> if not.</returns>
    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Me Then
            Return True
        End If

        Dim other = TryCast(obj, PropaneGenerator)

        ' This uses the value-based = operator defined below, not reference identity. Two distinct
        ' generators with equal inputs and equal-valued tanks are therefore Equal.
        Return Not other Is Nothing AndAlso Me = other

    End Function

    ''' <summary>
    ''' Compares this propane generator to the supplied one.
    ''' </summary>
    ''' <param name="other">The other entity with which to compare</param>
    ''' <param name="idMap">Provides mapping between current object IDs and
    ''' those of <paramref name="other"/>.</param>
    ''' <returns><c>True</c> if the two object are considered equal, <c>False</c> if not.</returns>
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

        If other Is Me Then
            Return True
        End If

        Dim pgOther = TryCast(other, PropaneGenerator)
        If pgOther Is Nothing Then
            Return False
        End If

        If Not MyBase.Equals(other, idMap) Then
            Return False
        End If

        ' Tanks are matched through idMap, so tanks in the other generator may have different
        ' GUIDs as long as the map pairs them.
        If Not Common.Entities.UtilFuncs.ItemListEquality(pgOther.myTanks, myTanks, idMap, True) Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Compares this generator to the supplied object based on property values,
    ''' not object identity.
    ''' </summary>
    ''' <param name="other">The object to which this object is compared.</param>
    ''' <returns><c>True</c> if the second object has the same values for the <see cref="Entity.Name"/>
    ''' property and all other property values defined as inputs in this and <paramref name="other"/>,
    ''' <c>False</c> if not.
    ''' </returns>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        If other Is Me Then
            Return True
        End If

        Dim pgOther = TryCast(other, PropaneGenerator)
        If pgOther Is Nothing Then
            Return False
        End If

        If Not MyBase.NonGUIDEquals(other) Then
            Return False
        End If

        ' Tanks are compared by property values, ignoring their GUIDs, just as the generator
        ' itself is.
        If Not Common.Collections.UtilFuncs.ItemListEquality(pgOther.myTanks, myTanks, IUniquelyIdentified.NonGUIDComparer(Of PropaneTank).INSTANCE) Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Determines whether two components are equal.
    ''' </summary>
    ''' <param name="o1">The first component.</param>
    ''' <param name="o2">The second component.</param>
    ''' <returns><c>True</c> if the two components are equal, <c>False</c> if not.</returns>
    Public Overloads Shared Operator =(o1 As PropaneGenerator, o2 As PropaneGenerator) As Boolean

        ' Both operands are cast to the base type so that the base class operator is chosen.
        ' Without the casts, this line would call this same operator again and recurse without
        ' end.
        If Not CType(o1, FossilGenerator(Of PropaneGeneratorSpec)) = CType(o2, FossilGenerator(Of PropaneGeneratorSpec)) Then
            Return False
        End If

        ' Tanks are compared by their property values through the non-GUID comparer, so copies of
        ' the same tanks with new GUIDs still compare equal.
        If Not Common.Collections.UtilFuncs.ItemListEquality(o1.myTanks, o2.myTanks, IUniquelyIdentified.NonGUIDComparer(Of PropaneTank).INSTANCE) Then
            Return False
        End If

        Return True

    End Operator

    ''' <summary>
    ''' Determines whether two components are not equal.
    ''' </summary>
    ''' <param name="o1">The first component.</param>
    ''' <param name="o2">The second component.</param>
    ''' <returns><c>True</c> if the two components are not equal, <c>False</c> if so.</returns>
    Public Overloads Shared Operator <>(o1 As PropaneGenerator, o2 As PropaneGenerator) As Boolean
        Return Not o1 = o2
    End Operator

    ''' <summary>
    ''' Serializes this object into the provided archive node.
    ''' </summary>
    ''' <param name="typeTag">Object to use as the type tag for this object's node.</param>
    ''' <param name="into">The node into which this object is to be serialized.</param>
    ''' <param name="forAppVersion">The entity version for which this serialization is being done.</param>
    ''' <param name="errLog">Holds a log to which any errors are to be logged.</param>
    ''' <returns><paramref name="errLog"></paramref>, or a new log if is Nothing and errors need to be logged.</returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                        forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        ' Base class data is written first, and the tank IDs are added to the same node.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The tag is written only when there is at least one tank. A generator with no tanks reads
        ' back with no tank IDs.
        If Not IsNullOrEmpty(Of PropaneTank)(myTanks) Then
            into.AddObject(TANK_IDS_TAG, ExtractUIDs(Of PropaneTank)(myTanks, True))
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' The tag for writing the tank IDs to the archive.
    ''' </summary>
    Private Const TANK_IDS_TAG As String = "TankIDs"

    ''' <summary>
    ''' Deserializes data from the specified archive node into this entity.
    ''' </summary>
    ''' <param name="typeTag">Object used as the type tag that identifies this object in its parent.</param>
    ''' <param name="from">The archive node from which this entity is to be populated.</param>
    ''' <param name="forAppVersion">The archive version for which this deserialization is being done.</param>
    ''' <param name="errLog">Holds a log to which any errors are to be logged.</param>
    ''' <returns><paramref name="errLog"></paramref>, or a new log if is Nothing and errors need to be logged.</returns>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                          forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        ' Base class data is read first. Tank objects are not created here; only their IDs are
        ' kept until ResolveAllReferences runs.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' A new ResolveData is created on every load, even when the archive holds no tank tag. In
        ' that case TankIDs is expected to be Nothing, which VerifyAllReferencesResolved accepts
        ' without logging.
        _resDat = New ResolveData
        _resDat.TankIDs = ExtractIDList(from, TANK_IDS_TAG, StringID, Nothing, "Propane Tank IDs")

        Return errLog

    End Function

    ''' <summary>
    ''' Resolves all references in this entity to other entities in the complete data model.
    ''' <seealso cref="VerifyAllReferencesResolved"/>
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        ResolveSpecificationReferences(Driver.INSTANCE.PropaneGeneratorSpecifications)

        ' _resDat is set only by Deserialize, or by the copy constructor when copying tanks across
        ' microgrids. In every other case there is nothing to resolve.
        If _resDat IsNot Nothing Then
            ' The microgrid's own tanks are searched first. Whatever IDs are still left in TankIDs
            ' afterwards are treated as unresolved, both by the design-option search below and by
            ' VerifyAllReferencesResolved.
            ResolveEntities(Of PropaneTank, System.Collections.Generic.ICollection(Of Guid))(_resDat.TankIDs,
                                                                  myMicrogrid.PropaneTanks, myTanks, Function(id) myMicrogrid.ResolveID(id))

            ' Design options are searched only for IDs the microgrid itself did not resolve.
            If Not IsNullOrEmpty(_resDat.TankIDs) Then
                For Each mgdo In myMicrogrid.DesignOptions
                    ResolveEntities(Of PropaneTank, System.Collections.Generic.ICollection(Of Guid))(_resDat.TankIDs,
                                                                          mgdo.PropaneTanks, myTanks, Function(id) mgdo.ResolveID(id))
                    ' The search stops as soon as no IDs remain, so later design options are never
                    ' searched needlessly.
                    If IsNullOrEmpty(_resDat.TankIDs) Then
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Verifies that all references in this entity to other entities
    ''' in the complete data model are resolved.
    ''' <seealso cref="ResolveAllReferences"/>
    ''' </summary>
    ''' <param name="errLog">Holds any errors.</param>
    ''' <returns><paramref name="errLog"></paramref>, or a new log if is Nothing and errors need to be logged.</returns>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log

        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If _resDat Is Nothing Then
            Return errLog
        End If

        ' Any IDs left over after ResolveAllReferences end up here. An empty or Nothing list means
        ' every tank was found.
        If _resDat.TankIDs IsNot Nothing AndAlso _resDat.TankIDs.Count > 0 Then
            LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TANKS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
                                 FirstCharUpper(myBus.GetTypeAndIDString),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString), MakeListing(_resDat.TankIDs, True, 1))
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Raises <see cref="IModifyablePropertyContainer.PropertyChanged"/> when the
    ''' Tanks have changed.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="args">Arguments for the event.</param>
    Private Sub me_AddedItem(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles Me.AddedTank
        ' PropertyChanged for Tanks is raised only on add and remove. Moving a tank within the
        ' list raises nothing here.
        RaisePropertyChanged(NameOf(Tanks))
    End Sub

    ''' <summary>
    ''' Raises <see cref="IModifyablePropertyContainer.PropertyChanged"/> when the
    ''' Tanks have changed.
    ''' </summary>
    ''' <param name="sender">The sender</param>
    ''' <param name="args">Arguments for the event.</param>
    Private Sub me_RemovedItem(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles Me.RemovedTank
        RaisePropertyChanged(NameOf(Tanks))
    End Sub

    ''' <summary>
    ''' Determines if the only tanks for this generator are the null tank.
    ''' </summary>
    ''' <value><c>True</c> if the only tank for this generator can be the null tank;
    '''  <c>False</c> otherwise.</value>
    Private ReadOnly Property CanOnlyHaveNullTanks As Boolean
        Get
            ' Returns True for an empty list, as well as for a list holding only null tanks.
            For Each t In myTanks
                If Not t.IsNull Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Determines if the null tank is allowed for 
    ''' this generator.
    ''' </summary>
    Private Function CheckForNullTankScenario() As Boolean
        ' Returns True for an empty list, as well as for a list in which every tank can be null.
        For Each t In myTanks
            If Not t.CanBeNull Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Creates propane tanks when requested by the consuming collection.
    ''' </summary>
    ''' <returns>A propane tank</returns>
    Private Function OnCreatePropaneTank() As PropaneTank
        ' The tied collection calls this factory when asked to create a new item. Throwing here
        ' means tanks can only be added as existing tanks taken from the microgrid.
        Throw New ApplicationError(
            "Propane tanks cannot be created by the PropaneGenerator class.  The class can only reference existing tanks.")
    End Function

    ''' <summary>
    ''' Sets up all collections. 
    ''' </summary>
    Private Sub TieAllCollections()

        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, myTanks, NameOf(Tanks), "Tank",
                                       Function() OnCreatePropaneTank())

    End Sub

    ''' <summary>
    ''' Listens for the <see cref="Driver.RemovedPropaneGeneratorSpecification"/> event, then
    ''' removes the corresponding specification from the specifications collection.
    ''' </summary>
    ''' <param name="sender">As for the event being handled.</param>
    ''' <param name="args">As for the event being handled.</param>
    Private Sub myDriver_RemovedPropaneGeneratorSpec(sender As Driver, args As ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec)) Handles myDriver.RemovedPropaneGeneratorSpecification
        ' The specification is removed from this generator under the same undo pack as the
        ' driver-level removal, so a single undo restores both.
        Specifications.Remove(args.Item, args.UndoPack)

        ' A generator must not keep a baseline that no longer exists in the driver, so the
        ' baseline falls back to the null specification. This change also goes into the same undo
        ' pack.
        If args.Item Is BaselineSpecification Then
            BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullPropaneGeneratorSpec
        End If
    End Sub

    ''' <summary>
    ''' Listens for the <see cref="Microgrid.RemovedPropaneTank"/> event, then removes
    ''' the corresponding tank from the tanks collection.
    ''' </summary>
    ''' <param name="sender">As for the event being handled.</param>
    ''' <param name="args">As for the event being handled.</param>
    Private Sub myMicrogrid_RemovedpropaneTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.RemovedPropaneTank
        ' The removal uses the undo pack of the microgrid's removal, so undoing that removal
        ' restores this generator's tank reference as well.
        myTanks.Remove(args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Adds suboptions for all specifications
    ''' </summary>
    ''' <param name="into">The option into which the suboptions are to be added.</param>
    Private Sub MakeAllSuboptions(into As PropaneGeneratorOption)
        If into Is Nothing Then
            Return
        End If
        For Each spec In Specifications
            MakeSuboption(spec, into)
        Next
    End Sub

    ''' <summary>
    ''' Makes a suboption for the specified specification.
    ''' </summary>
    ''' <param name="forSpec">The specification.</param>
    ''' <param name="into">The provider into which the suboption is to be added.</param>
    ''' <remarks>No action is taken if <paramref name="into"/> is <c>Nothing</c>.</remarks>
    Private Sub MakeSuboption(forSpec As PropaneGeneratorSpec, into As PropaneGeneratorOption)
        If into Is Nothing Then
            Return
        End If
        into.ModelSuboptions.Add(New PropaneGeneratorSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

    ''' <summary>
    ''' Constructs this propane generator.
    ''' </summary>
    ''' <param name="forMG">The microgrid that owns this propane generator.</param>
    Public Sub New(forMG As Microgrid)

        MyBase.New(forMG)
        myDriver = Driver.INSTANCE
        ' The tank list must exist before TieAllCollections runs, because tying hooks into this
        ' instance. Every new generator starts with the null specification as its baseline.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, SortType.Ascending)
        TieAllCollections()
        BaselineSpecification = Driver.INSTANCE.NullPropaneGeneratorSpec

    End Sub

    ''' <summary>
    ''' Constructs this propane generator.
    ''' </summary>
    ''' <param name="b">The bus that owns this propane generator.</param>
    Public Sub New(b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' Constructs this propane generator.
    ''' </summary>
    ''' <param name="b">The bus that owns this propane generator.</param>
    ''' <param name="name">The nickname for this generator.</param>
    Public Sub New(b As Bus, name As String)

        MyBase.New(b, name)
        myDriver = Driver.INSTANCE
        ' Same setup order as the microgrid constructor: create the list, tie it, then set the
        ' null baseline.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, SortType.Ascending)
        TieAllCollections()
        BaselineSpecification = Driver.INSTANCE.NullPropaneGeneratorSpec

    End Sub

    ''' <summary>
    ''' Constructs this generator as a copy of the argument.
    ''' </summary>
    ''' <param name="copy">The object which is copied into this object.</param>
    ''' <param name="copyUID">
    ''' If <c>False</c>, specifies that the copy is to have a new globally unique identifier (UID);
    ''' otherwise the UID of this object is set to the copy.
    ''' Default is False.</param>
    Public Sub New(copy As PropaneGenerator, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Constructs this generator as a copy of the argument, but owned by
    ''' a different bus.
    ''' </summary>
    ''' <param name="copy">The object which is copied into this object.</param>
    ''' <param name="b">The bus that will own this generator</param>
    ''' <param name="copyUID">
    ''' If <c>False</c>, specifies that the copy is to have a new globally unique identifier (UID);
    ''' otherwise the UID of this object is set to the copy.
    ''' Default is False.</param>
    Public Sub New(copy As PropaneGenerator, b As Bus, Optional copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)
        myDriver = Driver.INSTANCE
        ' The list is created and tied before tanks are copied into it, so the copy goes through
        ' the tied collection.
        myTanks = New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, SortType.Ascending)
        TieAllCollections()

        ' When the copy stays in the same microgrid, it references the very same tank instances.
        ' When it moves to a different microgrid, the tanks cannot be shared. Only their IDs are
        ' kept, and ResolveAllReferences looks them up in the new microgrid. Until then the copy's
        ' tank list is empty.
        If copy.Microgrid Is myMicrogrid Then
            Common.Collections.UtilFuncs.CopyTo(copy.myTanks, myTanks)
        Else
            ' Save tank data when we copy to a different microgrid for later resolution.
            If copy.myTanks.Count > 0 Then
                ' Skipped when the source has no tanks, which leaves _resDat as Nothing so that
                ' resolution and verification do nothing for tanks.
                _resDat = New ResolveData() With {
                        .TankIDs = ExtractUIDs(Of PropaneTank)(copy.myTanks, True)}
            End If
        End If

    End Sub

    ''' <summary>
    ''' Holds the resolution to-do list data.
    ''' </summary>
    Private _resDat As ResolveData = Nothing

End Class
