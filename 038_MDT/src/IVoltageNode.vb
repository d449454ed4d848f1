Imports Common
Imports Common.Events
Imports System.Numerics

''' <summary>
''' Voltage is a Complex, so it holds magnitude and angle together. For example, magnitude 1 at
''' angle 0 is 1+0i.
''' </summary>
Public Interface IVoltageNode
    Event ChangingVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Event AfterChangingVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Event ChangedVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex))
    Event ChangeVoltageCanceled As UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex))

    Overloads Property Voltage As Complex
    ''' <summary>
    ''' Write-only overload taking an IUndoPack, so the voltage change can be undone.
    ''' </summary>
    Overloads WriteOnly Property Voltage(undos As Undoing.IUndoPack) As Complex

End Interface
