Imports SOLLENIX.FrontEnd
Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.VisualBasic

Imports Common
Imports Common.Events
Imports Common.Events.UtilFuncs


Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader, VBJEGAProblemConfigLoader, MEvaluationFunctor

#Region " Events "

#Region " Algorithm Name "

    ''' <summary>
    ''' Raised before the Algorithm Name Changes.
    ''' </summary>
    Public Event ChangingAlgorithmName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Algorithm Name is changed (but only if it actually changes).
    ''' </summary>
    Public Event AfterChangingAlgorithmName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Algorithm Name is changed (but only if it actually changes).
    ''' </summary>
    Public Event ChangedAlgorithmName As _
       EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' Raised when a set of the Algorithm Name has been canceled.
    ''' </summary>
    Public Event ChangeAlgorithmNameCanceled As _
       EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

#End Region ' Algorithm Name

#Region " Initializer Name "

    ''' <summary>
    ''' Raised before the Initializer Name Changes.
    ''' </summary>
    Public Event ChangingInitializerName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Initializer Name is changed (but only if it actually changes).
    ''' </summary>
    Public Event AfterChangingInitializerName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Initializer Name is changed (but only if it actually changes).
    ''' </summary>
    Public Event ChangedInitializerName As _
       EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' Raised when a set of the Initializer Name has been canceled.
    ''' </summary>
    Public Event ChangeInitializerNameCanceled As _
       EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

#End Region ' Initializer Name

#Region " Initialization File "

    ''' <summary>
    ''' Raised before the Initialization File Changes.
    ''' </summary>
    Public Event ChangingInitializationFile As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Initialization File is changed (but only if it actually changes).
    ''' </summary>
    Public Event AfterChangingInitializationFile As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Initialization File is changed (but only if it actually changes).
    ''' </summary>
    Public Event ChangedInitializationFile As _
       EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' Raised when a set of the Initialization File has been canceled.
    ''' </summary>
    Public Event ChangeInitializationFileCanceled As _
       EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

#End Region ' Initialization File

#Region " Converger Name "

    ''' <summary>
    ''' Raised before the Converger Name Changes.
    ''' </summary>
    Public Event ChangingConvergerName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the Converger Name is changed (but only if it actually changes).
    ''' </summary>
    Public Event AfterChangingConvergerName As _
       EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

#End Region ' Converger Name

#End Region ' Events

End Class ' class SOLLENIXInterface
