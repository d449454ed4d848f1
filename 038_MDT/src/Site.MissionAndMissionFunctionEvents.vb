' Declares the Site's public events for reordering missions and for adding, removing and
' reordering mission functions, with no handling logic of its own. Each event uses a generic
' EventHandler(Of Site, args) delegate, so subscribers receive the Site as a typed sender, and
' pending, completed and canceled notifications are told apart by their argument types.
Imports MDT.MDTConversions

Imports Common
Imports Common.Databinding.CollectionViewNavigation
Imports Common.DataStructures.Tree
Imports Common.DataStructures.Tree.BinaryTree
Imports Common.ExceptionManagement
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.IdentifyingModule
Imports Common.Jobs
Imports Common.Parsing.OutputtableModule
Imports Common.Streaming
Imports Common.Streaming.CadModule
Imports Common.Streaming.FileSystemModule
Imports Common.Util
Imports Common.Util.FileSystemUtil
Imports Common.Util.StringUtil
Imports Common.Util.TypeUtil
Imports Common.Logging

Imports MDT.Constants
Imports MDT.Constants.SoftwareFeatures
Imports MDT.Global
Imports MDT.ObjectDescriptor
Imports MDT.SharedDescriptor
Imports MDT.Tmo.Extensions

Imports TMO.UnitConversion
Imports TMO.WaySpecifications

'''<summary>
''' EVENTS
''' </summary>
Partial Class Site
    Inherits DRANONO.SystemOfSystems

    ''' <summary>
    ''' MovingMission and AfterMovingMission share MovingListItemEventArgs, so one handler method
    ''' can serve both pending mission reorder notifications.
    ''' </summary>
    Public Event MovingMission As EventHandler(Of Site, MovingListItemEventArgs(Of Mission))
    Public Event AfterMovingMission As EventHandler(Of Site, MovingListItemEventArgs(Of Mission))
    ''' <summary>
    ''' Completed moves use a WithUndo argument type, and cancellation has its own
    ''' MoveListItemCanceledEventArgs.
    ''' </summary>
    Public Event MovedMission As EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of Mission))
    Public Event MoveMissionCanceled As EventHandler(Of Site, MoveListItemCanceledEventArgs(Of Mission))


    ''' <summary>
    ''' Adding and removing mission functions each follow the same four-event pattern, with
    ''' ModifyingListEventArgs for the two pending notifications.
    ''' </summary>
    Public Event AddingMissionFunction As EventHandler(Of Site, ModifyingListEventArgs(Of MissionFunction))

    Public Event AfterAddingMissionFunction As EventHandler(Of Site, ModifyingListEventArgs(Of MissionFunction))

    ''' <summary>
    ''' The added and removed events share ModifiedListWithUndoEventArgs, so a handler subscribed to
    ''' both cannot tell the change apart by argument type alone.
    ''' </summary>
    Public Event AddedMissionFunction As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of MissionFunction))

    Public Event AddMissionFunctionCanceled As EventHandler(Of Site, ModifyListCanceledEventArgs(Of MissionFunction))

    Public Event RemovingMissionFunction As EventHandler(Of Site, ModifyingListEventArgs(Of MissionFunction))

    Public Event AfterRemovingMissionFunction As EventHandler(Of Site, ModifyingListEventArgs(Of MissionFunction))

    Public Event RemovedMissionFunction As EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of MissionFunction))

    Public Event RemoveMissionFunctionCanceled As EventHandler(Of Site, ModifyListCanceledEventArgs(Of MissionFunction))

    ''' <summary>
    ''' Mission function reordering declares only this pending pair, both typed with
    ''' MovingListItemEventArgs(Of MissionFunction).
    ''' </summary>
    Public Event MovingMissionFunction As EventHandler(Of Site, MovingListItemEventArgs(Of MissionFunction))
    Public Event AfterMovingMissionFunction As EventHandler(Of Site, MovingListItemEventArgs(Of MissionFunction))

End Class
