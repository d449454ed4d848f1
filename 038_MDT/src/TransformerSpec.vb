' Defines a transformer specification entity that holds three usage-independent values on top of
' the base Specification: capacity in kVA, the transformer style, and a complex per-phase
' impedance. Each of these is set through a write-only overload that takes an undo pack and hands
' the old value, the new value, four events and a cached PropertyInfo to the undo manager. The
' plain setters call that overload with a fresh pack. Validation runs through VerifyUsability,
' which calls CheckCapacity, CheckType and CheckImpedance in turn. The check methods add log
' entries whose prototypes the shared constructor registers, and they do so only when the model
' will compute a powerflow. Copying, difference, equality and serialization all cover the same
' three fields after delegating to the base class.
Imports MDT
Imports DRANONO
Imports System.ComponentModel
Imports System.Numerics
Imports Compatibility.VersionSerialization
Imports Common.Collections

Namespace Global.MDT

    ''' <summary>
    ''' This class contains specific data that defines transformer behavior in the system model. 
    ''' Every transformer placed in a model must reference its corresponding specification, 
    ''' and it is the specification that holds object properties that are independent of usage. 
    ''' For example, a transformer's ratings, its impedance, and so forth.
    ''' </summary>
    <Common.Util.TypeName("transformer specification")>
    Public Class TransformerSpec
        Inherits Specification
        Implements IImpedes

#Region "Errors"
        ''' <summary>
        ''' Error codes are cast to Integer and used as keys into LOGENTMGR. Each member needs a
        ''' prototype assigned in the shared constructor, because the check methods look entries up
        ''' by these keys.
        ''' </summary>
        Private Enum ERRS As Integer
            ''' <summary>
            ''' <see cref="TransformerSpec.CheckCapacity(Common.Logging.Log)"></see>
            ''' </summary>
            ZERO_CAPACITY

            ''' <summary>
            ''' <see cref="TransformerSpec.CheckCapacity(Common.Logging.Log)"></see>
            ''' </summary>
            NEGATIVE_CAPACITY

            ''' <summary>
            ''' <see cref="TransformerSpec.CheckImpedance(Common.Logging.Log)"></see>
            ''' </summary>
            ZERO_IMPEDANCE

            ''' <summary>
            ''' <see cref="TransformerSpec.CheckImpedance(Common.Logging.Log)"></see>
            ''' </summary>
            NEGATIVE_IMPEDANCE
        End Enum

        ''' <summary>
        ''' One log-entry manager is shared by every instance and keyed by the Integer value of
        ''' ERRS. Both the prototypes and the registration in RegisterAllLogEntries come from it.
        ''' </summary>
        Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of Integer)(GetType(TransformerSpec), False)

        ''' <summary>
        ''' The shared constructor runs before the type is first used, so all four prototypes exist
        ''' before any check method or GetEntryPrototypes can reach them.
        ''' </summary>
        Shared Sub New()
            ' Each prototype takes a format string, an explanation, and then one description per
            ' placeholder. This one has two placeholders: the type-and-ID string, and the word
            ' CheckImpedance picks from the powerflow type.
            LOGENTMGR.Prototype(ERRS.NEGATIVE_IMPEDANCE) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error Or Common.Logging.LogCategories.ERROR,
                "{0} has a negative {1} value.",
                "Transformer impedance values must be greater than or equal to 0 and should be strictly greater.",
                "The type and name of this transformer specification.",
                "Either ""impedance"" or ""resistance"" depending on powerflow type.")

            ' The category includes WARNING, matching the explanation that a zero impedance is
            ' allowed. The second placeholder receives the phrase CheckImpedance builds from the
            ' chosen word.
            LOGENTMGR.Prototype(ERRS.ZERO_IMPEDANCE) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error Or Common.Logging.LogCategories.WARNING,
                "{0} has {1} value of zero.",
                "Transformer impedance values should be greater than 0.  They can be equal to zero if you wish to discount this effect on any analysis.  " &
                "If that is the case, you can ignore this message.",
                "The type and name of this transformer specification.",
                "Either ""impedance"" or ""resistance"" depending on powerflow type.")

            ' This prototype has only one placeholder, so CheckCapacity passes a single argument.
            LOGENTMGR.Prototype(ERRS.NEGATIVE_CAPACITY) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error Or Common.Logging.LogCategories.ERROR,
                "{0} has a negative power capacity.",
                "The amount of power that can pass through a transformer must be a non-negative number.  The value can be 0 if you wish to define " &
                "a transformer that costs money but has no power carrying capacity.",
                "The type and name of this transformer specification.")

            ' Like the negative-capacity entry, this one has a single placeholder for the
            ' type-and-ID string.
            LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error Or Common.Logging.LogCategories.Error,
                "{0} has a capacity value of zero.",
                "Transformer capacity values should be greater than 0.  They can be equal to zero if you wish to define a transformer that costs money but has no power carrying capacity.",
                "The type and name of this transformer specification.")

            LOGENTMGR.AssertEntityType(GetType(TransformerSpec))

        End Sub

        ''' <summary>
        ''' The base class's prototypes go into the list first, followed by this type's four, so
        ''' callers receive inherited entries ahead of transformer ones.
        ''' </summary>
        Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
            MyBase.GetEntryPrototypes(into)
            into.AddRange(LOGENTMGR.AllPrototypes)
        End Sub

#End Region

#Region "Shared Properties"

        ''' <summary>
        ''' Each of these properties is overloaded with a write-only version that takes an undo
        ''' pack. Passing Type.EmptyTypes selects the parameterless overload, because a lookup by
        ''' name alone would find two matches and raise an ambiguity error. The tag constants these
        ''' lines use are Const values, so they are available during shared initialization.
        ''' </summary>
        Private Shared ReadOnly TYPE_PROP As System.Reflection.PropertyInfo = GetType(TransformerSpec).GetProperty(TYPE_TAG, System.Type.EmptyTypes)
        Private Shared ReadOnly CAPACITY_PROP As System.Reflection.PropertyInfo = GetType(TransformerSpec).GetProperty(CAP_TAG, System.Type.EmptyTypes)
        Private Shared ReadOnly IMPEDANCE_PROP As System.Reflection.PropertyInfo = GetType(TransformerSpec).GetProperty(IMP_TAG, System.Type.EmptyTypes)

#End Region ' Shared Properties

#Region "Attributes and Properties"

#Region "Capacity"

        Public Overrides ReadOnly Property TypeName As String
            Get
                Return Common.Util.UtilFuncs.GetTypeName(Of TransformerSpec)(Me, "Name")
            End Get
        End Property

        ''' <summary>
        ''' Installs this spec into the driver's TransformerSpecifications collection through the
        ''' generic helper. When undos is supplied, the change is recorded there.
        ''' </summary>
        Public Overrides Function InstallSelf(Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As Boolean
            Return ExecuteInstallSelf(Of TransformerSpec)(Me, Driver.INSTANCE.TransformerSpecifications, undos)
        End Function

        ''' <summary>
        ''' Mirrors InstallSelf against the same collection, updating the stored entry instead of
        ''' adding one.
        ''' </summary>
        Public Overrides Function UpdateSelf(Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As Boolean
            Return ExecuteUpdateSelf(Of TransformerSpec)(Me, Driver.INSTANCE.TransformerSpecifications, undos)
        End Function

        ''' <summary>
        ''' This tag serves as the property name for events and reflection, as the archive key in
        ''' Serialize and Deserialize, and as the key in Difference. Changing it changes all of
        ''' these together, including the key that existing archives are read by.
        ''' </summary>
        Private Const CAP_TAG As String = "Capacity"

        ''' <summary>
        ''' Capacity in kVA. The check, equality and difference code read this field directly. The
        ''' copy constructor and Deserialize write it without raising events or recording undo.
        ''' </summary>
        Private _capacity As Double

        ''' <summary>
        ''' Gets or sets the trasnformer's capacity. Expressed in kVA
        ''' </summary>

        Public Event ChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyingValueEventArgs(Of Double))
        ''' <summary>
        ''' The four capacity events are handed to the undo manager in this order: changing,
        ''' after-changing, changed, canceled. The helper decides when each is raised.
        ''' </summary>
        Public Event AfterChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyingValueEventArgs(Of Double))
        Public Event ChangedCapacity As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
        Public Event ChangeCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyValueCanceledEventArgs(Of Double))

        ''' <summary>
        ''' Assigning through the plain setter still goes through the undoable path, because it
        ''' wraps the assignment in a new UndoPack with an empty label.
        ''' </summary>
        <Common.Events.EventAffiliatedValue()>
        <Description("The maximum amount of power the transformer can pass (kVA).")>
        Public Property Capacity() As Double
            Get
                Return _capacity
            End Get
            Set(ByVal value As Double)
                Capacity(New Common.Undoing.UndoPack("")) = value
            End Set
        End Property

        ''' <summary>
        ''' The change description is built from the current field and the incoming value before the
        ''' helper runs, so it records the old-to-new transition. The cached CAPACITY_PROP and the
        ''' PropertyChanged callback let the helper report the change by name.
        ''' </summary>
        Public WriteOnly Property Capacity(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                Me.UndoManager.ExecuteUndoablePropertyChange(Of TransformerSpec, Double)(Me,
                                                                   CAP_TAG,
                                                                   _capacity,
                                                                   value,
                                                                   ChangingCapacityEvent,
                                                                   AfterChangingCapacityEvent,
                                                                   ChangedCapacityEvent,
                                                                   ChangeCapacityCanceledEvent,
                                                                   Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                   CAPACITY_PROP,
                                                                   "capacity change",
                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(CAP_TAG, Me, _capacity, value),
                                                                   undos,
                                                                   Nothing,
                                                                   True)
            End Set
        End Property

        ''' <summary>
        ''' Returns the display string registered for the capacity tag, found through
        ''' UtilFuncs.GetDisplayValue on the Transformer type.
        ''' </summary>
        Public Shared ReadOnly Property CapacityDescription() As String
            Get
                Return UtilFuncs.GetDisplayValue(GetType(Transformer), CAP_TAG)
            End Get
        End Property

        ''' <summary>
        ''' Appends any entries to errLog and returns it, so callers such as VerifyUsability can
        ''' pass one log through several checks. Null specs and models that will not compute a
        ''' powerflow get no entries. At most one entry is added: a capacity of -5 gives
        ''' NEGATIVE_CAPACITY, 0 gives ZERO_CAPACITY, and 500 gives none. A NaN capacity fails both
        ''' comparisons, so it also adds nothing.
        ''' </summary>
        Public Overridable Function CheckCapacity(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)

            If IsNull Then Return errLog
            If Not (Driver.INSTANCE.PRMSettings.WillComputePowerflow) Then Return errLog

            If _capacity < 0.0 Then
                ' The type-and-ID string, with its first character uppercased, fills the {0}
                ' placeholder of the prototype.
                LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_CAPACITY, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
            End If

            If _capacity = 0.0 Then
                LOGENTMGR.AddEntryIf(Of String)(ERRS.ZERO_CAPACITY, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
            End If

            Return errLog
        End Function

        ''' <summary>
        ''' The base class's entries are added first. Impedance and capacity entries follow only for
        ''' non-null specs, and the style is not listed here.
        ''' </summary>
        Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
            MyBase.LoadPropertyEntries(pe)
            If Not IsNull() Then
                UtilFuncs.GetNominalImpedanceProperties(pe, Me)
                pe.AddSubProperty(CAP_TAG, Capacity, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            End If
        End Sub

#End Region

#Region "Type"

        Private Const TYPE_TAG As String = "Type"

        ''' <summary>
        ''' The style is stored as the enum and written to archives as a single byte. The enum value
        ''' 0 is the fallback whenever parsing or extraction fails.
        ''' </summary>
        Private _type As Transformer.StyleEnum 'What type of transformer is this...one phase, three phase...etc.

        Public Event ChangingType As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyingValueEventArgs(Of Transformer.StyleEnum))
        Public Event AfterChangingType As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyingValueEventArgs(Of Transformer.StyleEnum))
        Public Event ChangedType As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifiedValueWithUndoEventArgs(Of Transformer.StyleEnum))
        Public Event ChangeTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of TransformerSpec, Common.Events.ModifyValueCanceledEventArgs(Of Transformer.StyleEnum))

        ''' <summary>
        ''' Gets or sets the type of transformer this is.
        ''' </summary>
        ''' <remarks>This value is given by the transformer style enumerated list.</remarks>

        <Common.Events.EventAffiliatedValue()>
        Public Property Type() As Transformer.StyleEnum
            Get
                Return _type
            End Get
            Set(ByVal value As Transformer.StyleEnum)
                ' Same wrapping as Capacity: the plain setter routes through the undoable overload
                ' with a fresh, empty-labelled pack.
                Me.Type(New Common.Undoing.UndoPack("")) = value
            End Set
        End Property

        Public WriteOnly Property Type(undos As Common.Undoing.IUndoPack) As Transformer.StyleEnum
            Set(value As Transformer.StyleEnum)
                ' The style change follows the same path as capacity, with its own four events,
                ' TYPE_PROP and a description built from the old and new style.
                Me.UndoManager.ExecuteUndoablePropertyChange(Of TransformerSpec, Transformer.StyleEnum)(Me,
                                                                   TYPE_TAG,
                                                                   _type,
                                                                   value,
                                                                   ChangingTypeEvent,
                                                                   AfterChangingTypeEvent,
                                                                   ChangedTypeEvent,
                                                                   ChangeTypeCanceledEvent,
                                                                   Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                   TYPE_PROP,
                                                                   "type change",
                                                                   Common.Entities.UtilFuncs.BuildChangeDescription(Of Transformer.StyleEnum)(TYPE_TAG, Me, _type, value),
                                                                   undos,
                                                                   Nothing,
                                                                   True)
            End Set
        End Property

        ''' <summary>
        ''' As written, this method only runs ValidateLog and returns the log, adding no entries.
        ''' Because it is Overridable, a derived type can supply style rules.
        ''' </summary>
        Public Overridable Function CheckType(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Return errLog
        End Function

#End Region

        ''' <summary>
        ''' The base checks run first, and their returned log is what the three transformer checks
        ''' append to. The checks' own return values are discarded, which relies on each one
        ''' appending into the log passed in. Their call order sets the order of entries in the log.
        ''' </summary>
        Public Overrides Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            errLog = MyBase.VerifyUsability(errLog)
            CheckCapacity(errLog)
            CheckType(errLog)
            CheckImpedance(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Shadows is used because shared methods cannot be overridden. It registers the
        ''' Specification entries and then this type's, so calling it on TransformerSpec registers
        ''' both sets.
        ''' </summary>
        Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As Common.Logging.LogEntryRegistry(Of Integer, String))
            Specification.RegisterAllLogEntries(reg)
            LOGENTMGR.RegisterAllEntries(reg)
        End Sub

        ''' <summary>
        ''' Forwards to the base notes scan, passing the same log and case flag unchanged.
        ''' </summary>
        Public Overridable Function CheckTransformerSpecNotesForToDos(Optional ByVal toDoLog As Common.Logging.Log = Nothing,
                                                            Optional ByVal ignoreCase As Boolean = True) As Common.Logging.Log
            Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
        End Function

#Region "Impedance"

        ''' <summary>
        ''' These events use IImpedes as the sender type because they implement the interface's
        ''' events. Handlers attached through IImpedes therefore receive them.
        ''' </summary>
        Public Event ChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyingValueEventArgs(Of Numerics.Complex)) Implements IImpedes.ChangingImpedance
        Public Event AfterChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyingValueEventArgs(Of Numerics.Complex)) Implements IImpedes.AfterChangingImpedance
        Public Event ChangedImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifiedValueWithUndoEventArgs(Of Numerics.Complex)) Implements IImpedes.ChangedImpedance
        Public Event ChangeImpedanceCanceled As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyValueCanceledEventArgs(Of Numerics.Complex)) Implements IImpedes.ChangeImpedanceCanceled

        Private Const IMP_TAG As String = "Impedance"

        ''' <summary>
        ''' The real part is the resistance and the imaginary part is the reactance. Resistance and
        ''' Reactance below are views onto this single field.
        ''' </summary>
        Private _impedance As Complex 'impedance of the transformer (per phase of the transformer) (if possible use a value of 1 pu Sb = Capacity)

        Public Property Impedance() As Numerics.Complex Implements IImpedes.Impedance
            Get
                Return _impedance
            End Get
            Set(ByVal value As Numerics.Complex)
                Impedance(New Common.Undoing.UndoPack("")) = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike capacity and style, this change passes the spec both as TransformerSpec and as
        ''' IImpedes, and it supplies ResetImpedance as the callback that writes the field. That
        ''' callback lets the helper apply or restore a value without re-entering this setter.
        ''' </summary>
        Public WriteOnly Property Impedance(undos As Common.Undoing.IUndoPack) As Numerics.Complex Implements IImpedes.Impedance
            Set(value As Numerics.Complex)
                Me.UndoManager.ExecuteUndoablePropertyChange(Of TransformerSpec, IImpedes, Numerics.Complex)(Me,
                                                                       Me,
                                                                       IMP_TAG,
                                                                       _impedance,
                                                                       value,
                                                                       Sub(v As Complex) ResetImpedance(v),
                                                                       ChangingImpedanceEvent,
                                                                       AfterChangingImpedanceEvent,
                                                                       ChangedImpedanceEvent,
                                                                       ChangeImpedanceCanceledEvent,
                                                                       Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                       IMPEDANCE_PROP,
                                                                       "impedance change",
                                                                       Common.Entities.UtilFuncs.BuildChangeDescription(Of Complex)(IMP_TAG, Me, _impedance, value),
                                                                       undos,
                                                                       Nothing,
                                                                       True)
            End Set
        End Property

        ''' <summary>
        ''' Resistance has no field or events of its own. Setting it produces an impedance change,
        ''' so impedance handlers and undo records see the full complex value.
        ''' </summary>
        Public Property Resistance() As Double
            Get
                Return _impedance.Real
            End Get
            Set(ByVal value As Double)
                Resistance(New Common.Undoing.UndoPack("")) = value
            End Set
        End Property

        Public WriteOnly Property Resistance(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                ' Keeps the current reactance. For example, an impedance of (0.01, 0.05) with
                ' Resistance set to 0.02 becomes (0.02, 0.05) in one impedance change.
                Impedance(undos) = New Complex(value, _impedance.Imaginary)
            End Set
        End Property

        Public Property Reactance() As Double
            Get
                Return _impedance.Imaginary
            End Get
            Set(ByVal value As Double)
                Reactance(New Common.Undoing.UndoPack("")) = value
            End Set
        End Property

        Public WriteOnly Property Reactance(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                ' Keeps the current resistance. For example, an impedance of (0.01, 0.05) with
                ' Reactance set to 0.08 becomes (0.01, 0.08).
                Impedance(undos) = New Numerics.Complex(_impedance.Real, value)
            End Set
        End Property

        ''' <summary>
        ''' Returns the display string registered for the impedance tag on this type.
        ''' </summary>
        Public Shared ReadOnly Property ImpedanceDescription() As String
            Get
                Return UtilFuncs.GetDisplayValue(GetType(TransformerSpec), IMP_TAG)
            End Get
        End Property

        ''' <summary>
        ''' Like CheckCapacity, this skips null specs and models without a powerflow. A negative
        ''' real or imaginary part adds NEGATIVE_IMPEDANCE: (0.01, -0.05) is flagged. ZERO_IMPEDANCE
        ''' is added only when both parts are exactly zero, so (0, 0.05) passes with no entry. The
        ''' two entries cannot occur together.
        ''' </summary>
        Public Overridable Function CheckImpedance(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)


            If IsNull Then Return errLog

            If Not (Driver.INSTANCE.PRMSettings.WillComputePowerflow) Then Return errLog

            ' A DC powerflow reports the value as "resistance", and every other powerflow type
            ' reports it as "impedance". The word fills the second placeholder of both impedance
            ' prototypes.
            Dim impString As String = If(Driver.INSTANCE.PRMSettings.PowerflowType = PRMSettings.PowerflowTypeEnum.DC, "resistance", "impedance")

            If _impedance.Real < 0.0 OrElse _impedance.Imaginary < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_IMPEDANCE,
                                                                                                 errLog,
                                                                                                 Me,
                                                                                                 Driver.LogEntryRegistry,
                                                                                                 Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString),
                                                                                                 impString)

            ' The zero entry receives an article phrase built from the word rather than the bare
            ' word, matching the wording of its format string.
            If _impedance = Complex.Zero Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ZERO_IMPEDANCE,
                                                          errLog,
                                                          Me,
                                                          Driver.LogEntryRegistry,
                                                          Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString),
                                                          Common.Util.UtilFuncs.MakeAorAnPhrase(impString, False))

            Return errLog
        End Function

#End Region

#End Region

#Region " Cloning, CopyFrom, Difference, Equals, ==, !=, Construction "

        ''' <summary>
        ''' Cloning goes through the copy constructor, which copies the fields directly, and passes
        ''' copyUID through unchanged.
        ''' </summary>
        Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
            Return New TransformerSpec(Me, copyUID)
        End Function

        ''' <summary>
        ''' Copying from itself is a no-op. If no pack is given, one is built, so the base copy and
        ''' the three field changes share a single undo pack. The fields are set through the
        ''' undoable overloads, so each one raises its events. When other is not a TransformerSpec,
        ''' only the base fields are copied.
        ''' </summary>
        Public Overrides Sub CopyFrom(ByVal other As Common.Entities.IEntity, Optional ByVal copyUID As Boolean = False, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
            If other Is Me Then Return

            If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
            MyBase.CopyFrom(other, copyUID, undos)

            Dim otherTransformerSpec As TransformerSpec = TryCast(other, TransformerSpec)
            If Not (otherTransformerSpec Is Nothing) Then
                Impedance(undos) = otherTransformerSpec._impedance
                Capacity(undos) = otherTransformerSpec._capacity
                Me.Type(undos) = otherTransformerSpec._type
            End If
        End Sub

        ''' <summary>
        ''' The base differences are collected first, and an entry is added under each tag whose
        ''' value differs, as a pair of (this value, other value). For example, capacities of 500
        ''' and 750 add "Capacity" mapped to (500, 750). A null or non-TransformerSpec other yields
        ''' only the base entries.
        ''' </summary>
        Public Overrides Function Difference(ByVal other As Specification, Optional ByVal intoDict As Common.Collections.IDictionary(Of String, Common.Util.Pair(Of Object, Object)) = Nothing) As Common.Collections.IDictionary(Of String, Common.Util.Pair(Of Object, Object))
            intoDict = MyBase.Difference(other, intoDict)

            If other Is Nothing Then Return intoDict

            Dim otherTransformerSpec As TransformerSpec = TryCast(other, TransformerSpec)

            If otherTransformerSpec Is Nothing Then Return intoDict

            If _impedance <> otherTransformerSpec.Impedance Then
                intoDict.Add(IMP_TAG, New Common.Util.Pair(Of Object, Object)(Me._impedance, otherTransformerSpec.Impedance))
            End If

            If _type <> otherTransformerSpec.Type Then
                intoDict.Add(TYPE_TAG, New Common.Util.Pair(Of Object, Object)(Me._type, otherTransformerSpec.Type))
            End If

            If Capacity <> otherTransformerSpec.Capacity Then
                intoDict.Add(CAP_TAG, New Common.Util.Pair(Of Object, Object)(Me.Capacity, otherTransformerSpec.Capacity))
            End If

            Return intoDict
        End Function

        ''' <summary>
        ''' Any TransformerSpec argument is compared by the = operator, so the base Specification
        ''' comparison is included as well.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Me Then
                Return True
            ElseIf TypeOf obj Is TransformerSpec Then
                Return Me = CType(obj, TransformerSpec)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The base comparison with the id map runs first. After that, the three fields must match
        ''' exactly. A non-TransformerSpec other is never equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
            If other Is Me Then Return True
            If Not MyBase.Equals(other, idMap) Then Return False

            Dim otherTransformerSpec As TransformerSpec = TryCast(other, TransformerSpec)

            If otherTransformerSpec Is Nothing Then Return False

            Return _capacity = otherTransformerSpec._capacity AndAlso
                    _impedance = otherTransformerSpec._impedance AndAlso
                    _type = otherTransformerSpec._type
        End Function

        ''' <summary>
        ''' This follows the same field rule as the id-map Equals, on top of the base comparison
        ''' that ignores GUIDs.
        ''' </summary>
        Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
            If other Is Me Then Return True
            If Not MyBase.NonGUIDEquals(other) Then Return False

            Dim otherTransformerSpec As TransformerSpec = TryCast(other, TransformerSpec)

            If otherTransformerSpec Is Nothing Then Return False

            Return _capacity = otherTransformerSpec._capacity AndAlso
                _impedance = otherTransformerSpec._impedance AndAlso
                _type = otherTransformerSpec._type
        End Function

        ''' <summary>
        ''' Reference equality returns True when both sides are the same object, including both
        ''' Nothing. The DirectCast to Specification calls the base operator instead of recursing
        ''' into this one. The doubles are compared exactly, so a capacity of 0.1 + 0.2 does not
        ''' equal 0.3.
        ''' </summary>
        Public Shared Operator =(o1 As TransformerSpec, o2 As TransformerSpec) As Boolean
            If o1 Is o2 Then Return True
            If Not (DirectCast(o1, Specification) = DirectCast(o2, Specification)) Then Return False

            Return o1._capacity = o2._capacity AndAlso
                    o1._impedance = o2._impedance AndAlso
                    o1._type = o2._type

        End Operator

        ''' <summary>
        ''' This is defined as the negation of =, so the two operators always agree.
        ''' </summary>
        Public Shared Operator <>(o1 As TransformerSpec, o2 As TransformerSpec) As Boolean
            Return Not (o1 = o2)
        End Operator

        ''' <summary>
        ''' Starts with an empty name. Capacity, impedance and style hold their default zero values
        ''' until they are set or deserialized.
        ''' </summary>
        Public Sub New()
            MyBase.New(String.Empty)
        End Sub

        ''' <summary>
        ''' Creates a new transformer specification with the given name.
        ''' </summary>
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Builds a TransformerSpec given a row provided by a SpecificationDBAdapater.
        ''' </summary>
        ''' <param name="specRow">A SpecificationDBDataSet.TransformerSpecificationRow containing specification information.</param>

        Public Sub New(ByVal specRow As SpecificationDBDataSet.TransformerSpecsRow)
            ' The name comes from StringID, and the UID is then replaced with the row's GUID.
            ' Capacity and Type are assigned through their properties, so each goes through the
            ' undo manager with a throwaway pack. Impedance is written straight to the field.
            Me.New(specRow.StringID)
            ResetUID(specRow.GUID)
            Notes = specRow.Notes

            Capacity = specRow.Capacity  '(kVA)

            ' Enum.Parse reads the stored text, which may be a member name or a numeric string.
            ' Any failure, such as unknown text or a missing value, falls back to the style whose
            ' value is 0.
            Try
                Me.Type = CType(System.Enum.Parse(GetType(Transformer.StyleEnum), specRow.Type), Transformer.StyleEnum)
            Catch
                Me.Type = CType(0, Transformer.StyleEnum)
            End Try

            OperationalCost = specRow.OpCost
            Cost = specRow.Cost
            Volume = specRow.Volume
            Weight = specRow.Weight

            ' The impedance is built from the separate resistance and reactance columns, bypassing
            ' events and undo.
            _impedance = New Numerics.Complex(specRow.Resistance, specRow.Reactance)
            ' The row's unit-system value is resolved through FindUnitSystem before being stored.
            UnitSystem = FindUnitSystem(specRow.UnitSystem)
        End Sub

        ''' <summary>
        ''' Copies the three fields directly after the base copy, so no events or undo records are
        ''' produced.
        ''' </summary>
        Public Sub New(ByVal copy As TransformerSpec, Optional ByVal copyUID As Boolean = False)
            MyBase.New(copy, copyUID)

            _capacity = copy._capacity
            _impedance = copy._impedance
            _type = copy._type

        End Sub

#End Region ' Clone, CopyFrom, Difference, Equals, ==, !=, Construction

#Region "Persistence"

        ''' <summary>
        ''' Base data is written first, then the three tags. The style is narrowed with CByte, so
        ''' its underlying value must lie between 0 and 255, or the conversion throws an overflow
        ''' error.
        ''' </summary>
        Public Overrides Function Serialize(ByVal typeTag As Object,
                                            ByVal into As Common.Serialization.IOutputArchiveNode,
                                            ByVal forAppVersion As System.Version,
                                            Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

            into.AddDouble(CAP_TAG, _capacity)
            into.AddByte(TYPE_TAG, CByte(_type))
            into.AddComplex(IMP_TAG, _impedance)

            Return errLog
        End Function

        ''' <summary>
        ''' The method reads back the keys Serialize writes. A missing key yields 0.0 capacity,
        ''' style 0 or a zero impedance, and the errLog and StringID are passed to the extractors
        ''' for reporting. The fields are set directly, so loading raises no change events.
        ''' </summary>
        Public Overrides Function Deserialize(ByVal typeTag As Object,
                                              ByVal from As Common.Serialization.IInputArchiveNode,
                                              ByVal forAppVersion As System.Version,
                                              Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

            _capacity = Common.Serialization.UtilFuncs.ExtractDouble(from, CAP_TAG, 0.0, errLog, StringID, "")
            _type = CType(Common.Serialization.UtilFuncs.ExtractByte(from, TYPE_TAG, CByte(0), errLog, StringID, ""), Transformer.StyleEnum)
            _impedance = Common.Serialization.UtilFuncs.ExtractComplex(from, IMP_TAG, Complex.Zero, errLog, StringID, "")

            Return errLog
        End Function

#End Region

#Region "Package-Private"

#Region "Impedance"

        ''' <summary>
        ''' This is a raw field write with no events or checks. The undo manager calls it through
        ''' the callback given in the Impedance setter.
        ''' </summary>
        Protected Sub ResetImpedance(newImp As Numerics.Complex)
            _impedance = newImp
        End Sub

#End Region

#End Region

    End Class

End Namespace
