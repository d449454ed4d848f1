Imports System.Numerics
Imports System.Reflection
Imports Common
Imports Common.Events
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Specification for technologies that can enable or disable the propagation of electricity through a wire.
''' </summary>
<Util.TypeNameAttribute("switch specification")> _
Partial Public Class SwitchSpec
  Inherits Specification
  Implements IImpedes

#Region "Impedance"

  Private Const IMP_TAG As String = "Impedance"

  ''' <summary>
  ''' Looked up with no index parameters, so this finds the parameterless Impedance, not the
  ''' undo-pack overload. Renaming the property makes GetProperty return Nothing.
  ''' </summary>
  Private Shared ReadOnly IMPEDANCE_PROP As PropertyInfo = GetType(SwitchSpec).GetProperty(IMP_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' Data backing fields.
  ''' </summary>
  Private _impedance As Complex

  Public Event ChangingImpedance As Events.UtilFuncs.EventHandler(Of IImpedes, ModifyingValueEventArgs(Of Complex)) Implements IImpedes.ChangingImpedance
  Public Event AfterChangingImpedance As Events.UtilFuncs.EventHandler(Of IImpedes, ModifyingValueEventArgs(Of Complex)) Implements IImpedes.AfterChangingImpedance
  Public Event ChangedImpedance As Events.UtilFuncs.EventHandler(Of IImpedes, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IImpedes.ChangedImpedance
  Public Event ChangeImpedanceCanceled As Events.UtilFuncs.EventHandler(Of IImpedes, ModifyValueCanceledEventArgs(Of Complex)) Implements IImpedes.ChangeImpedanceCanceled

#End Region

#Region "Properties"

  ''' <summary>
  ''' This must be overridden to return the appropriate type name.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of SwitchSpec)(Me, "Name")
    End Get
  End Property

  Public Overrides Function InstallSelf(Optional ByVal undos As Undoing.IUndoPack = Nothing) As Boolean
    Return ExecuteInstallSelf(Of SwitchSpec)(Me, Driver.INSTANCE.switchSpecifications, undos)
  End Function

  Public Overrides Function UpdateSelf(Optional ByVal undos As Undoing.IUndoPack = Nothing) As Boolean
    Return ExecuteUpdateSelf(Of SwitchSpec)(Me, Driver.INSTANCE.switchSpecifications, undos)
  End Function

#Region "IImpedes Implementation"

  ''' <summary>
  ''' Gets or sets the impedance for this switch.
  ''' </summary>
  Public Property Impedance() As Complex Implements IImpedes.Impedance
    Get
      Return _impedance
    End Get
    Set(value As Complex)
      ' Each plain assignment gets its own new, unnamed undo pack.
      Me.Impedance(New Undoing.UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the impedance of this switch.
  ''' </summary>
  ''' <param name="undos">The undo pack</param>
  ''' <remarks>The impedance of this switch must be greater than or equal to 0.  It is strictly recommended that it be greater than zero.</remarks>
  Public WriteOnly Property Impedance(ByVal undos As Undoing.IUndoPack) As Complex Implements IImpedes.Impedance
    Set(value As Complex)
      ' Every impedance write ends up here. ResetImpedance is passed as the raw setter. Negative
      ' or zero values are not rejected; CheckImpedance only reports them.
      UndoManager.ExecuteUndoablePropertyChange(Me, Me, IMP_TAG, _impedance, value, _
                                                AddressOf ResetImpedance, _
                                                ChangingImpedanceEvent, AfterChangingImpedanceEvent, ChangedImpedanceEvent, ChangeImpedanceCanceledEvent, _
                                                AddressOf RaisePropertyChanged, IMPEDANCE_PROP, "impedance change", _
                                                Entities.UtilFuncs.BuildChangeDescription(IMP_TAG, Me, _impedance, value), _
                                                undos, Nothing, True)
    End Set
  End Property

#Region "standard identifiers"

  ''' <summary>
  ''' Gets or sets the resistance of this switch
  ''' </summary>
  Public Property Resistance() As Double
    Get
      Return _impedance.Real
    End Get
    Set(value As Double)
      Me.Resistance(New Undoing.UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the resistance of this switch
  ''' </summary>
  Public WriteOnly Property Resistance(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' Keeps the current reactance and goes through the Impedance setter, so this raises
      ' impedance events and undoes as one impedance change. Example: 2+3i set to resistance 5
      ' becomes 5+3i.
      Me.Impedance(undos) = New Complex(value, _impedance.Imaginary)
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the reactance of this switch
  ''' </summary>
  Public Property Reactance() As Double
    Get
      Return _impedance.Imaginary
    End Get
    Set(value As Double)
      Me.Reactance(New Undoing.UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the reactance of this switch
  ''' </summary>
  Public WriteOnly Property Reactance(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' Keeps the current resistance. Example: 2+3i set to reactance 1 becomes 2+1i.
      Me.Impedance(undos) = New Complex(_impedance.Real, value)
    End Set
  End Property


#End Region

#Region "Descriptions"

  Public Shared ReadOnly Property ImpedanceDescription As String
    Get
      Return GetDisplayValue(GetType(SwitchSpec), IMP_TAG)
    End Get
  End Property


#End Region

#End Region

#End Region

  'This region houses document code associated with this object
#Region "Document Model"

#Region "Implicit"

  ''' <summary>
  ''' Reports problems and leaves the value unchanged; a null spec is skipped. Example: 0-1i logs
  ''' only the negative entry, 0+0i only the zero entry, and 0+2i logs nothing.
  ''' </summary>
  Public Overridable Function CheckImpedance(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    ValidateLog(errLog)

    If Me.IsNull Then Return errLog
    If _impedance.Real < 0 OrElse _impedance.Imaginary < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_IMPEDANCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    ' Complex equality needs both parts equal, so only 0+0i matches.
    If _impedance = Complex.Zero Then LOGENTMGR.AddEntryIf(ERRS.ZERO_IMPEDANCE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

    Return errLog
  End Function

  ''' <summary>
  ''' Load nominal properties for user tweaking.
  ''' </summary>
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)

    ' A null spec shows only the base entries.
    If Not Me.IsNull Then GetNominalImpedanceProperties(pe, Me)
  End Sub

#End Region

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    ' The copy constructor sets the field directly, so a clone raises no impedance events.
    Return New SwitchSpec(Me, copyUID)
  End Function

#Region "Explicit"

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.VerifyUsability(errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Collects any prototypes for this type.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal into As Collections.List(Of Logging.LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)

    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub
  ''' <summary>
  ''' Need to override to be sure inheritied values get propagated into this class.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As Logging.LogEntryRegistry(Of Integer, String))
    ' Base entries are registered first; without this call the inherited entries never reach the
    ' registry.
    Specification.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

#End Region

  'This region houses code that is specific to this class that won't show up in other places.
#Region "Custom"

#Region "IEntity Implementation"

  Public Overrides Sub CopyFrom(other As Entities.IEntity, Optional ByVal copyUID As Boolean = False, Optional ByVal undos As Undoing.IUndoPack = Nothing)
    ' Copying onto itself returns before any undo pack is built.
    If other Is Me Then Exit Sub

    ' One pack is shared by the base copy and the impedance change, so they undo together.
    If undos Is Nothing Then undos = Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
    MyBase.CopyFrom(other, copyUID, undos)
    ' Only another SwitchSpec supplies an impedance; other specification types copy just the
    ' base fields.
    Dim rDev As SwitchSpec = TryCast(other, SwitchSpec)
    If rDev IsNot Nothing Then
      ' Goes through the undoable setter, unlike the copy constructor, so events fire.
      Impedance(undos) = rDev._impedance
    End If
  End Sub

#End Region

#Region "Spec Interface"

  Public Overrides Function Difference(ByVal other As Specification, Optional ByVal intoDict As Collections.IDictionary(Of String, Util.Pair(Of Object, Object)) = Nothing) As Collections.IDictionary(Of String, Util.Pair(Of Object, Object))
    intoDict = MyBase.Difference(other, intoDict)

    ' A null or non-switch other yields only the base differences.
    If other Is Nothing Then Return intoDict

    Dim sOther As SwitchSpec = TryCast(other, SwitchSpec)
    If sOther Is Nothing Then Return intoDict

    ' The pair is (this value, other value). Add throws if the passed-in dictionary already
    ' holds IMP_TAG.
    If _impedance <> sOther.Impedance Then intoDict.Add(IMP_TAG, New Util.Pair(Of Object, Object)(_impedance, sOther.Impedance))

    Return intoDict
  End Function
#End Region

#Region "Standard Interface Implementations"

#Region "Standard Element Traits"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim other As SwitchSpec = TryCast(obj, SwitchSpec)
    ' Delegates to the = operator, which compares the base fields and then the impedance.
    Return (other IsNot Nothing) AndAlso (Me = other)
  End Function

  Public Overloads Overrides Function Equals(ByVal other As Entities.IEntity, ByVal idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False

    Dim rOther As SwitchSpec = TryCast(other, SwitchSpec)
    If rOther Is Nothing Then Return False

    Return (Me._impedance = rOther._impedance)
  End Function
  Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False

    Dim rOther As SwitchSpec = TryCast(other, SwitchSpec)
    If rOther Is Nothing Then Return False

    Return (Me._impedance = rOther._impedance)
  End Function

  Public Shared Operator =(ByVal o1 As SwitchSpec, ByVal o2 As SwitchSpec) As Boolean
    If o1 Is o2 Then Return True
    ' The casts select the Specification operator. Writing o1 = o2 here would call this operator
    ' again and never return.
    If Not CType(o1, Specification) = CType(o2, Specification) Then Return False

    Return (o1._impedance = o2._impedance)
  End Operator

  Public Shared Operator <>(ByVal o1 As SwitchSpec, ByVal o2 As SwitchSpec) As Boolean
    Return Not (o1 = o2)
  End Operator


#End Region

#End Region

#Region "IO"

  Public Overrides Function Serialize(ByVal typeTag As Object, into As Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Written under IMP_TAG; Deserialize reads the same key.
    into.AddComplex(IMP_TAG, _impedance)

    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, from As Serialization.IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' The field is set directly, so loading raises no events and records no undo. A missing
    ' value falls back to 0+0i, which CheckImpedance reports as zero.
    _impedance = Serialization.UtilFuncs.ExtractComplex(from, IMP_TAG, Complex.Zero, errLog, Me.StringID, "")

    Return errLog
  End Function

#End Region

#Region "Support"

#Region "Set impedance"

  ''' <summary>
  ''' Reset the impedance of this switch  value no questions asked.
  ''' </summary>
  ''' <param name="newImp"></param>
  Protected Sub ResetImpedance(ByVal newImp As Complex)
    ' No events, undo or validation happen here.
    _impedance = newImp
  End Sub

#End Region

#End Region

#End Region

#Region "Construction"

#Region "Construction-ready"

  ''' <summary>
  ''' Builds a switch specification from a sql record.
  ''' </summary>
  ''' <param name="specRow"></param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.SwitchSpecsRow)
    ' The name comes from StringID; ResetUID then replaces the identity with the stored GUID.
    Me.New(specRow.StringID)
    ResetUID(specRow.GUID)

    Notes = specRow.Notes
    OperationalCost = specRow.OpCost
    Cost = specRow.Cost
    Volume = specRow.Volume
    Weight = specRow.Weight

    ' The row's Resistance and Reactance become the real and imaginary parts. The field is set
    ' directly, so no impedance events fire.
    _impedance = New Complex(specRow.Resistance, specRow.Reactance)

    UnitSystem = FindUnitSystem(specRow.UnitSystem)
  End Sub

#End Region

  ''' <summary>
  ''' Needed for declarations of generic types.
  ''' </summary>
  Public Sub New()
    ' Empty name; for code that needs a parameterless constructor.
    MyBase.New(String.Empty)
  End Sub
  ''' <summary>
  ''' Initializing constructor.
  ''' </summary>
  ''' <param name="name">The name of the default assembly spec.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub
  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  Public Sub New(ByVal copy As SwitchSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    ' Direct field copy, so construction raises no events and records no undo.
    _impedance = copy._impedance
  End Sub

#End Region

End Class
