Option Explicit On
Option Strict On
Option Compare Binary
Option Infer Off
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Util.StringConverterExtensionMethods
Imports Common.Logging.LoggerExtensionMethods
Imports DataMan = Common.DataManagement
Imports System.ComponentModel.DataAnnotations
Imports System.Text.Json
Imports Common.Collections.ListExtensionMethods

Partial Public Class Site
  Inherits DRANONO.SystemOfSystems


#Region "Events"

  '--- Cost of Propane Fuel ------------
  ''' <summary> Raised after the cost of Propane fuel in $/MMBTU is changed.
  ''' </summary>
  Public Event AfterChangingPropaneFuelCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))
  ''' <summary> Raised when the cost of Propane fuel in $/MMBTU has been changed.
  ''' </summary>
  Public Event ChangedPropaneFuelCost As EventHandler(Of Site, ModifiedValueWithUndoEventArgs(Of Double))
  ''' <summary> Raised when changing the cost of Propane fuel in $/MMBTU has been canceled.
  ''' </summary>
  Public Event ChangePropaneFuelCostCanceled As EventHandler(Of Site, ModifyValueCanceledEventArgs(Of Double))


  '---- Cost of Natural Gas --------------
  ''' <summary> Raised when changing the cost of Natural Gas in $/MMBTU.
  ''' </summary>
  Public Event ChangingNaturalGasCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))
  ''' <summary> Raised after changing the cost of Natural Gas in $/MMBTU.
  ''' </summary>
  Public Event AfterChangingNaturalGasCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))
  ''' <summary> Raised when the cost of Natural Gas in $/MMBTU has been changed.
  ''' </summary>
  Public Event ChangedNaturalGasCost As EventHandler(Of Site, ModifiedValueWithUndoEventArgs(Of Double))
  ''' <summary> Raised when changing the cost of Natural Gas in $/MMBTU has been canceled.
  ''' </summary>
  Public Event ChangeNaturalGasCostCanceled As EventHandler(Of Site, ModifyValueCanceledEventArgs(Of Double))


#Region "NecessitationDependency"

  ''' <summary> Raised when adding a <see cref="SiteNecessitationDependency">necessitation dependency</see>
  ''' to the list in <see cref="NecessitationDependencies"/>.
  ''' </summary>
  ''' <remarks>This event is raised at the very beginning of <see cref="AddNecessitationDependency"/> 
  ''' before any change in the list has been performed.<para/>
  ''' The change is canceled by setting <see cref="ModifyingListEventArgs{SiteNecessitationDependency}.Cancel"/> 
  ''' to True, for instance if the necessitation dependency is out of bounds.<para/>
  ''' When canceling, the event <see cref="AddNecessitationDependencyCanceled"/> will be raised.</remarks>
  Public Event AddingNecessitationDependency As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNecessitationDependency))
  ''' <summary> Raised when adding a <see cref="SiteNecessitationDependency">necessitation dependency</see> in 
  ''' the list in <see cref="NecessitationDependencies"/> has been canceled.
  ''' </summary>
  ''' <remarks>This event is raised when the add operation is canceled in the event handler of 
  ''' <see cref="AddingNecessitationDependency"/>. 
  ''' You can for instance show a warning message why adding is canceled.<para/>
  ''' The event must also be raised in every other algorithm that should support canceling, 
  ''' following the signature of the AboutTo and WithinAndCanceled delegate.</remarks>
  Public Event AddNecessitationDependencyCanceled As EventHandler(Of Site, ModifyListCanceledEventArgs(Of SiteNecessitationDependency))
  ''' <summary> Raised after a <see cref="SiteNecessitationDependency">necessitation dependency</see> has been added to the list in
  ''' <see cref="NecessitationDependencies"/> but before setting the administrative information 
  ''' (<see cref="TMO.AdminData.Changed"/>, <see cref="TMO.AdminData.ChangedBy"/> 
  ''' and <see cref="TMO.AdminData.ChangedAt"/>).
  ''' </summary>
  Public Event AfterAddingNecessitationDependency As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNecessitationDependency))
  ''' <summary> Raised when a <see cref="SiteNecessitationDependency">necessitation dependency</see> 
  ''' has been added to the list in <see cref="NecessitationDependencies"/>.
  ''' </summary>
  ''' <remarks>This event is raised right at the very end of <see cref="AddNecessitationDependency"/>.<para/>
  ''' The event must also be raised in every other algorithm that changes the list, 
  ''' following the signature of the WithinAndChanged delegate.</remarks>
  Public Event AddedNecessitationDependency As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency))

  ''' <summary> Raised when removing a <see cref="SiteNecessitationDependency">necessitation dependency</see> 
  ''' from the list in <see cref="NecessitationDependencies"/>.
  ''' </summary>
  ''' <remarks>This event is raised at the very beginning of <see cref="RemoveNecessitationDependency"/> 
  ''' before any change in the list has been performed.<para/>
  ''' The change is canceled by setting <see cref="ModifyingListEventArgs{SiteNecessitationDependency}.Cancel"/> 
  ''' to True.</remarks>
  Public Event RemovingNecessitationDependency As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNecessitationDependency))
  ''' <summary> Raised after a <see cref="SiteNecessitationDependency">necessitation dependency</see> has been removed from the list in
  ''' <see cref="NecessitationDependencies"/> but before setting the administrative information 
  ''' (<see cref="TMO.AdminData.Changed"/>, <see cref="TMO.AdminData.ChangedBy"/> 
  ''' and <see cref="TMO.AdminData.ChangedAt"/>).
  ''' </summary>
  Public Event AfterRemovingNecessitationDependency As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNecessitationDependency))
  ''' <summary> Raised when a <see cref="SiteNecessitationDependency">necessitation dependency</see> 
  ''' has been removed from the list in <see cref="NecessitationDependencies"/>.
  ''' </summary>
  ''' <remarks>This event is raised right at the very end of <see cref="RemoveNecessitationDependency"/>.<para/>
  ''' The event must also be raised in every other algorithm that changes the list, 
  ''' following the signature of the WithinAndChanged delegate.</remarks>
  Public Event RemovedNecessitationDependency As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency))



#End Region


#End Region


End Class
