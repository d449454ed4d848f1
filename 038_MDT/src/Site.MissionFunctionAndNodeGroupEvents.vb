' Declares the events a Site exposes for changes to its mission function and node group lists.
' Each event passes the Site as a typed sender. ModifyingList and MovingListItem arguments serve
' both the pre-change and After events, WithUndo arguments serve the completed events, and the
' Canceled events get their own cancel arguments.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Numerics
Imports Common.Databinding
Imports Common.Events
Imports Common.SubclassedUtil
Imports Common.Events.UtilFuncs
Imports Common.Databinding.BindingTargetOptions
Imports Common.Identified.OverridingOptions
Imports Common.Reflection.CopyOptions
Imports Common.Databinding.CircularReferenceCheck
Imports Common.Identified.CloneOptions
Imports Common.Entities.EntityRelationshipOptions

Partial Public Class Site
    Inherits DRANONO.SystemOfSystems

#Region "Events"

    Public Event MovedMissionFunction As EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of MissionFunction))
    Public Event MoveMissionFunctionCanceled As EventHandler(Of Site, MoveListItemCanceledEventArgs(Of MissionFunction))
    ''' <summary>
    ''' AddingNodeGroup and AfterAddingNodeGroup share one argument type, so a single handler method
    ''' can be attached to both.
    ''' </summary>
    Public Event AddingNodeGroup As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNodeGroup))
    Public Event AfterAddingNodeGroup As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNodeGroup))
    Public Event AddedNodeGroup As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SiteNodeGroup))
    Public Event AddNodeGroupCanceled As EventHandler(Of Site, ModifyListCanceledEventArgs(Of SiteNodeGroup))
    ''' <summary>
    ''' The removal events mirror the add events one for one, using the same argument type in each
    ''' role.
    ''' </summary>
    Public Event RemovingNodeGroup As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNodeGroup))
    Public Event AfterRemovingNodeGroup As EventHandler(Of Site, ModifyingListEventArgs(Of SiteNodeGroup))
    Public Event RemovedNodeGroup As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SiteNodeGroup))
    Public Event RemoveNodeGroupCanceled As EventHandler(Of Site, ModifyListCanceledEventArgs(Of SiteNodeGroup))
    Public Event MovingNodeGroup As EventHandler(Of Site, MovingListItemEventArgs(Of SiteNodeGroup))
    Public Event AfterMovingNodeGroup As EventHandler(Of Site, MovingListItemEventArgs(Of SiteNodeGroup))
    ''' <summary>
    ''' Uses the same generic argument type as MovedMissionFunction, with SiteNodeGroup as the item
    ''' type.
    ''' </summary>
    Public Event MovedNodeGroup As EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of SiteNodeGroup))

#End Region

End Class
