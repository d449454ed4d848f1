' Defines a technology suboption variant whose values are driven by a parent model suboption
' rather than edited directly. Handlers on the parent's Changed events copy each constraint
' effect, value modifier and probability change into the variant. While doing so they clear the
' _locked flag. The variant's own Changing handlers cancel direct edits whenever _locked is set.
' Only the parent's GUID is serialized. After Deserialize, ResolveAllReferences must run before
' myParent is usable, because that is where the GUID is matched against the model option's
' suboptions.
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

<TypeNameAttribute("model technology suboption variant")> Public Class ModelTechnologySuboptionVariant : Inherits ModelTechnologySuboption

    ''' <summary>
    ''' Declared WithEvents so the myParent_* handlers below follow whichever suboption is currently
    ''' assigned; setting it to Nothing in Detach stops that forwarding.
    ''' </summary>
    Protected WithEvents myParent As ModelTechnologySuboption
    ''' <summary>
    ''' Persistent form of the parent link; it is what Serialize writes and what
    ''' ResolveAllReferences uses to find myParent again.
    ''' </summary>
    Dim _parentID As Guid

    ''' <summary>
    ''' When True, the me_* Changing handlers cancel direct edits; it starts False in every
    ''' constructor and only Lock sets it.
    ''' </summary>
    Dim _locked As Boolean

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ModelTechnologySuboptionVariant)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Once called, constraint effects and probabilities can change only through the parent-event
    ''' handlers, which lift the lock for the duration of each forwarded change.
    ''' </summary>
    Public Sub Lock()
        _locked = True
    End Sub

    Public Overrides ReadOnly Property ParentSuboption As TechnologySuboption
        Get
            Return myParent
        End Get
    End Property

    Public ReadOnly Property ParentModelSuboption As ModelTechnologySuboption
        Get
            Return myParent
        End Get
    End Property

    ''' <summary>
    ''' Returns the parent's whole Variants collection, so this getter fails if myParent has not
    ''' been assigned or resolved yet.
    ''' </summary>
    Public Overrides ReadOnly Property SiblingVariants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
        Get
            Return myParent.Variants
        End Get
    End Property

    ''' <summary>
    ''' Base references are resolved first; then _parentID is mapped through the model option and
    ''' the matching entry in its ModelSuboptions is assigned to myParent, which rewires the
    ''' WithEvents handlers.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        UtilFuncs.ResolveReference(myModelOption.ModelSuboptions, myModelOption.ResolveID(_parentID), myParent, Me)
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New ModelTechnologySuboptionVariant(Me, copyUID)
    End Function

    ''' <summary>
    ''' Only a clone into the same model is supported, since a foreign model gives no way to pick
    ''' the owning suboption; any other model throws.
    ''' </summary>
    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        If forModel Is myModel Then
            Return New ModelTechnologySuboptionVariant(Me, copyUID)
        Else
            Throw New ApplicationError("Model technology suboption variants cannot be cloned without knowledge of the owning suboption.  Knowledge of the model is not enough.  Please use an overload for which that information is available.")
        End If
    End Function

    ''' <summary>
    ''' The option must be a ModelTechnologyOption; the clone then receives that option and its
    ''' model as time provider, and its parent link is left to ResolveAllReferences.
    ''' </summary>
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim locOpt = TryCast(forOpt, ModelTechnologyOption)
        If locOpt Is Nothing Then Throw New ApplicationError($"The TechnologyOption argument to the Clone( TechnologyOption, Boolean) method for a ModelTechnologySuboptionVariant must be a ModelTechnologyOption.  Received a {forOpt.GetType.Name}.")
        Return New ModelTechnologySuboptionVariant(Me, locOpt, locOpt.Model, copyUID)
    End Function

    Public Overridable Overloads Function Clone(forSubOpt As ModelTechnologySuboption, Optional copyUID As Boolean = False) As ModelTechnologySuboptionVariant
        Return New ModelTechnologySuboptionVariant(Me, forSubOpt, copyUID)
    End Function

    Public Overrides Sub Detach()
        myParent = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Rejects anything that is not a variant before deferring to the base comparison, so a plain
    ''' suboption with identical data is never equal to a variant.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        Dim locOS = TryCast(other, ModelTechnologySuboptionVariant)
        Return locOS IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim locOS = TryCast(other, ModelTechnologySuboptionVariant)
            Return locOS IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim locOS = TryCast(obj, ModelTechnologySuboptionVariant)
            ' Both sides are cast to ModelTechnologySuboption so that the base type's = operator
            ' does the value comparison.
            Return locOS IsNot Nothing AndAlso DirectCast(Me, ModelTechnologySuboption) = DirectCast(locOS, ModelTechnologySuboption)
        End If
    End Function

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base state is written first, and ParentID is appended to the same node. Deserialize
        ' reads it back in the same order.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        into.AddGuid("ParentID", _parentID)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only the GUID is restored here. myParent stays unchanged until ResolveAllReferences
        ' runs.
        _parentID = Common.Serialization.UtilFuncs.ExtractGuid(from, "ParentID", StringID)
        Return errLog
    End Function

    Private Sub myParent_AddedConstraintEffects(sender As TechnologySuboption, args As SingleValueWithUndoEventArgs(Of Constraint)) Handles myParent.AddedConstraintEffects
        ' The previous lock state is saved and restored in Finally. A throwing or cancelled
        ' setter, or a nested forwarded change, therefore cannot leave the variant unlocked.
        Dim locLocked = _locked
        _locked = False
        Try
            EffectsConstraint(args.Value, args.UndoPack) = True
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_RemovedConstraintEffects(sender As TechnologySuboption, args As RemovedMatrixEventArgs(Of Constraint, Double)) Handles myParent.RemovedConstraintEffects
        Dim locLocked = _locked
        _locked = False
        Try
            EffectsConstraint(args.Entity, args.UndoPack) = False
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_ChangedConstraintImplementationValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles myParent.ChangedConstraintImplementationValueModifier
        Dim locLocked = _locked
        _locked = False
        Try
            ConstraintImplementationValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_ChangedConstraintSalvageValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles myParent.ChangedConstraintSalvageValueModifier
        Dim locLocked = _locked
        _locked = False
        Try
            ConstraintSalvageValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_ChangedConstraintSustainmentValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles myParent.ChangedConstraintSustainmentValueModifier
        ' Sustainment modifier changes on the model's CostConstraint are not forwarded, so the
        ' variant keeps its own value for that constraint.
        If args.Entity Is myModel.CostConstraint Then Exit Sub
        Dim locLocked = _locked
        _locked = False
        Try
            ConstraintSustainmentValueModifier(args.Entity, args.ImplementationDate, args.AtDate, args.UndoPack) = args.Effect
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_ChangedImplementabilityProbability(sender As TechnologySuboption, args As ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) Handles myParent.ChangedImplementabilityProbability
        ' The parent's change is copied only if the variant still held the parent's old value at
        ' that date. For example, if the parent goes from 0.8 to 0.9, a variant at 0.8 becomes
        ' 0.9, while a variant at 0.5 is left unchanged.
        If args.OldValue <> ImplementabilityProbability(args.Dependent) Then Exit Sub
        Dim locLocked = _locked
        _locked = False
        Try
            ImplementabilityProbability(args.Dependent) = args.NewValue
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub myParent_ChangedUsabilityProbability(sender As TechnologySuboption, args As ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) Handles myParent.ChangedUsabilityProbability
        ' Same rule as for implementability: a usability probability that already differs from the
        ' parent's old value is kept as is.
        If args.OldValue <> UsabilityProbability(args.Dependent) Then Exit Sub
        Dim locLocked = _locked
        _locked = False
        Try
            UsabilityProbability(args.Dependent) = args.NewValue
        Finally
            _locked = locLocked
        End Try
    End Sub

    Private Sub me_AddingConstraintEffects(sender As TechnologySuboption, args As SingleValueCancelEventArgs(Of Constraint)) Handles Me.AddingConstraintEffects
        ' Cancels only while locked; the forwarding handler clears _locked first, so the parent's
        ' own additions still get through.
        If _locked Then args.CancelWithReason($"Constraint effects cannot be added independently for {GetTypeAndIDString()}.  They are tied to the values of the owning suboption.", LogCategories.Error)
    End Sub

    Private Sub me_RemovingConstraintEffects(sender As TechnologySuboption, args As SingleValueCancelEventArgs(Of Constraint)) Handles Me.RemovingConstraintEffects
        If _locked Then args.CancelWithReason($"Constraint effects cannot be removed independently for {GetTypeAndIDString()}.  They are tied to the values of the owning suboption.", LogCategories.Error)
    End Sub

    Private Sub me_AddingSuboptionVariant(sender As ModelTechnologySuboption, args As ModifyingListEventArgs(Of ModelTechnologySuboptionVariant)) Handles Me.AddingVariant
        ' Cancels every attempt regardless of _locked, so a variant never gains variants of its
        ' own.
        args.CancelWithReason($"{Common.Util.UtilFuncs.FirstCharUpper(TypeName)}s cannot have variants.", LogCategories.Error)
    End Sub

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Cancels every rename through the normal StringID path; names change only via
        ' ResetStringID in the constructor and in the parent-rename handler.
        args.CancelWithReason("The name of a suboption variant is tied to the owning suboption and cannot be changed independently.", LogCategories.Error)
    End Sub

    Private Sub myParent_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myParent.ChangedStringID
        ' An empty old name has nothing to replace. Otherwise each occurrence of the parent's old
        ' name inside this variant's name is swapped for the new one. For example, "Pump A"
        ' becomes "Valve A" when the parent goes from "Pump" to "Valve".
        If String.IsNullOrEmpty(args.OldValue) Then Exit Sub
        ResetStringID(StringID.Replace(args.OldValue, args.NewValue))
    End Sub

    Private Sub me_ChangingImplementabilityProbability(sender As TechnologySuboption, args As ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingImplementabilityProbability
        If _locked Then args.CancelWithReason($"Probabilities cannot be changed for {GetTypeAndIDString()}.  It is a variant for which the probabilities have been set automatically.  Changing them will result in incorrect behavior of the variant.", LogCategories.Error)
    End Sub

    Private Sub me_ChangingUsabilityProbability(sender As TechnologySuboption, args As ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingUsabilityProbability
        If _locked Then args.CancelWithReason($"Probabilities cannot be changed for {GetTypeAndIDString()}.  It is a variant for which the probabilities have been set automatically.  Changing them will result in incorrect behavior of the variant.", LogCategories.Error)
    End Sub

    Public Sub New(parent As ModelTechnologySuboption)
        ' Creates a variant named with an empty string under the given parent.
        MyClass.New(parent, String.Empty)
    End Sub

    Public Sub New(parent As ModelTechnologySuboption, name As String)
        ' The option and the time provider come from the parent, so a variant always shares its
        ' parent's option.
        MyBase.New(parent, parent.ModelOption, parent.OuterTimeProvider, False)

        _locked = False

        myParent = parent

        _parentID = myParent.GUID
        ResetStringID(name)
    End Sub

    ''' <summary>
    ''' Copies into the given option without a parent object. Only _parentID is taken from the
    ''' copy's parent, and myParent stays unset until ResolveAllReferences matches it.
    ''' </summary>
    Public Sub New(copy As ModelTechnologySuboptionVariant, forOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = True)
        MyBase.New(copy, forOpt, outerTimeProvider, copyUID)

        _locked = False

        _parentID = copy.myParent.GUID

    End Sub

    ''' <summary>
    ''' Copies under an explicit parent. The link is rebuilt from the new parent, not from the copy.
    ''' </summary>
    Public Sub New(copy As ModelTechnologySuboptionVariant, parent As ModelTechnologySuboption, Optional copyUID As Boolean = True)
        MyBase.New(copy, parent.ModelOption, parent.OuterTimeProvider, copyUID)

        _locked = False

        myParent = parent

        _parentID = myParent.GUID

    End Sub

    Public Sub New(copy As ModelTechnologySuboptionVariant, Optional copyUID As Boolean = False)
        ' Reuses the copy's own parent, so the clone becomes a sibling of the original.
        Me.New(copy, copy.myParent, copyUID)
    End Sub

    ''' <summary>
    ''' Sets neither myParent nor _parentID. In this class both come only from Deserialize and
    ''' ResolveAllReferences.
    ''' </summary>
    Public Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)

        _locked = False

    End Sub

End Class
