' Declares the events TechnologySuboption exposes so listeners can follow its constraint effects
' being added, modified and removed. Each of three Double modifiers (implementation, sustainment,
' salvage) gets its own Changing, Changed and Canceled event, each typed by Constraint and Double.
Imports Common.Entities
Imports Common.Events

Partial Public MustInherit Class TechnologySuboption
    Inherits Entity
    Implements IIsPresentInSolution
    Implements IOwned

#Region "Constraints"

    ''' <summary>
    ''' Addition reports its single Constraint through undo-capable args, while a canceled addition
    ''' gets cancel args instead.
    ''' </summary>
    Public Event AddedConstraintEffects As EventHandler(Of TechnologySuboption, SingleValueWithUndoEventArgs(Of Constraint))
    Public Event AddConstraintEffectsCanceled As EventHandler(Of TechnologySuboption, SingleValueCancelEventArgs(Of Constraint))
    ''' <summary>
    ''' Each modifier trio shares effect-matrix args keyed by Constraint and holding a Double value.
    ''' </summary>
    Public Event ChangingConstraintImplementationValueModifier As EventHandler(Of TechnologySuboption, ChangingEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangedConstraintImplementationValueModifier As EventHandler(Of TechnologySuboption, ChangedEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangeConstraintImplementationValueModifierCanceled As EventHandler(Of TechnologySuboption, ChangeEffectMatrixCanceledEventArgs(Of Constraint, Double))
    Public Event ChangingConstraintSustainmentValueModifier As EventHandler(Of TechnologySuboption, ChangingEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangedConstraintSustainmentValueModifier As EventHandler(Of TechnologySuboption, ChangedEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangeConstraintSustainmentValueModifierCanceled As EventHandler(Of TechnologySuboption, ChangeEffectMatrixCanceledEventArgs(Of Constraint, Double))
    Public Event ChangingConstraintSalvageValueModifier As EventHandler(Of TechnologySuboption, ChangingEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangedConstraintSalvageValueModifier As EventHandler(Of TechnologySuboption, ChangedEffectMatrixEventArgs(Of Constraint, Double))
    Public Event ChangeConstraintSalvageValueModifierCanceled As EventHandler(Of TechnologySuboption, ChangeEffectMatrixCanceledEventArgs(Of Constraint, Double))
    ''' <summary>
    ''' Removing uses the same cancel args type as a canceled addition. Removed reports matrix args
    ''' of Constraint and Double, not the undo args used on addition.
    ''' </summary>
    Public Event RemovingConstraintEffects As EventHandler(Of TechnologySuboption, SingleValueCancelEventArgs(Of Constraint))
    Public Event RemovedConstraintEffects As EventHandler(Of TechnologySuboption, RemovedMatrixEventArgs(Of Constraint, Double))
#End Region

End Class
