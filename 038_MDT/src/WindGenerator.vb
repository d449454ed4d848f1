' Models a generator that draws power from a wind resource belonging to its site, on top of the
' shared renewable-generator behaviour for buses, microgrids and specifications. The resource
' reference is set through an undoable property that raises the four change events. It is saved
' and copied as a GUID, held in a ResolveData record, and turned back into an object by
' ResolveAllReferences against the site's WindResources. VerifyAllReferencesResolved then reports
' any ID that stayed unmatched. Handlers for the driver and the site drop removed specifications
' and resources from the generator, and the shared constructor builds the log prototypes that the
' checks write into.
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

''' <summary>This object models a wind generator.</summary>
''' <remarks>(TypeName - Wind generator)</remarks>
<TypeName("wind generator")>
Public Class WindGenerator
  Inherits RenewableGenerator(Of WindGeneratorSpec)

#Region "Events"

  ''' <summary>
  ''' These four events are not raised directly here; their backing fields are handed to the undo
  ''' manager in the undoable WindResource setter.
  ''' </summary>
  Public Event ChangingWindResource As EventHandler(Of WindGenerator, ModifyingValueEventArgs(Of WindResource))
  Public Event AfterChangingWindResource As EventHandler(Of WindGenerator, ModifyingValueEventArgs(Of WindResource))
  Public Event ChangedWindResource As EventHandler(Of WindGenerator, ModifiedValueWithUndoEventArgs(Of WindResource))
  Public Event ChangeWindResourceCanceled As EventHandler(Of WindGenerator, ModifyValueCanceledEventArgs(Of WindResource))

#End Region

#Region "Fields"

  ''' <summary>Property info for the wind resource property.</summary>
  Private Shared ReadOnly WIND_RESOURCE_PROP As System.Reflection.PropertyInfo = GetType(WindGenerator).GetProperty("WindResource", Type.EmptyTypes)

  ''' <summary>For logging events concerning <see cref="WindGenerator">wind generators</see>.</summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

  ''' <summary>
  ''' Archive key under which the resource GUID is written by Serialize and read back by
  ''' Deserialize.
  ''' </summary>
  Private Const WIND_REC_ID_TAG As String = "WindResourceID"

  ''' <summary>
  ''' Assigned to the driver singleton in each constructor so that the
  ''' RemovedWindGeneratorSpecification handler below is attached.
  ''' </summary>
  Protected WithEvents myDriver As Driver

  ''' <summary>
  ''' Holds a resource GUID that has not yet been matched to a site resource. It is set by
  ''' Deserialize and by the copy constructor, and cleared to Nothing once ResolveAllReferences has
  ''' finished with it.
  ''' </summary>
  Private _resDat As ResolveData

  ''' <summary>
  ''' The resolved resource, or Nothing when none is assigned or resolution has not yet succeeded.
  ''' </summary>
  Private _windResource As WindResource

#End Region

#Region "Construction"

  ''' <summary>Create a new wind generator not tied to any bus, but belonging to a microgrid.</summary>
  ''' <param name="forMG">The microgrid to which this wind generator will belong.</param>
  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)
    myDriver = Driver.INSTANCE
    _resDat = Nothing
    ' Starts the generator with the driver's null specification, so the baseline is a real
    ' specification object rather than Nothing.
    BaselineSpecification = Driver.INSTANCE.NullWindGeneratorSpec
  End Sub

  ''' <summary>Creates as a new default wind generator on an existing bus.</summary>
  ''' <param name="b">The owning bus.</param>
  Public Sub New(b As Bus)
    Me.New(b, String.Empty)
  End Sub

  ''' <summary>Creates as a new default wind generator on an existing bus.</summary>
  ''' <param name="b">The owning bus.</param>
  ''' <param name="name">The name for this generator.</param>
  Public Sub New(b As Bus, name As String)
    MyBase.New(b, name)
    myDriver = Driver.INSTANCE
    _resDat = Nothing
    BaselineSpecification = Driver.INSTANCE.NullWindGeneratorSpec
  End Sub

  ''' <summary>Creates a new wind generator as a copy of another existing one without a bus.</summary>
  ''' <param name="copy">The wind generator to copy.</param>
  ''' <param name="copyUID">True to copy the UID.</param>
  Public Sub New(copy As WindGenerator, Optional copyUID As Boolean = False)
    ' Keeps the source generator's bus.
    Me.New(copy, copy.Bus, copyUID)
  End Sub

  ''' <summary>Creates a new wind generator as a copy of another existing one (new bus reference required).</summary>
  ''' <param name="copy">The wind generator to copy.</param>
  ''' <param name="b">The bus to which to associate this wind generator.</param>
  ''' <param name="copyUID">True to copy the UID.</param>
  Public Sub New(copy As WindGenerator, b As Bus, Optional copyUID As Boolean = False)
    MyBase.New(copy, b, copyUID)
    myDriver = Driver.INSTANCE
    _resDat = Nothing
    ' The resource is not copied as an object. Only its GUID is kept, and ResolveAllReferences
    ' must run to set _windResource on the copy. A source with no resource yields Guid.Empty,
    ' which resolution treats as unassigned.
    _resDat = New ResolveData With
    {
        .WindResourceID = If(copy._windResource Is Nothing, Guid.Empty, copy._windResource.GUID)
    }
  End Sub

#End Region

#Region "Properties"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of WindGenerator)(Me, "Name")
    End Get
  End Property

  <EventAffiliatedValue>
  <Description("A reference to the wind resource defined for the Site that applies to this generator.")>
  Public Property WindResource As WindResource
    Get
      Return _windResource
    End Get
    Set(value As WindResource)
      ' The plain setter uses a fresh, empty undo pack, so each direct assignment goes through the
      ' same undoable path as the indexed setter.
      Me.WindResource(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property WindResource(undos As IUndoPack) As WindResource
    Set(value As WindResource)
      ' Passes the current and new values, the four event backing fields, a callback that raises
      ' PropertyChanged, the cached PropertyInfo and a change description built from the old and
      ' new resource. The site-removal handler calls this with the removal's undo pack.
      UndoManager.ExecuteUndoablePropertyChange(Of WindGenerator, WindResource)(Me, "WindResource", _windResource, value,
                                                                                 ChangingWindResourceEvent, AfterChangingWindResourceEvent,
                                                                                 ChangedWindResourceEvent, ChangeWindResourceCanceledEvent,
                                                                                 Sub(s) MyBase.RaisePropertyChanged(s), WIND_RESOURCE_PROP,
                                                                                 "wind resource change",
                                                                                 Common.Entities.UtilFuncs.BuildChangeDescription(Of WindResource)("Wind Resource", CType(Me, IEntity), _windResource, value),
                                                                                 undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property WindResourceDescription As String
    Get
      Return GetDisplayValue(GetType(WindGenerator), "WindResource")
    End Get
  End Property

#End Region

#Region "Methods"

  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' An option is produced only when at least two specifications are listed; with zero or one,
    ' Nothing is returned.
    If Specifications.Count < 2 Then Return Nothing
    Dim retOpt As New WindGeneratorOption(myMicrogrid, Me)
    ConditionTechnologyOption(retOpt)
    ' Adds one specification suboption per entry in Specifications to the new option.
    MakeAllSuboptions(retOpt)
    Return retOpt
  End Function

  ''' <summary>Checks that this wind generator has a wind resource.</summary>
  ''' <param name="errLog">Any issues found are logged to this log.</param>
  ''' <returns>The log holding any issues found.</returns>
  Public Overridable Function CheckHasWindResource(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If _windResource Is Nothing Then
      ' An unowned generator gets an empty bus part in the message instead of failing on a null
      ' bus.
      Dim busString As String = If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString())
      ' The arguments fill {0}, {1} and {2} of the NO_WIND_RESOURCE prototype in the order
      ' generator, bus, microgrid.
      LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_WIND_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(busString), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  ''' <summary>Checks that this generator belongs to a bus.</summary>
  ''' <param name="errLog">Any problems are recorded to this log.</param>
  ''' <returns>The log holding any problems found.</returns>
  Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Generators inside a complex option are not required to sit on a bus, so the check is skipped
    ' for them.
    If IsInComplexOption Then Return errLog
    ' Owned means the bus exists and its WindGenerators collection is keyed by this generator's
    ' GUID. Being referenced by Bus alone is not enough.
    If (Bus IsNot Nothing) AndAlso Bus.WindGenerators.ContainsKey(GUID) Then Return errLog
    LOGENTMGR.AddEntryIf(Of String)(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

#End Region

#Region "Base Method Overrides"

  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    ' Adds the resource check to the same log the base checks filled, so one log collects every
    ' usability issue.
    Call CheckHasWindResource(errLog)
    Return errLog
  End Function

  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)
    ' Shows Nothing rather than failing when no resource is assigned.
    pe.AddSubProperty("Wind Resource", CType(WindResource, BasicStringIdentified)?.ToString, "Basic Properties")
    ' Each null-conditional step yields Nothing when sr is omitted or holds no realization for
    ' this microgrid or bus. That case ends at the next check, so only the basic properties are
    ' listed.
    Dim myBR As BusRealization = sr?(Microgrid)?.BusRealization(Bus)
    Dim genStat As RenewableGeneratorStatistics = myBR?.WindGeneratorStatistics(Me)
    If genStat Is Nothing Then Return
    Dim spec As WindGeneratorSpec = myBR?.WindGeneratorSpecification(Me)
    genStat.LoadRenewableGeneratorStatisticsPropertyEntries(pe, Me, spec, sr)
  End Sub

  Public Overrides ReadOnly Property NullSpecification As Specification
    Get
      Return Driver.INSTANCE.NullWindGeneratorSpec
    End Get
  End Property

  Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
    Get
      Return Driver.INSTANCE.WindGeneratorSpecifications
    End Get
  End Property

  Public Overrides ReadOnly Property ComplexOption As IComplexOption
    Get
      ' Searches complex options through their WindGenerators collections for this generator.
      Return FindBusEntityComplexOption(Of WindGenerator)(Me, Function(bdo) bdo.WindGenerators)
    End Get
  End Property

  Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As WindGeneratorSpec
    ' Returns Nothing when fromSR or any step of the lookup is missing. A generator with no bus
    ' has no chosen specification here.
    If myBus Is Nothing Then Return Nothing
    Return fromSR?(myBus.Microgrid)?.BusRealization(myBus)?.WindGeneratorSpecification(Me)
  End Function

  Public Overrides ReadOnly Property GeneratorSpecifications As Common.Collections.IReadOnlyList(Of GeneratorSpec)
    Get
      ' Exposes the same Specifications list typed as the base specification class, without
      ' building a new list.
      Return New ListBaseView(Of WindGeneratorSpec, GeneratorSpec)(Specifications)
    End Get
  End Property

  Public Overrides ReadOnly Property RenewableGeneratorSpecifications As Common.Collections.IReadOnlyList(Of RenewableGeneratorSpec)
    Get
      Return New ListBaseView(Of WindGeneratorSpec, RenewableGeneratorSpec)(Specifications)
    End Get
  End Property

  Public Overrides Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)
    ' Installs into the bus's WindGenerators collection, the same collection CheckIsOwned looks
    ' in.
    InstallBusEntity(Of WindGenerator)(Me, into, Function(b) b.WindGenerators, undos)
  End Sub

  Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
    InstallBusEntity(CType(Me, IBusEntity), into, "Wind Generator", undos)
  End Sub

  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Wind Generator", undos)
  End Sub

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' Keeps the source's bus through the copy constructor.
    Return New WindGenerator(Me, copyUID)
  End Function

  Public Overrides Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
    Return New WindGenerator(Me, forBus, copyUID)
  End Function

#End Region

#Region "Object Equality Overrides"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim rhs As WindGenerator = TryCast(obj, WindGenerator)
    ' Uses the = operator below, which compares base generator state and the resource GUID.
    Return rhs IsNot Nothing AndAlso Me = rhs
  End Function

  Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim copy = TryCast(other, WindGenerator)
    If copy Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    ' Compares resources through the GUID map, so generators copied across models with remapped
    ' IDs can still compare equal.
    Return Common.Entities.UtilFuncs.EqualsMaybeNull(Of WindResource, WindResource)(Me._windResource, copy._windResource, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim copy = TryCast(other, WindGenerator)
    If copy Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    ' Compares the resources on their non-GUID content, so two generators with equivalent
    ' resources but different IDs can match.
    Return NonGUIDEqualsMaybeNull(Of WindResource, WindResource)(Me._windResource, copy._windResource)
  End Function

  Public Shared Operator =(ByVal o1 As WindGenerator, ByVal o2 As WindGenerator) As Boolean
    ' The base operator compares the generator fields first; the resource is then compared by GUID
    ' only.
    If Not (CType(o1, Generator(Of WindGeneratorSpec)) = CType(o2, Generator(Of WindGeneratorSpec))) Then Return False
    Return GUIDEqualsMaybeNull(Of WindResource, WindResource)(o1._windResource, o2._windResource)
  End Operator

  Public Shared Operator <>(ByVal o1 As WindGenerator, ByVal o2 As WindGenerator) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region

#Region "(De)serialization"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' A missing resource is written as Guid.Empty, which Deserialize also uses as its default.
    into.AddGuid(WIND_REC_ID_TAG, If(_windResource Is Nothing, Guid.Empty, _windResource.GUID))
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The GUID is only stored here; the object is looked up later by ResolveAllReferences, once
    ' the site's resources are available.
    _resDat = New ResolveData
    _resDat.WindResourceID = ExtractGuid(from, WIND_REC_ID_TAG, Guid.Empty, errLog, StringID, "Unassigned Wind Resource")
    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' Specifications are resolved before the early return, so this step also runs when there is no
    ' site or no pending ID.
    ResolveSpecificationReferences(Driver.INSTANCE.WindGeneratorSpecifications)
    ' For example, after loading, _resDat holds GUID X. The site maps X through ResolveID, and if
    ' the result is found in WindResources, _windResource is set and the pending ID cleared. If it
    ' is not found, X stays in _resDat for VerifyAllReferencesResolved to report.
    If _resDat Is Nothing OrElse mySite Is Nothing Then Return
    Dim resolvedResourceID As Guid = mySite.ResolveID(_resDat.WindResourceID)
    If mySite.WindResources.TryGetItem(resolvedResourceID, _windResource) Then _resDat.WindResourceID = Guid.Empty
    ' A pending Guid.Empty means no resource was assigned, so the record is dropped and nothing is
    ' reported as unresolved. CheckHasWindResource reports the missing resource instead.
    If _resDat.WindResourceID = Guid.Empty Then _resDat = Nothing
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    ' Nothing here means resolution either succeeded or had nothing to resolve.
    If _resDat Is Nothing Then Return errLog
    ' The four arguments fill {0} to {3} of the UNRESOLVED_RESOURCE prototype, the last being the
    ' unmatched GUID.
    If _resDat.WindResourceID <> Guid.Empty Then LOGENTMGR.AddEntryIf(Of String)(ERRS.UNRESOLVED_RESOURCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(If(myBus Is Nothing, String.Empty, myBus.GetTypeAndIDString())), FirstCharUpper(myMicrogrid.GetTypeAndIDString()), _resDat.WindResourceID.ToString())
    Return errLog
  End Function

#End Region

#Region "Event Handlers"

  Private Sub myDriver_RemovedWindGeneratorSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of WindGeneratorSpec)) Handles myDriver.RemovedWindGeneratorSpecification
    ' Removes the spec under the driver's undo pack, so undoing the driver-level removal can also
    ' restore it here.
    Specifications.Remove(args.Item, args.UndoPack)
    If args.Item Is BaselineSpecification Then
      ' A removed baseline falls back to the null specification instead of being left pointing at
      ' a spec that no longer exists in the driver.
      BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullWindGeneratorSpec
    End If
  End Sub

  Private Sub mySite_RemovedWindResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of WindResource)) Handles mySite.RemovedWindResource
    ' Reacts only when the removed resource has the same GUID as the one this generator uses.
    If (_windResource Is Nothing) OrElse (Not args.Item.GUIDEquals(_windResource)) Then Return
    ' Clears the reference through the undoable setter with the removal's undo pack, so the change
    ' events fire and the assignment can be undone with the removal.
    Me.WindResource(args.UndoPack) = Nothing
  End Sub

#End Region

#Region "Specification Suboptions"

  Private Sub MakeAllSuboptions(into As WindGeneratorOption)
    If into Is Nothing Then Return
    For Each curSpec As WindGeneratorSpec In Specifications
      MakeSuboption(curSpec, into)
    Next
  End Sub

  Private Sub MakeSuboption(forSpec As WindGeneratorSpec, into As WindGeneratorOption)
    ' Guards against a Nothing option so the loop above can pass its argument straight through.
    If into Is Nothing Then Return
    into.ModelSuboptions.Add(New WindGeneratorSpecSuboption(into, myMicrogrid, forSpec))
  End Sub

#End Region

#Region "Log"

  ''' <summary>
  ''' Keys for the log prototypes built in the shared constructor and used by the checks above.
  ''' </summary>
  Private Enum ERRS
    NO_WIND_RESOURCE
    UNRESOLVED_RESOURCE
    UNOWNED
  End Enum

  Shared Sub New()
    ' Runs before any shared or instance member is used, so LOGENTMGR is set before any check or
    ' registration reads it.
    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(WindGenerator), False)
    ' Placeholders are {0} this generator, {1} the owning bus and {2} the microgrid, printed as
    ' microgrid/bus.
    LOGENTMGR.Prototype(ERRS.NO_WIND_RESOURCE) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} does not have an assigned wind resource.",
                                                               "A wind generator must have 1 wind resource assigned.",
                                                               {"The type and name of this wind generator.",
                                                                "The type and name of the owner of this wind generator.",
                                                                "The type and name of the microgrid owner of this wind generator."})
    ' Adds a fourth placeholder for the GUID that could not be matched.
    LOGENTMGR.Prototype(ERRS.UNRESOLVED_RESOURCE) = MakePrototype(LogCategories.Error, "{0} of {2}/{1} was unable to resolve the wind resource references from the current site input.  The ID not found is {3}.",
                                                                  "This issue can only be the result of a bug in the application.  " &
                                                                  "Unfortunately, beyond the unique identifier, no other information about the unresolved wind resource is available.  Please contact the developers with this issue.  " &
                                                                  "In the meantime, you will have to reassign the resource to this generator.",
                                                                  {"The type and name of this wind generator.",
                                                                   "The type and name of the owner of this wind generator.",
                                                                   "The type and name of the microgrid owner of this wind generator.",
                                                                   "The unique identifier of the wind resource that cannot be found."})
    ' Takes only the generator's own identifier, as supplied by CheckIsOwned.
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error, "{0} is not part of a bus or a bus design option.",
                                                      "This can happen when a generator is created but not explicitly added to a bus or bus design option.",
                                                      {"The type and name of the this generator."})

    LOGENTMGR.AssertEntityType(GetType(WindGenerator))
  End Sub

  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Shadows the base shared method, so it registers the base Generator entries itself before
    ' adding the wind-generator entries.
    Generator(Of WindGeneratorSpec).RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

#End Region

#Region "Nested Types"

  ''' <summary>
  ''' Carries the resource GUID between deserialization or copying and reference resolution.
  ''' </summary>
  Private Class ResolveData
    Public Property WindResourceID As Guid
  End Class

#End Region

End Class
