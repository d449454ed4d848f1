Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

''' <summary>
''' Defines a solar generator.  Like a wind generator, a solar generator differs from a regular generator in that 
''' its real and reactive power production is characterized by a solar profile.
''' </summary>
<TypeName("solar generator")>
Public Class SolarGenerator
  Inherits RenewableGenerator(Of SolarGeneratorSpec)

#Region "Class data"
  ''' <summary>
  ''' The name of the property pointing to the solar resource.
  ''' </summary>
  Private Shared ReadOnly SOLAR_RESOURCE_PROP As System.Reflection.PropertyInfo = GetType(SolarGenerator).GetProperty("SolarResource", Type.EmptyTypes)

  ''' <summary>
  ''' Defines the manager of log event ID's for this class.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SolarGenerator), False)

#Region "Specification tags"

  ''' <summary>
  ''' The tag used to serialize the ID of the solar resource used for this generator.
  ''' </summary>
  Private Const SOLAR_REC_ID_TAG As String = "SolarResourceID"

#End Region

#End Region

#Region "Attributes"

#Region "Trivial attributes"

  ''' <summary>
  ''' Holds a reference to the current Driver of this application.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE

  ''' <summary>
  ''' Holds the data on this solar generator that cannot be resolved until all other data have been resolved.
  ''' </summary>
  Private _resDat As ResolveData = Nothing

  ''' <summary>
  ''' Defines a wrapper class for temporary storage of the IDs of objects that cannot be resolved during deserialization.
  ''' </summary>
  Private Class ResolveData

    ''' <summary>
    ''' Gets or sets the unique ID of the solar resource linked with this solar generator.
    ''' </summary>
    Public Property SolarResourceID As Guid

  End Class

#End Region

#Region "Solar resource"

  ''' <summary>
  ''' Gets the type name of this generator.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Notifies listeners when the solar resource associated with this solar generator is about to change.
  ''' </summary>
  Public Event ChangingSolarResource As EventHandler(Of SolarGenerator, ModifyingValueEventArgs(Of SolarResource))

  ''' <summary>
  ''' Notifies listeners after the solar resource associated with this solar generator has changed.
  ''' </summary>
  Public Event AfterChangingSolarResource As EventHandler(Of SolarGenerator, ModifyingValueEventArgs(Of SolarResource))

  ''' <summary>
  ''' Notifies listeners that the solar resource associated with this solar generator has changed.
  ''' </summary>
  Public Event ChangedSolarResource As EventHandler(Of SolarGenerator, ModifiedValueWithUndoEventArgs(Of SolarResource))

  ''' <summary>
  ''' Notifies listeners when a requested change in the solar resource associated with this solar generator is canceled.
  ''' </summary>
  Public Event ChangeSolarResourceCanceled As EventHandler(Of SolarGenerator, ModifyValueCanceledEventArgs(Of SolarResource))

  ''' <summary>
  ''' Holds the solar resource associated with this solar generator.
  ''' </summary>
  Private _solarResource As SolarResource

  ''' <summary>
  ''' Gets or sets the solar resource associated with this solar generator.
  ''' </summary>
  <EventAffiliatedValue()>
  <Description("A reference to the solar resource defined for the Site that applies to this generator.")>
  Public Property SolarResource As SolarResource
    Get
      Return _solarResource
    End Get

    Set(value As SolarResource)
      ' A plain assignment gets a new, separate undo pack. To group this change with others in
      ' one undo step, set the indexed SolarResource(undos) property instead.
      SolarResource(New UndoPack("")) = value
    End Set

  End Property

  ''' <summary>
  ''' Sets the solar resource associated with this solar generator.
  ''' </summary>
  ''' <param name="undos">The undo pack to use to store the undoing information.</param>
  Public WriteOnly Property SolarResource(undos As IUndoPack) As SolarResource
    Set(value As SolarResource)
      ' SOLAR_RESOURCE_PROP was looked up with no index parameters, so it refers to the plain
      ' SolarResource property, not this indexed one. The change description is built from
      ' _solarResource before the change is applied.
      UndoManager.ExecuteUndoablePropertyChange(Me, "SolarResource", _solarResource, value, ChangingSolarResourceEvent, AfterChangingSolarResourceEvent,
                                              ChangedSolarResourceEvent, ChangeSolarResourceCanceledEvent,
                                              Sub(s) RaisePropertyChanged(s), SOLAR_RESOURCE_PROP, "solar resource change",
                                              Common.Entities.UtilFuncs.BuildChangeDescription("Solar Resource", Me, _solarResource, value), undos, Nothing, True)
    End Set

  End Property

  ''' <summary>
  ''' Gets a descriptor of the <see cref="SolarResource"></see> property.
  ''' </summary>
  Public Shared ReadOnly Property SolarResourceDescription() As String
    Get
      Return GetDisplayValue(GetType(SolarGenerator), "SolarResource")
    End Get
  End Property

#End Region

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Initializes the log entry prototypes of this class.
  ''' </summary>
  Shared Sub New()
    ' Each prototype is keyed by an ERRS value. The order of its parameter descriptions must
    ' match the argument order passed to AddEntryIf. The message text shows {2} before {1}, so
    ' the microgrid is printed ahead of the bus.
    LOGENTMGR.Prototype(ERRS.NO_SOLAR_RESOURCE) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} does not have an assigned solar resource.",
                                                                "A solar generator must have 1 solar resource assigned.",
                                                                {"The type and name of this solar generator.",
                                                                 "The type and name of the owner of this solar generator.",
                                                                 "The type and name of the microgrid owner of this solar generator."})
    LOGENTMGR.Prototype(ERRS.UNRESOLVED_RESOURCE) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} was unable to resolve the solar resource references from the current site input.  The ID not found is {3}.",
                                                                  "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved solar resource is available. Please contact the developers with this issue.  In the meantime, you will have to reassign the resource to this generator.",
                                                                  {"The type and name of this solar generator.",
                                                                   "The type and name of the owner of this solar generator.",
                                                                   "The type and name of the microgrid owner of this solar generator.",
                                                                   "The unique identifier of the solar resource that cannot be found."})
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error, "{0} is not part of a bus or a bus design option.",
                                                      "This can happen when a generator is created but not explicitly added to a bus or bus design option.",
                                                      {"The type and name of the this generator."})
    LOGENTMGR.AssertEntityType(GetType(SolarGenerator))

  End Sub

  ''' <summary>
  ''' Creates a solar generator defined in the given microgrid.
  ''' </summary>
  ''' <param name="forMG">The microgrid to which this solar generator belongs.</param>
  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)

    ' A new generator starts with the null spec as its baseline, never Nothing.
    BaselineSpecification = Driver.INSTANCE.NullSolarGeneratorSpec

  End Sub

  ''' <summary>
  ''' Creates a solar generator belonging to the given bus.
  ''' </summary>
  ''' <param name="b">The bus to which this generator belongs.</param>
  Public Sub New(b As Bus)
    ' An unnamed generator gets String.Empty as its name.
    Me.New(b, String.Empty)

  End Sub

  ''' <summary>
  ''' Creates a named solar generator belonging to the given bus.
  ''' </summary>
  ''' <param name="b">The bus to which this solar generator belongs.</param>
  ''' <param name="name">The name of this generator.</param>
  Public Sub New(b As Bus, name As String)
    MyBase.New(b, name)

    ' Same rule as the microgrid constructor: the baseline starts as the null spec.
    BaselineSpecification = Driver.INSTANCE.NullSolarGeneratorSpec

  End Sub

  ''' <summary>
  ''' Creates a solar generator to duplicate the given solar generator.
  ''' </summary>
  ''' <param name="copy">The solar generator to copy.</param>
  ''' <param name="copyUID">True to duplicate the UID of the given generator; false to make a new UID.</param>
  Public Sub New(copy As SolarGenerator, Optional copyUID As Boolean = False)
    ' The clone is placed on the source's own bus.
    Me.New(copy, copy.Bus, copyUID)

  End Sub

  ''' <summary>
  ''' Creates a solar generator to duplicate the given solar generator on the given bus.
  ''' </summary>
  ''' <param name="copy">The solar generator to copy.</param>
  ''' <param name="b">The bus to which this new solar generator is assigned.</param>
  ''' <param name="copyUID">True to duplicate the UID of the given generator; false to make a new UID.</param>
  Public Sub New(copy As SolarGenerator, b As Bus, Optional copyUID As Boolean = False)
    MyBase.New(copy, b, copyUID)

    ' The clone keeps only the source's resource GUID, not the reference, so its SolarResource
    ' stays Nothing until ResolveAllReferences looks that GUID up in the clone's own site. A
    ' source with no resource stores Guid.Empty, which ResolveAllReferences discards without
    ' logging.
    _resDat = New ResolveData() With {.SolarResourceID = If(copy._solarResource Is Nothing, Guid.Empty, copy._solarResource.GUID)}

  End Sub

#End Region

#Region "Property entries"

  ''' <summary>
  ''' Loads the property entries of this solar generator into the given property entry.
  ''' </summary>
  ''' <param name="pe">The property entry into which to load the properties.</param>
  ''' <param name="sr">The site realization from which to get realized data, if any.</param>
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)

    pe.AddSubProperty("Solar Resource", Me.SolarResource?.ToString(), "Basic Properties", "", Nothing, Nothing, Nothing)

    ' Each step of the chain yields Nothing when there is no site realization, microgrid
    ' realization or bus realization. In that case only the basic properties are loaded.
    Dim br = sr?(Microgrid)?.BusRealization(Bus)
    Dim stats = br?.SolarGeneratorStatistics(Me)

    If stats IsNot Nothing Then
      Dim spec = br?.SolarGeneratorSpecification(Me)
      stats.LoadRenewableGeneratorStatisticsPropertyEntries(pe, Me, spec, sr)

    End If

  End Sub

#End Region

#Region "Technology options"

  ''' <summary>
  ''' Gets the NullSpecification for this type of spec.
  ''' </summary>
  Public Overrides ReadOnly Property NullSpecification As Specification
    Get
      Return Driver.INSTANCE.NullSolarGeneratorSpec
    End Get
  End Property

  ''' <summary>
  ''' Gets the list of all available specifications.
  ''' </summary>
  Public Overrides ReadOnly Property AllSpecifications As System.Collections.Generic.IEnumerable(Of Specification)
    Get
      Return Driver.INSTANCE.SolarGeneratorSpecifications

    End Get
  End Property

  ''' <summary>
  ''' Finds the complex option for this generator.
  ''' </summary>
  Public Overrides ReadOnly Property ComplexOption As IComplexOption
    Get
      Return FindBusEntityComplexOption(Me, Function(bdo) bdo.SolarGenerators)

    End Get
  End Property


  ''' <summary>
  ''' Gets the chosen specification for this generator from the given site realization.
  ''' </summary>
  ''' <param name="fromSR">The site realization from which to get the chosen specification.</param>
  Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As SolarGeneratorSpec
    ' This returns Nothing when fromSR is Nothing or it holds no realization for this bus's
    ' microgrid.
    If myBus Is Nothing Then Return Nothing
    Dim br = fromSR?(myBus.Microgrid)?.BusRealization(myBus)

    Return br?.SolarGeneratorSpecification(Me)

  End Function

  ''' <summary>
  ''' Gets the list of all generators specifications associated with this entity.
  ''' </summary>
  Public Overrides ReadOnly Property GeneratorSpecifications As Common.Collections.IReadOnlyList(Of GeneratorSpec)
    Get
      Return New ListBaseView(Of SolarGeneratorSpec, GeneratorSpec)(Specifications)

    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all renewable generator specifications in Me.Specifications().
  ''' </summary>
  Public Overrides ReadOnly Property RenewableGeneratorSpecifications As Common.Collections.IReadOnlyList(Of RenewableGeneratorSpec)
    Get
      Return New ListBaseView(Of SolarGeneratorSpec, RenewableGeneratorSpec)(Specifications)

    End Get
  End Property
#End Region

#Region "Technology option making"

  ''' <summary>
  ''' Gets an un-conditioned model technology option for this generator, or Nothing if Specifications().Count() is less than 2.
  ''' </summary>
  ''' <remarks>This is only applicable if more than one specification is available for this generator.  If only one specification is available, why would you want to optimize the generator?</remarks>
  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' With fewer than two specifications there is nothing to choose between, so no option is
    ' made. Callers must handle a Nothing result.
    If Specifications.Count() < 2 Then
      Return Nothing

    Else
      ' The option is conditioned before its suboptions are added. The suboptions then hold one
      ' entry per specification.
      Dim technologyOption As New SolarGeneratorOption(myMicrogrid, Me)

      ConditionTechnologyOption(technologyOption)

      MakeAllSuboptions(technologyOption)

      Return technologyOption

    End If

  End Function

#End Region

#Region "Error checking"

  ''' <summary>
  ''' Logs an error if this generator's solar resource is null.
  ''' </summary>
  ''' <param name="errLog">The log into which to place any errors.</param>
  ''' <returns>The log into which errors were placed.</returns>
  Public Overridable Function CheckHasSolarResource(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Has to have a solar resource
    If _solarResource Is Nothing Then
      ' An unowned generator still gets a complete entry, with an empty string where the bus
      ' description would go.
      Dim bstr As String = If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString())
      ' The arguments follow the NO_SOLAR_RESOURCE prototype: generator, bus, microgrid.
      LOGENTMGR.AddEntryIf(ERRS.NO_SOLAR_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()),
                               FirstCharUpper(bstr), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))

    End If

    Return errLog

  End Function

  ''' <summary>
  ''' Adds to the given log if this solar generator does not belong to the given bus as owned or that bus' owning design option.
  ''' </summary>
  ''' <param name="errLog">The log to which to write problems.</param>
  ''' <returns>The log to which to write problems.</returns>
  Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' A generator inside a complex option counts as owned without checking any bus.
    If IsInComplexOption Then
      Return errLog

      ' Else, Is it owned?  If a GUIDed ID lookup works, then yes
    ElseIf Bus IsNot Nothing AndAlso Bus.SolarGenerators.ContainsKey(GUID) Then
      Return errLog

    End If

    LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry,
                                  FirstCharUpper(GetTypeAndIDString()))

    Return errLog

  End Function

  ''' <summary>
  ''' Adds to the given log all problems that would prevent this entity from being installed in a bus,
  ''' microgrid, or site and thereafter used and serialized without causing exceptions.
  ''' </summary>
  ''' <param name="errLog">The log to which to write problems.</param>
  ''' <returns>The log to which to write problems.</returns>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Base usability problems are logged first, then the missing-resource check adds to the same
    ' log.
    errLog = MyBase.VerifyUsability(errLog)

    CheckHasSolarResource(errLog)

    Return errLog

  End Function

#Region "Log entry definitions"

  ''' <summary>
  ''' Defines the IDs of log entries for this class.
  ''' </summary>
  Private Enum ERRS
    ' 0
    NO_SOLAR_RESOURCE
    ' 1
    UNRESOLVED_RESOURCE
    ' 2
    UNOWNED
  End Enum

  ''' <summary>
  ''' Gets the list of prototypes of entries that can be logged by this object.  These prototypoes are not necessarily
  ''' exhaustive, in that some fields may not be included if they can be empty or a function of other data.
  ''' </summary>
  ''' <param name="into">The list to fill with the prototypes.</param>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)

    ' Base prototypes come first, then this class's three.
    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub

  ''' <summary>
  ''' Registers the log entries of this object and any sub-objects.
  ''' </summary>
  ''' <param name="reg">The registry with which to register this class' log entries.</param>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' This method shadows the base instead of overriding it. Calling the base version explicitly
    ' is the only way its entries get registered together with this class's.
    Generator(Of SolarGeneratorSpec).RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)

  End Sub

#End Region

#End Region

#Region "Install, uninstall"

  ''' <summary>
  ''' Installs this solar generator into the given bus.
  ''' </summary>
  ''' <param name="into">The bus into which this generator is to be installed.</param>
  ''' <param name="undos">The undo pack to use for the undos.</param>
  Public Overrides Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)
    ' Installing into a bus adds the generator to Bus.SolarGenerators, the collection
    ' CheckIsOwned looks up later.
    InstallBusEntity(Me, into, Function(b) b.SolarGenerators, undos)

  End Sub

  ''' <summary>
  ''' Installs this solar generator into the given microgrid.
  ''' </summary>
  ''' <param name="into">The microgrid into which this solar generator is to be installed.</param>
  ''' <param name="undos">The undo pack to use for the undos.</param>
  Public Overloads Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
    InstallBusEntity(Me, into, "Solar Generator", undos)

  End Sub

  ''' <summary>
  ''' Installs this solar generator into the given site.
  ''' </summary>
  ''' <param name="into">The site into which this solar generator is to be installed.</param>
  ''' <param name="undos">The undo pack to use for the undos.</param>
  Public Overloads Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Solar Generator", undos)

  End Sub

#End Region

#Region "Duplication services"

  ''' <summary>
  ''' Gets a clone of this solar generator that is not (yet) associated with any other entity.
  ''' </summary>
  Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' The clone carries only the resource GUID until ResolveAllReferences runs on it.
    Return New SolarGenerator(Me, copyUID)

  End Function

  ''' <summary>
  ''' Gets a clone of this solar generator that is not (yet) associated with any other entity.
  ''' </summary>
  Public Overloads Overrides Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
    Return New SolarGenerator(Me, forBus, copyUID)

  End Function

#End Region

#Region "Object comparison"

  ''' <summary>
  ''' Determines whether this object is equal to the given object.
  ''' </summary>
  ''' <param name="obj">The object to compare.</param>
  ''' <returns>True if the objects are equal, false otherwise.</returns>
  Public Overrides Function equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim other = TryCast(obj, SolarGenerator)

    ' Object equality uses the = operator, which compares the solar resource by GUID only.
    Return other IsNot Nothing AndAlso Me = other

  End Function

  ''' <summary>
  ''' Determines whether this object is equal to the given object.
  ''' </summary>
  ''' <param name="other">The object to compare.</param>
  ''' <param name="idMap">The mapping of IDs that corresponds with the comparison.</param>
  ''' <returns>True if the objects are equal, false otherwise.</returns>
  Public Overrides Overloads Function equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim o = TryCast(other, SolarGenerator)

    If o Is Nothing Then Return False

    If Not MyBase.equals(other, idMap) Then Return False

    ' Here the resource is compared through idMap, so resources with different GUIDs can still
    ' match when the map pairs them.
    Return Common.Entities.UtilFuncs.EqualsMaybeNull(_solarResource, o._solarResource, idMap)

  End Function

  ''' <summary>
  ''' Tests for equality of non-GUID fields with the given entity.  Derived implementations must include
  ''' a call to their base class NonGUIDEquals() and must not include comparisons of GUIDs or unique ID lists. 
  ''' </summary>
  ''' <param name="other">The object to compare to this object.</param>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim o = TryCast(other, SolarGenerator)

    If o Is Nothing Then Return False

    If Not MyBase.NonGUIDEquals(other) Then Return False

    ' This compares the resource without GUIDs, as NonGUIDEquals requires.
    Return NonGUIDEqualsMaybeNull(_solarResource, o._solarResource)

  End Function

  ''' <summary>
  ''' Indicates whether the two given objects are equivalent.
  ''' </summary>
  ''' <param name="o1">An object.</param>
  ''' <param name="o2">An object.</param>
  ''' <returns>True if the objects are equivalent, false otherwise.</returns>
  Public Shared Operator =(o1 As SolarGenerator, o2 As SolarGenerator) As Boolean
    ' The base generator comparison runs first; the resource GUIDs are compared only if it
    ' succeeds.
    If Not DirectCast(o1, Generator(Of SolarGeneratorSpec)) = DirectCast(o2, Generator(Of SolarGeneratorSpec)) Then Return False

    Return GUIDEqualsMaybeNull(o1._solarResource, o2._solarResource)

  End Operator

  ''' <summary>
  ''' Indicates whether the two given objects are different.
  ''' </summary>
  ''' <param name="o1">An object.</param>
  ''' <param name="o2">An object.</param>
  ''' <returns>True if the objects are different, false if they are the same.</returns>
  Public Shared Operator <>(o1 As SolarGenerator, o2 As SolarGenerator) As Boolean
    ' Defined as the exact negation of =, so the two operators can never disagree.
    Return Not (o1 = o2)

  End Operator

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Serializes this entity to XML.
  ''' </summary>
  ''' <param name="typeTag">The tag that represents the type of this object</param>
  ''' <param name="into">The node into which to serialize this object.</param>
  ''' <param name="forAppVersion">The version under which the archive is serialized.</param>
  ''' <param name="errLog">The log into which warnings and errors are placed.</param>
  ''' <returns>The log into which warnings and errors are placed.</returns>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' A missing resource is written as Guid.Empty, the same default Deserialize uses when the
    ' tag is absent. Both cases therefore load as "no resource".
    into.AddGuid(SOLAR_REC_ID_TAG, If(_solarResource Is Nothing, Guid.Empty, _solarResource.GUID))

    Return errLog

  End Function

  ''' <summary>
  ''' Deserializes this entity from XML.
  ''' </summary>
  ''' <param name="typeTag">The tag that represents the type of this object</param>
  ''' <param name="from">The node from which to deserialize this object.</param>
  ''' <param name="forAppVersion">The version under which the archive was serialized.</param>
  ''' <param name="errLog">The log into which warnings and errors are placed.</param>
  ''' <returns>The log into which warnings and errors are placed.</returns>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Only the ID is read here, because the site's solar resources may not exist yet. The link
    ' is made in ResolveAllReferences.
    _resDat = New ResolveData() With {
      .SolarResourceID = from.ExtractGuid(SOLAR_REC_ID_TAG, Guid.Empty, errLog, StringID, "Unassigned Solar Resource")
    }

    Return errLog

  End Function

  ''' <summary>
  ''' Resolves references to other entities using abstract identifications made during serialization.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    ' The base references and the specification references are resolved before the solar
    ' resource, whether or not the resource step later returns early.
    MyBase.ResolveAllReferences()

    ' Specification resolved by entity
    ResolveSpecificationReferences(Driver.INSTANCE.SolarGeneratorSpecifications)

    ' Without a site there is nothing to resolve against, so _resDat stays as it is. A later
    ' call made after the generator has a site can still complete the link.
    If _resDat Is Nothing OrElse mySite Is Nothing Then Return

    ' The stored ID goes through the site's ResolveID before the lookup, and the lookup uses the
    ' returned key.
    Dim resId = mySite.ResolveID(_resDat.SolarResourceID)

    ' The field is filled directly here, not through the SolarResource property, so resolving a
    ' loaded or copied link records no undo step and raises no change events.
    If mySite.SolarResources.TryGetItem(resId, _solarResource) Then
      ' Clearing the ID marks the link as resolved. If the lookup fails, the ID is kept so that
      ' VerifyAllReferencesResolved can report it.
      _resDat.SolarResourceID = Guid.Empty

    End If

    ' Done here
    If _resDat.SolarResourceID = Guid.Empty Then _resDat = Nothing

  End Sub

  ''' <summary>
  ''' Logs any failures in resolving references to entities identified in deserialization.
  ''' </summary>
  ''' <param name="errLog">The log into which to place warnings or error messages.</param>
  ''' <returns>The log into which warnings and errors are placed.</returns>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    If _resDat Is Nothing Then Return errLog

    ' Only a non-empty ID that survived ResolveAllReferences counts as unresolved. An empty ID
    ' never produces this entry.
    If _resDat.SolarResourceID <> Guid.Empty Then
      ' The arguments follow the UNRESOLVED_RESOURCE prototype: {0} generator, {1} bus, {2}
      ' microgrid, {3} the missing ID.
      LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString())), FirstCharUpper(myMicrogrid.GetTypeAndIDString()), _resDat.SolarResourceID.ToString())

    End If

    Return errLog

  End Function

#End Region

#Region "Event handlers"

  ''' <summary>
  ''' Handles the event that the given specification is removed from the driver.
  ''' </summary>
  ''' <param name="sender">The object raising the event.</param>
  ''' <param name="args">A ModifiedListWithUndoEventArgs containing the specification removed and the undos
  ''' required to compensate for and repeat this change.</param>
  Private Sub myDriver_RemovedSolarGeneratorSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec)) _
    Handles myDriver.RemovedSolarGeneratorSpecification
    ' The spec is removed with the driver's undo pack, so undoing the driver removal puts it
    ' back here too.
    Specifications.Remove(args.Item, args.UndoPack)

    ' The baseline falls back to the null spec rather than keeping a spec the driver no longer
    ' lists.
    If args.Item Is BaselineSpecification Then
      BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullSolarGeneratorSpec
    End If

  End Sub

  ''' <summary>
  ''' Handles the event that the given solar resource is removed from the site.
  ''' </summary>
  ''' <param name="sender">The object raising the event.</param>
  ''' <param name="args">A ModifiedListWithUndoEventArgs containing the resource removed and the undos
  ''' required to compensate for and repeat this change.</param>
  Private Sub mySite_RemovedSolarResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of SolarResource)) _
    Handles mySite.RemovedSolarResource
    ' The match is by GUID, not by reference, so another instance carrying the same GUID also
    ' clears the link.
    If _solarResource IsNot Nothing AndAlso args.Item.GUIDEquals(_solarResource) Then
      ' Clearing through the removal's undo pack lets an undo of the site removal restore this
      ' link in the same step.
      SolarResource(args.UndoPack) = Nothing

    End If

  End Sub

#End Region

#Region "Suboption making"

  ''' <summary>
  ''' Makes all suboptions for the specifications.
  ''' </summary>
  Private Sub MakeAllSuboptions(into As SolarGeneratorOption)
    ' MakeTechnologyOption never passes Nothing, but the guard keeps direct calls from failing.
    If into Is Nothing Then Return

    For Each spec As SolarGeneratorSpec In Specifications
      MakeSuboption(spec, into)

    Next

  End Sub

  ''' <summary>
  ''' Makes a suboption for the given specification.
  ''' </summary>
  ''' <param name="forSpec">The specification for which to make a suboption.</param>
  ''' <param name="into">The option into which to place the suboption.</param>
  Private Sub MakeSuboption(forSpec As SolarGeneratorSpec, into As SolarGeneratorOption)
    If into Is Nothing Then Return

    ' This adds one suboption per call. MakeAllSuboptions calls it once for each spec, in
    ' Specifications order.
    into.ModelSuboptions.Add(New SolarGeneratorSpecSuboption(into, myMicrogrid, forSpec))

  End Sub

#End Region

End Class
