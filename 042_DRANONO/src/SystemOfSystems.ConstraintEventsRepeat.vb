Option Strict On

Partial Public Class [SystemOfSystems]
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Events"


    ''' <summary>
    ''' Sends a MoveListItemCanceledEventArgs for a SOSConstraint. Unlike the move events below, its
    ''' name ties it to no single constraint list. The sender comes typed as SystemOfSystems, so
    ''' handlers need no cast.
    ''' </summary>
    Public Event MoveConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MoveListItemCanceledEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been added to the Part List.
    ''' </summary>
    Public Event AddedEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been removed from the Part List.
    ''' </summary>
    Public Event RemovedEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been added to the Part List.
    ''' </summary>
    Public Event AddedNonEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been removed from the Part List.
    ''' </summary>
    Public Event RemovedNonEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been added to the Part List.
    ''' </summary>
    Public Event AddedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been removed from the Part List.
    ''' </summary>
    Public Event RemovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' The predefined list is the only list here with move events. Moving and AfterMoving share
    ''' MovingListItemEventArgs, so one handler method can serve both.
    ''' </summary>
    Public Event MovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovingListItemEventArgs(Of SOSConstraint))
    Public Event AfterMovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovingListItemEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Of the move events, only this one uses MovedListItemWithUndoEventArgs.
    ''' </summary>
    Public Event MovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MovedListItemWithUndoEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' This is a separate event from MoveConstraintCanceled, so a handler on one does not receive
    ''' the other.
    ''' </summary>
    Public Event MovePreDefinedConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Databinding.MoveListItemCanceledEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been added to the Part List.
    ''' </summary>
    Public Event AddedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Raised when a SOSConstraint has been removed from the Part List.
    ''' </summary>
    Public Event RemovedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of SystemOfSystems, Common.Events.ModifiedListEventArgs(Of SOSConstraint))

#End Region

End Class
