Partial Class frmDieselGenSpecs

    ''' <summary>
    ''' Listens to one specification: its failure modes, and its affiliated values through the
    ''' form's standard handlers, except that a capacity change goes to spec_ChangedCapacity,
    ''' which may also reset the performance values.
    ''' </summary>
    Protected Overridable Sub AddDieselGeneratorSpecHandlers(spec As DieselGeneratorSpec)
        If spec Is Nothing Then Exit Sub
        AddUnreliableHandlers(spec)
        AddAllAffiliatedValueEvents(spec, Me)
        RemoveValueChangeEvents(spec, Me, "Capacity", False, True, False)
        AddHandler spec.ChangedCapacity, AddressOf spec_ChangedCapacity
    End Sub

    ''' <summary>Undoes <see cref="AddDieselGeneratorSpecHandlers"/>.</summary>
    Protected Overridable Sub RemoveDieselGeneratorSpecHandlers(spec As DieselGeneratorSpec)
        If spec Is Nothing Then Exit Sub
        RemoveHandler spec.ChangedCapacity, AddressOf spec_ChangedCapacity
        RemoveUnreliableHandlers(spec)
        RemoveAllAffiliatedValueEvents(spec, Me)
    End Sub

End Class
