Imports System.ComponentModel
Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util


''' <summary>Implements a propane tank that can be connected downstream from a <see cref="PropaneGenerator">propane
''' generator</see></summary>
''' <remarks></remarks>
<TypeName("propane tank")>
Public Class PropaneTank
   Inherits MicrogridNodeEntity
   Implements ISpecified(Of PropaneTankSpec), IGridComponent, ISpecifiedBase

#Region "Events"

   ''' <summary>Raised when a specification is being added to this propane tank.  This is directly called after
   ''' specification has been added to the <see cref="Driver">central store</see> of propane tank specifications from
   ''' which this object takes its specifictions.  The sender object in this case will be the propane tank for which
   ''' the specification is being added.</summary>
   ''' <seealso cref="AfterAddingSpecification">AfterAddingSpecification event</seealso>
   ''' <seealso cref="AddedSpecification">AddedSpecification event</seealso>
   ''' <seealso cref="AddSpecificationCanceled">AddSpecificationCanceled event</seealso>
   Public Event AddingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                              ModifyingListEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AddingSpecification

   ''' <summary>Raised just before a specification is added to this propane tank.  This is directly called after the
   ''' specification has been added to the <see cref="Driver">central store</see> of propane tank specifications from
   ''' which this object takes its specifications.  The sender object in this case will be the propane tank for which
   ''' the specification is being added.</summary>
   ''' <seealso cref="AddingSpecification">AddingSpecification event</seealso>
   ''' <seealso cref="AddedSpecification">AddedSpecification event</seealso>
   ''' <seealso cref="AddSpecificationCanceled">AddSpecificationCanceled event</seealso>
   Public Event AfterAddingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                    ModifyingListEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AfterAddingSpecification

   ''' <summary>Raised after a specification has been added to this propane tank.  This is directly called after the
   ''' specificaiton has been added to the <see cref="Driver">central store</see> of propane tank specifications from
   ''' which this object takes its specifications.  The sender object in this case will be the propane tank for which
   ''' the specification has been added.</summary>
   ''' <seealso cref="AddingSpecification">AddingSpecification event</seealso>
   ''' <seealso cref="AfterAddingSpecification">AfterAddingSpecification event</seealso>
   ''' <seealso cref="AddSpecificationCanceled">AddSpecificationCanceled event</seealso>
   Public Event AddedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                             ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AddedSpecification

   ''' <summary>Raised when an operation adding a specification to this propane tank has been canceled.  This is only
   ''' raised when the change is aborted via the normal event cancellation.  This is directly called after the
   ''' specification has been added to the <see cref="Driver">central store</see> of propane tank specifications from
   ''' which this object takes its specifications.  The sender object in this case will be the propane tank from which
   ''' the addition was being made</summary>
   ''' <seealso cref="AddingSpecification">AddingSpecification event</seealso>
   ''' <seealso cref="AfterAddingSpecification">AfterAddingSpecification event</seealso>
   ''' <seealso cref="AddedSpecification">AddedSpecification event</seealso>
   Public Event AddSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                    ModifyListCanceledEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AddSpecificationCanceled

   ''' <summary>Raised when a specification is being removed from this propane tank.  This is directly called after the
   ''' specification has been removed to the <see cref="Driver">central store</see> of propane tank specifications
   ''' from which this object takes its specifications.  The sender object in this case will be the propane tank from
   ''' which the specification is being removed.</summary>
   ''' <seealso cref="AfterRemovingSpecification">AfterRemovingSpecification event</seealso>
   ''' <seealso cref="RemovedSpecification">RemovedSpecification event</seealso>
   ''' <seealso cref="RemoveSpecificationCanceled">RemoveSpecificationCanceled event</seealso>
   Public Event RemovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                 ModifyingListEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).RemovingSpecification

   ''' <summary>Raised just before a specification is removed from this propane tank.  This is directly called after
   ''' the specification has been removed to the <see cref="Driver">central store</see> of propane tank
   ''' specifications from which this object takes its specifications.  The sender object in this case will be the
   ''' propane tank from which the specification is being removed</summary>
   ''' <seealso cref="RemovingSpecification">RemovingSpecification event</seealso>
   ''' <seealso cref="RemovedSpecification">RemovedSpecification event</seealso>
   ''' <seealso cref="RemoveSpecificationCanceled">RemoveSpecificationCanceled event</seealso>
   Public Event AfterRemovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                      ModifyingListEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AfterRemovingSpecification

   ''' <summary>Raised after a specification has been removed from this propane tank.  This is directly called after
   ''' a specification has been removed from the <see cref="Driver">central store</see> of propane tank
   ''' specifications from which this object takes its specifications.  The sender object in this case will be the
   ''' propane tank from which the specification has been removed.</summary>
   ''' <seealso cref="RemovingSpecification">RemovingSpecification event</seealso>
   ''' <seealso cref="AfterRemovingSpecification">AfterRemovingSpecification event</seealso>
   ''' <seealso cref="RemoveSpecificationCanceled">RemoveSpecificationCanceled event</seealso>
   Public Event RemovedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                               ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).RemovedSpecification

   ''' <summary>Raised when an operation removing a specification from this propane tank has been canceled.  This is
   ''' only raised when the change is aborted via the normal event cancellation.  This is directly called after the
   ''' specification has been removed the <see cref="Driver">central store</see> of propane tank specifications from
   ''' which this object takes its specifications.  The sender object in this case will be the propane tank from which
   ''' the removal was attempted.</summary>
   ''' <seealso cref="RemovingSpecification">RemovingSpecification event</seealso>
   ''' <seealso cref="AfterRemovingSpecification">AfterRemovingSpecification event</seealso>
   ''' <seealso cref="RemovedSpecification">RemovedSpecification event</seealso>
   Public Event RemoveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                       ModifyListCanceledEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).RemoveSpecificationCanceled

   ''' <summary>Raised when this propane tank'svspecification collection is about to have a specification moved within it
   ''' of propane tank specifications from which this object takes its specifications.  The sender object in this case
   ''' will be the propane tank from which the specification is being moved.</summary>
   ''' <seealso cref="AfterMovingSpecification">AfterMovingSpecification event</seealso>
   ''' <seealso cref="MovedSpecification">MovedSpecification event</seealso>
   ''' <seealso cref="MoveSpecificationCanceled">MoveSpecificationCanceled event</seealso>
   Public Event MovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                               MovingListItemEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).MovingSpecification

   ''' <summary>Raised just before a specifaction is moved in the specification collection of a propane tank.  This is
   ''' directly called after the specification has been moved within the <see cref="Driver">central store</see> of
   ''' propane tank specifications from which this object takes its specifications.  The sender object in this case
   ''' will be the propane tank from which the specification is being moved.</summary>
   ''' <seealso cref="MovingSpecification">MovingSpecification event</seealso>
   ''' <seealso cref="MovedSpecification">MovedSpecification event</seealso>
   ''' <seealso cref="MoveSpecificationCanceled">MoveSpecificationCanceled event</seealso>
   Public Event AfterMovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                    MovingListItemEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AfterMovingSpecification

   ''' <summary>Raised after a specification has been moved in the specification collection of this propane tank.  This
   ''' is directly called after the specification has been moved within the <see cref="Driver">central store</see> of
   ''' propane tank specifications from which this object takes its specifications.  The sender object in this case
   ''' will be the propane tank from which the specification has been moved.</summary>
   ''' <seealso cref="MovingSpecification">MovingSpecification event</seealso>
   ''' <seealso cref="AfterMovingSpecification">AfterMovingSpecification event</seealso>
   ''' <seealso cref="MoveSpecificationCanceled">MoveSpecificationCanceled event</seealso>
   Public Event MovedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                              MovedListItemWithUndoEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).MovedSpecification

   ''' <summary>Raised when an operation moving a specification in this propane tank has been canceled.  This is
   ''' only raised when the change is aborted via the normal event cancellation.  This is directly called after the
   ''' specification has been moved within the <see cref="Driver">central store</see> of propane tank specifications
   ''' from which this object takes its specifications.  The sender object in this case will be the propane tank from
   ''' which the move was attempted.</summary>
   ''' <seealso cref="MovingSpecification">MovingSpecification event</seealso>
   ''' <seealso cref="AfterMovingSpecification">AfterMovingSpecification event</seealso>
   ''' <seealso cref="MovedSpecification">MovedSpecification event</seealso>
   Public Event MoveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                     MoveListItemCanceledEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).MoveSpecificationCanceled

   ''' <summary>Raised when the baseline specification is being changed.  This is directly called after the baseline
   ''' specification has been changed within the <see cref="Driver">central store</see> of propane tank
   ''' specifications from which this object takes its specifications.  The sender object in this case will be the
   ''' propane tank for which the baseline specification is being changed</summary>
   ''' <seealso cref="AfterChangingBaselineSpecification">AfterChangingBaselineSpecification event</seealso>
   ''' <seealso cref="ChangedBaselineSpecification">ChangedBaselineSpecification event</seealso>
   ''' <seealso cref="ChangeBaselineSpecificationCanceled">ChangeBaselineSpecificationCanceled event</seealso>
   Public Event ChangingBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                         ModifyingValueEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).ChangingBaselineSpecification

   ''' <summary>Raised just before the baseline specification has been changed.  This is directly called after the
   ''' baseline specification has been changed within the <see cref="Driver">central store</see> of propane tank
   ''' specifications from which this object takes its specifications.  The sender object in this case will be the
   ''' propane tank for which the baseline specification is being changed.</summary>
   ''' <seealso cref="ChangingBaselineSpecification">ChangingBaselineSpecification event</seealso>
   ''' <seealso cref="ChangedBaselineSpecification">ChangedBaselineSpecification event</seealso>
   ''' <seealso cref="ChangeBaselineSpecificationCanceled">ChangeBaselineSpecificationCanceled event</seealso>
   Public Event AfterChangingBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                              ModifyingValueEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).AfterChangingBaselineSpecification

   ''' <summary>Raised after the baseline specification has been changed in this propane tank.  This is
   ''' directly called after the baseline specification has been changed within the <see
   ''' cref="Driver">central store</see> of propane tank specifications from which this object takes its
   ''' specifications.  The sender object in this case will be the propane tank for which the baseline
   ''' specification has been changed</summary>
   ''' <seealso cref="ChangingBaselineSpecification">ChangingBaselineSpecification event</seealso>
   ''' <seealso cref="AfterChangingBaselineSpecification">AfterChangingBaselineSpecification event</seealso>
   ''' <seealso cref="ChangeBaselineSpecificationCanceled">ChangeBaselineSpecificationCanceled event</seealso>
   Public Event ChangedBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                        ModifiedValueWithUndoEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).ChangedBaselineSpecification

   ''' <summary>Raised when a change to the baseline specification is canceled.  This is only raised when the change
   ''' is aborted via the normal event cancellation.  This is directly called after the baseline specification has
   ''' been changed within the <see cref="Driver">central store</see> of propane tank specifications from which this
   ''' object takes its specifications.  The sender object in this case will be the propane tank for which the
   ''' baseline specification change was being made</summary>
   ''' <seealso cref="ChangingBaselineSpecification">ChangingBaselineSpecification event</seealso>
   ''' <seealso cref="AfterChangingBaselineSpecification">AfterChangingBaselineSpecification event</seealso>
   ''' <seealso cref="ChangedBaselineSpecification">ChangedBaselineSpecification event</seealso>
   Public Event ChangeBaselineSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of PropaneTankSpec),
                                                                              ModifyValueCanceledEventArgs(Of PropaneTankSpec)) _
      Implements ISpecified(Of PropaneTankSpec).ChangeBaselineSpecificationCanceled

   ''' <summary>Raised when the initial quantity is about to change</summary>
   ''' <seealso cref="AfterChangingInitialQuantity">AfterChangingInitialQuantity event</seealso>
   ''' <seealso cref="ChangedInitialQuantity">ChangedInitialQuantity event</seealso>
   ''' <seealso cref="ChangeInitialQuantityCanceled">ChangeInitialQuantityCanceled event</seealso>
   Public Event ChangingInitialQuantity As Common.Events.UtilFuncs.EventHandler(Of PropaneTank, ModifyingValueEventArgs(Of Double))

   ''' <summary>Raised just before the initial quantity changes.</summary>
   ''' <seealso cref="ChangingInitialQuantity">ChangingInitialQuantity event</seealso>
   ''' <seealso cref="ChangedInitialQuantity">ChangedInitialQuantity event</seealso>
   ''' <seealso cref="ChangeInitialQuantityCanceled">ChangeInitialQuantityCanceled event</seealso>
   Public Event AfterChangingInitialQuantity As Common.Events.UtilFuncs.EventHandler(Of PropaneTank, ModifyingValueEventArgs(Of Double))

   ''' <summary>Raised after the initial quantity has changed.</summary>
   ''' <seealso cref="ChangingInitialQuantity">ChangingInitialQuantity event</seealso>
   ''' <seealso cref="AfterChangingInitialQuantity">AfterChangingInitialQuantity event</seealso>
   ''' <seealso cref="ChangeInitialQuantityCanceled">ChangeInitialQuantityCanceled event</seealso>
   Public Event ChangedInitialQuantity As Common.Events.UtilFuncs.EventHandler(Of PropaneTank, ModifiedValueWithUndoEventArgs(Of Double))

   ''' <summary>Raised when a change of the initial quantity is canceled.</summary>
   ''' <seealso cref="ChangingInitialQuantity">ChangingInitialQuantity event</seealso>
   ''' <seealso cref="AfterChangingInitialQuantity">AfterChangingInitialQuantity event</seealso>
   ''' <seealso cref="ChangedInitialQuantity">ChangedInitialQuantity event</seealso>
   Public Event ChangeInitialQuantityCanceled As Common.Events.UtilFuncs.EventHandler(Of PropaneTank, ModifyValueCanceledEventArgs(Of Double))

   ''' <summary>Raised when the retrofit cost is about to change</summary>
   ''' <seealso cref="AfterChangingRetrofitCost">AfterChangingRetrofitCost event</seealso>
   ''' <seealso cref="ChangedRetrofitCost">ChangedRetrofitCost event</seealso>
   ''' <seealso cref="ChangeRetrofitCostCanceled">ChangeRetrofitCostCanceled event</seealso>
   Public Event ChangingRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangingRetrofitCost

   ''' <summary>Raised just before the retrofit cost changes.</summary>
   ''' <seealso cref="ChangingRetrofitCost">ChangingRetrofitCost event</seealso>
   ''' <seealso cref="ChangedRetrofitCost">ChangedRetrofitCost event</seealso>
   ''' <seealso cref="ChangeRetrofitCostCanceled">ChangeRetrofitCostCanceled event</seealso>
   Public Event AfterChangingRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.AfterChangingRetrofitCost

   ''' <summary>Raised after the retrofit cost has changed.</summary>
   ''' <seealso cref="ChangingRetrofitCost">ChangingRetrofitCost event</seealso>
   ''' <seealso cref="AfterChangingRetrofitCost">AfterChangingRetrofitCost event</seealso>
   ''' <seealso cref="ChangeRetrofitCostCanceled">ChangeRetrofitCostCanceled event</seealso>
   Public Event ChangedRetrofitCost As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifiedValueWithUndoEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangedRetrofitCost

   ''' <summary>Raised when a change of the retrofit cost is canceled.</summary>
   ''' <seealso cref="ChangingRetrofitCost">ChangingRetrofitCost event</seealso>
   ''' <seealso cref="AfterChangingRetrofitCost">AfterChangingRetrofitCost event</seealso>
   ''' <seealso cref="ChangedRetrofitCost">ChangedRetrofitCost event</seealso>
   Public Event ChangeRetrofitCostCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecifiedBase, ModifyValueCanceledEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangeRetrofitCostCanceled

#End Region   ' Events

#Region "Member Variables"

   ''' <summary>Gets a reference to my driver to which to attach events</summary>
   Protected WithEvents myDriver As Driver = Driver.INSTANCE

   ''' <summary>Backing variable for the <see cref="InitialQuantity">InitialQuantity property</see></summary>
   Private _initQuant As Double = -1

   ''' <summary>Backing variable that stores the ID's of the stored specifications for this propane tank</summary>
   Private _resDat As ResolveData = Nothing

   ''' <summary>The specifications for this propane tank and the backing variable for the
   ''' <see cref="Specifications">Specifications property</see>.</summary>
   Private WithEvents mySpecs As UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec) =
      New UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec)(8, SortType.Ascending)

   ''' <summary>Backing variable for the <see cref="BaselineSpecification">BaseLineSpecification property</see></summary>
   Private _baselineSpec As PropaneTankSpec = Driver.INSTANCE.NullPropaneTankSpec

   ''' <summary>Backing variable for the <see cref="RetrofitCost">RetrofitCost property</see>.</summary>
   Private _retrofitCost As Decimal = 0D

#End Region   ' Member Variables

#Region "Properties"

   ''' <summary>Gets a displayable string indicating the full and correct name of the type of object this is.</summary>
   ''' <value>The type name of this object</value>
   ''' <remarks>Defaults to using the GetTypeName method to get this value.</remarks>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return Common.Util.UtilFuncs.GetTypeName(Of PropaneTank)(Me, "Name")
      End Get
   End Property

   ''' <summary>Gets the specification chosen in the given <see cref="SiteRealization">site reliaztion</see></summary>
   ''' <param name="fromSR">The site realiztion from which to obtain the specification for this propane tank</param>
   ''' <returns>The chosen specification of this propane tank from the given <see cref="SiteRealization">site
   ''' realiztion</see> if it is in the site realization; otherwise, <c>Nothing</c></returns>
   Public Overridable Function GetChosenSpecification(fromSR As SiteRealization) As PropaneTankSpec Implements ISpecified(Of PropaneTankSpec).GetChosenSpecification
      Dim mgr As MicrogridRealization

      ' The null-conditional index yields Nothing when fromSR is Nothing, and the next ?.
      ' carries that through instead of throwing.
      mgr = fromSR?(Microgrid)

      Return mgr?.PropaneTankSpecification(Me)
   End Function

   ''' <summary>Loads the current property entries by the given propane tank as updated by the given
   ''' <see cref="SiteRealization">site realization</see></summary>
   ''' <param name="pe">The </param>
   ''' <param name="sr"></param>
   ''' <remarks></remarks>
   Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
      Dim mgr As MicrogridRealization
      Dim stats As PropaneTankStatistics

      Call MyBase.LoadPropertyEntries(pe, sr)

      mgr = sr?(Microgrid)
      stats = mgr?.PropaneTankStatistics(Me)

      ' When sr is Nothing, stats is Nothing as well. The ?. call is then skipped together with
      ' its argument, so sr.PowerUtilityStatistics is never evaluated.
      stats?.LoadPropertyEntries(pe, sr.PowerUtilityStatistics)
   End Sub

   ''' <summary>Loads the property entries for this propane tank specification given the current configureation of the
   ''' given <see cref="SiteRealization">site realization</see>.</summary>
   ''' <param name="pe">The object into which to load the property entries</param>
   ''' <param name="sr">The site realization for which the grid configuration is to gurried</param>
   ''' <remarks>If <paramref name="sr">the site realization</paramref> is
   ''' <see cref="SiteRealization.MakeDesignSiteRealization">null</see> or is not part of any microgrids, no
   ''' specification information will be loaded, if your application suppors specification properties of a given
   ''' asset.</remarks>
   Public Overridable Sub LoadSpecificationPropertyEntries(pe As PropertyEntry, sr As SiteRealization) Implements ISpecifiedBase.LoadSpecificationPropertyEntries
      Call UtilFuncs.LoadSpecificationPropertyEntries(Me, pe, sr)
   End Sub

   ''' <summary>Gets the minimum number of microgrid edges required to use this object in a microgrid</summary>
   ''' <value>Gets <c>1</c></value>
   ''' <returns>A value indicating that a propane tank needs to have a propane generator without which it cannot be
   ''' used</returns>
   ''' <remarks>For instance, a propane tank requires a propane generator to be used in a microgrid.  Hence, the
   ''' number returned would be "1" to indicate that it needs a propane generator.</remarks>
   Public Overrides ReadOnly Property MinConnections As Integer
      Get
         Return 1
      End Get
   End Property

   ''' <summary>Test if an s object can be connected to by this object using the <see cref="CenGen.Path">Path</see>
   ''' property</summary>
   ''' <param name="other">The <see cref="IMicrogridNode">node</see> to which a connection will be tested</param>
   ''' <value>Gets a <see cref="Log">collection of errors, warnings, and other information</see> pertaining to
   ''' connecting to a given nose.</value>
   ''' <returns>A collection of errors, warnings, and other information pertaining to connecting to a given node</returns>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log
      Get
         ' Self-connection is tested first. TypeOf also accepts subclasses of PropaneGenerator,
         ' and every other node type gets an error log.
         If other Is Me Then
            Return GetRejectSelfConnectLog(Me)
         ElseIf TypeOf other Is PropaneGenerator Then
            Return EMPTY_LOG
         Else
            Return MakeErrorLog("A propane tank can only be connected to a propane generator.")
         End If
      End Get
   End Property

   ''' <summary>Gets a value indicating if this object is part of a <see cref="IComplexOption">complex
   ''' option</see></summary>
   ''' <value><c>True</c> if this object is in a complex option; otherwise, <c>False</c></value>
   ''' <returns><c>True</c> if this object is in a complex option; otherwise, <c>False</c></returns>
   Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
      Get
         ' Computed by looking up the complex option on every call.
         Return ComplexOption IsNot Nothing
      End Get
   End Property

   ''' <summary>Gets the <see cref="IComplexOption">complex option</see> (if any) with which this object is associated</summary>
   ''' <value>The option (if any) with which this object is associated</value>
   ''' <returns>The option (if any) with which this object is associated if this object is in a complex option;
   ''' otherwise, <c>Nothing</c></returns>
   ''' <remarks></remarks>
   Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
      Get
         ' Searches the PropaneTanks collection of each option for this tank.
         Return FindMicrogridEntityComplexOption(Of PropaneTank)(Me, Function(mdo) mdo.PropaneTanks)
      End Get
   End Property

   ''' <summary>Gets a collection of all of the base specifications that this object has been given</summary>
   ''' <value>All of the base specifications</value>
   ''' <returns>All of the base specifications</returns>
   ''' <remarks>Override this by supplying a collection of specifacations in the overriding type in any way
   ''' programatically desired.</remarks>
   Public ReadOnly Property BaseSpecifications As IReadOnlyKeyedCollection(Of Guid, Specification) _
      Implements ISpecifiedBase.BaseSpecifications
      Get
         ' A new view over mySpecs is made on each call.
         Return New KeyedCollectionBaseView(Of Guid, PropaneTankSpec, Specification)(mySpecs)
      End Get
   End Property

   ''' <summary>Gets the base implemented baseline specification</summary>
   ''' <value>This object's baseline spec</value>
   ''' <returns>This object's baseline spec</returns>
   ''' <remarks>Override this by supplying a base specification in the overriding type in any way programatically
   ''' desired but it must be the same value that is returned by the
   ''' <see cref="BaselineSpecification">BaselineSpecification property</see>.</remarks>
   Public ReadOnly Property BaseBaselineSpecification As Specification Implements ISpecifiedBase.BaseBaselineSpecification
      Get
         ' Must return the same value as BaselineSpecification.
         Return BaselineSpecification
      End Get
   End Property

   ''' <summary>Gets the specifications for this propane tank</summary>
   ''' <value>This object's specifications</value>
   ''' <returns>This object's specifications</returns>
   Public ReadOnly Property Specifications As IKeyedCollectionWithUndo(Of Guid, PropaneTankSpec) _
      Implements ISpecified(Of PropaneTankSpec).Specifications
      Get
         Return mySpecs
      End Get
   End Property

   ''' <summary>Gets a string giving the description of the <see cref="Specifications">Specifications property</see>
   ''' as a <see cref="DescriptionAttribute">DescriptionAttribute</see></summary>
   ''' <value>​The description of the specification property of this class as given by an attribute</value>
   ''' <returns>The description of the specifications property of this class as given by an attribute</returns>
   ''' <remarks></remarks>
   Public Shared ReadOnly Property SpecificationsDescription As String
      Get
         Return GetDisplayValue(GetType(PropaneTank), NameOf(Specifications))
      End Get
   End Property

   ''' <summary>Gets a <see cref="Specification">specification</see> that represents a null specification.</summary>
   ''' <value>A null specification</value>
   ''' <returns>A null specification</returns>
   ''' <remarks>Examples of a null specification include the null propane tank specification for a propane tank, gas
   ''' boiler specification for a gas boiler, etc.</remarks>
   Public ReadOnly Property NullSpecification As Specification Implements ISpecifiedBase.NullSpecification
      Get
         ' The one shared null specification from the driver.
         Return Driver.INSTANCE.NullPropaneTankSpec
      End Get
   End Property

   ''' <summary>Gets an enumerable collection of all of the existing specifications for this propane tank.</summary>
   ''' <value>​All of the existing specifications</value>
   ''' <returns>All of the existing specifications</returns>
   ''' <remarks>The base implementation draws from the static databases of propane tank specifications within the
   ''' central driver class.  Overrides may draw from elsewhere if needed.  Limiting the databases to which this
   ''' function has access can be used as a method to constrain options.</remarks>
   Public ReadOnly Property AllSpecifications As IEnumerable(Of Specification) Implements ISpecifiedBase.AllSpecifications
      Get
         ' Every specification in the driver's database, not only those allowed for this tank.
         Return Driver.INSTANCE.PropaneTankSpecifications
      End Get
   End Property

   ''' <summary>Gets or sets the propane tank specification for use as a baseline specification. </summary>
   ''' <value>The new baseline specification</value>
   ''' <returns>The baseline specification</returns>
   ''' <remarks>This property is expected to be used in options in which the propane tank is fixed but maches some
   ''' baseline asset during some planning period.</remarks>
   <Description("The specification used for the retrofit option.")>
   Public Property BaselineSpecification As PropaneTankSpec Implements ISpecified(Of PropaneTankSpec).BaselineSpecification
      Get
         Return _baselineSpec
      End Get
      Set(value As PropaneTankSpec)
         ' Each plain assignment gets its own new UndoPack and is recorded as a separate
         ' undoable step.
         BaselineSpecification(New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>Sets the baseline specification of an propane tank</summary>
   ''' <param name="undos">The undo manager under which to execute the set action</param>
   ''' <param name="value">What to set the baseline specification of the propane tank to</param>
   ''' <remarks></remarks>
   Public WriteOnly Property BaselineSpecification(undos As IUndoPack) As PropaneTankSpec Implements ISpecified(Of PropaneTankSpec).BaselineSpecification
      Set(value As PropaneTankSpec)
         ' ResetBaselineSpec is the callback that writes the field for this change.
         ' PropertyChanged is raised through the base class for BASELINE_SPEC_PROP.
         UndoManager.ExecuteUndoablePropertyChange(Of PropaneTank, ISpecified(Of PropaneTankSpec), PropaneTankSpec) _
            (Me, Me, NameOf(BaselineSpecification), _baselineSpec, value, Sub(v) ResetBaselineSpec(v),
             ChangingBaselineSpecificationEvent, AfterChangingBaselineSpecificationEvent,
             ChangedBaselineSpecificationEvent, ChangeBaselineSpecificationCanceledEvent,
             Sub(s) MyBase.RaisePropertyChanged(s), BASELINE_SPEC_PROP, "baseline spec change",
             Common.Entities.UtilFuncs.BuildChangeDescription("Baseline Specification", Me, _baselineSpec, value),
             undos, Nothing, True)
      End Set
   End Property

   ''' <summary>Gets a string giving the description of the <see cref="BaselineSpecification">BaselineSpecification
   ''' property</see> as a <see cref="DescriptionAttribute">DescriptionAttribute</see></summary>
   ''' <value>​The description of the baseline specification property of this class as given by an attribute</value>
   ''' <returns>The description of the baseline specifications property of this class as given by an attribute</returns>
   ''' <remarks></remarks>
   Public Shared ReadOnly Property BaselineSpecificationDescription As String
      Get
         Return GetDisplayValue(GetType(PropaneTank), NameOf(BaselineSpecification))
      End Get
   End Property

   ''' <summary>Gets or sets the retrofit cost of a propane tank</summary>
   ''' <value>The new retrofit cost of a propane tank</value>
   ''' <returns>The retrofit cost of the propane tank</returns>
   ''' <remarks></remarks>
   <Description("The conversion cost of going from an existing asset to this specified asset.")>
   Public Property RetrofitCost As Decimal Implements ISpecifiedBase.RetrofitCost
      Get
         Return _retrofitCost
      End Get
      Set(value As Decimal)
         ' Each plain assignment gets its own new UndoPack and is recorded as a separate
         ' undoable step.
         RetrofitCost(New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>Sets the retrofit cost of a propane tank</summary>
   ''' <param name="undos">The undo manager under which to execute the set action</param>
   ''' <param name="value">What to set the retrofit cost of the propane tank to</param>
   <Description("The conversion cost of going from an existing asset to this specified asset.")>
   Public WriteOnly Property RetrofitCost(undos As IUndoPack) As Decimal Implements ISpecifiedBase.RetrofitCost
      Set(value As Decimal)
         ' Equal values skip the undo manager entirely, so assigning the current cost records
         ' no undo step and raises no change events.
         If value <> RetrofitCost Then
            UndoManager.ExecuteUndoablePropertyChange(Of ISpecifiedBase, Decimal) _
               (Me, StringID, RETROFIT_COST_TAG, _retrofitCost, value, Sub(v) ResetRetrofitCost(v),
                ChangingRetrofitCostEvent, AfterChangingRetrofitCostEvent, ChangedRetrofitCostEvent,
                ChangeRetrofitCostCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s), RETROFIT_COST_PROP, "Retrofit Cost",
                Common.Undoing.UtilFuncs.BuildChangeDescription("retrofit cost", TypeName, RetrofitCost, value),
                undos, Nothing, True)
         End If
      End Set
   End Property

   ''' <summary>Gets a string giving the description of the <see cref="RetrofitCost">RetrofitCost property</see>
   ''' as a <see cref="DescriptionAttribute">DescriptionAttribute</see></summary>
   ''' <value>​The description of the retrofit cost property of this class as given by an attribute</value>
   ''' <returns>The description of the retrofit cost property of this class as given by an attribute</returns>
   ''' <remarks></remarks>
   Public Shared ReadOnly Property RetrofitCostDescription As String
      Get
         ' RETROFIT_COST_TAG is used as the property name here, so it must match RetrofitCost.
         Return GetDisplayValue(GetType(PropaneTank), RETROFIT_COST_TAG)
      End Get
   End Property

   ''' <summary>Gets a value indicating if the propane tank has a fixed specification or not</summary>
   ''' <value><c>True</c> if the propane tank has a specified specification; <c>False</c> otherwise</value>
   ''' <returns><c>True</c> if the propane tank has a specified specification; <c>False</c> otherwise</returns>
   ''' <remarks>If the propane tank has a fixed specification then the optimization needs not try to
   ''' determine its ratings.  Otherwise, the optimization will consider variations of differnet ratings.</remarks>
   Public ReadOnly Property IsFixed As Boolean Implements ISpecifiedBase.IsFixed
      Get
         ' Exactly one allowed specification leaves the optimization nothing to choose. Zero
         ' specifications is not fixed.
         Return mySpecs.Count = 1
      End Get
   End Property

   ''' <summary>Gets a value indicating that the propane tank can be null</summary>
   ''' <value><c>True</c> if the propane tank can be the null asset; <c>False</c> otherwise</value>
   ''' <returns><c>True</c> if the propane tank can be the null asset; <c>False</c> otherwise</returns>
   ''' <remarks>For a propane tank this will return True if the null propane tank specification is included in the
   ''' list of allowable specifications.</remarks>
   Public Overrides ReadOnly Property CanBeNull As Boolean
      Get
         ' CanBeNull and IsNull are independent. A tank whose only specification is non-null
         ' can still be CanBeNull False and IsNull False.
         Return mySpecs.ContainsKey(Guid.Empty)
      End Get
   End Property

   ''' <summary>Gets a value indicating that the propane tank does not really exists or is intended to be null in
   ''' this case.</summary>
   ''' <value>​A boolean value</value>
   ''' <returns><c>True</c> if the propane tank does not exist or is intended to be maintained as null; <c>False</c>
   ''' otherwise</returns>
   ''' <remarks>This property and <see cref="CanBeNull">CanBeNull</see> are independent of each other.  For instance,
   ''' if this property is true, this does not mean that <see cref="CanBeNull">CanBeNull</see> returns true.  If
   ''' <see cref="CanBeNull">CanBeNull</see> returns <c>True</c>, then this object can be marked or tested for null
   ''' status.  However, if it always returns <c>False</c> then there is no reason to check the null status.  It
   ''' will always be not null.  Note, that if <see cref="CanBeNull">CanBeNull</see> returns <c>False</c>,
   ''' this object will not and cannot be placed in the set of assets on the microgrid or optimization
   ''' options.</remarks>
   Public Overrides ReadOnly Property IsNull As Boolean
      Get
         ' IsFixed is tested first, so mySpecs(0) is read only when there is exactly one entry.
         ' With zero specifications, IsNull is False.
         Return IsFixed AndAlso mySpecs(0).IsNull
      End Get
   End Property

   ''' <summary>Gets a value indicating the null status of this propane tank</summary>
   ''' <value>An enumerated value such that:
   ''' <list type="bullet">
   ''' <item><see cref="INullable.NullStatusEnum.CanBeNull">CanBeNull</see> if the propane tank is expected to 
   ''' be null in one or more optimization options, where the propane tank is expected to be running;</item>
   ''' <item><see cref="INullable.NullStatusEnum.IsNull">IsNull</see> if the propane tank is not expected to run 
   ''' in any optimization option;  or</item>
   ''' <item><see cref="INullable.NullStatusEnum.CannotBeNull">CannotBeNull</see> if the propane tank is never expected
   ''' to be null</item>
   ''' </list> 
   ''' </value>
   ''' <returns>The null status of this propane tank</returns>
   ''' <remarks>This is implemented by returning the null status based on the <see cref="CanBeNull">CanBeNull</see>
   ''' and <see cref="IsNull">IsNull</see> properties.  If <see cref="IsNull">IsNull</see> is <c>True</c> then
   ''' <see cref="INullable.NullStatusEnum.IsNull">IsNull</see> is returned, else if
   ''' <see cref="CanBeNull">CanBeNull</see> then <see cref="INullable.NullStatusEnum.CanBeNull">CanBeNull</see> is
   ''' returned.  If neither are true then
   ''' <see cref="INullable.NullStatusEnum.CannotBeNull">CannotBeNull</see> is returned.</remarks>
   Public Overrides ReadOnly Property NullStatus As INullable.NullStatusEnum
      Get
         ' IsNull is tested before CanBeNull because a tank can satisfy both, and the more
         ' specific status is returned.
         If IsNull Then Return INullable.NullStatusEnum.IsNull
         If CanBeNull Then Return INullable.NullStatusEnum.CanBeNull
         Return INullable.NullStatusEnum.CannotBeNull
      End Get
   End Property

   ''' <summary>Installs a copy of this object into the given microgrid if it is not already installed</summary>
   ''' <param name="into">The <see cref="Microgrid">microgrid</see> into which this object is to be installed</param>
   ''' <remarks></remarks>
   Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
      ' The name is regenerated against the names already in into.PropaneTanks, which has to
      ' happen before the add.
      StringID = GenerateTempName(StringID, 1, into.PropaneTanks, True, False)
      Call into.PropaneTanks.Add(Me, undos)
   End Sub


   ''' <summary>Installs a copy of this object into the given site if it is not already installed</summary>
   ''' <param name="into">The <see cref="Site">site</see> into which this object is to be installed</param>
   ''' <remarks></remarks>
   Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
      InstallMicrogridEntity(Me, into, "Propane Tank", undos)
   End Sub

   ''' <summary>Gets or sets the initial quantity of the propane tank</summary>
   ''' <value>The new initial quantity of the tank (gallons)</value>
   ''' <returns>The quantity of the tanks</returns>
   <EventAffiliatedValue>
   <Description(
      "The amount of fuel that Is in the tank at the beginning of an outage (gallons). -1 indicates full no mater the size.")>
   Public Property InitialQuantity As Double
      Get
         Return _initQuant
      End Get
      Set(value As Double)
         ' Each plain assignment gets its own new UndoPack and is recorded as a separate
         ' undoable step.
         InitialQuantity(New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>Sets the initial quantity of the propane tank</summary>
   ''' <param name="undos">The undo manager under which to execute the set action</param>
   ''' <param name="value">What to set the initial quantity of the propane tank to</param>
   <EventAffiliatedValue>
   <Description(
      "The amount of fuel that Is in the tank at the beginning of an outage (gallons). -1 indicates full no mater the size.")>
   Public WriteOnly Property InitialQuantity(undos As IUndoPack) As Double
      Set(value As Double)
         ' No apply callback is passed, unlike for BaselineSpecification and RetrofitCost.
         ' Range checking happens in the ChangingInitialQuantity handler of this class.
         UndoManager.ExecuteUndoablePropertyChange(Of PropaneTank, Double) _
            (Me, INIT_QUANT_TAG, _initQuant, value, ChangingInitialQuantityEvent,
             AfterChangingInitialQuantityEvent, ChangedInitialQuantityEvent, ChangeInitialQuantityCanceledEvent,
             Sub(s) MyBase.RaisePropertyChanged(s), INIT_QUANT_PROP, "initial quantity change",
             Common.Entities.UtilFuncs.BuildChangeDescription("Initial Quantity", Me, _initQuant, value),
             undos, Nothing, True)
      End Set
   End Property

   ''' <summary>Gets a string giving the description of the <see cref="InitialQuantity">InitialQuantity
   ''' property</see> as a <see cref="DescriptionAttribute">DescriptionAttribute</see></summary>
   ''' <value>​The description of the initial quantity property of this class as given by an attribute</value>
   ''' <returns>The description of the initial quantity property of this class as given by an attribute</returns>
   ''' <remarks></remarks>
   Public Shared ReadOnly Property InitialQuantityDescription As String
      Get
         ' INIT_QUANT_TAG is used as the property name here, so it must match InitialQuantity.
         Return GetDisplayValue(GetType(PropaneTank), INIT_QUANT_TAG)
      End Get
   End Property

#End Region   ' Properties

#Region "Functions"

   ''' <summary>Checks the current <see cref="InitialQuantity">initial quantity</see> of this propane tank and
   ''' returns errors as needed.</summary>
   ''' <param name="errLog">Where to log errors, warnings, and other information regarding the current
   ''' initial quantity</param>
   ''' <returns>​The <see cref="Log">log</see> on which any messages are registered</returns>
   ''' <remarks>This function tests the current value of the <see cref="InitialQuantity">InitialQuantity</see>
   ''' property using <see cref="TestInitialQuantity">TestInitialQuantity</see>.</remarks>
   Public Overridable Function CheckInitialQuantity(Optional errLog As Log = Nothing) As Log
      ' Tests the stored field. Deserialize and the copy constructor assign _initQuant
      ' directly, without the ChangingInitialQuantity check, so an invalid value can still be
      ' present here.
      Return TestInitialQuantity(_initQuant, errLog)
   End Function

   ''' <summary>Tests the given quantity for the propane tank initital quantity</summary>
   ''' <param name="potential">What to test the initial quantity against to ensure that it is within a valid
   ''' range</param>
   ''' <param name="errLog">Where to log errors, warnings, and other information</param>
   ''' <returns>​The <see cref="Log">object</see> on which any messages may be registered</returns>
   ''' <remarks>This function checks the given value against what is allowed.  Negative values other than -1 are
   ''' rejected.</remarks>
   Public Overridable Function TestInitialQuantity(potential As Double, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      ' Range rule: 0 or more, or exactly -1, which means full whatever the tank size. For
      ' example, -0.5 and -2 are rejected and -1 passes. The comparison with -1 is exact, so a
      ' computed -0.9999999 is rejected.
      If potential < 0 AndAlso potential <> -1 Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.INVALID_QUANTITY, errLog, Me, Driver.LogEntryRegistry, potential, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString))
      Return errLog
   End Function

   ''' <summary>Makes and returns a <see cref="ModelTechnologyOption">technology option</see> representing a set of
   ''' options of this microgrid entity.</summary>
   ''' <returns>A <see cref="ModelTechnologyOption">technology option</see> representing this propane tank if it can
   ''' be controlled; otherwise, <c>Nothing</c> is returned.</returns>
   ''' <remarks>This function is used in getting a model.  If the propane tank has fewer than two specifications then
   ''' there is no control over it.  It therefore cannot be considered for control.</remarks>
   Public Function MakeTechnologyOption() As ModelTechnologyOption  Implements IOptionalEntity.MakeTechnologyOption
      Dim toRet As PropaneTankOption

      ' With one specification the tank is fixed, and with none there is nothing to choose
      ' between, so no option is built.
      If Specifications.Count < 2 Then Return Nothing    ' There is no logical control action available if there is not two possible specifications.
      toRet = New PropaneTankOption(myMicrogrid, Me)
      ConditionTechnologyOption(toRet)
      ' One suboption is made per allowed specification, in the order of Specifications, which
      ' was created with SortType.Ascending.
      Call MakeAllSuboptions(toRet)
      Return toRet
   End Function

   ''' <summary>Checks the current state of the specifications collection of this propane tank to
   ''' ascertain that the proper number of specifications have been defined</summary>
   ''' <param name="errLog">Where to log errors, warnings, and other information regarding the current state of the
   ''' specifications collection</param>
   ''' <returns>This is the log to which information is logged.  If <paramref name="errLog">errLog</paramref> is
   ''' <c>Nothing</c>, a new log is created otherwise it is returned.</returns>
   ''' <remarks>This function warns if there are no propane tank specifications and informs if the only
   ''' specification in the collection is the null specification.</remarks>
   Public Overridable Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasSpecifications
      ValidateLog(errLog)
      If mySpecs.Count = 0 Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.NO_SPECS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString))
      ' With no specifications IsNull is False, so an empty set yields NO_SPECS alone.
      ' NO_TANK_ONLY_SPEC is registered as a warning only.
      If IsNull Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.NO_TANK_ONLY_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString))
      Return errLog
   End Function

   ''' <summary>Checks that a baseline specification has been assigned to the propane tank.</summary>
   ''' <param name="errLog">Where to log errors and other message regarding the state of the setup parameters of
   ''' this propane tank</param>
   ''' <returns>The log to which any message is logged.</returns>
   Public Overridable Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasBaselineSpecification
      ValidateLog(errLog)
      ' The null specification counts as assigned. Only Nothing triggers this error.
      If _baselineSpec Is Nothing Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.NO_BASELINE_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString))
      Return errLog
   End Function

   ''' <summary>Checks that the retrofit cost of a propane tank is zero or greater</summary>
   ''' <param name="errLog">Where to log errors, warnings, and other information</param>
   ''' <returns>The log to which any message is logged.</returns>
   Public Overridable Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckRetrofitCost
      ValidateLog(errLog)
      ' Registered as a warning, not an error, so a negative cost does not by itself make the
      ' tank unusable.
      If _retrofitCost < 0 Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.NEGATIVE_RETROFIT_COST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString))
      Return errLog
   End Function

   ''' <summary>Checks that the propane tank is part of a microgrid or microgrid option</summary>
   ''' <param name="errLog">Where to put any errors that may be found</param>
   ''' <returns>​The <see cref="Log">log</see> into which to record any errors</returns>
   Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      ' Membership in a complex option is enough. Otherwise the tank must be in its microgrid's
      ' PropaneTanks under its own GUID, not merely refer to that microgrid.
      If IsInComplexOption Then Return errLog
      If Microgrid IsNot Nothing AndAlso Microgrid.PropaneTanks.ContainsKey(GUID) Then Return errLog
      LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
      Return errLog
   End Function

   ''' <summary>Verifies that the propane tank can be used (added to or remains part of the input set) in a design
   ''' and operating optimization problem</summary>
   ''' <param name="errLog">Where to log errors, warnings, and other information regarding the usability of this
   ''' propane tank.</param>
   ''' <returns>A the <see cref="Log">object</see> to which information is logged.  If
   ''' <paramref name="errLog">errLog</paramref> is <c>Nothing</c>, a new log is created otherwise it is
   ''' returned.</returns>
   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ' The base checks run first and return the log the checks below add to. None of the
      ' checks stops the others, so every problem is reported in one pass.
      errLog = MyBase.VerifyUsability(errLog)
      CheckInitialQuantity(errLog)
      CheckHasSpecifications(errLog)
      CheckHasBaselineSpecification(errLog)
      CheckRetrofitCost(errLog)
      CheckIsOwned(errLog)
      Return errLog
   End Function

   ''' <summary>Gets all of the log entry prototypes for this objct.  All non-null prototypes should be added to the
   ''' output collection</summary>
   ''' <param name="into">The collection into which to place all of the log entry prototypes for this
   ''' object</param>
   Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      ' The base prototypes come first, followed by all of this class's prototypes.
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   ''' <summary>Registers all strings and objects in this class</summary>
   ''' <param name="reg">Where to register all of the text for proper multilanguage support</param>
   Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
      ' Registers the base entity's entries before this class's own.
      Common.Entities.Entity.RegisterAllLogEntries(Of String)(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

   ''' <summary>Creates a copy of this propane tank</summary>
   ''' <param name="copyUID">A boolean value indicating whether the UID's (<c>True</c>) can be used, or if new unique ID's
   ''' (<c>False</c>) should be generated for the clone object and all sub-objects.</param>
   ''' <returns>A copy of this specified component</returns>
   ''' <remarks></remarks>
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      ' copyUID decides whether the copy keeps this tank's UIDs or gets new ones.
      Return New PropaneTank(Me, copyUID)
   End Function

   ''' <summary>Creates a copy of this propane tank for the given microgrid.</summary>
   ''' <param name="forMG">The <see cref="Microgrid">microgrid</see> into which this object is being cloned</param>
   ''' <returns>A copy of this propane tank</returns>
   Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
      ' Same copy rules as the copy constructor, with the copy placed in forMG.
      Return New PropaneTank(Me, forMG, copyUID)
   End Function

   ''' <summary>Tests this and another object for equality</summary>
   ''' <param name="obj">The other object to test for equality to this asset</param>
   ''' <returns>A value indicating if this asset is equal to another object</returns>
   ''' <remarks>The objects are equal if they are of the same type and all of their properties are the same except
   ''' the their GUIDs.</remarks>
   Public Overrides Function Equals(obj As Object) As Boolean
      ' Equals delegates to the = operator, which compares through SiteNodeEntity.
      ' Equals(IEntity, GUIDMapManager) instead compares through the base class with the GUID
      ' map.
      If obj Is Me Then Return True
      Dim opc As PropaneTank = TryCast(obj, PropaneTank)
      Return opc IsNot Nothing AndAlso Me = opc
   End Function

   ''' <summary>Tests this and another entity for equality</summary>
   ''' <param name="other">The other entity to test for equality to this entity</param>
   ''' <param name="idMap">A <see cref="GUIDMapManager">mapping of guids</see> to be used to assess
   ''' equality in the presence of two atoms in an entity that map to the same GUID.</param>
   ''' <returns>A value indicating if this entity is equal to another entity</returns>
   ''' <remarks>The objects are equal if they are of the same type and all of their properties are the same except
   ''' the their GUIDs.</remarks>
   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      If Not MyBase.Equals(other, idMap) Then Return False
      Dim opc As PropaneTank = TryCast(other, PropaneTank)
      ' Apart from the base comparison, this applies the same rules as the = operator:
      ' specifications and baseline by reference, quantity and cost by value.
      Return opc IsNot Nothing AndAlso
             Common.Collections.UtilFuncs.ItemListEquality(opc.mySpecs, mySpecs, REC(Of PropaneTankSpec)()) AndAlso
             opc._initQuant = _initQuant AndAlso
             opc._retrofitCost = _retrofitCost AndAlso
             opc._baselineSpec Is _baselineSpec
   End Function

   ''' <summary>Determines if this propane tank is equal to the another <see cref="IUniquelyIdentified">identified
   ''' object</see> based on everything but their <see cref="IIdentifiedByGuid.GUID">GUID</see></summary>
   ''' <param name="other">The other <see cref="IUniquelyIdentified">identified object</see> to compare to this
   ''' objectt</param>
   ''' <returns><c>True</c> if the two objects are equal in all except possibly their GUID's</returns>
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      If Not MyBase.NonGUIDEquals(other) Then Return False
      Dim opc As PropaneTank = TryCast(other, PropaneTank)
      ' Same field rules as Equals(IEntity, GUIDMapManager). Only the base comparison differs,
      ' ignoring GUIDs.
      Return opc IsNot Nothing AndAlso
             Common.Collections.UtilFuncs.ItemListEquality(opc.mySpecs, mySpecs, REC(Of PropaneTankSpec)()) AndAlso
             opc._initQuant = _initQuant AndAlso
             opc._retrofitCost = _retrofitCost AndAlso
             opc._baselineSpec Is _baselineSpec
   End Function

   ''' <summary>Tests two assets to determine if they are equal</summary>
   ''' <param name="o1">The first asset to test</param>
   ''' <param name="o2">The second asset to test</param>
   ''' <returns><c>True</c> if the two assets are of idntical type and all asset properties are equal;
   ''' <c>False</c> otherwise</returns>
   Public Shared Operator =(o1 As PropaneTank, o2 As PropaneTank) As Boolean
      If o1 Is o2 Then Return True
      If Not (DirectCast(o1, SiteNodeEntity) = DirectCast(o2, SiteNodeEntity)) Then Return False
      ' Specifications are compared with a reference comparer. Two tanks holding equal but
      ' distinct specification objects are therefore unequal.
      If Not Common.Collections.UtilFuncs.ItemListEquality(o1.mySpecs, o2.mySpecs, REC(Of PropaneTankSpec)()) Then Return False
      Return _
         o1._initQuant = o2._initQuant AndAlso o1._retrofitCost = o2._retrofitCost AndAlso
         o1._baselineSpec Is o2._baselineSpec
   End Operator

   ''' <summary>Tests two assets to determine if they are not equal</summary>
   ''' <param name="o1">The first object to test</param>
   ''' <param name="o2">The second object to test</param>
   ''' <returns><c>True</c> if the two objects are different; <c>False</c> otherwise</returns>
   ''' <remarks></remarks>
   Public Shared Operator <>(o1 As PropaneTank, o2 As PropaneTank) As Boolean
      ' Defined through =, so the two operators always agree.
      Return Not (o1 = o2)
   End Operator

   ''' <summary>Serializes a propane tank</summary>
   ''' <param name="typeTag">An object used to tag the child containing the object data</param>
   ''' <param name="into">The structure to be serialized into</param>
   ''' <param name="forAppVersion">The version of the application for which serialization is being done.  If greater
   ''' than the current version, serialization should be done up to the this application's version.</param>
   ''' <param name="errLog">An object into which to log errors and other information</param>
   ''' <returns>The object into which all logging is done.  if <paramref name="errLog"/> is not the null, then it is
   ''' the returned value.  Otherwise, a new log is created.</returns>
   Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      ' The base data is written first, and errLog is carried through every later write.
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
      into.AddDouble(INIT_QUANT_TAG, _initQuant)
      ' The baseline is tested before the allowed set. When the baseline is also one of the
      ' Specifications, its body is written here as a child tagged with its GUID, and
      ' SerializeEntities below skips it.
      If TestSpecSerialize(BaselineSpecification) Then _
         into.AddChild(BaselineSpecification, typeTag, BaselineSpecification.GUID.ToString, errLog)
      Common.Entities.UtilFuncs.SerializeEntities(into, Specifications, typeTag, errLog, AddressOf TestSpecSerialize)
      ' The ID list covers every allowed specification, including those whose bodies were
      ' skipped, so loading can rebuild the set from IDs alone. An empty set writes no ID list
      ' at all.
      If Not IsNullOrEmpty(mySpecs) Then _
         into.AddObject(SPEC_IDS_TAG, ExtractUIDs(mySpecs, True))
      ' A Nothing baseline is saved as Guid.Empty.
      into.AddGuid(BASE_SPEC_ID_TAG, If(_baselineSpec Is Nothing, Guid.Empty, _baselineSpec.GUID))
      into.AddDecimal(RETROFIT_COST_TAG, _retrofitCost)
      Return errLog
   End Function

   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                         Optional errLog As Log = Nothing) As Log
      Dim spcs As List(Of PropaneTankSpec)

      ' The base data is read first, and errLog is carried through the rest of the load.
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
      spcs = New List(Of PropaneTankSpec)(12)
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, spcs, False)
      ' Only IDs are taken at load time. The actual specifications are bound later by
      ' ResolveAllReferences against the driver's database. The bodies read from the archive
      ' are kept in StoredSpecs so that GatherUnresolvedSpecifications can hand back any the
      ' database lacks.
      _resDat = _
         New ResolveData With _
            {
               .SpecIDs = DRANONO.UtilFuncs.ExtractIDList(from, SPEC_IDS_TAG, "Propane Tank Specification IDs", Nothing,
                                                 "No Specifications Assigned"),
               .BaseSpecID = ExtractGuid(from, BASE_SPEC_ID_TAG, Guid.Empty, errLog, StringID, ""), .StoredSpecs = spcs
            }
      ' A missing tag loads as 0, an empty tank, and not as the -1 (full) value a newly built
      ' tank starts with. The field is assigned directly, so the ChangingInitialQuantity range
      ' check does not run here. An out-of-range stored value is caught only by
      ' CheckInitialQuantity.
      _initQuant = ExtractDouble(from, INIT_QUANT_TAG, 0, errLog, StringID, "")
      ' A missing tag loads as a zero retrofit cost. The value bypasses the undo manager and
      ' raises no change events.
      _retrofitCost = ExtractDecimal(from, RETROFIT_COST_TAG, 0, errLog, StringID, "$0")
      Return errLog
   End Function

   ''' <summary>
   ''' Returns True the first time a specification is seen since STORE_SPEC_IDS was last cleared,
   ''' and records its GUID. This makes each specification body be written once per save, even
   ''' when several tanks, or one tank's baseline and its allowed set, refer to the same object.
   ''' For example, if tanks T1 and T2 both allow spec A, T1's Serialize writes A's body and T2
   ''' writes only A's GUID in its ID list. Nothing is never written.
   ''' </summary>
   Private Shared Function TestSpecSerialize(spec As PropaneTankSpec) As Boolean
      Dim rv As Boolean

      If spec Is Nothing Then Return False
      ' The set is shared by every propane tank, not held per instance. Whether a body is
      ' written therefore depends on which tanks were serialized earlier in the same pass.
      rv = Not STORE_SPEC_IDS.Contains(spec.GUID)
      If rv Then STORE_SPEC_IDS.Add(spec.GUID)
      Return rv
   End Function

   ''' <summary>
   ''' Binds the IDs kept by Deserialize to specifications in the driver's
   ''' PropaneTankSpecifications. It has to run after that database holds the specifications
   ''' being referred to.
   ''' </summary>
   Public Overrides Sub ResolveAllReferences()
      Dim specDB As IKeyedCollectionWithUndo(Of Guid, PropaneTankSpec)      ' This is the spec database from the DRIVER to use...

      Call MyBase.ResolveAllReferences()
      ' _resDat is Nothing both for a tank that was never deserialized and for one already
      ' fully resolved, so a repeated call does nothing here.
      If _resDat Is Nothing Then Return
      specDB = Driver.INSTANCE.PropaneTankSpecifications
      ' If the saved baseline ID is found, BaseSpecID is cleared to mark it resolved. If it is
      ' not found, the baseline takes the database entry under Guid.Empty, and BaseSpecID keeps
      ' the missing ID so VerifyAllReferencesResolved can report it. A saved Guid.Empty ends up
      ' cleared either way.
      If Not specDB.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then _
         specDB.TryGetItem(Guid.Empty, _baselineSpec) Else _resDat.BaseSpecID = Guid.Empty
      ResolveEntities(_resDat.SpecIDs, specDB, mySpecs, Nothing)
      ' _resDat is kept while anything is still unresolved, so that the verification and
      ' gathering methods below can still see the leftover IDs and stored bodies.
      If _resDat.IsFullyResolved Then _resDat = Nothing
   End Sub

   ''' <summary>
   ''' Binds the specification IDs read from a save to the specifications of the given master
   ''' list, as ResolveAllReferences does with the driver's list.
   ''' </summary>
   Public Sub ResolveSpecificationReferences(ByVal masterList As IKeyedCollection(Of Guid, PropaneTankSpec)) Implements ISpecified(Of PropaneTankSpec).ResolveSpecificationReferences
      If _resDat Is Nothing Then Return
      If masterList.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then
         _resDat.BaseSpecID = Guid.Empty
      Else
         masterList.TryGetItem(Guid.Empty, _baselineSpec)
      End If
      ResolveEntities(_resDat.SpecIDs, masterList, mySpecs, Nothing)
      If _resDat.IsFullyResolved Then _resDat = Nothing
   End Sub

   ''' <summary>
   ''' Reports whatever ResolveAllReferences could not bind. When _resDat is Nothing, everything
   ''' resolved or nothing was loaded, and only the base checks add messages.
   ''' </summary>
   Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyAllReferencesResolved(errLog)
      If _resDat Is Nothing Then Return errLog
      ' A baseline ID still set here was not in the database. The baseline has already fallen
      ' back to the Guid.Empty entry, and this message only tells the user about it.
      If _resDat.BaseSpecID <> Guid.Empty Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.UNRESOLVED_BASE_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString), _resDat.BaseSpecID.ToString)
      If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.SpecIDs.Count > 0 Then _
         LOGENTMGR.AddEntryIf _
            (ERRS.UNRESOLVED_SPECS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString),
             FirstCharUpper(myMicrogrid.GetTypeAndIDString), MakeListing(_resDat.SpecIDs, True, 1))
      Return errLog
   End Function

   ''' <summary>Clears any and all caches that may be used in reading specifications during the deserialization
   ''' process.</summary>
   ''' <remarks>This function is expected to be called after deserialization is completed.  It insures that memory
   ''' allocated in caches is returned in a timely way.</remarks>
   Public Overridable Sub ClearStoreSpecificationCaches() Implements ISpecifiedBase.ClearStoreSpecificationCaches
      ' Clears a set shared by all propane tanks, not just this one. Until it is cleared,
      ' specifications already written are skipped by every later Serialize call.
      STORE_SPEC_IDS.Clear()
   End Sub

   ''' <summary>
   ''' Collects the stored bodies of specifications that did not resolve, so they can be offered
   ''' back to the user. Entries are appended to specList when given; otherwise a new list is
   ''' made.
   ''' </summary>
   Public Overridable Function _
      GatherUnresolvedSpecifications(Optional specList As IList(Of UnresolvedSpecInfo) = Nothing) _
      As IReadOnlyList(Of UnresolvedSpecInfo) Implements ISpecifiedBase.GatherUnresolvedSpecifications
      ' Clearing the shared set here means the next Serialize call on any tank writes every
      ' specification body again.
      STORE_SPEC_IDS.Clear()
      If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
      If _resDat Is Nothing OrElse _resDat.IsFullyResolved Then Return specList
      If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.StoredSpecs IsNot Nothing Then
         For Each specID As Guid In _resDat.SpecIDs
            ' IDs that have no stored body in the file are skipped here. They are reported only
            ' through VerifyAllReferencesResolved.
            Dim spc As PropaneTankSpec = _resDat.FindStoredSpec(specID)

            If spc IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, spc, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
         Next
      End If
      If _resDat.BaseSpecID <> Guid.Empty Then
         ' The baseline is looked up separately. If it is also among the remaining spec IDs, it
         ' can be added to specList twice.
         Dim baseSpec As PropaneTankSpec = _resDat.FindStoredSpec(_resDat.BaseSpecID)

         If baseSpec IsNot Nothing Then _
            specList.Add(New UnresolvedSpecInfo(Me, baseSpec, UnresolvedSpecInfo.IssueEnum.Missing,
                                                Nothing))
      End If
      Return specList
   End Function


#Region "Property Setter Helpers"

   ''' <summary>Resets the baseline specification of this generic asset to the given value</summary>
   ''' <param name="toVal">the new desiganted baseline specification from those available from the
   ''' <see cref="Driver.Specifications">generic specification databse</see></param>
   Protected Sub ResetBaselineSpec(toVal As PropaneTankSpec)
      ' Writes the field with no events or undo record. It serves as the apply callback for the
      ' undoable baseline change.
      _baselineSpec = toVal
   End Sub


   ''' <summary>Resets the retrofit cost of this generic asset to the given value</summary>
   ''' <param name="toVal">the new retrofit cost for this generic asset</param>
   Protected Sub ResetRetrofitCost(toVal As Decimal)
      ' Writes the field with no events or undo record. It serves as the apply callback for the
      ' undoable retrofit cost change.
      _retrofitCost = toVal
   End Sub

#End Region   ' Property Setter Helpers

#Region "Local Event Handlers"

   ''' <summary>Handles the addition of items to the specification set</summary>
   ''' <param name="sender">The list to which the item is added</param>
   ''' <param name="args">The arguement indicatng the item that is added</param>
   Private Sub me_AddedSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) _
      Handles Me.AddedSpecification
      ' While a specification is in this tank's set, its PropertyChanged is forwarded as a
      ' change of this tank.
      AddHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent
   End Sub

   ''' <summary>Handles the removal of items to the specification set</summary>
   ''' <param name="sender">The list from which the item is removed</param>
   ''' <param name="args">The arguement indicatng the item that is removed</param>
   Private Sub me_RemovedSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) _
      Handles Me.RemovedSpecification
      ' Detached on removal so a specification taken out no longer reports changes through this
      ' tank.
      RemoveHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent
   End Sub

#End Region   ' Local Event Handlers

#Region "Internal Routines"

   ''' <summary>Used when a new specificiton is added or needed for this propane tank</summary>
   ''' <returns>The new specification for this propane tank.</returns>
   ''' <remarks>Propane tank specifications are managed separately in the central database, so this always
   ''' throws.</remarks>
   Private Function OnCreateNewSpec() As PropaneTankSpec
      ' Always throws. The tied collection can only take existing specifications from the
      ' driver's database and can never make new ones here.
      Throw New ApplicationError("Propane tank specifications cannot be created by the propane tank class.  The PropaneTank class can only reference existing specifications.")
   End Function

   ''' <summary>Ties all of the collectios (lists and whatnot) to the propane tank.</summary>
   ''' <remarks>This must be called from the constructor.  It ensures that all collections are tied to the values they need.</remarks>
   Private Sub TieAllCollections()
      ' Called by every constructor that runs MyBase.New, including the copy constructor before
      ' the copied specifications are added.
      Me.TieObservableCollectionOfEntityWithUndo _
         (mySpecs, NameOf(Specifications), "Specification", AddressOf OnCreateNewSpec)
   End Sub

   ''' <summary>Gets the reference equality comparer for the given type</summary>
   ''' <returns>A <see cref="ReferenceEqualityComparer(Of T)">comparer</see> that tests items by reference</returns>
   Private Shared Function REC(Of T)() As ReferenceEqualityComparer(Of T)
      Return ReferenceEqualityComparer(Of T).INSTANCE
   End Function

#End Region   ' Internal Routines

#Region "Event Handlers"

   ''' <summary>Handles the a new value being applied to the initial propane tank quantity.</summary>
   ''' <param name="sender">This object</param>
   ''' <param name="args">The new value to be assigned to the initial propane tank quantity.  This can be changed by the event
   ''' handler.</param>
   Private Sub me_ChangingInitialQuantity(sender As PropaneTank, args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingInitialQuantity
      ' Tests the proposed value rather than the stored one, so an invalid initial quantity can
      ' be refused through the event arguments before it is applied.
      args.CancelIfErrors(TestInitialQuantity(args.NewValue, Nothing))
   End Sub

   ''' <summary>Handles an item in the <see cref="Driver">driver</see> being removed from the set of known propane tank specifications</summary>
   ''' <param name="sender">​The driver from which the item was removed</param>
   ''' <param name="args">​Information about the arguments</param>
   ''' <remarks>​The removed specification is removed from this propane tank's specifications.  If it is the
   ''' <see cref="PropaneTank.BaselineSpecification">baseline propane tank specification</see>,
   ''' then the baseline propane tank specification is set to the
   ''' <see cref="Driver.NullPropaneTankSpec">null propane tank specification</see>.</remarks>
   Private Sub myDriver_RemovedPropaneTankSpecification(sender As Driver,
                                                    args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) _
      Handles myDriver.RemovedPropaneTankSpecification
      ' The driver's undo pack is reused, so undoing the removal in the driver also restores
      ' the specification in this tank, along with its baseline role.
      mySpecs.Remove(args.Item, args.UndoPack)
      ' Compared by reference. If the removed specification was the baseline, the baseline
      ' falls back to the null specification under the same undo pack.
      If args.Item Is _baselineSpec Then BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullPropaneTankSpec
   End Sub

#End Region   ' Event Handlers

#Region "Creation Routines"

   Private Sub MakeAllSuboptions(into As PropaneTankOption)
      ' A Nothing option adds nothing.
      If into Is Nothing Then Return
      For Each spec As PropaneTankSpec In Specifications
         MakeSuboption(spec, into)
      Next spec
   End Sub

   Private Sub MakeSuboption(forSpec As PropaneTankSpec, into As PropaneTankOption)
      If into Is Nothing Then Return
      ' Each suboption is tied to the option and to this tank's microgrid.
      into.ModelSuboptions.Add(New PropaneTankSpecSuboption(into, myMicrogrid, forSpec))
   End Sub

#End Region   ' Creation Routines

#End Region   ' Functions

#Region "Constructors"

   ''' <summary>
   ''' Builds the log entry prototypes for every ERRS member once per type, before any propane
   ''' tank logs a message.
   ''' </summary>
   Shared Sub New()
      ' In Visual Basic, shared field initializers run before the body of Shared Sub New.
      ' LOGENTMGR is declared further down but already exists when these prototypes are
      ' assigned.
      LOGENTMGR.Prototype(ERRS.NO_SPECS) =
         MakePrototype(LogCategories.Error, "{0} of {1} does not have any allowable specifications.",
                       "A propane tank must have at least 1 allowable specification assigned.  If the choice of propane tank is a decision variable, then there should be multiple specifications assigned." &
                       Environment.NewLine & Environment.NewLine &
                       "If it is your intention for this propane tank to be excluded from grid configurations, assign only the null specification to it.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank."})
      LOGENTMGR.Prototype(ERRS.NO_BASELINE_SPEC) =
         MakePrototype(LogCategories.Error, "{0} of {1} does not have an assigned baseline specification.",
                       "A propane tank must have a baseline specification even if it is the null propane tank specification.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank."})
      LOGENTMGR.Prototype(ERRS.NO_TANK_ONLY_SPEC) =
         MakePrototype(LogCategories.Warning, "{0} of {1} has only the null specification assigned.",
                       "This message is generated when the only specification allowed for a propane tank is the null specification.  It indicates that there is in fact no propane tank here at all.  This is only an informative message to make sure that this is intended.  This makes sense as a selection for cases where you wish to perform a one-off or what-if analysis that does not include a particular propane tank.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank."})
      LOGENTMGR.Prototype(ERRS.INVALID_QUANTITY) =
         MakePrototype(LogCategories.Error, "{0} is an invalid initial quantity for {1} of {2}.",
                       "The initial quantity of a propane tank must be a strictly positive number or -1 to indicate that it will be initially full regardless of the size of the tank.",
                       {"The invalid initial quantity value.", "The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank."})
      LOGENTMGR.Prototype(ERRS.UNRESOLVED_BASE_SPEC) =
         MakePrototype(LogCategories.Warning, "{0} of {1} was unable to resolve the baseline specification using the current specification database.  The ID not found is {2}.",
                       "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank.", "The unique identifier of the specification that cannot be found."})
      LOGENTMGR.Prototype(ERRS.UNRESOLVED_SPECS) =
         MakePrototype(LogCategories.Warning, "{0} of {1} was unable to resolve all design specifications using the current specification database.  The ID(s) not found are:{2}.",
                       "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank.", "The unique identifier(s) of the specification(s) that cannot be found."})
      LOGENTMGR.Prototype(ERRS.NEGATIVE_RETROFIT_COST) =
         MakePrototype(LogCategories.Warning, "{0} of {1} has a negative retrofit cost.",
                       "A negative retrofit cost will in effect result in a net payment for keeping the baseline technology.  If this is the intent, then you can safely ignore this message.",
                       {"The type and name of this propane tank.", "The type and name of the microgrid owner of this propane tank."})
      LOGENTMGR.Prototype(ERRS.UNOWNED) =
         MakePrototype(LogCategories.Error, "{0} is not part of a microgrid or a microgrid design option.",
                       "This can happen when a propane tank is created but not explicitly added to a microgrid or microgrid design option.",
                       {"The type and name of the this propane tank."})
      ' Runs after every prototype has been assigned.
      LOGENTMGR.AssertEntityType(GetType(PropaneTank))
   End Sub

   ''' <summary>
   ''' Starts with an empty name.
   ''' </summary>
   Public Sub New(mg As Microgrid)
      Me.New(mg, String.Empty)
   End Sub

   ''' <summary>
   ''' Collections are tied before the baseline is set.
   ''' </summary>
   Public Sub New(mg As Microgrid, name As String)
      MyBase.New(mg, name)
      TieAllCollections()
      ' Goes through the public setter, so the baseline is set as an undoable change in its own
      ' UndoPack, with the usual events. _baselineSpec already holds the null specification
      ' from its initializer.
      BaselineSpecification = Driver.INSTANCE.NullPropaneTankSpec
   End Sub

   Public Sub New(copy As PropaneTank, Optional copyUID As Boolean = False)
      ' The copy goes into the same microgrid as its source.
      Me.New(copy, copy.Microgrid, copyUID)
   End Sub

   Public Sub New(copy As PropaneTank, forMG As Microgrid, Optional copyUID As Boolean = False)
      MyBase.New(copy, forMG, copyUID)
      TieAllCollections()
      ' Fields are assigned directly, so copying raises no change events and records no undo
      ' steps. The baseline is the same object as the source's, which lets a copy pass the
      ' reference comparison in the equality tests.
      _initQuant = copy._initQuant
      Common.Collections.UtilFuncs.CopyTo(copy.mySpecs, mySpecs)
      _baselineSpec = copy._baselineSpec
      _retrofitCost = copy._retrofitCost
   End Sub

#End Region   ' Constructors

#Region "ResolveData Nested Class"

   ''' <summary>
   ''' Holds what Deserialize read until ResolveAllReferences binds it to the driver's
   ''' specifications. It is discarded once IsFullyResolved is True.
   ''' </summary>
   Private Class ResolveData

#Region "Properties"

      Public Property SpecIDs As System.Collections.Generic.ICollection(Of Guid)
      ''' <summary>
      ''' Guid.Empty once the baseline has been bound, or when none was saved.
      ''' </summary>
      Public Property BaseSpecID As Guid
      Public Property StoredSpecs As ICollection(Of PropaneTankSpec)

      Public Function FindStoredSpec(withID As System.Guid) As PropaneTankSpec
         ' Linear scan over the bodies read from the archive. StoredSpecs is always set by
         ' Deserialize, the only place a ResolveData is created.
         For Each spc As PropaneTankSpec In StoredSpecs
            If spc.GUID = withID Then Return spc
         Next
         Return Nothing
      End Function

      Public ReadOnly Property IsFullyResolved As Boolean
         Get
            ' Resolution counts as complete only when the baseline ID has been cleared and no
            ' spec IDs remain. An absent ID list counts as empty.
            If BaseSpecID <> Guid.Empty Then Return False
            If Not IsNullOrEmpty(SpecIDs) Then Return False
            Return True
         End Get
      End Property

#End Region   ' Properties

   End Class

#End Region   ' ResolveData Nested Class

#Region "Member Variables"

   ''' <summary>
   ''' Each member is a key into LOGENTMGR, and each one is given its prototype in the shared
   ''' constructor. A new member needs a prototype there before it is ever logged.
   ''' </summary>
   Private Enum ERRS
      INVALID_QUANTITY
      NO_SPECS
      NO_BASELINE_SPEC
      NO_TANK_ONLY_SPEC
      UNRESOLVED_BASE_SPEC
      UNRESOLVED_SPECS
      NEGATIVE_RETROFIT_COST
      UNOWNED
   End Enum


#End Region   ' Member Variables

#Region "Backing Variable Delarations"

   ''' <summary>
   ''' GetProperty is given System.Type.EmptyTypes so that it picks the parameterless
   ''' InitialQuantity property. The write-only InitialQuantity(undos) has the same name, so a
   ''' lookup by name alone would find two matches. INIT_QUANT_TAG must stay spelled exactly like
   ''' the property, or this returns Nothing.
   ''' </summary>
   Private Shared ReadOnly INIT_QUANT_PROP As PropertyInfo = GetType(PropaneTank).GetProperty(INIT_QUANT_TAG, System.Type.EmptyTypes)
   Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(PropaneTank), False)

   ' Property Info's
   Private Shared ReadOnly BASELINE_SPEC_PROP As _
      PropertyInfo = GetType(PropaneTank).GetProperty("BaselineSpecification", System.Type.EmptyTypes)

   ''' <summary>
   ''' As with INIT_QUANT_PROP, EmptyTypes selects the parameterless RetrofitCost over the
   ''' indexed RetrofitCost(undos). RETROFIT_COST_TAG is also the archive key and the name passed
   ''' to GetDisplayValue. Renaming either the property or the constant breaks this lookup, and
   ''' renaming the constant also breaks reading existing files.
   ''' </summary>
   Private Shared ReadOnly RETROFIT_COST_PROP As PropertyInfo = GetType(PropaneTank).GetProperty(RETROFIT_COST_TAG, System.Type.EmptyTypes)
   ''' <summary>
   ''' This one constant serves as the property name for reflection and GetDisplayValue, the
   ''' archive key for the saved quantity, and the tag given to the undo manager. Being a Const,
   ''' it is already available to the shared initializer above that reads it.
   ''' </summary>
   Private Const INIT_QUANT_TAG As String = "InitialQuantity"
   ''' <summary>
   ''' Archive key for the list of allowed specification IDs. Changing it makes existing files
   ''' load with no IDs, which Deserialize treats as no specifications assigned.
   ''' </summary>
   Private Const SPEC_IDS_TAG As String = "SpecIDs"
   ''' <summary>
   ''' Archive key for the baseline ID. Changing it makes existing files load with Guid.Empty
   ''' here, the default given to ExtractGuid.
   ''' </summary>
   Private Const BASE_SPEC_ID_TAG As String = "BaselineSpecID"
   Private Const RETROFIT_COST_TAG As String = "RetrofitCost"

   ''' <summary>
   ''' Shared by all propane tanks and kept until ClearStoreSpecificationCaches or
   ''' GatherUnresolvedSpecifications clears it. The capacity of 24 is only an initial size.
   ''' </summary>
   Private Shared ReadOnly STORE_SPEC_IDS As New HashSet(Of Guid)(24)

#End Region   ' Backing Variable Delarations

End Class
