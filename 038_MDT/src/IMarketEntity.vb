Imports Common.Undoing

''' <summary>
''' A model for any object that exists inside a Market instance.
''' </summary>
''' <remarks></remarks>
Public Interface IMarketEntity
    Inherits IMSCEntity

    ''' <summary>
    ''' Returns the Market instance that the inheriting object is inside
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property Market As Market

    ''' <summary>
    ''' Installs the inheriting ISiteEntity object into a Market instance.
    ''' </summary>
    ''' <remarks></remarks>
    Overloads Sub Install(ByVal into As Market, Optional ByVal undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Creates a copy of the inheriting object and returns it.
    ''' </summary>
    ''' <param name="forMSC">The new Market instance that the ICloned object should belong to, if any.</param>
    ''' <param name="copyUID">If True, the copy will have the same UID. If False (Default), the copy will have a new UID </param>
    ''' <remarks></remarks>
    Overloads Function Clone(ByVal forMSC As Market, Optional ByVal copyUID As Boolean = False) As IMarketEntity
End Interface
