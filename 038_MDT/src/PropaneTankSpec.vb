Imports Common.Util
Imports Common.Entities
Imports Common.Serialization
Imports Common.Identified
Imports Common.Logging
Imports Common.Collections
Imports Common.Numerics
Imports Common.Events
Imports Common.DataBinding
Imports Common.Undoing

''' <summary>Defines the specification for a propane tank.</summary>
''' <remarks></remarks>
<TypeNameAttribute("propane tank specification")> _
Public Class PropaneTankSpec
  Inherits Specification

  ''' <summary>
  ''' Each member is a key into LOGENTMGR; a new member also needs a prototype registered in the
  ''' shared constructor.
  ''' </summary>
  Private Enum ERRS As Integer
    ''' <summary>Capacity should be more than zero...thou</summary>
    ZERO_CAPACITY
    ''' <summary>Negative capacity...</summary>
    NEGATIVE_CAPACITY
  End Enum

#Region "Public Interface"

#Region "Entity Management"


  ''' <summary>Raised before the capacity value to object is changed.</summary>
  ''' <remarks>Subscribers can change the value provided to the change method by the event arguments if
  ''' desired.</remarks>
  <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1070")>
  Public Event ChangingCapacity As EventHandler(Of PropaneTankSpec, ModifyingValueEventArgs(Of Double))
  ''' <summary>Raised after the capacity value to object is changed.</summary>
  <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1070")>
  Public Event AfterChangingCapacity As EventHandler(Of PropaneTankSpec, ModifyingValueEventArgs(Of Double))
  ''' <summary>Raised when the capacity value is changed.</summary>
  ''' <remarks>Subscribers cannot change the value provided to the change method.</remarks>
  <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1070")>
  Public Event ChangedCapacity As EventHandler(Of PropaneTankSpec, ModifiedValueWithUndoEventArgs(Of Double))
  ''' <summary>Raised when the capacity value change is canceled.</summary>
  ''' <remarks>Subscribers cannot change the value provided to the change method.</remarks>
  <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1070")>
  Public Event ChangeCapacityCanceled As EventHandler(Of PropaneTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Returns a result indicating if this entity can perform installation -- i.e., either add itself
  ''' to the current database or update itself if it is already there, based on its UID.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
    Return ExecuteInstallSelf(Of PropaneTankSpec)(Me, Driver.INSTANCE.PropaneTankSpecifications, undos)
  End Function 'InstallSelf

  ''' <summary>
  ''' Returns a result indicating if this entity can update itself into the current database based on its UID.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean
    Return ExecuteUpdateSelf(Of PropaneTankSpec)(Me, Driver.INSTANCE.PropaneTankSpecifications, undos)
  End Function 'UpdateSelf

#End Region 'Entity Management

#Region "Capacity"

  ''' <summary>Used to inidicate the capacity of the tank.</summary>
  <EventAffiliatedValueAttribute()> _
  Public Property Capacity() As Double
    Get
      Return _capacity
    End Get
    Set(value As Double)
      ' Each plain assignment gets its own fresh undo pack and so forms a separate undo step; use
      ' the indexed setter to group several changes.
      Capacity(New UndoPack()) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the capacity of the tank, recording the change in the given undo pack.
  ''' </summary>
  Public WriteOnly Property Capacity(undos As IUndoPack) As Double
    Set(value As Double)
      ' Built before the change runs, so the description records the value being replaced.
      Dim desc As String = Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(CAP_TAG, Me, _capacity, value)
      ' Hands over all four capacity events and CAPACITY_PROP; Changing subscribers may alter the
      ' value before it is stored.
      UndoManager.ExecuteUndoablePropertyChange(Of PropaneTankSpec, Double)(Me, CAP_TAG, _capacity, value,
        ChangingCapacityEvent, AfterChangingCapacityEvent, ChangedCapacityEvent, ChangeCapacityCanceledEvent,
        AddressOf RaisePropertyChanged, CAPACITY_PROP, "capacity change", desc, undos, Nothing, True)
    End Set
  End Property 'Capacity setter

  ''' <summary>Adds the capacity entry to the given property entry.</summary>
  ''' <remarks></remarks>
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)
    ' A null spec adds no capacity entry, only the base entries.
    If Not IsNull Then
      pe.AddSubProperty(CAP_TAG, Capacity, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE, Nothing, Nothing)
    End If
  End Sub

#End Region 'Capacity

#Region "Log Entry Creation"

  ''' <summary>
  ''' Checks that the capacity is not 0 and does not imply that no propane tank exists.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckCapacity(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' A null spec is not checked for capacity.
    If IsNull Then Return errLog

    ' Zero is logged under SANITY as a warning the user may ignore; negative values are logged
    ' under SETTINGS.
    If Capacity = 0.0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    ' A value can never trigger both checks; NaN fails both comparisons, so it logs neither.
    If Capacity < 0.0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

    Return errLog
  End Function 'CheckCapacity

  ''' <summary>Generates the log entries for this spec.</summary>
  ''' <param name="errLog">The log to which to retuen entries.</param>
  ''' <returns>The log given or a new log if none is given containing 
  ''' items indicating why this spec is unusable.</returns>
  ''' <remarks></remarks>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The base entries come first, and capacity entries are appended to the same log.
    errLog = MyBase.VerifyUsability(errLog)

    CheckCapacity(errLog)

    Return errLog
  End Function 'VerifyUsability

  ''' <summary>Fills the given prototypes list with values for each of the error conditions covered
  ''' by this object.  It also calls its parent's method to ensure that prototypes from all the relevant
  ''' classes are loaded.</summary>
  ''' <param name="into">The list into which the prototypes are to be returned.</param>
  ''' <remarks></remarks>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)

    ' The base prototypes are added first, then this class's prototypes.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Adds all of the logging prototypes in this class to the given registry.
  ''' </summary>
  ''' <param name="reg"></param>
  ''' <remarks></remarks>
  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' The base registration runs first so the registry also holds the Specification entries.
    Specification.RegisterAllLogEntries(reg)

    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

#End Region 'Log Entry Creation

#Region "Cloning"

  ''' <summary>Makes a copy of this StateSpec.</summary>
  ''' <returns>As per the description.</returns>
  ''' <remarks></remarks>
  ''' <param name="copyUID">Flag indicating whether the copy's UID should be the 
  ''' same or not.</param>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New PropaneTankSpec(Me, copyUID)
  End Function 'Clone

  ''' <summary>Used to make this equivalent to other (except for the UID).</summary>
  ''' <param name="other">The object from which values are to be copied.  A pro
  ''' grammer's error has occurred if this is not an IEntity whose runtime
  ''' type matches this object.</param>
  ''' <remarks></remarks>
  ''' <param name="copyUID">Flag indicating whether the copy's UID should be the 
  ''' same or not.</param>
  ''' <param name="undos">An object to which undo actions should be added for
  ''' bulk undo operations.</param>
  Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False,
      Optional undos As IUndoPack = Nothing)
    ' Copying a spec onto itself is a no-op, so no undo pack is built.
    If (other Is Me) Then Return
    ' Without a pack from the caller, one pack covers the whole copy, so the base fields and
    ' capacity undo together.
    If (undos Is Nothing) Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

    Call MyBase.CopyFrom(other, copyUID, undos)

    Dim src As PropaneTankSpec = TryCast(other, PropaneTankSpec)
    ' Per the contract, a source that is not a PropaneTankSpec is a programming error and ends in
    ' an exception.
    If (src Is Nothing) Then Throw New NullReferenceException
    ' Modify this as new settable fields are added
    Capacity(undos) = src._capacity
  End Sub

#End Region 'Cloning

#Region "Difference Calculation"

  ''' <summary>
  ''' Returns a mapping from value name to a pair containing the value for that name
  ''' as property of this object as a mapping and the property of the other object
  ''' with the same name from the given state specification.
  ''' </summary>
  ''' <param name="other">The object with whose properties this object's are to be
  ''' compared.</param>
  ''' <param name="intoDict">The optional dictionaty into which the difference 
  ''' entries are to be added.  If this is null, a new such dictionary will be 
  ''' created.</param>
  ''' <returns>A map as described with pairs with A from this object and B from 
  ''' other.  This list will contain value pairs for every same-named property 
  ''' between the two objects whose corresponding values must be equal in order
  ''' for the objects themselves to be equal.</returns>
  ''' <remarks>Note that the string names do not have to be "Name", "UID", etc.
  ''' This should be true of intoDict if given as well.</remarks>
  Public Overrides Function Difference(other As Specification,
      Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As IDictionary(Of String, Pair(Of Object, Object))
    ' The base adds its differences first and supplies the dictionary if intoDict is Nothing.
    intoDict = MyBase.Difference(other, intoDict)

    If (other Is Nothing) Then Return intoDict
    ' A null or non-tank other yields only the base differences.
    Dim impSpec As PropaneTankSpec = TryCast(other, PropaneTankSpec)

    ' Add pairs for all of the properties of interest from both objects.
    If (impSpec Is Nothing) Then Return intoDict
    ' Capacity is added only when it differs, with A from this spec and B from other. The
    ' comparison is exact, so tiny floating point differences count.
    If Capacity <> impSpec.Capacity Then intoDict.Add(CAP_TAG, New Pair(Of Object, Object)(Capacity, impSpec.Capacity))

    Return intoDict
  End Function 'Difference

#End Region 'Difference Calculation

#Region "Comparison"

  ''' <summary>Overridden to allow object level checking for equality.</summary>
  ''' <param name="obj">The object to be compared to this one.</param>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim val As PropaneTankSpec = TryCast(obj, PropaneTankSpec)
    ' Defers to the = operator, so Equals and = always agree for tank specs.
    Return (val IsNot Nothing) AndAlso (Me = val)
  End Function 'Equals

  ''' <summary>
  ''' Compares this object to the other given, which, if they are different
  ''' types of objects, dictates that they are different altogether.
  ''' </summary>
  ''' <param name="other">The object to which this one is to be compared.</param>
  ''' <param name="idMap">The map of GUIDs to replacement numbers to be used when 
  ''' testing for uid equality.</param>
  ''' <returns>If they are not the same type of object, or their properties differ
  ''' they are not equal.  Otherwise they are.</returns>
  Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then Return True
    ' The base compares the shared fields and maps UIDs through idMap.
    If (Not MyBase.Equals(other, idMap)) Then Return False
    Dim cs As PropaneTankSpec = TryCast(other, PropaneTankSpec)
    If (cs Is Nothing) Then Return False

    ' Exact Double comparison; capacity is the only field this class adds.
    Return _capacity = cs._capacity
  End Function

  ''' <summary>
  ''' Checks if other is effectivel equal to this one without checking GUID values.
  ''' </summary>
  ''' <param name="other">The object to be tested.</param>
  ''' <returns>If other equals this object except GUIDs, then function returns
  ''' true, false otherwise.</returns>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then Return True
    ' The base check ignores GUIDs; only capacity is added here.
    If (Not MyBase.NonGUIDEquals(other)) Then Return False
    Dim cs As PropaneTankSpec = TryCast(other, PropaneTankSpec)
    If (cs Is Nothing) Then Return False

    Return _capacity = cs._capacity
  End Function

  ''' <summary>Overridden to allow object level checking for equality.</summary>
  ''' <param name="o1">The object on the left of the ==.</param>
  ''' <param name="o2">The object on the rigt of the ==.</param>
  Public Shared Operator =(o1 As PropaneTankSpec, o2 As PropaneTankSpec) As Boolean
    ' Also returns True when both sides are Nothing.
    If o1 Is o2 Then Return True
    ' The casts select the Specification operator; without them this operator would call itself
    ' forever.
    If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False

    Return o1._capacity = o2._capacity
  End Operator 'Equals

  ''' <summary>Overridden to allow object level checking for equality.</summary>
  ''' <param name="o1">The object on the left of the !=.</param>
  ''' <param name="o2">The object on the rigt of the !=.</param>
  Public Shared Operator <>(o1 As PropaneTankSpec, o2 As PropaneTankSpec) As Boolean
    ' Defined through = so the two operators can never disagree.
    Return Not (o1 = o2)
  End Operator

#End Region 'Comparison

#Region "To/From File"

  ''' <summary>Save this object's state (not including name, cost ,etc) 
  ''' to file.</summary>
  ''' <param name="typeTag">The XML tag to use for the serialization of this 
  ''' object.</param>
  ''' <param name="into">The node to which this object is to be saved as  child.</param>
  ''' <param name="forAppVersion">The version of the application for which serialization is to be done.</param>
  ''' <param name="errLog">The Log to which to record any problems that occur or 
  ''' Nothing.  This can be retrieved later in a ReadOnly status by calling a 
  ''' method that takes an existing log.</param>
  ''' <returns>A log containing all of the problems that occur.</returns>
  ''' <remarks>This has an issue analogous to that documented for Deserialize regarding
  ''' dealing with derived classes that add immutables to the end of the list of persistants</remarks>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
      forAppVersion As Version, Optional errLog As Log = Nothing) As Log

    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Written under CAP_TAG after the base fields; Deserialize reads the same tag.
    into.AddDouble(CAP_TAG, _capacity)

    Return errLog
  End Function 'Serialize

  ''' <summary>Fill this object with the data contained in the archive.</summary>
  ''' <param name="typeTag">The tag distinguishing this datum from any others 
  ''' that might be in its parent's data.</param>
  ''' <param name="from">The archive from which this is to be read.</param>
  ''' <param name="errLog">The Log to which to record any problems that arrise.
  ''' </param>
  ''' <returns>A log containing all of the problems that occur or Nothing if 
  ''' none did, same as the passed in log otherwise.</returns>
  ''' <remarks>NOTE that __IF__ derived classes add immutables to the end of the 
  ''' list AND the derived class does not use this method, then the call to 
  ''' Me.RefreshPersistantsList will have to be inserted at the end of the derived
  ''' class' method after the call from the immediate base to avoid problems 
  ''' copying or comparing objects whose persistants lists have not been 
  ''' updated.</remarks>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
      forAppVersion As Version, Optional errLog As Log = Nothing) As Log

    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' A missing capacity becomes 0.0, which CheckCapacity then reports as zero. The field is set
    ' directly, so loading records no undo and raises no capacity events.
    _capacity = ExtractDouble(from, CAP_TAG, 0.0, errLog, StringID, "")

    Return errLog
  End Function 'Deserialize

#End Region 'To/From File

#Region "Construction"

  ''' <summary>Std. parameterless constructor.</summary>
  ''' <remarks>Should not be used in general.</remarks>
  Public Sub New()
    ' An empty name; a usable spec needs a name set afterwards.
    Call Me.New(String.Empty)
  End Sub 'New

  ''' <summary>
  ''' Constructor allows setting the ID associated with this spec to a valid
  ''' value.
  ''' </summary>
  ''' <param name="name">The name to use for this spec.  This spec is recognized
  ''' nearly exclusively by ID, but the user will see the Name.</param>
  ''' <remarks></remarks>
  Public Sub New(name As String)
    MyBase.New(name)
  End Sub 'New

  ''' <summary>Construct a spec from informamtion found in the database.</summary>
  ''' <param name="specRow">The spec row from which to extract the notes, cost,
  ''' opcost, capacity, weight, volume, and unitSystem.</param>
  ''' <remarks></remarks>
  Public Sub New(specRow As SpecificationDBDataSet.PropaneTankSpecsRow)
    ' MyClass calls this class's constructor even if a subclass is being built.
    MyClass.New(specRow.StringID)
    ' Takes the stored GUID so the spec keeps its database identity instead of a fresh UID.
    ResetUID(specRow.GUID)

    Notes = specRow.Notes
    ' Goes through the Capacity property, so each row value runs the undoable change path and
    ' raises the capacity events.
    Capacity = specRow.Capacity
    OperationalCost = specRow.OpCost
    Cost = specRow.Cost
    Volume = specRow.Volume
    Weight = specRow.Weight
    UnitSystem = FindUnitSystem(specRow.UnitSystem)
  End Sub 'New

  ''' <summary>
  ''' Makes a copy of the given state specification.  The given spec's attributes are copied Into this one.
  ''' </summary>
  ''' <param name="copy">The object which is to be copied.</param>
  ''' <param name="copyUID">Whether or not to copy the UID also.</param>
  ''' <remarks></remarks>
  Public Sub New(copy As PropaneTankSpec, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    ' The field is copied directly, so copying raises no change events and records no undo.
    _capacity = copy._capacity
  End Sub 'New

#End Region 'Construction

#End Region 'Public Interface

#Region "Private Implementation"

#Region "Entity Management"

  ''' <summary>Overrides the base method to get a simpler typename for GUIs</summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' Short type name for display in the user interface.
      Return GetTypeName(Of PropaneTankSpec)(Me, "Name")
    End Get
  End Property 'TypeName

#End Region 'Entity Management

#Region "Capacity"

  ''' <summary>Added this value tag to the base set.</summary>
  ''' <remarks></remarks>
  Private Const CAP_TAG As String = "Capacity"

  ''' <summary>The capacity of the tank.</summary>
  ''' <remarks></remarks>
  Private _capacity As Double

  ''' <summary>
  ''' Looks up the Capacity property that takes no index, not the indexed setter. Renaming the
  ''' property or CAP_TAG breaks this lookup.
  ''' </summary>
  <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810")>
  Private Shared ReadOnly CAPACITY_PROP As Reflection.PropertyInfo =
    GetType(PropaneTankSpec).GetProperty(CAP_TAG, System.Type.EmptyTypes)

#End Region 'Capacity

#Region "Log Entry Creation"


  ''' <summary>
  ''' This manages entries for instance of this type and all subclasses.
  ''' LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY).AddEntry(genericErrLog, specToLog, 
  ''' Driver.LogEntryRegistry)
  ''' </summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(PropaneTankSpec), False)

  ''' <summary>Registers all of the log entry prototypes used by instances of
  ''' this class so that they are available in log entries.</summary>
  ''' <remarks></remarks>
  <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810")>
  Shared Sub New()
    ' {0} receives the type and ID string that CheckCapacity passes in.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_CAPACITY) = MakePrototype(LogCategories.Error,
      "{0} has a negative capacity value.",
      "Propane tank capacity values must be greater than or equal to 0 and should be strictly greater.",
      New String() {"The type and name of this propane tank specification."})
    ' Zero is only a sanity warning, because a zero-capacity tank is allowed on purpose.
    LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY) = MakePrototype(LogCategories.Error,
      "{0} has an capacity value of zero.",
      "Propane tank capacity values should be greater than 0.  They can be equal to zero if you wish for some reason to suggest that you will be paying for and installing a tank that holds no fuel.  If you are trying to suggest that there is actually no tank here at all, please use the No Tank specification.  If the specified input is indeed what you want, you can ignore this warning.",
      New String() {"The type and name of this propane tank specification."})

    ' Ensures the manager was created for this type before any entries are made.
    LOGENTMGR.AssertEntityType(GetType(PropaneTankSpec))
  End Sub

#End Region 'Log Entry Creation

#End Region 'Private Implementation

End Class 'PropaneTankSpec
