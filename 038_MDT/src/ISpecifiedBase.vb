Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing

''' <summary>
''' Base interface for defining entities that are Specified.
''' </summary>
Public Interface ISpecifiedBase
    Inherits INullable
    Inherits IOptionalEntity
    Inherits Common.Entities.IEntity

#Region " RetrofitCost "

    ''' <summary>
    ''' RetrofitCost is a Decimal, and these events carry Decimal values throughout.
    ''' </summary>
    Event ChangingRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal))
    Event AfterChangingRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal))
    Event ChangedRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifiedValueWithUndoEventArgs(Of Decimal))
    Event ChangeRetrofitCostCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyValueCanceledEventArgs(Of Decimal))

#End Region

    '''<summary>
    ''' All Specifications available for a Named Site Component
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property BaseSpecifications As IReadOnlyKeyedCollection(Of Guid, Specification)

    '''<summary>
    ''' An Entity * always must have a BaseBaselineSpecification defined
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property BaseBaselineSpecification As Specification

    '''<summary>
    ''' An Entity * always must have a NullSpecification defined
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property NullSpecification As Specification

    ''' <summary>
    ''' Unlike BaseSpecifications, this is a plain sequence with no Guid key.
    ''' </summary>
    ReadOnly Property AllSpecifications As IEnumerable(Of Specification)

    '''<summary>
    ''' A dollar amount to represent the amount of money required to move from the first available specification to the rest of them.
    ''' </summary>
    '''<remarks></remarks>
    Overloads Property RetrofitCost As Decimal  ' The cost of selecting this specification from the base specification
    ''' <summary>
    ''' Write-only overload taking an IUndoPack, so the cost change can be undone.
    ''' </summary>
    Overloads WriteOnly Property RetrofitCost(undos As IUndoPack) As Decimal

    '''<summary>
    ''' Use to validate the model before running
    '''</summary>
    '''<remarks></remarks>
    Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log
    ''' <summary>
    ''' Each Check function takes an optional Log and returns a Log, so the results of several
    ''' checks can be carried along one log.
    ''' </summary>
    Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log
    Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log

    '''<summary>
    ''' Gathers the AdvancedProjectSpecs for each component within a project for a specific site (name)
    '''</summary>
    '''<remarks></remarks>
    Overloads Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing) As IReadOnlyList(Of UnresolvedSpecInfo)

    '''<summary>
    ''' Whether or not this component cannot be retrofitted with a different specification
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property IsFixed() As Boolean

    Sub ClearStoreSpecificationCaches()

    ''' <summary>
    ''' The SiteRealization is required here, whereas LoadPropertyEntries leaves it optional.
    ''' </summary>
    Sub LoadSpecificationPropertyEntries(pe As PropertyEntry, sr As SiteRealization)

End Interface
