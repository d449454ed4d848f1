' Declares, in one part of the WaterNetwork partial class, the events the network raises around
' removing and moving entries of its design option list. It also holds the network's pump list in
' a field whose events the class can handle. Each event passes the network as sender, and its
' argument type marks the stage.
#Region "Imports"

Option Strict On
Option Explicit On
Imports MDT
Imports MELVARIA.CitectTypes
Imports MELVARIA.EPA

Imports DRANONO
Imports Common
Imports Common.Events
Imports Common.Databinding
Imports Common.Distributions
Imports Common.DistributionTools
Imports Common.Progression
Imports DataManagement
#End Region

Namespace Global.MDT
#Region "Water Network"
    ''' <summary>
    ''' Water Network
    ''' </summary>
    ''' 
    Partial Public Class WaterNetwork
        Inherits DRANONO.Model
        Implements ISiteEntity

#Region "Fields and Properties"

#Region "Interfaces"

        ''' <summary>
        ''' The removal events differ only in their argument type: one for an in-progress change,
        ''' one for a finished change that carries undo data, and one for a cancelled removal.
        ''' </summary>
        Public Event AfterRemovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterNetworkDesignOption))
        Public Event RemovedDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption))
        Public Event RemoveDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterNetworkDesignOption))
        ''' <summary>
        ''' The move events follow the same pattern as the removal ones, and MovingDesignOption and
        ''' AfterMovingDesignOption share the same argument type.
        ''' </summary>
        Public Event MovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterNetworkDesignOption))
        Public Event AfterMovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterNetworkDesignOption))
        Public Event MovedDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterNetworkDesignOption))
        Public Event MoveDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterNetworkDesignOption))

#End Region

#Region "Attributes"

        ''' <summary>
        ''' WithEvents lets Handles clauses in any part of this partial class bind to the pump list,
        ''' and assigning a new list to the field moves those handlers to it.
        ''' </summary>
        Private WithEvents myPumps As UIDObservableKeyedBindingListWithUndo(Of WaterPump)

#End Region ' Attributes

#End Region ' Fields and Properties

    End Class

#End Region

End Namespace
