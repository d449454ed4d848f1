''' <summary>
''' Statistics of an item that can both fail and be switched on and off: the reliability and the
''' operating statistics together.
''' </summary>
Public Interface IUnreliableOperableStatistics
    Inherits IUnreliableStatistics, IOperableStatistics

End Interface
