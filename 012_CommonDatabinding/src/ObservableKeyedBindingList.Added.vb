' The member of ObservableKeyedBindingList that its IEventSuspender interface asks for and the
' class file does not hold.
Partial Public MustInherit Class ObservableKeyedBindingList(Of KeyT, T)

    ''' <summary>
    ''' Reads or sets the same flag as SuspendEvents and ResumeEvents.
    ''' </summary>
    Public Property EventsSuspended As Boolean Implements IEventSuspender.EventsSuspended
        Get
            Return BoolValue(Bools.EVENTS_SUSPENDED)
        End Get
        Set(value As Boolean)
            BoolValue(Bools.EVENTS_SUSPENDED) = value
        End Set
    End Property

End Class
