Imports System.ComponentModel
Imports System.Reflection
Imports MDT.SpecificationDBDataSet
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Util
Imports System.Numerics

''' <summary>
''' Defines the basic properties that line specifications should have in MDT.
''' As a reminder a line specifications is the way to model expected performance
''' of a group of lines that have identical performance properties.
''' </summary>
<TypeNameAttribute("line specification")>
Public Class LineSpec

    Inherits Specification
    Implements IImpedes

    ''' <summary>
    ''' The members key the log prototypes of LOGENTMGR, which uses Integer keys.
    ''' </summary>
    Private Enum ERRS
        ZERO_CAPACITY
        NEGATIVE_CAPACITY
        ZERO_IMPEDANCE
        NEGATIVE_IMPEDANCE
        UNREASONABLE_IMPEDANCE
    End Enum

#Region "Events"

    Public Event ChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, ModifyingValueEventArgs(Of Complex)) Implements IImpedes.ChangingImpedance

    Public Event AfterChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, ModifyingValueEventArgs(Of Complex)) Implements IImpedes.AfterChangingImpedance

    Public Event ChangedImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IImpedes.ChangedImpedance

    Public Event ChangeImpedanceCanceled As Common.Events.UtilFuncs.EventHandler(Of IImpedes, ModifyValueCanceledEventArgs(Of Complex)) Implements IImpedes.ChangeImpedanceCanceled

    Public Event ChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of LineSpec, ModifyingValueEventArgs(Of Double))

    Public Event AfterChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of LineSpec, ModifyingValueEventArgs(Of Double))

    Public Event ChangedCapacity As Common.Events.UtilFuncs.EventHandler(Of LineSpec, ModifiedValueWithUndoEventArgs(Of Double))

    Public Event ChangeCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of LineSpec, ModifyValueCanceledEventArgs(Of Double))

#End Region

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of LineSpec)(Me, "Name")
        End Get
    End Property

    ''' <inheritdoc/>
    Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
        ' Installation goes into the driver's LineSpecifications collection and uses the same
        ' pack for undo.
        Return ExecuteInstallSelf(Of LineSpec)(Me, Driver.INSTANCE.LineSpecifications, undos)
    End Function

    ''' <inheritdoc/>
    Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean
        Return ExecuteUpdateSelf(Of LineSpec)(Me, Driver.INSTANCE.LineSpecifications, undos)
    End Function

    ' Attributes that are initialized directly in declarations tend
    ' to be the ugliest and least descriptive members of any class, however they
    ' are necessary.
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(LineSpec), False)

    ''' <summary>
    ''' Translates the <see cref="Impedance"/> parameter into something settable
    ''' and gettable by a property descriptor.
    ''' </summary>
    Private Shared ReadOnly IMPEDANCE_PROP As PropertyInfo = GetType(LineSpec).GetProperty(IMP_TAG,
                                                                                        System.Type.EmptyTypes)

    ''' <summary>
    ''' Translates the <see cref="Capacity"/> parameter into something settable
    ''' and gettable by a property descriptor.
    ''' </summary>
    Private Shared ReadOnly CAPACITY_PROP As PropertyInfo = GetType(LineSpec).GetProperty(CAP_TAG,
                                                                                 System.Type.EmptyTypes)

    ''' <summary>
    ''' Used to identify the impedance value in serialize/deserialize operations.
    ''' </summary>
    Private Const IMP_TAG As String = "Impedance"

    ''' <summary>
    ''' Used to identify the capacity value in serialize/deserialize operations.
    ''' </summary>
    Private Const CAP_TAG As String = "Capacity"

    Private _impedance As Complex

    Private _capacity As Double

    ''' <summary>
    ''' These prototypes must be registered before any Check method adds an entry by these keys.
    ''' AssertEntityType ties this manager to LineSpec.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NEGATIVE_IMPEDANCE) = MakePrototype(LogCategories.ERROR,
                                                                      "{0} has a negative {1} value.",
                                                                      "Line impedance values must be greater than or equal to 0 and should be strictly greater.",
                                                                      New String() {"The type and name of this line specification.",
                                                                                    "Either ""impedance"" or ""resistance"" depending on powerflow type."})
        LOGENTMGR.Prototype(ERRS.ZERO_IMPEDANCE) = MakePrototype(LogCategories.WARNING,
                                                                  "{0} has {1} value of zero.",
                                                                  "Line impedance values should be greater than 0.  They can be equal to zero but the risk of zero impedance paths becomes higher if this is the case.  Zero impedance paths are not properly handled by the powerflow solver.",
                                                                  New String() {"The type and name of this line specification.",
                                                                                "Either ""impedance"" or ""resistance"" depending on powerflow type."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_CAPACITY) = MakePrototype(LogCategories.ERROR,
                                                                     "{0} has a negative power capacity.",
                                                                     "The amount of power that can pass through a line must be a non-negative number.  The value can be 0 if you wish to define a line that costs money but has no power carrying capacity.",
                                                                     New String() {"The type and name of this line specification."})
        LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY) = MakePrototype(LogCategories.WARNING,
                                                                 "{0} has a power capacity value of zero.",
                                                                 "Line capacity values should be greater than 0.  They can be equal to zero if you wish to define a line that costs money but has no power carrying capacity.",
                                                                 New String() {"The type and name of this line specification."})
        LOGENTMGR.AssertEntityType(GetType(LineSpec))
    End Sub

    ''' <summary>
    ''' Creates a null line specification.
    ''' </summary>
    Public Sub New()
        Call MyBase.New(String.Empty)
    End Sub

    ''' <summary>
    ''' Creates an empty line specification with the given name.
    ''' </summary>
    Public Sub New(ByVal name As String)
        Call MyBase.New(name)
    End Sub

    ''' <summary>
    ''' This constructors exists to adapt the LineSpecs' database row 
    ''' into a LineSpec
    ''' by keying off the structure of the LineSpec.
    ''' </summary>
    Public Sub New(ByVal specRow As LineSpecsRow)
        ' Chaining to the name constructor must come first. The UID is then replaced by the
        ' row's GUID, so links keyed on that GUID resolve to this instance.
        Call Me.New(specRow.StringID)
        Call Me.ResetUID(specRow.GUID)
        Me.Notes = specRow.Notes
        ' This goes through the undoable setter, so impedance events fire while the object is
        ' still being built from the row.
        Me.Impedance = New Complex(specRow.Resistance, specRow.Reactance)
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        Me.Capacity = specRow.Capacity
        Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)

        ' This code is what actually adapts the database data into the 
        ' in-memory class.
        Me._impedance = New Complex(specRow.Resistance, specRow.Reactance)

        Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)

    End Sub

    ''' <summary>
    ''' Copy constructor for a <see cref="LineSpec"/>.
    ''' </summary>
    ''' <param name="copy">The entity to be copied.</param>
    ''' <param name="copyUID">True to copy the globally unique identifier of the
    ''' <paramref name="copy"/>, false to give this new entity its own UID.</param>
    Public Sub New(ByVal copy As LineSpec, Optional ByVal copyUID As Boolean = False)
        Call MyBase.New(DirectCast(copy, Specification), copyUID)
        ' The fields are copied directly: no change events fire and nothing is recorded for
        ' undo.
        Me._capacity = copy._capacity
        Me._impedance = copy._impedance
    End Sub

    ''' <summary>
    ''' Gets or sets the impedance of the line. Notice that this
    ''' implementation is for the front end populating and can not be used 
    ''' for the middle tier populating since it will ruin our database load.
    ''' </summary>
    Public Property Impedance As Complex Implements IImpedes.Impedance
        Get
            Return Me._impedance
        End Get
        Set(ByVal value As Complex)
            ' A plain assignment always passes a new empty-named pack. It therefore never
            ' takes the non-undoable path that a null pack selects on the indexed setter.
            Me.Impedance(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets this object's impedance to <paramref name="value"/>.
    ''' </summary>
    ''' <param name="undos">An undo pack to which any necessary undo/redo information
    ''' is added, if null regular non-undoable property execution will occur</param>
    ''' <param name="value">The new impedance to set this object to.</param>
    Public WriteOnly Property Impedance(ByVal undos As IUndoPack) As Complex Implements IImpedes.Impedance
        Set(ByVal value As Complex)
            ' The old value is read from the field before the change. ResetImpedance is handed
            ' over as the raw writer, so undo and redo set the field without re-entering this
            ' setter or raising events twice. The event fields are Nothing when no handler is
            ' attached.
            Call Me.UndoManager.ExecuteUndoablePropertyChange(Of LineSpec, IImpedes, Complex)(Me, Me, IMP_TAG,
                                                                                              Me._impedance, value, Sub(v) Me.ResetImpedance(v),
                                                                                              Me.ChangingImpedanceEvent, Me.AfterChangingImpedanceEvent, Me.ChangedImpedanceEvent, Me.ChangeImpedanceCanceledEvent,
                                                                                              Sub(s) Me.RaisePropertyChanged(s), IMPEDANCE_PROP,
                                                                                              "impedance change",
                                                                                              Common.Entities.UtilFuncs.BuildChangeDescription(IMP_TAG, Me, Me._impedance, value), undos,
                                                                                              Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the resistance of the line. Notice that this
    ''' implementation is for the front end populating and can not be used 
    ''' for the middle tier populating since it will ruin our database load.
    ''' </summary>
    Public Property Resistance As Double
        Get
            Return Me._impedance.Real
        End Get
        Set(ByVal value As Double)
            Me.Resistance(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets this object's resistance to <paramref name="value"/>.
    ''' </summary>
    ''' <param name="undos">An undo pack to which any necessary undo/redo information
    ''' is added, if null regular non-undoable property execution will occur</param>
    ''' <param name="value">The new resistance value.</param>
    Public WriteOnly Property Resistance(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Only the real part is replaced and the current reactance is kept. For example,
            ' with impedance 0.5+0.2i, setting resistance 0.3 gives 0.3+0.2i. The change is
            ' recorded and raised as an impedance change, never as a separate resistance
            ' change.
            Dim v As New Complex(value, Me._impedance.Imaginary)
            Me.Impedance(undos) = v
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the reactance of the line. Notice that this
    ''' implementation is for the front end populating and can not be used 
    ''' for the middle tier populating since it will ruin our database load.
    ''' </summary>
    Public Property Reactance As Double
        Get
            Return Me._impedance.Imaginary
        End Get
        Set(ByVal value As Double)
            Me.Reactance(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets this object's reactance to <paramref name="value"/>.
    ''' </summary>
    ''' <param name="undos">An undo pack to which any necessary undo/redo information
    ''' is added, if null regular non-undoable property execution will occur</param>
    ''' <param name="value">The new reactance value.</param>
    Public WriteOnly Property Reactance(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' This mirrors the resistance setter: 0.5+0.2i with reactance 0.7 becomes
            ' 0.5+0.7i, and it is reported through the impedance events.
            Dim v As New Complex(Me._impedance.Real, value)
            Me.Impedance(undos) = v
        End Set
    End Property


#Region "Proprerty Descriptions"

    ''' <summary>
    ''' Describes the impedance parameter.
    ''' </summary>
    Public Shared ReadOnly Property ImpedanceDescription As String
        Get
            Return GetDisplayValue(GetType(LineSpec), IMP_TAG)
        End Get
    End Property

    Public Overridable Function CheckImpedance(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A null spec is never checked and returns the log unchanged.
        If Me.IsNull Then Return errLog
        'If the powerflow is DC assuming constant voltage, impedance type will change to just resistance within the validate and corrected as Resistance, otherwise it will be Impedance
        If Not Driver.INSTANCE.PRMSettings.WillComputePowerflow Then Return errLog

        Dim impedanceOrResistance As String

        ' The wording and the zero check depend on the powerflow type. DC uses resistance only.
        Dim isDC As Boolean = Driver.INSTANCE.PRMSettings.PowerflowType = PRMSettings.PowerflowTypeEnum.DC
        impedanceOrResistance = If(isDC, "resistance", "impedance")

        ' Line impedance values must be greater than or equal to 0 and should be strictly greater.
        If _impedance.Real < 0 OrElse _impedance.Imaginary < 0 Then
            ' Either part below zero is enough. 0.1-0.05i is flagged even though its
            ' resistance is positive.
            LOGENTMGR.AddEntryIf(LineSpec.ERRS.NEGATIVE_IMPEDANCE,
                                    errLog, Me, Driver.LogEntryRegistry,
                                    FirstCharUpper(Me.GetTypeAndIDString()), impedanceOrResistance)
        End If

        ' Line impedance values should be greater than 0.  They can be equal to zero but the risk of zero impedance
        ' paths becomes higher if this is the case.  Zero impedance paths are not properly handled by the powerflow
        ' solver.
        If (isDC AndAlso _impedance.Real = 0) OrElse _impedance = Complex.Zero Then
            LOGENTMGR.AddEntryIf(LineSpec.ERRS.ZERO_IMPEDANCE,
                                    errLog, Me, Driver.LogEntryRegistry,
                                    FirstCharUpper(Me.GetTypeAndIDString()), MakeAorAnPhrase(impedanceOrResistance, False))
        End If

        Return errLog
    End Function


#End Region


    ''' <summary>
    ''' Gets or sets the capacity of this line.  Notice that this implementation
    ''' is for the front end populating and can not be used for the middle tier
    ''' populating since it will ruin our database load.
    ''' </summary>
    <EventAffiliatedValue()>
    <Description("The maximum amount of power the line can pass (kW).")>
    Public Property Capacity As Double
        Get
            Return Me._capacity
        End Get
        Set(ByVal value As Double)
            Me.Capacity(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets this object's capacity to <paramref name="value"/>.
    ''' </summary>
    ''' <param name="undos">An undo pack to which any necessary undo/redo information
    ''' is added, if null regular non-undoable property execution will occur</param>
    ''' <param name="value">The new capacity value.</param>
    Public WriteOnly Property Capacity(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            Call Me.UndoManager.ExecuteUndoablePropertyChange(Of LineSpec, Double)(Me, CAP_TAG,
                                                                                   Me._capacity, value,
                                                                                   Me.ChangingCapacityEvent, Me.AfterChangingCapacityEvent, Me.ChangedCapacityEvent, Me.ChangeCapacityCanceledEvent,
                                                                                   Sub(s) Me.RaisePropertyChanged(s), CAPACITY_PROP,
                                                                                   "capacity change",
                                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(CAP_TAG, Me, Me._capacity, value), undos,
                                                                                   Nothing, True)
        End Set
    End Property

#Region "Property Descriptions"

    ''' <summary>
    ''' Describes the <see cref="Capacity"/> parameter.
    ''' </summary>
    Public Shared ReadOnly Property CapacityDescription() As String
        Get
            Return GetDisplayValue(GetType(LineSpec), CAP_TAG)
        End Get
    End Property

    Public Overridable Function CheckCapacity(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me.IsNull Then Return errLog
        ' Capacity is only checked when a powerflow will be computed. Otherwise any value
        ' passes silently.
        If Not Driver.INSTANCE.PRMSettings.WillComputePowerflow Then Return errLog

        ' The amount of power that can pass through a line must be a non-negative number.  The value can be 0 if
        ' you wish to define a line that costs money but has no power carrying capacity.
        If _capacity < 0.0 Then
            LOGENTMGR.AddEntryIf(LineSpec.ERRS.NEGATIVE_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()))
        End If

        ' Line capacity values should be greater than 0.  They can be equal to zero if you wish to define a line
        ' that costs money but has no power carrying capacity.
        If _capacity = 0.0 Then
            LOGENTMGR.AddEntryIf(LineSpec.ERRS.ZERO_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()))
        End If

        Return errLog
    End Function

#End Region

    ''' <inheritdoc/>
    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
        Call MyBase.LoadPropertyEntries(pe)

        ' For a null spec only the base entries are listed, and impedance and capacity are
        ' left out.
        If Me.IsNull Then Return

        Call GetNominalImpedanceProperties(pe, Me)
        ' Capacity is shown in the power style, in kW as its Description states.
        Call pe.AddSubProperty(CAP_TAG, Me.Capacity, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' The results of both checks are discarded. They add their entries to the same errLog
        ' object that was returned by the base check.
        Call Me.CheckImpedance(errLog)
        Call Me.CheckCapacity(errLog)

        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' The base prototypes come first and are followed by this class's own.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' The Specification entries are registered before this class's own, so one call covers
        ' both.
        Specification.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overridable Function CheckLineSpecNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function


#Region "ICloneable and equality stuff"

    ''' <inheritdoc/>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New LineSpec(Me, copyUID)
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)
        ' Copying from itself is skipped; otherwise the change would be recorded in an undo
        ' pack for no effect.
        If (other Is Me) Then Return
        ' A missing pack is built here, so the base copy and the two setters below all record
        ' into one pack and undo as a unit.
        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

        MyBase.CopyFrom(other, copyUID, undos)

        Dim lspec As LineSpec = TryCast(other, LineSpec)
        ' The setters are used rather than the fields, so each copied value raises change
        ' events and is recorded in the pack. For a non-LineSpec source only the base fields
        ' are copied.
        If lspec IsNot Nothing Then
            Me.Capacity(undos) = lspec._capacity
            Me.Impedance(undos) = lspec._impedance
        End If

    End Sub

    ''' <inheritdoc/>
    Public Overrides Function Difference(other As Specification, Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As IDictionary(Of String, Pair(Of Object, Object))
        intoDict = MyBase.Difference(other, intoDict)

        If other Is Nothing Then Return intoDict

        Dim lspec As LineSpec = TryCast(other, LineSpec)
        If lspec Is Nothing Then Return intoDict

        If Me.Capacity <> lspec.Capacity Then
            ' Each pair is ordered as (this value, other value). IDictionary.Add throws on a
            ' duplicate key, so the base Difference must not already have used these tags.
            intoDict.Add(CAP_TAG, New Pair(Of Object, Object)(Me.Capacity, lspec.Capacity))
        End If

        If Me._impedance <> lspec.Impedance Then intoDict.Add(IMP_TAG, New Pair(Of Object, Object)(Me._impedance, lspec.Impedance))

        Return intoDict
    End Function

    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim l As LineSpec = TryCast(obj, LineSpec)
        ' Equality of any object is delegated to the = operator, which includes the
        ' Specification comparison as well as capacity and impedance.
        If l IsNot Nothing Then Return Me = l
        Return False
    End Function

    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True

        If Not MyBase.Equals(other, idMap) Then Return False

        Dim lspec As LineSpec = TryCast(other, LineSpec)
        If lspec Is Nothing Then Return False

        ' This compares the same two fields as NonGUIDEquals and the = operator, after the
        ' base has compared identifiers through idMap.
        Return (Me._capacity = lspec._capacity AndAlso Me._impedance = lspec._impedance)
    End Function

    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim lspec As LineSpec = TryCast(other, LineSpec)
        If lspec Is Nothing Then Return False

        ' The UID is not part of this comparison. Two specs that differ only by GUID are equal
        ' here.
        Return (Me._capacity = lspec._capacity AndAlso Me._impedance = lspec._impedance)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As LineSpec, ByVal o2 As LineSpec) As Boolean
        ' Two Nothing references compare equal here. The same instance is equal even when its
        ' capacity is NaN, which the field comparison below would reject.
        If o1 Is o2 Then Return True

        If Not (DirectCast(o1, Specification) = DirectCast(o2, Specification)) Then Return False

        ' Double and Complex equality are exact, so values that differ only by rounding
        ' compare unequal. A NaN capacity never equals another NaN.
        Return o1._capacity = o2._capacity AndAlso o1._impedance = o2._impedance
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As LineSpec, ByVal o2 As LineSpec) As Boolean
        ' This is defined as the negation of =, so both operators stay consistent for Nothing
        ' and same-instance cases.
        Return Not o1 = o2
    End Operator

#End Region


#Region "Serialize/Deserialize"

    ''' <inheritdoc/>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The tags written here are the ones Deserialize reads back, so renaming IMP_TAG or
        ' CAP_TAG breaks loading of existing archives.
        Call into.AddComplex(IMP_TAG, Me._impedance)
        Call into.AddDouble(CAP_TAG, Me._capacity)
        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' A missing capacity tag loads as 0.0, which CheckCapacity later reports as zero
        ' capacity.
        Me._capacity = from.ExtractDouble(CAP_TAG, 0.0, errLog, Me.StringID, "")

        ' A missing impedance tag loads as Complex.Zero, which CheckImpedance reports as zero
        ' impedance. Both fields are written directly, so loading raises no change events and
        ' records no undo.
        Me._impedance = from.ExtractComplex(IMP_TAG, Complex.Zero, errLog, Me.StringID, "")

        Return errLog
    End Function

#End Region

    ''' <summary>
    ''' This is the raw writer used by the undo manager; it raises no events and records nothing
    ''' for undo.
    ''' </summary>
    Protected Sub ResetImpedance(ByVal newImp As Complex)
        Me._impedance = newImp
    End Sub

End Class
