Imports Common
Imports Common.Events
Imports Common.Undoing
Imports Common.VectorReadOnlyList

''' <summary>
''' A model for any object that exists inside a Water Network instance.
''' </summary>
Public Interface IWaterEntity
    Inherits ISiteEntity

    ''' <summary>
    ''' These events cover changes to WaterNetwork, apart from the inherited Site events.
    ''' Implementers must also supply the inherited ISiteEntity Install and Clone overloads.
    ''' </summary>
    Event ChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork))
    Event AfterChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork))
    Event ChangedWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork))
    Event ChangeWaterNetworkCanceled As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork))

    ''' <summary>
    ''' Returns the Water instance that the inheriting object is inside
    ''' </summary>
    Overloads Property WaterNetwork As WaterNetwork

    ''' <summary>
    ''' Changes the Water instance that the inheriting object is inside.
    ''' </summary>
    Overloads WriteOnly Property WaterNetwork(ByVal undos As IUndoPack) As WaterNetwork

    ''' <summary>
    ''' Installs the inheriting ISiteEntity object into a Microgrid instance.
    ''' </summary>
    Overloads Sub Install(ByVal into As WaterNetwork, Optional ByVal undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Creates a copy of the inheriting object and returns it.
    ''' </summary>
    ''' <param name="forWN">The new WaterNetwork instance that the ICloned object should belong to, if any.</param>
    ''' <param name="copyUID">If True, the copy will have the same UID. If False (Default), the copy will have a new UID </param>
    Overloads Function Clone(ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity

    ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)

    ReadOnly Property WNTRTypeName As String

    ''' <summary>
    ''' undos is optional, so a conversion can be made without undo.
    ''' </summary>
    Sub ConvertAllUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System, Optional undos As IUndoPack = Nothing)

End Interface
