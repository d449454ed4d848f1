' Declares public events on Driver for moving propane tank specifications and for adding, removing
' and moving natural gas generator specifications, each with Driver as sender and a list-change
' argument typed to the spec. The compile-time TARGET_DB symbol imports either the Informix or the
' SqlClient provider and aliases it as Informix, so Informix-qualified names in this file resolve
' against either database. If TARGET_DB matches neither value, no provider or alias is imported.
#If TARGET_DB = "INFORMIX" Then
Imports System.Data.Informix
Imports Informix = System.Data.Informix
#ElseIf TARGET_DB = "SQLSERVER" Then
Imports System.Data.SqlClient
Imports Informix = System.Data.SqlClient
#End If
Imports Common.Entities.Attributes
Imports Common.Events
Imports Common.Identified
Imports Common.Util
Imports Common.Util.SortableBindingList
Imports MDT.DriverName
Imports MDT.Exceptions
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Collections

Partial Public NotInheritable Class Driver
    Inherits Common.Entities.Entity

    ''' <summary>
    ''' Each list operation gets a pre-change argument type, a WithUndo argument type for the
    ''' completed change and a canceled argument type, and handlers must match these generic
    ''' parameters exactly.
    ''' </summary>
    Public Event AfterMovingPropaneTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of PropaneTankSpec))
    Public Event MovedPropaneTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of PropaneTankSpec))
    Public Event MovePropaneTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of PropaneTankSpec))
    ''' <summary>
    ''' The adding and after-adding stages share ModifyingListEventArgs, so one handler signature
    ''' fits both.
    ''' </summary>
    Public Event AddingNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterAddingNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddedNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddNaturalGasGeneratorSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovingNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterRemovingNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovedNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemoveNaturalGasGeneratorSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    ''' <summary>
    ''' Takes the same MovingListItemEventArgs shape as the propane tank move, parameterized by
    ''' NaturalGasGeneratorSpec.
    ''' </summary>
    Public Event MovingNaturalGasGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of NaturalGasGeneratorSpec))

End Class
