Imports Common
Imports Common.Undoing

''' <summary>
''' A model for any object that exists inside a MicrogridSizingCapability instance.
''' </summary>
Public Interface IMSCEntity

    ''' <summary>
    ''' Returns the MicrogridSizingCapability instance that the inheriting object is inside
    ''' </summary>
    ReadOnly Property MicrogridSizingCapability As MicrogridSizingCapability

    ''' <summary>
    ''' Installs the inheriting object into a MicrogridSizingCapability instance.
    ''' </summary>
    Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Creates a copy of the inheriting object and returns it.
    ''' </summary>
    ''' <param name="forMSC">The new MicrogridSizingCapability instance that the ICloned object should belong to, if any.</param>
    ''' <param name="copyUID">If True, the copy will have the same UID. If False (Default), the copy will have a new UID </param>
    ''' <remarks></remarks>
    Function Clone(ByVal forMSC As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False) As IMSCEntity
End Interface
