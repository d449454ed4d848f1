Imports Common
Imports Common.Events
Imports Common.Identified
Imports Common.Undoing
Imports Common.VectorReadOnlyList

''' <summary>
''' A model for any object that exists inside an MDT Site instance.
''' </summary>
Public Interface ISiteEntity
    Inherits IStringAndUniquelyIdentified
    Inherits ISitePropertyProvider

    ''' <summary>
    ''' Returns the Site instance that the inheriting object is inside
    ''' </summary>
    Overloads Property Site As Site

    ''' <summary>
    ''' Changes the Site instance that the inheriting object is inside.
    ''' </summary>
    Overloads WriteOnly Property Site(ByVal undos As IUndoPack) As Site

    ''' <summary>
    ''' Installs the inheriting ISiteEntity object into a Site instance.
    ''' </summary>
    Overloads Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Lists the procedures for deleting an inheriting ISiteEntity object from a site
    ''' </summary>
    Sub OnDeleted(ByVal undos As IUndoPack)

    ''' <summary>
    ''' Creates a copy of the inheriting object and returns it.
    ''' </summary>
    ''' <param name="forSite">The new Site instance that the ICloned object should belong to, if any.</param>
    ''' <param name="copyUID">If True, the copy will have the same UID. If False (Default), the copy will have a new UID </param>
    Overloads Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity

#Region " OnRemovedEvent "

    ''' <summary>
    ''' OnRemoved is a wrapped generic event to store in an externally-declare event handler
    ''' </summary>
    ''' <param name="sender">The ISiteEntity to be removed from a Site instance.</param>
    ''' <param name="args">The UndoPackEventArgs to define the procedures that need to happen for an ISiteEntity to be removed.</param>
    Delegate Sub OnRemovedEventHandler(sender As ISiteEntity, args As UndoPackEventArgs)

    ''' <summary>
    ''' Event occurs when the inheriting object is removed from a site.
    ''' </summary>
    ''' <remarks></remarks>
    Event OnRemoved As OnRemovedEventHandler

#End Region


    ''' <summary>
    ''' ChangingSite and AfterChangingSite carry the proposed Site. ChangeSiteCanceled reports a
    ''' stopped change, and ChangedSite carries the undo data for the completed one. OnRemoved
    ''' is separate: it reports removal from a site and passes an UndoPackEventArgs.
    ''' IMicrogridEntity and IWaterEntity add their own event sets for network membership.
    ''' </summary>
    Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site))
    Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site))
    Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site))
    Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site))

End Interface
