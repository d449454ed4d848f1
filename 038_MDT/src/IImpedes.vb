Imports Common.Events

' <summary>
' Provides the interface by which an element's impedance is managed within the microgrid.
' </summary>
Public Interface IImpedes

#Region " EVENTS "

    ''' <summary>
    ''' Only ChangedImpedance carries undo information. The values are System.Numerics.Complex,
    ''' so each event carries both the real and the imaginary part.
    ''' </summary>
    Event ChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyingValueEventArgs(Of System.Numerics.Complex))
    Event AfterChangingImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyingValueEventArgs(Of System.Numerics.Complex))
    Event ChangedImpedance As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifiedValueWithUndoEventArgs(Of System.Numerics.Complex))
    Event ChangeImpedanceCanceled As Common.Events.UtilFuncs.EventHandler(Of IImpedes, Common.Events.ModifyValueCanceledEventArgs(Of System.Numerics.Complex))

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Sets the <see cref="Impedance"/> to the
    ''' given value - this is used to set the value
    ''' and assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property Impedance(undos As Common.Undoing.IUndoPack) As System.Numerics.Complex

    ''' <summary>
    ''' This setter takes no undo pack, unlike the overload above.
    ''' </summary>
    Property Impedance As System.Numerics.Complex

#End Region

End Interface
