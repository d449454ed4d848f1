#Region "Imports"

Imports System.ComponentModel.DataAnnotations
Imports System.Linq
Imports Common.Databinding
Imports Common.Events
Imports Common.Serialization
Imports Common.Util
Imports Numeric
Imports DRANONO

#End Region ' Imports

Partial Public Class Site
    Inherits SystemOfSystems

#Region "Events"


#Region "Solar Resource"

#Region "Adding"

    ''' <summary>
    '''   Event raised after a solar resource has been added
    '''   to the system.
    ''' </summary>
    Public Event AddedSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after an attempt to add a solar resource has been canceled.
    ''' </summary>
    Public Event AddSolarResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of SolarResource))

#End Region ' Adding

#Region "Removing"

    ''' <summary>
    '''   Event raised before a solar resource has been removed
    '''   from the system.
    ''' </summary>
    Public Event RemovingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after a solar resource has been removed
    '''   from the system.
    ''' </summary>
    Public Event AfterRemovingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after a solar resource has been removed
    '''   from the system.
    ''' </summary>
    Public Event RemovedSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after an attempt to remove a solar resource has been canceled.
    ''' </summary>
    Public Event RemoveSolarResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of SolarResource))

#End Region ' Removing

#Region "Moving"

    ''' <summary>
    '''   Event raised before a solar resource is moved to another position.
    ''' </summary>
    Public Event MovingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after a solar resource is moved to another position.
    ''' </summary>
    Public Event AfterMovingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after an solar resource has been moved in the list of current
    '''   solar resources.
    ''' </summary>
    Public Event MovedSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of SolarResource))

    ''' <summary>
    '''   Event raised after an attempt to move a solar resource has been canceled.
    ''' </summary>
    Public Event MoveSolarResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, MoveListItemCanceledEventArgs(Of SolarResource))

#End Region ' Moving

#End Region ' Solar Resource

#Region "Wind Resource"

    ''' <summary>
    '''   Event raised before a wind resource is added to the system.
    ''' </summary>
    Public Event AddingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of WindResource))

    ''' <summary>
    '''   Event raised after a wind resource has been added to the system.
    ''' </summary>
    Public Event AfterAddingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of WindResource))


    ''' <summary>
    '''   Event raised after a wind resource has been added
    '''   to the system.
    ''' </summary>
    Public Event AddedWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of WindResource))

    ''' <summary>
    '''   Event raised after an attempt to add a wind resource has been canceled.
    ''' </summary>
    Public Event AddWindResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of WindResource))


#End Region ' Wind Resources

#End Region ' Events

End Class
