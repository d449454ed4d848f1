Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Defines the hazards that are executed on a facility.
''' </summary>
<Serializable, TypeName("hazard")>
Public Class Hazard : Inherits Entity

#Region "Events"

   ''' <summary>
   ''' The NonSerialized attribute keeps subscribed handlers out of the saved state.
   ''' </summary>
   <NonSerialized>
   Public Event ChangingIntensityGenerator As EventHandler(Of Hazard, ModifyingValueEventArgs(Of IDistribution))
   <NonSerialized>
   Public Event AfterChangingIntensityGenerator As EventHandler(Of Hazard, ModifyingValueEventArgs(Of IDistribution))
   <NonSerialized>
   Public Event ChangedIntensityGenerator As EventHandler(Of Hazard, ModifiedValueWithUndoEventArgs(Of IDistribution))
   <NonSerialized>
   Public Event ChangeIntensityGeneratorCanceled As EventHandler(Of Hazard, ModifyValueCanceledEventArgs(Of IDistribution))
   <NonSerialized>
   Public Event ChangeUnitsCanceled As EventHandler(Of Hazard, ModifyValueCanceledEventArgs(Of String))
   <NonSerialized>
   Public Event ChangedUnits As EventHandler(Of Hazard, ModifiedValueWithUndoEventArgs(Of String))
   <NonSerialized>
   Public Event AfterChangingUnits As EventHandler(Of Hazard, ModifyingValueEventArgs(Of String))
   <NonSerialized>
   Public Event ChangingUnits As EventHandler(Of Hazard, ModifyingValueEventArgs(Of String))

#End Region ' Events

#Region "Constants"

   ''' <summary>
   ''' Log entries
   ''' </summary>
   Private Enum ERRS
      ''' <summary>
      ''' This value is the key that both the prototype in the shared constructor and the entry
      ''' added in CheckIntensityGenerator refer to.
      ''' </summary>
      NO_INTENSITY_GENERATOR
   End Enum

   ''' <summary>
   ''' Expected intensity generator names
   ''' </summary>
   <NonSerialized>
   Public Shared ReadOnly IG_DISTS As String() = {
         GetTypeName(Of Discrete)("Name"),
         GetTypeName(Of Exponential)("Name"),
         GetTypeName(Of Triangular)("Name"),
         GetTypeName(Of Normal)("Name"),
         GetTypeName(Of LogNormal)("Name"),
         GetTypeName(Of Fixed)("Name"),
         GetTypeName(Of Uniform)("Name")
      }

   ''' <summary>
   ''' This label is used both as an archive key and as the field name shown in distribution
   ''' messages.
   ''' </summary>
   Private Const IG_TAG As String = "Intensity Generator"
   ''' <summary>
   ''' This value must match the Units property name, because UNITS_PROP looks the property up by
   ''' it.
   ''' </summary>
   Private Const UNITS_TAG As String = "Units"

   ''' <summary>
   ''' The reflection property information
   ''' </summary>
   <NonSerialized>
   Private Shared ReadOnly IG_PROP As PropertyInfo = GetType(Hazard).GetProperty("IntensityGenerator", Type.EmptyTypes)
   ''' <summary>
   ''' The reflection property information
   ''' </summary>
   <NonSerialized>
   Private Shared ReadOnly UNITS_PROP As PropertyInfo = GetType(Hazard).GetProperty(UNITS_TAG, Type.EmptyTypes)

   ''' <summary>
   ''' The log entry manager
   ''' </summary>
   <NonSerialized>
   Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Hazard), False)
#End Region ' Constants

#Region "Attributes"

   ''' <summary>
   ''' defines the value that describes the intensity generator
   ''' </summary>
   ''' <remarks>
   ''' This value defnies the interarrival time for every hazard
   ''' </remarks>
   Private _intensityGen As IDistribution

   ''' <summary>
   ''' defines the string for the unit under which intensity generator is returning
   ''' </summary>
   Private _units As String

#End Region ' Attributes

#Region "Properties"

   ''' <see cref="IEntity.TypeName"/>
   Public Overrides ReadOnly Property TypeName() As String
      Get
         ' The name comes from this instance's type, so a subclass reports its own type name.
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' Returns true if this instance is explicitly defined as null.
   ''' </summary>
   Public Overridable ReadOnly Property IsNull As Boolean
      Get
         ' Subclasses that stand for an explicit null hazard override this to return True.
         Return False
      End Get
   End Property
#End Region ' Properties

#Region "Logging and bault"

   ''' <see cref="Entity.GetEntryPrototypes"/>
   Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      ' The base prototypes are listed first, followed by this type's own entries.
      MyBase.GetEntryPrototypes(into)
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   ''' <summary>
   ''' Static log entry registration function.
   ''' </summary>
   Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
      Entity.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub
#End Region ' Logging and bault

#Region "Functions"

   ''' <summary>
   ''' Checks the intensity generator of this hazard.
   ''' </summary>
   ''' <param name="errLog">Holds non-terminal errors encountered while checking the values.</param>
   ''' <returns>The given log.</returns>
   Public Overridable Function CheckIntensityGenerator(owner As String, Optional errLog As Log = Nothing) As Log
      ' This must run before any Merge, because errLog is optional and may come in as Nothing.
      ValidateLog(errLog)
      If Me._intensityGen Is Nothing Then
         ' The arguments fill {0} and {1} of the NO_INTENSITY_GENERATOR prototype, in that
         ' order.
         LOGENTMGR.AddEntryIf(ERRS.NO_INTENSITY_GENERATOR, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)
      Else
         ' The distribution's own messages are tagged with this hazard and its owner before
         ' they are merged into the caller's log.
         Dim dLog As Log = Me._intensityGen.CheckDistribution()
         UtilFuncs.ProcessDistributionMessages(Me, owner, IG_TAG, dLog)
         errLog.Merge(dLog)
         ' The custom-distribution warning is skipped when the driver runs as PyMDT.
         If UtilFuncs.IsACustomDistribution(Me._intensityGen) AndAlso Not Driver.INSTANCE.IsPyMDT Then errLog.Merge(UtilFuncs.CreateCustomDistributionWarning(Me, owner, IG_TAG))
      End If
      Return errLog
   End Function

   ''' <summary>
   ''' Verify whether this hazard can be used for a facility in a running simulation.
   ''' </summary> 
   ''' <returns>A log that will contain any warnings or errors that preclude this hazard from being used in a simulation.</returns>
   Public Overridable Overloads Function VerifyUsability(owner As String, Optional errLog As Log = Nothing) As Log
      ' The base checks run first, and their returned log collects the intensity checks.
      errLog = MyBase.VerifyUsability(errLog)
      CheckIntensityGenerator(owner, errLog)
      Return errLog
   End Function

   ''' <summary>
   ''' Verify whether this hazard can be used for a facility in a running simulation without
   ''' considering the owning facility (see <see cref="Facility"/>).
   ''' </summary> 
   ''' <returns>A log that will contain any warnings or errors that preclude this facility from
   ''' being used in a simulation.</returns>
   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ' With no owning facility known, "unspecified" appears as the owner in every message.
      Return VerifyUsability("unspecified", errLog)
   End Function

   ''' <summary>
   ''' <see cref="Entity.CheckEntityNotesForToDos(Log, Boolean)"/>
   ''' </summary>
   Public Overridable Function CheckHazardNotesForToDos(Optional toDoLog As Log = Nothing,
                                           Optional ignoreCase As Boolean = True) As Log
      Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
   End Function

   ''' <see cref="IEntity.Clone"/>
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      Return New Hazard(Me, copyUID)
   End Function

   ''' <see cref="IUniquelyIdentified.Equals(Object)"/>
   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim o As Hazard = TryCast(obj, Hazard)
      If o Is Nothing Then Return False
      ' This compares by value through the = operator, not by reference.
      Return Me = o
   End Function

   ''' <summary>
   ''' Determines whether this hazard can be considered equal to a specified Entity.
   ''' </summary>
   ''' <param name="other">An entity of any type to be compared with this one.</param>
   ''' <returns>true if the specified Entity is a Hazard, the same Hazard as this one, 
   ''' or has all the same properties as this unit, even if they are points to different 
   ''' objects; false otherwise. If both this hazard and other are null, then these units are 
   ''' considered equal.</returns>
   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      Dim that As Hazard = TryCast(other, Hazard)
      If that Is Nothing Then Return False
      ' The base comparison runs first so that a mismatch there ends the check before the field
      ' comparisons.
      If Not MyBase.Equals(other, idMap) Then Return False
      If Not EqualsMaybeNull(Me._units, that._units) Then Return False
      If Not EqualsMaybeNull(Me._intensityGen, that._intensityGen) Then Return False
      ' if we made it through all of those then we are the same
      Return True
   End Function

   ''' <see cref="IUniquelyIdentified.NonGUIDEquals(IUniquelyIdentified)"/>
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      Dim that As Hazard = TryCast(other, Hazard)
      If that Is Nothing Then Return False
      If Not MyBase.NonGUIDEquals(other) Then Return False
      If Not EqualsMaybeNull(Me._units, that._units) Then Return False
      If Not EqualsMaybeNull(Me._intensityGen, that._intensityGen) Then Return False
      ' if we made it through all of those then we are the same
      Return True
   End Function

   ''' <summary>
   ''' Determines whether two Hazards have the same value.
   ''' </summary>
   ''' <param name="o1">The first Hazard to examine.</param>
   ''' <param name="o2">The second Hazard to examine.</param>
   ''' <returns>true if the objects have the same value; otherwise, false. If both 
   ''' this hazard and other are null, then these hazards are considered equal.</returns>
   Public Overloads Shared Operator =(o1 As Hazard, o2 As Hazard) As Boolean
      ' This also covers the case where both operands are Nothing.
      If o1 Is o2 Then Return True
      ' The cast picks Entity's operator for the base fields instead of calling this operator
      ' again.
      If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
      If Not EqualsMaybeNull(o1._units, o2._units) Then Return False
      If Not EqualsMaybeNull(o1._intensityGen, o2._intensityGen) Then Return False
      ' if we made it through all of those then we are the same
      Return True
   End Operator

   ''' <summary>
   ''' Determines whether two Hazards are different.
   ''' </summary>
   ''' <param name="o1">The first Hazard to examine.</param>
   ''' <param name="o2">The second Hazard to examine.</param>
   ''' <returns>true if the objects do not have the same value; otherwise, false. If both 
   ''' this hazard and other are null, then these hazards are considered equal.</returns>
   Public Overloads Shared Operator <>(o1 As Hazard, o2 As Hazard) As Boolean
      Return Not (o1 = o2)
   End Operator

   ''' <see cref="Entities.Entity.Serialize"/>
   Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
      ' The tag names are the archive keys that Deserialize reads. Renaming them breaks loading
      ' of existing saved data.
      into.AddObject(IG_TAG, Me.IntensityGenerator)
      into.AddString(UNITS_TAG, _units)
      Return errLog
   End Function

   ''' <see cref="Entities.Entity.Deserialize"/>
   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
      ' No log is passed here, so a missing generator is not reported at load time.
      ' CheckIntensityGenerator reports it later.
      Me._intensityGen = ExtractObject(Of IDistribution)(from, IG_TAG, Me.StringID)
      ' Units that are missing from the archive load as "".
      Me._units = ExtractString(from, UNITS_TAG, "", errLog, Me.StringID, "")
      ' Events are not raised during loading, so the generator's units are set here by hand.
      ' The hazard's stored units override any units the distribution was saved with.
      If Me._intensityGen IsNot Nothing Then Me._intensityGen.Units = Me._units
      Return errLog
   End Function
#End Region ' Functions

#Region "Constructors"

   ''' <summary>
   ''' Registers the log entry prototypes.
   ''' </summary>
   Shared Sub New()
      ' The message has two placeholders. Their order must match the arguments passed in
      ' CheckIntensityGenerator.
      LOGENTMGR.Prototype(ERRS.NO_INTENSITY_GENERATOR) = MakePrototype(LogCategories.Error,
         "An intensity distribution has not been defined for {0} of {1}.",
         "An intensity distribution must be supplied for all hazards even if it is a fixed value or infinite.",
         {"The type and name of this hazard.", "The owner of this hazard."})
      ' This checks that the log manager was built for the Hazard type.
      LOGENTMGR.AssertEntityType(GetType(Hazard))
   End Sub

   ''' <summary>
   ''' Default Constructor.
   ''' </summary>
   Public Sub New()
      MyBase.New(String.Empty, True, True)
   End Sub

   ''' <summary>
   ''' Basic Constructor
   ''' </summary>
   ''' <param name="name">The name of the hazard</param>
   Public Sub New(name As String)
      MyBase.New(name, True, True)
   End Sub

   ''' <summary>
   ''' <see cref="IEntity.CreateCopy(Boolean)">Standard copy constructor</see>
   ''' </summary>
   Public Sub New(copy As Hazard, Optional copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      ' The copy gets its own distribution, so a change on either hazard leaves the other's alone.
      _intensityGen = copy._intensityGen?.Clone()
      _units = copy._units
   End Sub

#End Region ' Constructors

#Region "Setting Properties"

   ''' <value>sets the influence generator object</value>
   ''' <remarks>This is the preferred way to set the influence generator</remarks>
   <EventAffiliatedValue>
   Public Property IntensityGenerator As IDistribution
      Get
         Return Me._intensityGen
      End Get
      Set(value As IDistribution)
         ' Each plain assignment gets its own fresh unnamed undo pack.
         Me.IntensityGenerator(New UndoPack("")) = value
      End Set
   End Property

   ''' <value>sets the influence generator object</value>
   ''' <remarks>This is the preferred way to set the influence generator</remarks>
   Public WriteOnly Property IntensityGenerator(undos As IUndoPack) As IDistribution
      Set(value As IDistribution)
         ' The wrapping happens before the undo call, so the stored value, the undo record and
         ' the change description all use the wrapped distribution.
         value = UtilFuncs.WrapCustomDistributionIfNeeded(value)
         ' The old value comes from the field, and the description is built from the old value
         ' and the new, possibly wrapped, value.
         UndoManager.ExecuteUndoablePropertyChange(
               Of Hazard, IDistribution
            )(Me, "IntensityGenerator", Me._intensityGen, value,
              Me.ChangingIntensityGeneratorEvent, Me.AfterChangingIntensityGeneratorEvent,
              Me.ChangedIntensityGeneratorEvent, Me.ChangeIntensityGeneratorCanceledEvent,
              AddressOf RaisePropertyChanged, IG_PROP, "intensity generator change",
              Common.Entities.UtilFuncs.BuildChangeDescription(Of IDistribution)(IG_TAG, Me, Me._intensityGen, value),
              undos
            )
      End Set
   End Property

   ''' <value>sets the unit to which hazard is charged</value>
   <EventAffiliatedValue>
   Public Property Units As String
      Get
         Return Me._units
      End Get
      Set(value As String)
         Me.Units(New UndoPack("")) = value
      End Set
   End Property

   ''' <value>sets the unit to which hazard is charged</value>
   Public WriteOnly Property Units(undos As IUndoPack) As String
      Set(value As String)
         ' A setting that matches the current value returns before any undo record or event is
         ' created. VB string equality treats Nothing and "" as equal, so changing one into the
         ' other does nothing.
         If value = Me.Units Then Return
         UndoManager.ExecuteUndoablePropertyChange(Of Hazard, String
           )(Me, StringID,
             UNITS_TAG, Me._units, value,
             AddressOf ResetUnits, Me.ChangingUnitsEvent,
             Me.AfterChangingUnitsEvent, Me.ChangedUnitsEvent, Me.ChangeUnitsCanceledEvent,
             AddressOf RaisePropertyChanged, UNITS_PROP, UNITS_TAG,
             Common.Undoing.UtilFuncs.BuildChangeDescription(Of String)("units", "hazard", Me.Units, value),
             undos)
      End Set
   End Property
#End Region ' Setting Properties

#Region "Value Setting Handlers"

   ''' <summary>
   ''' This keeps the generator's units the same as the hazard's after every change made through
   ''' the Units setter.
   ''' </summary>
   Private Sub me_ChangedUnits(sender As Hazard, args As ModifiedValueWithUndoEventArgs(Of String)) Handles Me.ChangedUnits
      'if units change we need to change units on distribution as well
      If Me._intensityGen IsNot Nothing Then Me._intensityGen.Units = args.NewValue
   End Sub

   ''' <summary>
   ''' A newly assigned generator takes the hazard's current units, replacing whatever units it
   ''' already had.
   ''' </summary>
   Private Sub me_ChangedIntensityGenerator(sender As Hazard, args As ModifiedValueWithUndoEventArgs(Of
     IDistribution)) Handles Me.ChangedIntensityGenerator
      'if units change we need to change units on distribution as well
      'the same needs to be done here
      If args.NewValue IsNot Nothing Then args.NewValue.Units = Me.Units
   End Sub

#End Region ' Value Setting Handlers

   ''' <summary>
   ''' This writes the field directly and skips the Units setter's equality check and undo
   ''' handling. It is handed to the undo manager as its way to assign the value.
   ''' </summary>
   Protected Sub ResetUnits(u As String)
      Me._units = u
   End Sub
End Class
