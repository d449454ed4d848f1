Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Logging

<Common.Util.TypeName("technology suboption")>
Partial Public MustInherit Class TechnologySuboption
    Inherits Common.Entities.Entity
    Implements IIsPresentInSolution, IOwned


#Region " Events "

    ''' <summary>
    ''' Event raised when the usage probability is about to be changed.
    ''' </summary>
    Public Event ChangingUsabilityProbability As EventHandler(Of TechnologySuboption, ModifyingDependentValueEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised after the usage probability has been changed.
    ''' </summary>
    Public Event ChangedUsabilityProbability As EventHandler(Of TechnologySuboption, ModifiedDependentValueWithUndoEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised when a change to the usage probability has been canceled.
    ''' </summary>
    Public Event ChangeUsabilityProbabilityCanceled As EventHandler(Of TechnologySuboption, ModifyDependentValueCanceledEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised when the implementation probability is about to be changed.
    ''' </summary>
    Public Event ChangingImplementabilityProbability As EventHandler(Of TechnologySuboption, ModifyingDependentValueEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised after the implementation probability has been changed.
    ''' </summary>
    Public Event ChangedImplementabilityProbability As EventHandler(Of TechnologySuboption, ModifiedDependentValueWithUndoEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised when a change to the implementation probability has been canceled.
    ''' </summary>
    Public Event ChangeImplementabilityProbabilityCanceled As EventHandler(Of TechnologySuboption, ModifyDependentValueCanceledEventArgs(Of Date, Double))

    ''' <summary>
    ''' Event raised when a constraint is going to be added to the suboption.
    ''' </summary>
    Public Event AddingConstraintEffects As EventHandler(Of TechnologySuboption, SingleValueCancelEventArgs(Of Constraint))

#End Region

#Region " Static variables "

#End Region

#Region " Fields "

    ''' <summary>
    ''' Dated probabilities at which the suboption and all dependent data and modifers are used in the supply chain.  Technology-dependent.
    ''' </summary>
    ''' <remarks>
    ''' These values do not affect violations, they only affect costs.  When used in combination, these values are unique and
    ''' the impact of each depends on the circumstances.  These values are less than or equal to 1.  When totalled they are between 0
    ''' and 1.
    '''  </remarks>
    Private _useProbs As SortedList(Of Date, Double)

    ''' <summary>
    ''' Dated probabilities at which the suboption and all dependent modifiers may be implemented when their production is allowed.  Technology-dependent.
    ''' </summary>
    ''' <remarks>
    ''' These values allow constraint violations, when they are set to anything but 1.  Allowed violations have escalating penalty
    '''  associated with the counts of consecutive time periods that are violated and the consequences of exceeding the constraint.  
    ''' These values also affect associated costs.  When used in combination, these values are unique and the impact of each depends on the circumstances.
    ''' These values are less than or equal to 1.  While they do total ot 1, even when implementation is allowed it is only the unique portion contributed
    ''' by the individual that is performed.  <see cref="TechnologySuboption._useProbs">Usage probabilities</see> are used to determine the variant is used 
    ''' and if it is used this is multiplied by <see cref="Suboption.ImplementProbs">Implementation probabilties</see> to determine the amount of time 
    ''' that the variant is implemented.
    ''' </remarks>
    Private _implProbs As SortedList(Of Date, Double)

#Region " Complex "

    ''' <summary>
    ''' All current effects of demand and constraint
    ''' </summary>
    Public _conMods As Dictionary(Of Guid, EffectMatrix(Of Constraint, Double))

#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the Parent wihtin the long/short hierarchy
    ''' </summary>
    Public MustOverride ReadOnly Property ParentSuboption() As TechnologySuboption

    ''' <summary>
    ''' Returns suboptions that are a variant of this one
    ''' </summary>
    Public MustOverride ReadOnly Property Variants() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)

    ''' <summary>
    ''' Returns suboptions that are a variant of the parent
    ''' </summary>
    Public MustOverride ReadOnly Property SiblingVariants() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)

#End Region

#Region " Indexers "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Each concrete subclass decides how a variant is built and where it is stored; the base
    ''' class defines only the signature.
    ''' </summary>
    Public MustOverride Function CreateVariant(ByVal name As String) As TechnologySuboption

#End Region
    ''' <summary>
    ''' Each concrete subclass must define presence for a configuration and date range, because
    ''' this member is the IIsPresentInSolution implementation for the whole hierarchy.
    ''' </summary>
    Public MustOverride Function IsPresent(ByVal inConfig As SOSUpgradeConfiguration, ByVal inDr As DateRange) As Boolean Implements IIsPresentInSolution.IsPresent

#Region " Shared methods "

    ''' <summary>
    ''' Creates a deep copy of this suboption and all its dependent data and mods for the specified option.
    ''' </summary>
    ''' <param name="forOpt">The parent option</param>
    ''' <param name="copyUID">False indicates that a new UID should be generated, true indicates that the existing UID should be used.</param>
    ''' <returns>A deep copy of this suboption with new UIDs.</returns>
    Public Overloads MustOverride Function Clone(ByVal forOpt As TechnologyOption, Optional ByVal copyUID As Boolean = False) As TechnologySuboption

#End Region

End Class
