Imports Common
Imports Common.Events
Imports Common.Undoing
Imports Common.VectorReadOnlyList

''' <summary>
''' A model for any object that exists inside a Microgrid instance.
''' </summary>
Public Interface IMicrogridEntity
    Inherits ISiteEntity

    ''' <summary>
    ''' These events cover changes to Microgrid, apart from the Site events inherited from
    ''' ISiteEntity. They follow the same Changing, AfterChanging, Changed and Canceled naming.
    ''' The ISiteEntity Install and Clone overloads are inherited too, so implementers must
    ''' supply those for both Site and Microgrid.
    ''' </summary>
    Event ChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid))
    Event AfterChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid))
    Event ChangedMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid))
    Event ChangeMicrogridCanceled As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid))

    ''' <summary>
    ''' Returns the Microgrid instance that the inheriting object is inside
    ''' </summary>
    Overloads Property Microgrid As Microgrid

    ''' <summary>
    ''' Changes the Microgrid instance that the inheriting object is inside.
    ''' </summary>
    ''' <remarks></remarks>
    Overloads WriteOnly Property Microgrid(ByVal undos As IUndoPack) As Microgrid

    ''' <summary>
    ''' Installs the inheriting IMicrogridEntity object into a Microgrid instance.
    ''' </summary>
    Overloads Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Creates a copy of the inheriting object and returns it.
    ''' </summary>
    ''' <param name="forMG">The new Microgrid instance that the ICloned object should belong to, if any.</param>
    ''' <param name="copyUID">If True, the copy will have the same UID. If False (Default), the copy will have a new UID </param>
    Overloads Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity

    ''' <summary>
    ''' Returns True if the inheriting IMicrogridEntity object is considered to be part of an MDT_AC Path, False otherwise.
    ''' </summary>
    ''' <remarks>Note that not all ISiteEntity objects in an ISite object are considered part of an MDT_AC Path.</remarks>
    ReadOnly Property IsPartOfPath As Boolean

    ''' <summary>
    ''' Checks that the IMicrogridEntity instance is owned by some Microgrid.
    ''' </summary>
    Function CheckIsOwned(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
End Interface
