Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Units.Managed

Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity
#Region "Members"

#Region "WaterNetwork"

#Region "Events"

    ''' <summary>
    ''' Raised when a change of this network's unit system is cancelled. The argument type is
    ''' written out in full because a bare System would bind to the root System namespace, not to
    ''' the imported unit-system type, even with Common.Units.Managed imported.
    ''' </summary>
    Public Event ChangeUnitSystemCanceled As EventHandler(Of WaterNetwork, ModifyValueCanceledEventArgs(Of Common.Units.Managed.System))

#Region "List WaterPipes"
    ''' <summary>
    ''' se desencadena de forma síncrona antes de "añadir" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AddingWaterPipe As EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena de forma síncrona después de "añadir" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AfterAddingWaterPipe As EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha completado la "adición" de un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AddedWaterPipe As EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha cancelado la "adición" de un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AddWaterPipeCanceled As EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena de forma síncrona antes de "eliminar" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event RemovingWaterPipe As EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena de forma síncrona después de "eliminar" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AfterRemovingWaterPipe As EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha completado la "eliminación" de un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event RemovedWaterPipe As EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha cancelado la "eliminación" de un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event RemoveWaterPipeCanceled As EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena de forma síncrona antes de "mover" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event MovingWaterPipe As EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena después de "mover" un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event AfterMovingWaterPipe As EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha completado el "movimiento" de un <see cref="WaterPipe"/>
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event MovedWaterPipe As EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterPipe))
    ''' <summary>
    ''' se desencadena cuando se ha cancelado el "movimiento" de un <see cref="WaterPipe"/> 
    ''' </summary>
    ''' <remarks>sólo se desencadena con llamada por código</remarks>
    Public Event MoveWaterPipeCanceled As EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterPipe))

#End Region

#End Region

#End Region

#End Region

End Class
