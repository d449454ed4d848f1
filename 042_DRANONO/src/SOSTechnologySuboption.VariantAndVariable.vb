' Defines two system-of-systems entities: a technology suboption variant that mirrors its owning
' suboption, and a technology variable bound to one SystemOfSystems. The variant holds its parent
' both as a WithEvents reference and as a GUID. Handlers for the parent's change events copy
' constraint effects, value modifiers and probabilities onto the variant, clearing the lock flag
' only for that copy so the variant's own cancel handlers let it through. After deserialization
' the parent reference is rebuilt from the saved ParentID by ResolveAllReferences. Both classes
' limit cloning and equality to their own type on top of the base class logic.
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports TMO.Tech
Imports TMO.Tech.Initiatives

<TypeNameAttribute("system of systems technology suboption variant")>
Public Class SOSTechnologySuboptionVariant
    Inherits SOSTechnologySuboption

#Region "Private data"

    ''' <summary>
    ''' Because this field is WithEvents, assigning a suboption attaches every "Handles myParent"
    ''' handler below, and setting it to Nothing detaches them.
    ''' </summary>
    Protected WithEvents myParent As SOSTechnologySuboption
    ''' <summary>
    ''' The parent's GUID is kept apart from myParent so it can be serialized as "ParentID" and used
    ''' to find the parent again when myParent is not set, as after a copy into another option or a
    ''' load.
    ''' </summary>
    Private _parentID As Guid
    ''' <summary>
    ''' Every constructor starts this as False and only Lock sets it True; the parent-sync handlers
    ''' save it, clear it, and restore it in a Finally block.
    ''' </summary>
    Private _locked As Boolean       'Flag that determines if simple changes to suboption will claim status as a variant (internally).

#End Region

#Region "Declaration-level constructors"

    Public Sub New(ByVal parent As SOSTechnologySuboption)
        Me.New(parent, String.Empty)
    End Sub


    Public Sub New(ByVal parent As SOSTechnologySuboption, ByVal name As String)
        ' The variant is created under the parent's own SOSOption, so parent and variant belong to
        ' the same option.
        MyBase.New(parent, parent.SOSOption, False)

        'Set values:
        _locked = False
        Me.myParent = parent
        _parentID = Me.myParent.GUID
        Me.ResetStringID(name)

    End Sub


    ''' <summary>
    ''' Only the parent's GUID is taken here and myParent stays Nothing, so the parent in the new
    ''' option must be found later through ResolveAllReferences; copy.myParent must be set or
    ''' reading its GUID fails.
    ''' </summary>
    Public Sub New(ByVal copy As SOSTechnologySuboptionVariant, ByVal forOpt As SOSTechnologyOption, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forOpt, copyUID)

        'Set values:
        _locked = False
        _parentID = copy.myParent.GUID
        'NOTE: StringID gets set by the deep copy process from the base suboption.

    End Sub


    ''' <summary>
    ''' The target parent's SOSOption becomes the owning option, and assigning myParent hooks this
    ''' copy to that parent's events.
    ''' </summary>
    Public Sub New(ByVal copy As SOSTechnologySuboptionVariant, ByVal parent As SOSTechnologySuboption, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, parent.SOSOption, copyUID)

        'Set values:
        _locked = False
        Me.myParent = parent
        _parentID = Me.myParent.GUID

    End Sub


    ''' <summary>
    ''' Keeps the source's parent; unlike the other copy constructors, copyUID defaults to False
    ''' here.
    ''' </summary>
    Public Sub New(ByVal copy As SOSTechnologySuboptionVariant, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.myParent, copyUID)
    End Sub


    ''' <summary>
    ''' Leaves myParent and _parentID at their defaults, so a parent can come only from a later
    ''' Deserialize followed by ResolveAllReferences.
    ''' </summary>
    Public Sub New(ByVal tecOpt As SOSTechnologyOption)
        MyBase.New(tecOpt)

        'Set values:
        _locked = False

    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Returns the same object as ParentSOSSuboption, typed as the general suboption; it is Nothing
    ''' after Detach or before references are resolved.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParentSuboption() As DRANONO.TechnologySuboption
        Get
            Return Me.myParent
        End Get
    End Property


    Public ReadOnly Property ParentSOSSuboption() As DRANONO.SOSTechnologySuboption
        Get
            Return Me.myParent
        End Get
    End Property


    ''' <summary>
    ''' Siblings are read from the parent's Variants collection, so this fails while myParent is
    ''' Nothing.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property SiblingVariants() As Common.Collections.IReadOnlyKeyedCollection(Of Guid, DRANONO.TechnologySuboption)
        Get
            Return Me.myParent.Variants
        End Get
    End Property


    ''' <summary>
    ''' Retrieves the type name of the item
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSTechnologySuboptionVariant)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Resolvers"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' The stored parent GUID is first mapped through the option's ResolveID and then looked up
        ' among its SOS suboptions, with myParent passed as the reference to fill.
        UtilFuncs.ResolveReference(Me.mySOSOption.SOSSuboptions, Me.mySOSOption.ResolveID(Me._parentID), Me.myParent, Me)
    End Sub

#End Region

#Region "Cloning methods"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Clones keep the same parent as the source and, by default, get a new UID.
        Return New SOSTechnologySuboptionVariant(Me, copyUID)
    End Function


    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As DRANONO.ISOSEntity
        ' Cloning is allowed only within the current SOS, because the SOS alone does not identify
        ' which suboption should own the clone.
        If Me.mySOS Is forSOS Then
            Return New SOSTechnologySuboptionVariant(Me, copyUID)
        Else
            Throw New ApplicationError("System of systems technology suboption variants cannot be cloned without knowledge of the owning suboption.  Knowledge of the model is not enough.  Please use an overload for which that information is available.")
        End If
    End Function


    Public Overloads Overrides Function Clone(ByVal forOpt As TechnologyOption, Optional ByVal copyUID As Boolean = False) As TechnologySuboption
        ' Any option that is not a SOSTechnologyOption is rejected with an error naming the type
        ' it received.
        Dim tmp As SOSTechnologyOption = TryCast(forOpt, SOSTechnologyOption)
        If tmp Is Nothing Then
            Throw New ApplicationError("The TechnologyOption argument to the Clone( TechnologyOption, Boolean) method for a SOSTechnologySuboptionVariant must be a SOSTechnologyOption.  Received a " & forOpt.GetType.Name & ".")
        End If
        Return New SOSTechnologySuboptionVariant(Me, tmp, copyUID)
    End Function


    Public Overridable Overloads Function Clone(ByVal forSubOpt As SOSTechnologySuboption, Optional ByVal copyUID As Boolean = False) As SOSTechnologySuboptionVariant
        ' A Nothing target means the clone stays under this variant's current parent.
        If forSubOpt Is Nothing Then Return New SOSTechnologySuboptionVariant(Me, copyUID)
        Return New SOSTechnologySuboptionVariant(Me, forSubOpt, copyUID)
    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Only the parent-sync handlers clear the flag again, and each one restores the saved state
    ''' afterwards.
    ''' </summary>
    Public Sub Lock()
        _locked = True
    End Sub


    Public Overrides Sub Detach()
        ' After this, parent changes no longer reach this variant, and ParentSuboption and
        ' SiblingVariants return Nothing or fail.
        Me.myParent = Nothing      'Deregisters owner from this others events and sets myParent reference to nothing
        MyBase.Detach()
    End Sub


    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tmp As SOSTechnologySuboptionVariant = TryCast(obj, SOSTechnologySuboptionVariant)
        ' The type test is done on the variant, and the values are then compared with the
        ' suboption's equality operator by casting both sides to the base type.
        Return Not (tmp Is Nothing) AndAlso CType(Me, SOSTechnologySuboption) = CType(tmp, SOSTechnologySuboption)         'Static equals operator of the suboption
    End Function


    Public Overloads Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Entities.GUIDMapManager) As Boolean
        ' An object of another type never matches, even when its base data and mapped IDs are
        ' equal.
        Return TypeOf other Is SOSTechnologySuboptionVariant AndAlso MyBase.Equals(other, idMap)
    End Function


    Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Return TypeOf other Is SOSTechnologySuboptionVariant AndAlso MyBase.NonGUIDEquals(other)
    End Function


    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' ParentID is written after the base fields, and Deserialize reads it back in the same
        ' order.
        into.AddGuid("ParentID", Me._parentID)

        Return errLog
    End Function


    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Reading happens after the base deserialization, so StringID is already loaded when it is
        ' passed to the extractor.
        Me._parentID = Common.Serialization.UtilFuncs.ExtractGuid(from, "ParentID", Me.StringID)

        Return errLog
    End Function

#End Region

#Region "Event handlers"


    Private Sub myParent_AddedConstraintEffects(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.SingleValueWithUndoEventArgs(Of DRANONO.Constraint)) Handles myParent.AddedConstraintEffects
        ' Copies a constraint effect newly added to the parent; the lock is cleared so
        ' me_AddingConstraintEffects does not cancel the copy, and the parent's undo pack is
        ' reused so one undo covers both.
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.EffectsConstraint(args.Value, args.UndoPack) = True
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    ''' <summary>
    ''' Removing the effect here mirrors a removal on the parent; clearing the lock keeps
    ''' me_RemovingConstraintEffects from cancelling it.
    ''' </summary>
    Private Sub myParent_RemovedConstraintEffects(ByVal sender As DRANONO.TechnologySuboption, ByVal args As RemovedMatrixEventArgs(Of DRANONO.Constraint, Double)) Handles myParent.RemovedConstraintEffects
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.EffectsConstraint(args.Entity, args.UndoPack) = False
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    ''' <summary>
    ''' The new implementation value modifier is written at the same implementation date and at-date
    ''' as on the parent, under the parent's undo pack.
    ''' </summary>
    Private Sub myParent_ChangedConstraintImplementationValueModifier(ByVal sender As DRANONO.TechnologySuboption, ByVal args As ChangedEffectMatrixEventArgs(Of DRANONO.Constraint, Double)) Handles myParent.ChangedConstraintImplementationValueModifier
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.ConstraintImplementationValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    ''' <summary>
    ''' Salvage value modifiers follow the parent in the same way as implementation modifiers.
    ''' </summary>
    Private Sub myParent_ChangedConstraintSalvageValueModifier(ByVal sender As DRANONO.TechnologySuboption, ByVal args As ChangedEffectMatrixEventArgs(Of DRANONO.Constraint, Double)) Handles myParent.ChangedConstraintSalvageValueModifier
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.ConstraintSalvageValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    Private Sub myParent_ChangedConstraintSustainmentValueModifier(ByVal sender As DRANONO.TechnologySuboption, ByVal args As ChangedEffectMatrixEventArgs(Of DRANONO.Constraint, Double)) Handles myParent.ChangedConstraintSustainmentValueModifier
        ' The return happens before the lock is touched, so the lock state is never changed for
        ' the cost constraint.
        If args.Entity Is Me.mySOS.CostConstraint Then Return                    'Skip this, we have unique, load-linked Cost constraint effect here.
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.ConstraintSustainmentValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    Private Sub myParent_ChangedImplementabilityProbability(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) Handles myParent.ChangedImplementabilityProbability
        ' A variant follows only if it still held the parent's old value. For example, if the
        ' parent goes from 0.5 to 0.7 at date D and this variant had 0.5 at D, it becomes 0.7; if
        ' it had 0.6, it stays 0.6.
        If args.OldValue <> Me.ImplementabilityProbability(args.Dependent) Then Return      'Skip processing for variant when change was forced by neighboring variant's change
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.ImplementabilityProbability(args.Dependent) = args.NewValue
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    Private Sub myParent_ChangedUsabilityProbability(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) Handles myParent.ChangedUsabilityProbability
        ' Uses the same rule as implementability: the new value is copied only when this variant's
        ' value at that date equals the parent's old value.
        If args.OldValue <> Me.UsabilityProbability(args.Dependent) Then Return      'Skip processing for variant when change was forced by neighboring variant's change
        Dim wasLocked As Boolean = Me._locked           'Holds lock state of this
        Me._locked = False                      'Unlocks this so changes can be made 

        Try
            Me.UsabilityProbability(args.Dependent) = args.NewValue
        Finally
            Me._locked = wasLocked               'Returns this to original lock state
        End Try
    End Sub


    Private Sub me_AddingConstraintEffects(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.SingleValueCancelEventArgs(Of DRANONO.Constraint)) Handles Me.AddingConstraintEffects
        ' Cancels only while locked; the parent-sync handlers clear the lock first, so their
        ' copies pass.
        If Me._locked Then args.CancelWithReason("Constraint effects cannot be added independently for " & Me.GetTypeAndIDString & ".  They are tied to the values of the owning suboption.")
    End Sub


    Private Sub me_RemovingConstraintEffects(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.SingleValueCancelEventArgs(Of DRANONO.Constraint)) Handles Me.RemovingConstraintEffects
        ' Removals are cancelled only while locked, the same as additions.
        If Me._locked Then args.CancelWithReason("Constraint effects cannot be removed independently for " & Me.GetTypeAndIDString & ".  They are tied to the values of the owning suboption.")
    End Sub


    Private Sub me_AddingSuboptionVariant(ByVal sender As DRANONO.SOSTechnologySuboption, ByVal args As Common.Events.ModifyingListEventArgs(Of DRANONO.SOSTechnologySuboptionVariant)) Handles Me.AddingVariant
        ' This is cancelled whether or not the variant is locked.
        args.CancelWithReason(Common.Util.UtilFuncs.FirstCharUpper(TypeName) & "s cannot have variants.")                'NOTE: Variants cannot have variants.
    End Sub

    Private Sub me_ChangingStringID(ByVal who As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Every direct rename is cancelled whatever the lock state; the name changes only through
        ' ResetStringID, as in the constructor and the parent-rename handler.
        args.CancelWithReason("The name of a suboption variant is tied to the owning suboption and cannot be changed independently.")
    End Sub


    Private Sub myParent_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myParent.ChangedStringID
        ' String.Replace throws on an empty old value, so a first naming of the parent is not
        ' carried over.
        If String.IsNullOrEmpty(args.OldValue) Then Exit Sub
        ' Every occurrence of the parent's old name in this name is replaced. For example,
        ' renaming the parent from "Radar" to "Sonar" turns "Radar high" into "Sonar high".
        Me.ResetStringID(Me.StringID.Replace(args.OldValue, args.NewValue))
    End Sub


    Private Sub me_ChangingImplementabilityProbability(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingImplementabilityProbability
        ' Direct probability edits are cancelled only while locked; the parent-sync handlers
        ' unlock first so their copies go through.
        If Me._locked Then args.CancelWithReason("Probabilities cannot be changed for " & Me.GetTypeAndIDString & ".  It is a variant for which the probabilities have been set automatically.  Changing them will result in incorrect behavior of the variant.")
    End Sub


    Private Sub me_ChangingUsabilityProbability(ByVal sender As DRANONO.TechnologySuboption, ByVal args As Common.Events.ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingUsabilityProbability
        If Me._locked Then args.CancelWithReason("Probabilities cannot be changed for " & Me.GetTypeAndIDString & ".  It is a variant for which the probabilities have been set automatically.  Changing them will result in incorrect behavior of the variant.")
    End Sub

#End Region

End Class


<TypeNameAttribute("system of systems technology variable")> _
Public Class SOSTechnologyVariable
    Inherits TechnologyVariable
    Implements ISOSEntity

#Region "Private data"

    ''' <summary>
    ''' The owning SystemOfSystems, returned by the SystemOfSystems property and cleared by Detach.
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

#End Region

#Region "Declaration-level constructors"

    Public Sub New(ByVal sos As SystemOfSystems)
        Me.New(sos, String.Empty)
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal name As String, Optional ByVal baseline As Double = 0.0, Optional ByVal valueType As TechnologyVariable.ValueTypeEnum = ValueTypeEnum.Real, Optional ByVal precision As Integer = 6)
        ' The same SOS object is passed for all three owner arguments of the base constructor.
        MyBase.New(sos, sos, sos, name, baseline, valueType, precision, True)
        Me.mySOS = sos
    End Sub

    Public Sub New(ByVal copy As SOSTechnologyVariable, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        ' The copy is placed in forSOS, and forSOS.SystemOfSystems is passed as the third owner
        ' argument.
        MyBase.New(copy, forSOS, forSOS, forSOS.SystemOfSystems, copyUID)
        Me.mySOS = forSOS
    End Sub

    Public Sub New(ByVal copy As SOSTechnologyVariable, Optional ByVal copyUID As Boolean = False)
        ' Copies into the source's own SOS; copyUID defaults to False, so the copy gets a new UID
        ' unless asked otherwise.
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property SystemOfSystems() As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return Me.mySOS
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the type name of the item
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSTechnologyVariable)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Cloning methods"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New SOSTechnologyVariable(Me, copyUID)
    End Function

    Public Overridable Overloads Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        ' Unlike the variant's overload, any target SOS is accepted.
        Return New SOSTechnologyVariable(Me, forSOS, copyUID)
    End Function

#End Region

#Region "Public methods"

    Public Overloads Overrides Sub Detach()       'Like destructor
        ' After this, the SystemOfSystems property returns Nothing.
        Me.mySOS = Nothing              'Sets mySOS to null (Nothing)
        MyBase.Detach()
    End Sub


    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tmp As SOSTechnologyVariable = TryCast(obj, SOSTechnologyVariable)
        ' The type test is on the SOS variable, and the values are then compared with the
        ' TechnologyVariable equality operator on the base-typed casts.
        Return Not tmp Is Nothing AndAlso CType(Me, TechnologyVariable) = CType(tmp, TechnologyVariable)         'Static equals operator of the technology variable
    End Function


    Public Overrides Overloads Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' A plain TechnologyVariable never equals an SOS variable here, even when its data and
        ' mapped IDs match.
        Return TypeOf other Is SOSTechnologyVariable AndAlso MyBase.Equals(other, idMap)
    End Function


    Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' Type matching is required first, and the base comparison then ignores GUIDs.
        Return TypeOf other Is SOSTechnologyVariable AndAlso MyBase.NonGUIDEquals(other)
    End Function

#End Region

End Class
