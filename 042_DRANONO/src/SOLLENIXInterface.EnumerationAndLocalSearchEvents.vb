#Region " Imports "

Imports SOLLENIXDotNet = SOLLENIX.FrontEnd.Managed

#End Region

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader
    Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader
    Implements SOLLENIXDotNet.MEvaluationFunctor

#Region " Events "

    ''' <summary>
    ''' Defines the event that is raised after 'this' Solver Interface
    ''' changes the history length to a new value and an undo item has been
    ''' registered that would reverse the change.
    ''' </summary>
    Public Event ChangedHistoryLength _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifiedValueWithUndoEventArgs(Of Integer))

    ''' <summary>
    ''' Defines the event that is raised when 'this' Solver Interface's
    ''' history length change has been canceled for one reason or another.
    ''' If possible, some meaningful reason why as advice as to how to
    ''' avoid the cancelation in the future should be given.  
    ''' </summary>
    Public Event ChangeHistoryLengthCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifyValueCanceledEventArgs(Of  _
                                                    Integer))

    ''' <summary>
    ''' Defines the event that is raised before 'this' Solver Interface
    ''' changes the use enumerative initialization to a new value.
    ''' </summary>
    ''' <remarks>
    ''' This event was implemented as both a class event and an ISolverSettings
    ''' event because it is the property of a Solver Interface that is also of the
    ''' userconfig.Limits class.  They did not think that such a property belonged 
    ''' in algorithm or problem settings, so it was given to limits.  Since a solver 
    ''' interface owns its limts and since it is an ISolverSettings object, we might
    ''' have use actually sending this event via the ISolverSettings channel.
    ''' </remarks>
    Public Event ChangingUseEnumerativeInitialization _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifyingValueEventArgs(Of Boolean))

    ''' <summary>
    ''' Defines the event that is raised after 'this' Solver Interface
    ''' changes its use enumerative initialization to a new value.
    ''' </summary>
    Public Event AfterChangingUseEnumerativeInitialization _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifyingValueEventArgs(Of Boolean))

    ''' <summary>
    ''' Defines the event that is raised after 'this' Solver Interface
    ''' changes its use enumerative initialization to a new value and an
    ''' undo item has been registered that would reverse the change.
    ''' </summary>
    Public Event ChangedUseEnumerativeInitialization _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))

    ''' <summary>
    ''' Defines the event that is raised when 'this' Solver Interface's
    ''' use enumerative initialization change has been canceled for one reason or 
    ''' another.  If possible, some meaningful reason why as advice as to how to
    ''' avoid the cancelation in the future should be given. 
    ''' </summary>
    Public Event ChangeUseEnumerativeInitializationCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifyValueCanceledEventArgs(Of  _
                                                    Boolean))

    ''' <summary>
    ''' Defines the event that is raised before the solver interface
    ''' changes the enumerative timeout to a new value.
    ''' </summary>
    ''' <remarks>
    ''' This event is also implemented as a setting event because it is a property of userconfig.Limits.
    ''' </remarks>
    Public Event ChangingEnumerativeTimeout _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of TimeSpan))

    ''' <summary>
    ''' Defines the event that is raised after the solver interface
    ''' changes the enumerative timeout to a new value.
    ''' </summary>
    Public Event AfterChangingEnumerativeTimeout _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of TimeSpan))

    ''' <summary>
    ''' Defines the event that is raised after the solver interface
    ''' changes the enumerative timeout to a new value and an undo item has been 
    ''' registered that would reverse the change.
    ''' </summary>
    Public Event ChangedEnumerativeTimeout _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifiedValueWithUndoEventArgs(Of TimeSpan))

    ''' <summary>
    ''' Defines the event that is raised when the solver interface's
    ''' enumerative time change has been canceled for one reason or another.
    ''' If possible, some meaningful reason why as advice as to how to
    ''' avoid the cancelation in the future should be given.        
    ''' </summary>
    Public Event ChangeEnumerativeTimeoutCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifyValueCanceledEventArgs(Of TimeSpan))

    ''' <summary>
    ''' Defines the event that is raised before the solver interface changes
    ''' the local search start iteration to a new value.
    ''' </summary>
    Public Event ChangingLocalSearchStartIteration _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' Defines the event that is raised after the solver interface changes
    ''' the local search start iteration to a new value.
    ''' </summary>
    Public Event AfterChangingLocalSearchStartIteration _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' Defines the event that is raised after the solver interface changes
    ''' the local search start iteration and an undo item has been registered
    ''' to reverse the operation.
    ''' </summary>
    Public Event ChangedLocalSearchStartIteration _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface,  _
                                                Common.Events.ModifiedValueWithUndoEventArgs(Of Integer))

#End Region

End Class
