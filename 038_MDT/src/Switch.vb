' Models a microgrid switch entity with a two-state default position (normally open or normally
' closed) on top of the shared specified, unreliable, fragile node base class. The default state
' is the only field this type adds, and it is carried through every path: undoable property
' changes that raise four events, property-grid loading, equality checks, cloning and byte-sized
' archive serialization. Specifications come from the shared Driver instance, and the Driver's
' RemovedSwitchSpecification event keeps this switch's allowed and baseline specifications in step
' with it. Technology options are built from the allowed specifications, with one suboption for
' each.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports System.Reflection
Imports DRANONO
Imports TMO.Time
Imports TMO.UI
Imports TMO.UI.Scenarios
Imports TMO.UI.Time

<TypeName("switch")>
Public Class Switch
  Inherits SpecifiedUnreliableFragileMicrogridNodeEntity(Of SwitchSpec)
  Implements IGridComponent

  Public Event ChangingDefaultState As Common.Events.UtilFuncs.EventHandler(Of Switch, ModifyingValueEventArgs(Of DefaultStateEnum))
  Public Event AfterChangingDefaultState As Common.Events.UtilFuncs.EventHandler(Of Switch, ModifyingValueEventArgs(Of DefaultStateEnum))
  Public Event ChangedDefaultState As Common.Events.UtilFuncs.EventHandler(Of Switch, ModifiedValueWithUndoEventArgs(Of DefaultStateEnum))
  Public Event ChangeDefaultStateCanceled As Common.Events.UtilFuncs.EventHandler(Of Switch, ModifyValueCanceledEventArgs(Of DefaultStateEnum))

  ''' <summary>
  ''' The shared log manager holds the error prototypes set up in the shared constructor, and
  ''' CheckIsOwned uses it to add entries.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Switch), False)
  ''' <summary>
  ''' Passing Type.EmptyTypes selects the parameterless DefaultState property rather than the
  ''' overload indexed by an undo pack, and the undoable setter receives this reflection handle.
  ''' </summary>
  Private Shared ReadOnly DEF_STATE_PROP As PropertyInfo = GetType(Switch).GetProperty(DEF_STATE_TAG, Type.EmptyTypes)
  Private Const DEF_STATE_TAG As String = "DefaultState"

  ''' <summary>
  ''' Declared WithEvents so that myDriver_RemovedSwitchSpecification is wired to the shared Driver
  ''' when each switch is constructed.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE
  Private _defState As DefaultStateEnum

' $$$$$$$$ Implementation of TMO.IModelEntity members 
#Region "Implementation of TMO.IModelEntity"
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property


#End Region


' ^^^^^^^^ End Implementation of TMO.IModelEntity members 


  
#Region "Implementation of IGridComponent"
  Public Overloads Overrides Function GetChosenSpecification(ByVal fromSR As SiteRealization) As SwitchSpec
    ' Either a missing site realization or a missing microgrid entry in it yields Nothing rather
    ' than an exception.
    Dim mgr As MicrogridRealization = If(fromSR Is Nothing, Nothing, fromSR(Microgrid))
    Return If(mgr Is Nothing, Nothing, mgr.SwitchSpecification(Me))
  End Function


  Public Overloads Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)

   
    ' The default state is shown by its display name, so NormallyOpen appears as "Normally Open".
    pe.AddSubProperty("Default State", GetEnumDisplayValue(DefaultState, "Name"), "Basic Properties", "", Nothing, Nothing, Nothing)

    Dim mgr As MicrogridRealization = If(sr Is Nothing, Nothing, sr(Microgrid))
    Dim gs As UnreliableOperableStatistics = If(mgr Is Nothing, Nothing, mgr.SwitchStatistics(Me))
    ' Statistics are only loaded when a realization exists and holds statistics for this switch;
    ' otherwise the jump skips straight past them, leaving only the base and default-state
    ' entries.
    If gs Is Nothing Then GoTo doneStats

    ' The same realization that supplied the statistics supplies the chosen specification, so both
    ' describe one configuration.
    Dim gspec As SwitchSpec = mgr.SwitchSpecification(Me)
    gs.LoadUnreliableOperablePropertyEntries(Of FailureMode)(Me, gspec, pe, "Failure Statistics", "Operating Statistics")

doneStats:
  End Sub


  Public Overrides ReadOnly Property MinConnections() As Integer
    Get
      ' A switch sits between two parts of the grid, so it needs at least two connections.
      Return 2
    End Get
  End Property


  Public Overrides  ReadOnly Property TestCanBeConnectedToByPath(ByVal other As  IMicrogridNode) As Log
    Get
      Return EMPTY_LOG
    End Get
  End Property

  
#End Region

#Region "Implementation of TMO.ISpecifiedMicrogridEntity"
  Public Overrides ReadOnly Property NullSpecification() As Specification
    Get
      Return Driver.INSTANCE.NullSwitchSpec
    End Get
  End Property


  Public Overrides ReadOnly Property AllSpecifications() As IEnumerable(Of Specification)
    Get
      Return Driver.INSTANCE.SwitchSpecifications
    End Get
  End Property


  
#End Region

#Region "Implementation of TMO.IMicrogridEntity"
  Public Overrides Sub Install(ByVal into As Microgrid, Optional undos As  IUndoPack = Nothing)
    ' The ID is run through GenerateTempName against the target microgrid's existing switches
    ' before the switch is added there with the caller's undo pack.
    StringID = GenerateTempName(StringID, 1, into.Switches, True, False)
    into.Switches.Add(Me, undos)
  End Sub


  Public Overrides Sub Install(ByVal into As Site, Optional undos As  IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Switch", undos )
  End Sub

  
  
#End Region

#Region "Implementation of TMO.IComplexOptionMember"
  Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      Return ComplexOption IsNot Nothing
    End Get
  End Property

#Region "Implementation of TMO.IComplexOptionMember(Of in TOption As TMO.IComplexOption)"
  Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      ' The owning design option is looked up through each option's Switches collection, and
      ' IsInComplexOption is true exactly when this returns something.
      Return FindMicrogridEntityComplexOption(Of Switch)(Me, Function(mdo As MicrogridDesignOption) mdo.Switches)
    End Get
  End Property

#End Region


#End Region

  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    SpecifiedUnreliableFragileSiteEntity(Of SwitchSpec).RegisterAllLogEntries(reg) : LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  Public Shared Shadows Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "switches", Optional threshold As Integer = 10 )
    SpecifiedUnreliableFragileSiteEntity(Of SwitchSpec).CompressLogEntries(errLog, entTypeName, threshold)
  End Sub


  <EventAffiliatedValue>
  <Description("The default state of the switch (may be used to determine path priority).")>
  Public Property DefaultState As DefaultStateEnum
    Get
      Return _defState
    End Get
    Set(value As DefaultStateEnum)
      ' A plain assignment still goes through the undoable path, using a fresh unnamed undo pack,
      ' so the change events and property notification fire either way.
      DefaultState(New UndoPack("")) = value
    End Set
  End Property


  Public WriteOnly Property DefaultState(undos As IUndoPack) As DefaultStateEnum
    Set(value As DefaultStateEnum)
      ' The helper raises ChangingDefaultState, AfterChangingDefaultState, ChangedDefaultState or
      ' ChangeDefaultStateCanceled around the change to _defState, then raises the
      ' property-changed notification through the base class with the built description.
      UndoManager.ExecuteUndoablePropertyChange(Of Switch, DefaultStateEnum)(Me, DEF_STATE_TAG, _defState, value,
          ChangingDefaultStateEvent, AfterChangingDefaultStateEvent, ChangedDefaultStateEvent, ChangeDefaultStateCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s), DEF_STATE_PROP, "default state change",
          Common.Entities.UtilFuncs.BuildChangeDescription("Default State", Me, _defState, value), undos, Nothing, True)
    End Set
  End Property


  Public Shared ReadOnly Property DefaultStateDescription As String
    Get
      Return GetDisplayValue(GetType(Switch), DEF_STATE_TAG)
    End Get
  End Property


  Public ReadOnly Property IsNormallyOpen As Boolean
    Get
      Return _defState = DefaultStateEnum.NormallyOpen
    End Get
  End Property


  Public ReadOnly Property IsNormallyClosed As Boolean
    Get
      Return _defState = DefaultStateEnum.NormallyClosed
    End Get
  End Property


  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' With fewer than two allowed specifications there is no choice to make, so no option is
    ' returned; for example one spec gives Nothing, while three give an option with three
    ' suboptions.
    If Specifications.Count < 2 Then Return Nothing

    Dim opt As New SwitchOption(myMicrogrid, Me)
    ' The option is conditioned before suboptions are added, and MakeAllSuboptions then appends
    ' one per specification in list order.
    ConditionTechnologyOption(opt)
    MakeAllSuboptions(opt)
    Return opt
  End Function


  Public ReadOnly Property AllAllowableSpecsHaveImpedance As Boolean
    Get
      ' True only when none of the allowed specifications has a zero-magnitude impedance.
      Return Not HasAnyZeroMagImpedances(Specifications)
    End Get
  End Property


  Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A switch counts as owned if it belongs to a design option or its GUID is a key in its
    ' microgrid's Switches collection; otherwise an UNOWNED error naming it is added.
    If IsInComplexOption Then Return errLog
    If Microgrid IsNot Nothing AndAlso Microgrid.Switches.ContainsKey(Me.GUID) Then Return errLog

    LOGENTMGR.AddEntryIf(Of String)(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function


  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New Switch(Me, copyUID)
  End Function


  Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
    Return New Switch(Me, forMG, copyUID)
  End Function


  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim sw As Switch = TryCast(obj, Switch)
    ' Value equality is delegated to the = operator, so two distinct switches with equal base data
    ' and the same default state are equal.
    Return sw IsNot Nothing AndAlso Me = sw
  End Function


  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim sw As Switch = TryCast(other, Switch)
    If sw Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    ' The base comparison runs first with the GUID map, and the default state is compared only if
    ' it passes.
    Return sw._defState = _defState
  End Function


  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim sw As Switch = TryCast(other, Switch)
    If sw Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Return sw._defState = _defState
  End Function


  Public Shared Operator =(o1 As Switch, o2 As Switch) As Boolean
    If o1 Is o2 Then Return True
    ' Both operands are cast to the base node type so the base class's operator does the shared
    ' comparison instead of this operator calling itself.
    If Not (CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of SwitchSpec)) = CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of SwitchSpec))) Then Return False
    Return o1._defState = o2._defState
  End Operator


  Public Shared Operator <>(o1 As Switch, o2 As Switch) As Boolean
    Return Not (o1 = o2)
  End Operator


  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' The state is written as one byte under the "DefaultState" tag after all base data.
    into.AddByte(DEF_STATE_TAG, CByte(_defState))
    Return errLog
  End Function


  Public Overrides Function Deserialize(typeTag As Object, [from] As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
    ' If the byte can't be read, the fallback is 0, which maps to NormallyOpen.
    _defState = CType(ExtractByte([from], DEF_STATE_TAG, CByte(0), errLog, StringID, ""), DefaultStateEnum)
    Return errLog
  End Function


  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' After the base references are resolved, this switch's specification references are matched
    ' against the Driver's current switch specifications.
    ResolveSpecificationReferences(Driver.INSTANCE.SwitchSpecifications)
  End Sub


  Private Sub myDriver_RemovedSwitchSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SwitchSpec)) Handles myDriver.RemovedSwitchSpecification
    ' Both the removal from the allowed list and any baseline reset are recorded in the event's
    ' undo pack, so a single undo restores both.
    Specifications.Remove(args.Item, args.UndoPack)
    If args.Item Is BaselineSpecification Then
      ' A removed baseline is replaced by the null specification, so the baseline never points at
      ' a specification the Driver no longer has.
      BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullSwitchSpec
    End If
  End Sub


  Private Sub MakeAllSuboptions(into As SwitchOption)
    ' A Nothing option is skipped instead of raising an error; MakeSuboption repeats the same
    ' check.
    If into Is Nothing Then Return

    For Each spec As SwitchSpec In Specifications
      MakeSuboption(spec, into)
    Next
  End Sub


  Private Sub MakeSuboption(forSpec As SwitchSpec, into As SwitchOption)
    If into Is Nothing Then Return

    into.ModelSuboptions.Add(New SwitchSpecSuboption(into, myMicrogrid, forSpec))
  End Sub


  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error Or LogCategories.Error,
        "{0} is not part of a microgrid or a microgrid design option.",
        "This can happen when a switch is created but not explicitly added to a microgrid or microgrid design option.",
        New String() {"The type and name of the this generator."})
    ' Checked once per type, before any instance exists.
    LOGENTMGR.AssertEntityType(GetType(Switch))
  End Sub


  Public Sub New(mg As Microgrid)
    Me.New(mg, String.Empty)
  End Sub


  Public Sub New(mg As Microgrid, name As String)
    MyBase.New(mg, name)
    ' New switches start normally closed, with the null specification as their baseline until a
    ' real one is chosen.
    _defState = DefaultStateEnum.NormallyClosed
    BaselineSpecification = Driver.INSTANCE.NullSwitchSpec
  End Sub


  Public Sub New(copy As Switch, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub


  Public Sub New(copy As Switch, forMG As Microgrid, Optional copyUID As Boolean = False)
    MyBase.New(copy, forMG, copyUID)
    ' The base copy constructor handles IDs and shared data, and only the default state is copied
    ' here.
    _defState = copy._defState
  End Sub


  ''' <summary>
  ''' Backed by a byte to match the single-byte archive form; NO and NC are aliases that share the
  ''' values 0 and 1 with NormallyOpen and NormallyClosed, so they compare equal to them.
  ''' </summary>
  Public Enum DefaultStateEnum As Byte
    <Display(Name:="Normally Open")>
    NormallyOpen = 0
    <Display(Name:="Normally Closed")>
    NormallyClosed = 1
    <Display(Name:="Normally Open")>
    NO = 0
    <Display(Name:="Normally Closed")>
    NC = 1
  End Enum


  Private Enum ERRS As Integer
    UNOWNED = 0
  End Enum


End Class
