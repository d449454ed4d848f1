''' <summary>
''' A collection whose change events can be switched off for a while, e.g. during a bulk load.
''' While suspended, neither the veto events nor the after-the-fact events are raised.
''' </summary>
Public Interface IEventSuspender

    Sub SuspendEvents()

    Sub ResumeEvents()

    Property EventsSuspended As Boolean

End Interface
