' Holds one rule condition on a water network: a target entity, one of its control attributes, a
' comparison relation and a value, which ToRuleString renders as text. Each of the four properties
' is written through an undoable setter that takes an optional undo pack and hands the old and new
' value, a Reset method and the property's events to UndoManager.ExecuteUndoablePropertyChange.
' The class listens to its own ChangedTarget and ChangedAttribute events. A new target can clear
' an attribute it does not offer, and a new attribute converts or clears the value, all inside the
' same undo pack. The target is persisted and copied only as a GUID, so after Deserialize or the
' copy constructor it stays Nothing until ResolveAllReferences(fromWN) finds the entity in a
' network. Validation methods add error or information entries to a Log through a shared log entry
' manager.
Imports System.ComponentModel
Imports System.Reflection
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Represents conditions concerning water elements and systems.
''' </summary>
<TypeName("water condition")>
Public Class WaterCondition
    Inherits Entity

#Region "Events"


    ''' <summary>
    ''' Each property has four events: Changing and AfterChanging carry the proposed change, Changed
    ''' also carries the undo pack, and Canceled reports an abandoned change. The setters pass their
    ''' hidden delegate fields, such as ChangingTargetEvent, to the undo manager.
    ''' </summary>
    Public Shadows Event ChangingTarget As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of IWaterEntity))
    Public Shadows Event AfterChangingTarget As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of IWaterEntity))
    ''' <remarks>
    ''' The <see cref="WaterCondition"/> is listening to this event of itself.
    ''' When the target is changed, if there is no attribute, the value is set to Nothing. If there is an
    ''' attribute but it isn't one of the control attributes of the new target, the attribute is set to Nothing.
    ''' </remarks>
    Public Shadows Event ChangedTarget As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifiedValueWithUndoEventArgs(Of IWaterEntity))
    Public Shadows Event ChangeTargetCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyValueCanceledEventArgs(Of IWaterEntity))
    Public Shadows Event ChangingAttribute As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of WaterControlAttribute))
    Public Shadows Event AfterChangingAttribute As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of WaterControlAttribute))
    ''' <remarks>
    ''' The <see cref="WaterCondition"/> is listening to this event of itself.
    ''' When the attribute is changed, the value is converted to a value consistent with the new attribute.
    ''' </remarks>
    Public Shadows Event ChangedAttribute As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifiedValueWithUndoEventArgs(Of WaterControlAttribute))
    Public Shadows Event ChangeAttributeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyValueCanceledEventArgs(Of WaterControlAttribute))
    Public Shadows Event ChangingValue As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of Object))
    Public Shadows Event AfterChangingValue As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of Object))
    Public Shadows Event ChangedValue As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifiedValueWithUndoEventArgs(Of Object))
    Public Shadows Event ChangeValueCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyValueCanceledEventArgs(Of Object))
    Public Shadows Event ChangingRelation As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of WNTRSettings.ConditionRelationEnum))
    Public Shadows Event AfterChangingRelation As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyingValueEventArgs(Of WNTRSettings.ConditionRelationEnum))
    Public Shadows Event ChangedRelation As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifiedValueWithUndoEventArgs(Of WNTRSettings.ConditionRelationEnum))
    Public Shadows Event ChangeRelationCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterCondition, ModifyValueCanceledEventArgs(Of WNTRSettings.ConditionRelationEnum))


#End Region

#Region "Parsing Methods"

    ''' <summary>
    ''' Uses the default name extraction, the same one the overload falls back to when given
    ''' Nothing.
    ''' </summary>
    Public Function ToRuleString() As String
        Return ToRuleString(Function(e) StringIDExtractor(e))
    End Function

    ''' <summary>
    ''' Builds five space-separated fields: the upper-cased target type, the target name, the
    ''' attribute ID, the relation's display name and the upper-cased value. Each missing part
    ''' becomes a placeholder. For example, no target, no attribute and value True give
    ''' "&lt;OBJECT&gt; &lt;TARGET&gt; &lt;ATTRIBUTE&gt;", then the relation name, then "TRUE".
    ''' </summary>
    Public Function ToRuleString(nameTransformFunc As Func(Of IWaterEntity, String)) As String
        If nameTransformFunc Is Nothing Then nameTransformFunc = Function(e) StringIDExtractor(e)
        Dim preText As String = If(Target Is Nothing, "<OBJECT>", Target.WNTRTypeName.ToUpper)
        Dim targFrag As String = ""
        If Target Is Nothing Then
            targFrag = "<TARGET>"
        ElseIf Not TypeOf Target Is WaterSystemEntity Then
            targFrag = nameTransformFunc(Target)
        End If

        Dim attributeText As String = If(Attribute Is Nothing, "<ATTRIBUTE>", Attribute.StringID)
        Dim relationText As String = GetEnumDisplayValue(_relation, "Name")
        ' ToUpper applies to the value's text, so a Boolean True prints as TRUE and a string keeps
        ' only its upper-case form.
        Dim valueText As String = If(Value Is Nothing, "<VALUE>", Value.ToString.ToUpper)

        Return preText + " " + targFrag + " " + attributeText + " " + relationText + " " + valueText
    End Function

#End Region

    ''' <summary>
    ''' Only the exact instance held as target is cleared, by reference comparison. Clearing goes
    ''' through the undoable setter rather than the field. Attribute and value are kept, because
    ''' me_ChangedTarget returns early on a Nothing target.
    ''' </summary>
    Public Sub WaterNetItemRemoved(ent As IWaterEntity, Optional undos As IUndoPack = Nothing)
        If ent Is _target Then
            If undos Is Nothing Then
                Target = Nothing
                Return
            End If
            ' Target(undos) makes the clearing join the caller's undo pack. Without a pack, the plain setter makes a fresh one.
            Target(undos) = Nothing
        End If
    End Sub

#Region "Fields"

    ''' <summary>
    ''' Each tag serves as the property name found by reflection, as the archive key in Serialize
    ''' and Deserialize, and as the key for the description lookups and the undo call. Each tag must
    ''' therefore match its property's name exactly.
    ''' </summary>
    Private Const TARGET_TAG As String = "Target",
        ATTR_TAG As String = "Attribute",
        VALUE_TAG As String = "Value",
        REL_TAG As String = "Relation"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless property. Each of these names also has a WriteOnly
    ''' overload indexed by an undo pack, so a lookup by name alone would be ambiguous.
    ''' </summary>
    Private Shared ReadOnly TARGET_PROP As PropertyInfo = GetType(WaterCondition).GetProperty(TARGET_TAG, Type.EmptyTypes),
        ATTR_PROP As PropertyInfo = GetType(WaterCondition).GetProperty(ATTR_TAG, Type.EmptyTypes),
        VALUE_PROP As PropertyInfo = GetType(WaterCondition).GetProperty(VALUE_TAG, Type.EmptyTypes),
        REL_PROP As PropertyInfo = GetType(WaterCondition).GetProperty(REL_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Carries the target's GUID from Deserialize or the copy constructor until
    ''' ResolveAllReferences(fromWN) can look the entity up.
    ''' </summary>
    Private Class ResolveData
        Property EntityID As Guid
    End Class

    ''' <summary>
    ''' _resolveDat is non-Nothing only while a target GUID still awaits resolution. It is dropped
    ''' once the entity is found or when the stored GUID is empty.
    ''' </summary>
    Private _target As IWaterEntity,
        _attribute As WaterControlAttribute,
        _value As Object,
        _relation As WNTRSettings.ConditionRelationEnum,
        _resolveDat As ResolveData

#End Region

#Region "Error Information"

    ''' <summary>
    ''' These are keys for LOGENTMGR's prototypes. The first four mark a missing part and are logged
    ''' as errors; the last two flag a target that may drop out of a realization and are logged as
    ''' information.
    ''' </summary>
    Private Enum ERRS
        NO_TARGET
        NO_ATTRIBUTE
        NO_RELATION
        NO_VALUE

        TARGET_IN_CO
        TARGET_CAN_BE_NULL
    End Enum

    ''' <summary>
    ''' Keyed by the Integer values of ERRS members. The shared constructor fills its prototypes
    ''' before any instance can add entries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterCondition), False)
    ''' <summary>
    ''' Adds this class's prototypes after the base class's, so the list holds both.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    ''' <summary>
    ''' Registers the base Entity entries first, then this class's, into the same registry.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

    ''' <summary>
    ''' Runs once before the class is first used, so every ERRS member has a prototype by the time
    ''' TestTarget and the other checks add entries. In each message, {0} receives this condition's
    ''' type and ID, and {1}, where present, the target's.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_TARGET) = MakePrototype(LogCategories.Error,
                              "{0} has no target assigned.",
                              "Water conditions and actions must have targets assigned.",
                              New String() {"The type and name of this water condition or action."})
        LOGENTMGR.Prototype(ERRS.NO_ATTRIBUTE) = MakePrototype(LogCategories.Error,
                              "{0} has no attribute assigned.",
                              "Water conditions and actions must have attributes assigned.",
                              New String() {"The type and name of this water condition or action."})
        LOGENTMGR.Prototype(ERRS.NO_RELATION) = MakePrototype(LogCategories.Error,
                              "{0} has no relation assigned.",
                              "Water conditions and actions must have relations assigned.",
                              New String() {"The type and name of this water condition or action."})
        LOGENTMGR.Prototype(ERRS.NO_VALUE) = MakePrototype(LogCategories.Error,
                              "{0} has no value assigned.",
                              "Water conditions and actions must have values assigned.",
                              New String() {"The type and name of this water condition or action."})
        LOGENTMGR.Prototype(ERRS.TARGET_IN_CO) = MakePrototype(LogCategories.Information,
                              "{0} has {1} as it's target which is an element of a complex option.",
                              "A water condition with a target that exists in a complex option is at risk of becoming a condition referring to a water system element that may not be included in the evaluation of a realization.",
                              New String() {"The type and name of this water condition or action.",
                              "The type and name of the target of this water condition or action."})
        LOGENTMGR.Prototype(ERRS.TARGET_CAN_BE_NULL) = MakePrototype(LogCategories.Information,
                              "{0} has {1} as it's target which is a type that has specifications and for which the null specification is an option.",
                              "A water condition with a target that can be null (non-existent) is at risk of becoming a condition referring to a water system element that may not be included in the evaluation of a realization.",
                              New String() {"The type and name of this water condition or action.",
                              "The type and name of the target of this water condition or action."})

        LOGENTMGR.AssertEntityType(GetType(WaterCondition))
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' New conditions start with relation Is and with no target, attribute or value.
    ''' </summary>
    Public Sub New(Optional name As String = "")
        MyBase.New(name, True, True)
        _relation = WNTRSettings.ConditionRelationEnum.Is
    End Sub

    ''' <summary>
    ''' The copy does not point at the source's target object. Only its GUID is kept in _resolveDat,
    ''' so the copy's Target stays Nothing until ResolveAllReferences(fromWN) binds it to an entity,
    ''' possibly in another network.
    ''' </summary>
    Public Sub New(copy As WaterCondition, Optional copyUID As Boolean = True)
        MyBase.New(copy, copyUID)
        _relation = WNTRSettings.ConditionRelationEnum.Is
        ' A source without a target stores Guid.Empty, which ResolveAllReferences treats as no
        ' target.
        _resolveDat = New ResolveData With {.EntityID = If(copy._target Is Nothing, Guid.Empty, copy._target.GUID)}
        _attribute = copy._attribute
        _value = copy._value
        _relation = copy._relation
    End Sub

#End Region

#Region "Local Events"

    ''' <summary>
    ''' With no attribute set, a new target clears the value. With an attribute the new target does
    ''' not list in ControlAttributes, the attribute is cleared instead, which raises
    ''' ChangedAttribute and so clears the value as well. Both changes reuse args.UndoPack, so one
    ''' undo reverts the target and its follow-on clearings together.
    ''' </summary>
    Private Sub me_ChangedTarget(sender As WaterCondition, args As ModifiedValueWithUndoEventArgs(Of IWaterEntity)) Handles Me.ChangedTarget
        ' Clearing the target leaves the attribute and the value in place.
        If args.NewValue Is Nothing Then Return
        If _attribute Is Nothing Then
            Value(args.UndoPack) = Nothing
        ElseIf Not args.NewValue.ControlAttributes.Contains(_attribute) Then
            Attribute(args.UndoPack) = Nothing
        End If
    End Sub

    ''' <summary>
    ''' With a value present, a cleared attribute clears the value, and a new attribute passes the
    ''' current value to its MakeValue and stores the result. The write uses args.UndoPack, so it
    ''' undoes together with the attribute change. With no value there is nothing to convert.
    ''' </summary>
    Private Sub me_ChangedAttribute(sender As WaterCondition, args As ModifiedValueWithUndoEventArgs(Of WaterControlAttribute)) Handles Me.ChangedAttribute
        If _value Is Nothing Then Return
        If args.NewValue Is Nothing Then
            Value(args.UndoPack) = Nothing
        Else
            Value(args.UndoPack) = args.NewValue.MakeValue(_value)
        End If
    End Sub

#End Region

#Region "Properties"

#Region "Target"

    ''' <summary>
    ''' Gets or sets the object whose attribute will be changed when the control runs.
    ''' </summary>
    <Description("The object whose attribute will be changed when the control runs."), EventAffiliatedValue()>
    Public Property Target As IWaterEntity
        Get
            Return _target
        End Get
        Set(value As IWaterEntity)
            ' The plain setter starts a new, unnamed undo pack for each assignment, so each plain
            ' assignment is a separate undo step. Use Target(undos) to group changes.
            Target(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads Shared ReadOnly Property TargetDescription As String
        Get
            Return GetDisplayValue(GetType(WaterCondition), TARGET_TAG)
        End Get
    End Property

    Public WriteOnly Property Target(undos As IUndoPack) As IWaterEntity
        Set(value As IWaterEntity)
            ' Assigning the instance already held does nothing: no events and no undo entry.
            If value Is _target Then Return
            ' ResetTarget is the write delegate for _target here. The four event fields are handed
            ' over together with the reflected property and a change description built from the
            ' current and the new target.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TARGET_TAG,
                                     _target, value, Sub(v) ResetTarget(v), ChangingTargetEvent, AfterChangingTargetEvent,
                                     ChangedTargetEvent, ChangeTargetCanceledEvent, Sub(s) RaisePropertyChanged(s),
                                     TARGET_PROP, TARGET_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(NameOf(target), TypeName, Target, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Validates the current target. TestTarget lets a caller check a candidate before assigning
    ''' it.
    ''' </summary>
    Public Overridable Function CheckTarget(Optional errLog As Log = Nothing) As Log
        Return TestTarget(_target, errLog)
    End Function

    ''' <summary>
    ''' At most one entry is added, in priority order. A missing target is an error. Otherwise a
    ''' target inside a complex option, and failing that one whose specification allows null, gives
    ''' an information entry. A target that is neither adds nothing.
    ''' </summary>
    Public Overridable Function TestTarget(potential As IWaterEntity, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential Is Nothing Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_TARGET, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

        ElseIf EntityIsInComplexOption(potential) Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.TARGET_IN_CO, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), Common.Entities.UtilFuncs.GetTypeAndIDString(potential))

        ElseIf EntityCanBeNull(potential) Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.TARGET_CAN_BE_NULL, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), Common.Entities.UtilFuncs.GetTypeAndIDString(potential))

        End If
        Return errLog
    End Function

    ''' <summary>
    ''' False when there is no target or when the target is not an IGridComponent.
    ''' </summary>
    Public ReadOnly Property TargretIsInComplexOption As Boolean
        Get
            Return EntityIsInComplexOption(_target)
        End Get
    End Property

    ''' <summary>
    ''' False when there is no target or when the target is not an ISpecifiedBase.
    ''' </summary>
    Public ReadOnly Property TargetCanBeNull As Boolean
        Get
            Return EntityCanBeNull(_target)
        End Get
    End Property

#End Region

#Region "Attribute"

    ''' <summary>
    ''' Gets or sets the attribute that applies to the target.
    ''' </summary>
    <Description("The attribute that will be changed on the target when the control runs."), EventAffiliatedValue()>
    Public Property Attribute As WaterControlAttribute
        Get
            Return _attribute
        End Get
        Set(value As WaterControlAttribute)
            Attribute(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads Shared ReadOnly Property AttributeDescription As String
        Get
            Return GetDisplayValue(GetType(WaterCondition), ATTR_TAG)
        End Get
    End Property

    Public WriteOnly Property Attribute(undos As IUndoPack) As WaterControlAttribute
        Set(value As WaterControlAttribute)
            ' Assigning the attribute already held does nothing, so no cascade into the value
            ' runs.
            If value Is _attribute Then Return
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ATTR_TAG,
                                     _attribute, value, Sub(v) ResetAttribute(v), ChangingAttributeEvent, AfterChangingAttributeEvent,
                                     ChangedAttributeEvent, ChangeAttributeCanceledEvent, Sub(s) RaisePropertyChanged(s),
                                     ATTR_PROP, ATTR_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(NameOf(attribute), TypeName, Attribute, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckAttribute(Optional errLog As Log = Nothing) As Log
        Return TestAttribute(_attribute, errLog)
    End Function

    Public Overridable Function TestAttribute(potential As WaterControlAttribute, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential Is Nothing Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_ATTRIBUTE, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        End If

        Return errLog
    End Function

#End Region

#Region "Value"

    ''' <summary>
    ''' Gets or sets the value of the attribute on the target after running the control.
    ''' </summary>
    <Description("The new value for the attribute when the control runs."), EventAffiliatedValue()>
    Public Property Value As Object
        Get
            Return _value
        End Get
        Set(value As Object)
            ' Me.Value is needed because the setter parameter named value would otherwise hide the
            ' property.
            Me.Value(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads Shared ReadOnly Property ValueDescription As Object
        Get
            Return GetDisplayValue(GetType(WaterCondition), VALUE_TAG)
        End Get
    End Property

    Public WriteOnly Property Value(undos As IUndoPack) As Object
        Set(value As Object)
            ' For a boxed value, Is is a reference test, so only the very same object counts as
            ' unchanged.
            If value Is _value Then Return
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, VALUE_TAG,
                                     _value, value, Sub(v) ResetValue(v), ChangingValueEvent, AfterChangingValueEvent,
                                     ChangedValueEvent, ChangeValueCanceledEvent, Sub(s) RaisePropertyChanged(s),
                                     VALUE_PROP, VALUE_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(NameOf(value), TypeName, Me.Value, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckValue(Optional errLog As Log = Nothing) As Log
        Return TestValue(_value, errLog)
    End Function

    ''' <summary>
    ''' Only a missing value is reported; the value is not checked against the attribute here.
    ''' </summary>
    Public Overridable Function TestValue(potential As Object, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential Is Nothing Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_VALUE, errLog, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        End If

        Return errLog
    End Function

#End Region

#Region "Relation"

    ''' <summary>
    ''' Gets or sets the <see cref="WNTRSettings.ConditionRelationEnum"/> value that indicates how the attribute is compared to the value.
    ''' </summary>
    <Description("The relationship between the attribute and the value to apply."), EventAffiliatedValue()>
    Public Property Relation As WNTRSettings.ConditionRelationEnum
        Get
            Return _relation
        End Get
        Set(value As WNTRSettings.ConditionRelationEnum)
            Relation(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads Shared ReadOnly Property RelationDescription As String
        Get
            Return GetDisplayValue(GetType(WaterCondition), REL_TAG)
        End Get
    End Property

    Public WriteOnly Property Relation(undos As IUndoPack) As WNTRSettings.ConditionRelationEnum
        Set(value As WNTRSettings.ConditionRelationEnum)
            ' Enum values compare with =, so reassigning the current relation raises no events.
            If value = _relation Then Return
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, REL_TAG,
                                     _relation, value, Sub(v) ResetRelation(v), ChangingRelationEvent, AfterChangingRelationEvent,
                                     ChangedRelationEvent, ChangeRelationCanceledEvent, Sub(s) RaisePropertyChanged(s),
                                     REL_PROP, REL_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(NameOf(relation), TypeName, Relation, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckRelation(Optional errLog As Log = Nothing) As Log
        Return TestRelation(_relation, errLog)
    End Function

    ''' <summary>
    ''' Adds no entries: every relation value passes, including a 0 read by Deserialize when the tag
    ''' is missing.
    ''' </summary>
    Public Overridable Function TestRelation(potential As WNTRSettings.ConditionRelationEnum, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

#End Region

#End Region

#Region "Public Interface"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New WaterCondition(Me, copyUID)
    End Function

    ''' <summary>
    ''' Collects base-class problems first, then the target, value, attribute and relation checks,
    ''' each given the log returned by the base call.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckTarget(errLog)
        CheckValue(errLog)
        CheckAttribute(errLog)
        CheckRelation(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Leaves the condition unchanged here. It takes the source and destination unit systems and an
    ''' optional undo pack for types that override it.
    ''' </summary>
    Public Overridable Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System,
                                           Optional undos As IUndoPack = Nothing)

    End Sub

#Region "Equality"

    ''' <summary>
    ''' After a type check this delegates to the = operator, so two distinct instances with equal
    ''' fields compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim e As WaterCondition = TryCast(obj, WaterCondition)
        Return e IsNot Nothing AndAlso Me = e
    End Function

    ''' <summary>
    ''' Requires the base Entity comparison with the GUID map to pass. It then compares target and
    ''' value with EqualsMaybeNull and attribute and relation with =.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim oe As WaterCondition = TryCast(other, WaterCondition)
        If oe Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False

        Return EqualsMaybeNull(oe._target, _target, Nothing) AndAlso
               oe._attribute = _attribute AndAlso
               EqualsMaybeNull(oe._value, _value, Nothing) AndAlso
               oe._relation = _relation
    End Function

    ''' <summary>
    ''' Like Equals, but the target is compared with NonGUIDEqualsMaybeNull, so conditions pointing
    ''' at equivalent entities with different GUIDs can still match.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim oe As WaterCondition = TryCast(other, WaterCondition)
        If oe Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return NonGUIDEqualsMaybeNull(oe._target, _target) AndAlso
               oe._attribute = _attribute AndAlso
               EqualsMaybeNull(oe._value, _value, Nothing) AndAlso
               oe._relation = _relation
    End Function

    ''' <summary>
    ''' The cast runs the base Entity comparison first; only if that passes are the four condition
    ''' fields compared.
    ''' </summary>
    Public Shared Operator =(o1 As WaterCondition, o2 As WaterCondition) As Boolean
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
        Return EqualsMaybeNull(o1._target, o2._target, Nothing) AndAlso
               o1._attribute = o2._attribute AndAlso
               EqualsMaybeNull(o1._value, o2._value, Nothing) AndAlso
               o1._relation = o2._relation
    End Operator

    Public Shared Operator <>(o1 As WaterCondition, o2 As WaterCondition) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' The target is stored only as its GUID, Guid.Empty when unset, and the relation as its Int32
    ''' value. Deserialize reads back the same four tags.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddGuid(TARGET_TAG, If(_target Is Nothing, Guid.Empty, _target.GUID))
        into.AddObject(ATTR_TAG, _attribute)
        into.AddObject(VALUE_TAG, _value)
        into.AddInt32(REL_TAG, _relation)

        Return errLog
    End Function

    ''' <summary>
    ''' The target GUID goes into _resolveDat rather than _target, so after loading Target is
    ''' Nothing until ResolveAllReferences(fromWN) runs. Missing entries fall back to an empty GUID,
    ''' Nothing for attribute and value, and relation 0.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _resolveDat = New ResolveData() With {
            .EntityID = ExtractGuid(from, TARGET_TAG, Guid.Empty, errLog, StringID, "No Entity Assigned")
        }
        _attribute = ExtractObject(Of WaterControlAttribute)(from, ATTR_TAG, Nothing, errLog, StringID, "No Attribute Assigned")
        _value = ExtractObject(from, VALUE_TAG, Nothing, errLog, StringID, "No Value Specified")
        _relation = CType(ExtractInt32(from, REL_TAG, 0, errLog, StringID, "No Relation Specified"), WNTRSettings.ConditionRelationEnum)

        Return errLog
    End Function

    ''' <summary>
    ''' The parameterless form does nothing here. Target resolution needs a network and happens in
    ''' the overload below.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' Resolves the GUID saved by Deserialize or the copy constructor. An empty GUID means no
    ''' target and discards the pending data. When the lookup fails, _resolveDat is kept, so a later
    ''' call can retry. _target is set directly, so no change events or undo entries result.
    ''' </summary>
    Public Overridable Overloads Sub ResolveAllReferences(fromWN As WaterNetwork)
        MyBase.ResolveAllReferences()

        If _resolveDat Is Nothing Then Return
        If _resolveDat.EntityID = Guid.Empty Then
            _resolveDat = Nothing
            Return
        End If

        _target = FindWaterEntity(fromWN, _resolveDat.EntityID)
        If _target IsNot Nothing Then _resolveDat = Nothing

    End Sub

    ''' <summary>
    ''' Returns the first match in a fixed order, or Nothing. The order is the system entity, then
    ''' the network's pipes, tanks and pumps, then the pumps' buses, valves, reservoirs and
    ''' junctions, and finally each design option's collections. wn.ResolveID maps the stored id
    ''' before the network-level lookups.
    ''' </summary>
    Private Function FindWaterEntity(wn As WaterNetwork, fromID As Guid) As IWaterEntity
        Dim newID As Guid = wn.ResolveID(fromID)
        If newID = wn.SystemEntity.GUID Then
            Return wn.SystemEntity
        End If

        Dim pipe As WaterPipe = Nothing
        If wn.Pipes.TryGetItem(newID, pipe) Then Return pipe

        Dim tank As WaterStorageTank = Nothing
        If wn.Tanks.TryGetItem(newID, tank) Then Return tank

        Dim pump As WaterPump = Nothing
        If wn.Pumps.TryGetItem(newID, pump) Then Return pump
        ' Each pump's bus maps the original fromID through its own ResolveID. The loop returns at
        ' the first bus whose load sections hold that id, and yields Nothing if that section is
        ' not a WaterPump.
        For Each p As WaterPump In wn.Pumps
            Dim psb As Bus = p.Bus
            If psb Is Nothing Then Continue For
            Dim newpid As Guid = psb.ResolveID(fromID)
            Dim ent As ILoadSection = Nothing
            If psb.LoadSections.TryGetItem(newpid, ent) Then Return TryCast(ent, WaterPump)
        Next
        Dim valve As WaterValve = Nothing
        If wn.Valves.TryGetItem(newID, valve) Then Return valve

        Dim reservoir As WaterReservoir = Nothing
        If wn.Reservoirs.TryGetItem(newID, reservoir) Then Return reservoir

        Dim junction As WaterJunction = Nothing
        If wn.Junctions.TryGetItem(newID, junction) Then Return junction

        ' Design options are searched with the network-resolved newID rather than a per-option
        ' mapping.
        For Each op As WaterNetworkDesignOption In wn.DesignOptions
            If op.Pipes.TryGetItem(newID, pipe) Then Return pipe
            If op.Tanks.TryGetItem(newID, tank) Then Return tank
            If op.Pumps.TryGetItem(newID, pump) Then Return pump
            If op.Valves.TryGetItem(newID, valve) Then Return valve
            If op.Reservoirs.TryGetItem(newID, reservoir) Then Return reservoir
            If op.Junctions.TryGetItem(newID, junction) Then Return junction
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds nothing beyond the base class's checks.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Return errLog
    End Function

#End Region

#End Region

#Region "Helper Functions"


    ''' <summary>
    ''' TryCast yields Nothing for an entity that is not an IGridComponent, and for Nothing itself,
    ''' so both give False.
    ''' </summary>
    Protected Shared ReadOnly Property EntityIsInComplexOption(ent As IWaterEntity) As Boolean
        Get
            Dim gc = TryCast(ent, IGridComponent)
            Return gc IsNot Nothing AndAlso gc.IsInComplexOption
        End Get
    End Property

    ''' <summary>
    ''' As above, any entity that is not an ISpecifiedBase, and Nothing, give False.
    ''' </summary>
    Protected Shared ReadOnly Property EntityCanBeNull(ent As IWaterEntity) As Boolean
        Get
            Dim sp = TryCast(ent, ISpecifiedBase)
            Return sp IsNot Nothing AndAlso sp.CanBeNull
        End Get
    End Property


#End Region

#Region "Reset (for events)"

    ''' <summary>
    ''' The Reset methods write the backing fields directly, with no events or undo entries. Each
    ''' one is the write delegate that its property's undoable setter passes to
    ''' ExecuteUndoablePropertyChange.
    ''' </summary>
    Protected Sub ResetTarget(t As IWaterEntity)
        _target = t
    End Sub

    Protected Sub ResetAttribute(a As WaterControlAttribute)
        _attribute = a
    End Sub

    Protected Sub ResetValue(v As Object)
        _value = v
    End Sub

    Protected Sub ResetRelation(r As WNTRSettings.ConditionRelationEnum)
        _relation = r
    End Sub


#End Region

End Class
