' Exposes a node voltage as a System.Numerics.Complex, with its real and reactive (imaginary)
' parts also readable and writable as separate Doubles. Each of the three values can be set
' directly or through an overload taking an IUndoPack, and voltage changes raise four events.
Imports Common
Imports Common.Events
Imports System.Numerics

Public Interface IVoltageNode
    Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex))
    Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex))

    Overloads Property Voltage As Complex
    Overloads WriteOnly Property Voltage(undos As Undoing.IUndoPack) As Complex

    ''' <summary>The real part of the voltage.</summary>
    Overloads Property RealVoltage As Double
    ''' <summary>
    ''' This takes an IUndoPack so that changing only the real part can be recorded for undoing.
    ''' </summary>
    Overloads WriteOnly Property RealVoltage(undos As Undoing.IUndoPack) As Double
    ''' <summary>The reactive (imaginary) part of the voltage.</summary>
    Overloads Property ReactiveVoltage As Double
    Overloads WriteOnly Property ReactiveVoltage(undos As Undoing.IUndoPack) As Double

End Interface
