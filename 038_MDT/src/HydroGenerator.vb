Imports System.ComponentModel
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Imports DRANONO
<TypeName("hydro generator")>
Public Class HydroGenerator
    Inherits RenewableGenerator(Of HydroGeneratorSpec)

#Region "Events"

    'HYDRO RESOURCE
    Public Event ChangingHydroResource As EventHandler(Of HydroGenerator, ModifyingValueEventArgs(Of HydroResource))
    Public Event AfterChangingHydroResource As EventHandler(Of HydroGenerator, ModifyingValueEventArgs(Of HydroResource))
    Public Event ChangedHydroResource As EventHandler(Of HydroGenerator, ModifiedValueWithUndoEventArgs(Of HydroResource))
    Public Event ChangeHydroResourceCanceled As EventHandler(Of HydroGenerator, ModifyValueCanceledEventArgs(Of HydroResource))

#End Region 'Events

#Region "Fields & Auto-Properties"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless HydroResource property and not the indexed
    ''' overload that takes an undo pack. Renaming the property makes this Nothing.
    ''' </summary>
    Private Shared ReadOnly HYDRO_RESOURCE_PROP As PropertyInfo = GetType(HydroGenerator).GetProperty("HydroResource", Type.EmptyTypes)
    ''' <summary>Log Entries for the <see cref="HydroGenerator">HydroGenerator</see> class.</summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(HydroGenerator), False)

    ''' <summary>
    ''' This is the archive key for the resource ID. Changing it stops saved files from loading
    ''' their resource.
    ''' </summary>
    Const HYDRO_REC_ID_TAG As String = "HydroResourceID"

    ''' <summary>
    ''' WithEvents makes the Handles clause below subscribe to the driver singleton.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region 'Fields & Auto-Properties

#Region "Properties"

    Public Overrides ReadOnly Property TypeName() As String
        Get
            ' Return that generic type display name for this
            Return Util.UtilFuncs.GetTypeName(Of HydroGenerator)(Me, "Name")
        End Get
    End Property

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' Now the Hydro Resource
        pe.AddSubProperty("Hydro Resource", DirectCast(Me.HydroResource, BasicStringIdentified)?.ToString( ), "Basic Properties", "", Nothing, Nothing, Nothing)

        ' Statistics for our bus
        Dim busReal As BusRealization = sr?(Microgrid)?.BusRealization(Bus)

        ' Next our noops
        Dim noopStats As RenewableGeneratorStatistics = busReal?.HydroGeneratorStatistics(Me)
        ' Statistics exist only when a site realization was passed and it realized our bus.
        ' Otherwise nothing past the resource is listed.
        If (noopStats IsNot Nothing) Then

            ' Next our noop data if this was an active sr
            Dim noopSpec As HydroGeneratorSpec = busReal?.HydroGeneratorSpecification(Me)
            noopStats.LoadRenewableGeneratorStatisticsPropertyEntries(pe, Me, noopSpec, sr)

        End If
    End Sub

#Region "All Specification(s) & Option(s) Properties"

    Public Overrides ReadOnly Property NullSpecification() As Specification
        Get
            ' We're done, return the generic
            Return Driver.INSTANCE.NullHydroGeneratorSpec
        End Get
    End Property

    Public Overrides ReadOnly Property AllSpecifications() As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.HydroGeneratorSpecifications
        End Get
    End Property

    Public Overrides ReadOnly Property ComplexOption() As IComplexOption
        Get
            ' Looks for this generator among the hydro generators of each bus design option.
            Return UtilFuncs.FindBusEntityComplexOption(Me, Function(bdo As BusDesignOption) bdo.HydroGenerators)
        End Get
    End Property

    Public Overrides Function GetChosenSpecification(ByVal fromSR As SiteRealization) As HydroGeneratorSpec
        ' Returns Nothing when no realization is given or our microgrid or bus was not realized in
        ' it.
        If myBus Is Nothing Then Return Nothing
        Dim from As BusRealization = fromSR?(myBus.Microgrid)?.BusRealization(myBus)
        Return from?.HydroGeneratorSpecification(Me)
    End Function

#End Region 'All Specification(s) & Option(s) Properties

    Public Overrides ReadOnly Property GeneratorSpecifications() As Common.Collections.IReadOnlyList(Of GeneratorSpec)
        Get
            ' A typed view over the same list, so changes to Specifications show through it.
            Return New ListBaseView(Of HydroGeneratorSpec, GeneratorSpec)(Specifications)
        End Get
    End Property

    Public Overrides ReadOnly Property RenewableGeneratorSpecifications() As Common.Collections.IReadOnlyList(Of RenewableGeneratorSpec)
        Get
            Return New ListBaseView(Of HydroGeneratorSpec, RenewableGeneratorSpec)(Specifications)
        End Get
    End Property

    Private _hydroResource As HydroResource
    <EventAffiliatedValue()>
    <Description("A reference to the hydro resource defined for the Site that applies to this generator.")>
    Public Property HydroResource() As HydroResource
        Get
            Return _hydroResource
        End Get
        Set(value As HydroResource)
            ' Plain assignment still goes through the undo machinery with a fresh pack. Callers
            ' that need several edits undone together use the overload below.
            HydroResource(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property HydroResource(ByVal undos As IUndoPack) As HydroResource
        Set(ByVal value As HydroResource)
            UndoManager.ExecuteUndoablePropertyChange(Me, "HydroResource", _hydroResource, value,
                                                      ChangingHydroResourceEvent, AfterChangingHydroResourceEvent,
                                                      ChangedHydroResourceEvent, ChangeHydroResourceCanceledEvent,
                                                      AddressOf MyBase.RaisePropertyChanged, HYDRO_RESOURCE_PROP,
                                                      "hydro resource change",
                                                      Entities.UtilFuncs.BuildChangeDescription(Of HydroResource)("Hydro Resource", Me, _hydroResource, value),
                                                      undos, Nothing, True)
        End Set
    End Property
    Public Shared ReadOnly Property HydroResourceDescription() As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(HydroGenerator), "HydroResource")
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' Need at least two options
        If Specifications.Count < 2 Then Return Nothing

        ' OK, do it, make option
        Dim retval As New HydroGeneratorOption(myMicrogrid, Me)

        ' Now set the conditioner
        ConditionTechnologyOption(retval)

        ' Now the suboptions
        MakeAllSuboptions(retval)

        ' Done, return 
        Return retval
    End Function

#Region "Log Entries"


    ''' <summary>
    ''' Each value keys a prototype set in the shared constructor. A new value needs a matching
    ''' prototype there.
    ''' </summary>
    Private Enum ERRS
        NO_HYDRO_RESOURCE
        UNRESOLVED_RESOURCE
        UNOWNED
    End Enum


    ''' <summary>
    ''' The bus may be unset, which gives an empty owner string. myMicrogrid is dereferenced without
    ''' a check, so it must be set.
    ''' </summary>
    Public Overridable Function CheckHasHydroResource(Optional ByVal errLog As Log = Nothing) As Log
        ' Validate the log
        ValidateLog(errLog)

        ' Do it
        If (_hydroResource Is Nothing) Then _
            LOGENTMGR.AddEntryIf(HydroGenerator.ERRS.NO_HYDRO_RESOURCE, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString( )),
                                 FirstCharUpper(If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString( ))),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString( )))

        ' Done
        Return errLog
    End Function

    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ' Validate the log
        ValidateLog(errLog)

        ' Make sure we are part of either a bus or a bus design option
        If (IsInComplexOption) Then Return errLog
        ' Being in a complex option or being keyed by our GUID in the bus's hydro generators
        ' counts as owned. Anything else is logged as UNOWNED.
        If ((Bus IsNot Nothing) AndAlso (Bus.HydroGenerators.ContainsKey(GUID))) Then Return errLog

        ' This means that nothing owns us
        LOGENTMGR.AddEntryIf(HydroGenerator.ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString( )))

        ' Done
        Return errLog
    End Function

    ''' <summary>
    ''' Base checks run first. Our resource check appends to the same log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' Do the base verification
        errLog = MyBase.VerifyUsability(errLog)

        ' We have to have the hydro resource
        CheckHasHydroResource(errLog)

        ' Done
        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' Do the base first
        MyBase.GetEntryPrototypes(into)

        ' Add the rest
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Register the declaring class
        Generator(Of HydroGeneratorSpec).RegisterAllLogEntries(reg)
        ' The base generator entries are registered before ours.
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'Log Entries

    ''' <summary>
    ''' <para>Installs this instance into the specified bus.</para>
    ''' </summary>
    ''' <param name="into">The installation point.</param>
    ''' <param name="undos">The collection with  which to register undo/redo operations.</param>
    Public Overrides Sub Install(ByVal into As Bus, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        ' Run the appropriate installation routine
        UtilFuncs.InstallBusEntity(Of HydroGenerator)(Me, into, Function(b As Bus) b.HydroGenerators, undos)
    End Sub

    ''' <summary>
    ''' <para>Installs this instance into the specified microgrid.</para>
    ''' </summary>
    ''' <param name="into">The installation point.</param>
    ''' <param name="undos">The collection with  which to register undo/redo operations.</param>
    Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        ' Run the appropriate installation routine
        UtilFuncs.InstallBusEntity(Me, into, "Hydro Generator", undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        ' Run the appropriate installation routine
        UtilFuncs.InstallMicrogridEntity(Me, into, "Hydro Generator", undos)
    End Sub

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Just return a new on
        Return New HydroGenerator(Me, copyUID)
    End Function

    Public Overrides Overloads Function Clone(ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity
        ' Just return a new on
        Return New HydroGenerator(Me, forBus, copyUID)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Object equality
        If (obj Is Me) Then Return True

        ' Cast and see
        Dim retval As HydroGenerator = TryCast(obj, HydroGenerator)

        ' Value equality here is the GUID-based operator, not reference equality.
        Return ((retval IsNot Nothing) AndAlso (Me = retval))
    End Function

    Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        ' Object equality
        If (CObj(other) Is Me) Then Return True

        ' Cast and see
        Dim tOther As HydroGenerator = TryCast(other, HydroGenerator)
        If (tOther Is Nothing) Then Return False

        ' Do the base class
        If Not (MyBase.Equals(other, idMap)) Then Return False

        ' Now do ours
        Return Common.Entities.UtilFuncs.EqualsMaybeNull(Of HydroResource, HydroResource)(_hydroResource, tOther._hydroResource, idMap)
    End Function
    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        ' Object equality
        If (other Is Me) Then Return True

        ' Cast and see
        Dim tOther As HydroGenerator = TryCast(other, HydroGenerator)
        If (tOther Is Nothing) Then Return False

        ' Do the base class
        If Not (MyBase.NonGUIDEquals(other)) Then Return False

        ' Now do ours
        Return NonGUIDEqualsMaybeNull(Of HydroResource, HydroResource)(_hydroResource, tOther._hydroResource)
    End Function

    ''' <summary>
    ''' Resources are compared by GUID only. Equals with an ID map translates GUIDs between models,
    ''' and NonGUIDEquals ignores them.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As HydroGenerator, ByVal o2 As HydroGenerator) As Boolean
        ' Equal generators
        If Not (DirectCast(o1, Generator(Of HydroGeneratorSpec)) = DirectCast(o2, Generator(Of HydroGeneratorSpec))) Then Return False

        ' Equal resources
        Return GUIDEqualsMaybeNull(Of HydroResource, HydroResource)(o1._hydroResource, o2._hydroResource)
    End Operator
    Public Shared Operator <>(ByVal o1 As HydroGenerator, ByVal o2 As HydroGenerator) As Boolean
        Return (Not (o1 = o2))
    End Operator

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Common.Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Do our base
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Serialize our resource
        into.AddGuid(HYDRO_REC_ID_TAG, If(_hydroResource Is Nothing, Guid.Empty, _hydroResource.GUID))

        ' Done
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Do our base
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Set up our resolution
        _resDat = New ResolveData With
            {
                .HydroResourceID = Serialization.UtilFuncs.ExtractGuid(from, HYDRO_REC_ID_TAG, Guid.Empty,
                                                                       errLog, Me.StringID, "Unassigned Hydro Resource")
            }

        ' Done
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        ' Do the base class
        MyBase.ResolveAllReferences()

        ' Resolve all our references
        ResolveSpecificationReferences(Driver.INSTANCE.HydroGeneratorSpecifications)

        ' Resolve our hydro resource reference
        If (_resDat IsNot Nothing) AndAlso (mySite IsNot Nothing) Then
            ' The stored ID is mapped through the site first, so an ID from a file or a copy finds
            ' the site's current resource. A miss leaves the ID non-empty for
            ' VerifyAllReferencesResolved to report.
            Dim realID As Guid = mySite.ResolveID(_resDat.HydroResourceID)

            ' Try to set our property
            If (mySite.HydroResources.TryGetItem(realID, _hydroResource)) Then _resDat.HydroResourceID = Guid.Empty

            ' If we have free-up and fully resolved everything the release the resolution data
            If (_resDat.HydroResourceID = Guid.Empty) Then _resDat = Nothing
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        ' Do the base class
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' If we don't have them, done (we didn't initialize)
        If (_resDat Is Nothing) Then Return errLog

        ' Verify our hydro resource
        If (_resDat.HydroResourceID <> Guid.Empty) Then _
            LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString( )),
                                 FirstCharUpper(If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString( ))), FirstCharUpper(myMicrogrid.GetTypeAndIDString( )),
                                 _resDat.HydroResourceID.ToString( ))

        ' Done
        Return errLog
    End Function

#End Region 'Methods

#Region "Event Handlers"

    Private Sub myDriver_RemovedHydroGeneratorSpecification(ByVal sender As Driver,
                                                            ByVal args As ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec)) _
        Handles myDriver.RemovedHydroGeneratorSpecification
        ' Remove the deleted spec
        Specifications.Remove(args.Item, args.UndoPack)

        ' Now the baseline spec
        If (args.Item Is BaselineSpecification) Then BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullHydroGeneratorSpec
    End Sub

    Private Sub mySite_RemovedHydroResource(ByVal sender As Site, ByVal args As ModifiedListWithUndoEventArgs(Of HydroResource)) _
        Handles mySite.RemovedHydroResource
        ' Only the generator whose resource matches the removed one by GUID reacts. It clears the
        ' resource through the removal's undo pack, so undoing the removal restores the assignment
        ' too. The null check keeps GUIDEquals from comparing against Nothing.
        If ((_hydroResource IsNot Nothing) AndAlso (args.Item.GUIDEquals(_hydroResource))) Then HydroResource(args.UndoPack) = Nothing
    End Sub

    Private Sub MakeAllSuboptions(ByVal into As HydroGeneratorOption)
        ' Check our input
        If (into Is Nothing) Then Return

        ' Add them all
        For Each spec As HydroGeneratorSpec In Specifications
            ' One suboption for every spec in the list, in list order.
            MakeSuboption(spec, into)
        Next
    End Sub

    Private Sub MakeSuboption(ByVal forSpec As HydroGeneratorSpec, ByVal into As HydroGeneratorOption)
        ' Check our input
        If (into Is Nothing) Then Return

        ' Make it
        into.ModelSuboptions.Add(New HydroGeneratorSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

#End Region 'Event Handlers

#Region "ResolveData"

    ''' <summary>
    ''' Set by Deserialize and the copy constructor, and cleared once the resource resolves.
    ''' </summary>
    Private _resDat As ResolveData = Nothing

    Private Class ResolveData

        Public Property HydroResourceID As Guid

    End Class 'ResolveData

#End Region 'ResolveData

#Region "Construction"

    ''' <summary>
    ''' Prototypes are registered once, before any entry can be added. Arguments go {0} this
    ''' generator, {1} the bus, {2} the microgrid, so messages print the microgrid before the bus.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_HYDRO_RESOURCE) =
            MakePrototype(LogCategories.Error Or LogCategories.Error,
                          "{0} of {2}/{1} does not have an assigned hydro resource.",
                          "A hydro generator must have 1 hydro resource assigned.",
                          New String() {"The type and name of this hydro generator.",
                                        "The type and name of the owner of this hydro generator.",
                                        "The type and name of the microgrid owner of this hydro generator."})
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_RESOURCE) =
            MakePrototype(LogCategories.Error,
                          "{0} of {2}/{1} was unable to resolve the hydro resource references from the current site input.  The ID not found is {3}.",
                          "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved hydro resource is available.  Please contact the developers with this issue.  In the meantime, you will have to reassign the resource to this generator.",
                          New String() {"The type and name of this hydro generator.",
                                        "The type and name of the owner of this hydro generator.",
                                        "The type and name of the microgrid owner of this hydro generator.",
                                        "The unique identifier of the hydro resource that cannot be found."})
        LOGENTMGR.Prototype(ERRS.UNOWNED) =
            MakePrototype(LogCategories.Error Or LogCategories.Error,
                          "{0} is not part of a bus or a bus design option.",
                          "This can happen when a generator is created but not explicitly added to a bus or bus design option.",
                          New String() {"The type and name of the this generator."})
        LOGENTMGR.AssertEntityType(GetType(HydroGenerator))
    End Sub

    ''' <summary>
    ''' <para>Creates a new instance for the specified <see cref="Microgrid">Microgrid</see>
    ''' with no assigned name. This constructor is needed for creating a new generator option as part of a bus 
    ''' design option.</para>
    ''' </summary>
    ''' <param name="forMG">The <see cref="Microgrid">Microgrid</see> for which this instance 
    ''' is being created.</param>
    Public Sub New(ByVal forMG As Microgrid)
        ' The baseline will never be dispatchable, so it starts as the null spec and is never left
        ' as Nothing.
        MyBase.New(forMG)

        ' The baseline will never be dispatchable so set it as a null spec
        BaselineSpecification = Driver.INSTANCE.NullHydroGeneratorSpec

    End Sub

    ''' <summary>Creates a new instance of <see cref="HydroGenerator">HydroGenerator</see> for 
    ''' the specified bus with no specified name.</summary>
    ''' <param name="b">The bus for this instance.</param>
    Public Sub New(ByVal b As Bus)
        MyClass.New(b, String.Empty)
    End Sub

    Public Sub New(ByVal b As Bus, ByVal name As String)
        ' Do the base class
        MyBase.New(b, name)

        ' The baseline will never be dispatchable so set it as a null spec
        BaselineSpecification = Driver.INSTANCE.NullHydroGeneratorSpec

    End Sub

    Public Sub New(ByVal copy As HydroGenerator, Optional ByVal copyUID As Boolean = False)
        ' The copy goes onto the source generator's bus.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' The resource is not copied as a reference. Only its GUID is kept in the resolve data, so the
    ''' copy has no hydro resource until ResolveAllReferences binds it against its own site. This
    ''' lets a copy placed in another site pick up that site's matching resource.
    ''' </summary>
    Public Sub New(ByVal copy As HydroGenerator, ByVal b As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)

        ' Start our resolution
        _resDat = New ResolveData With {.HydroResourceID = If(copy._hydroResource Is Nothing, Guid.Empty, copy._hydroResource.GUID)}
    End Sub

#End Region 'Construction

End Class 'HydroGenerator
