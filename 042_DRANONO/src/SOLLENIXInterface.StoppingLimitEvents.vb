Imports System.ComponentModel.DataAnnotations
Imports DRANONO.SOLLENIXInfoGatheringDataSource
Imports DRANONO.EventLogging
Imports SOLLENIX.Configuration
Imports DRANONO.ProgressReporting
Imports SOLLENIX.Algorithms
Imports Common.Events

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader,
               SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader,
               SOLLENIX.FrontEnd.Managed.MEvaluationFunctor

#Region "Event Handling/Plumbing"

#Region " ChangedConvergerName "

    ''' <summary>
    ''' Raised when the value of the <see cref="ConvergerName"/> property
    ''' changes.
    ''' </summary>
    Public Event ChangedConvergerName As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' Raised when an attempt to change the value of the
    ''' <see cref="ConvergerName"/> property fails.
    ''' </summary>
    Public Event ChangeConvergerNameCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

#End Region ' ConvergerName

#Region " ChangingMaxEvaluations "

    ''' <summary>
    ''' Raised after instance values have been validated as changing
    ''' and before the instance changes a value.  This allows canceling of
    ''' the value change.
    ''' </summary>
    Public Event ChangingMaxEvaluations As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised immediately (or as soon as is reasonably possible) after a
    ''' <see cref="MaxEvaluations"/> value has changed, regardless of
    ''' validity.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' The event args itemized property <see cref="ItemizedPropType.Old"/>
    ''' is the value prior to the value change and the property
    ''' <see cref="ItemizedPropType.New"/> is the value to which the value
    ''' changed regardless of validity.
    ''' </para>
    ''' </remarks>
    Public Event AfterChangingMaxEvaluations As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised after a <see cref="MaxEvaluations"/> value has changed and
    ''' the new value passed validation.
    ''' </summary>
    Public Event ChangedMaxEvaluations As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised after an attempt to change the value of the
    ''' <see cref="MaxEvaluations"/> property fails.
    ''' </summary>
    Public Event ChangeMaxEvaluationsCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInteger))

#End Region ' MaxEvaluations

#Region " ChangingMaxGenerations "

    ''' <summary>
    ''' Raised after instance values have been validated as changing
    ''' and before the instance changes a value.  This allows canceling of
    ''' the value change.
    ''' </summary>
    Public Event ChangingMaxGenerations As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised immediately (or as soon as is reasonably possible) after a
    ''' <see cref="MaxGenerations"/> value has changed, regardless of
    ''' validity.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' The event args itemized property <see cref="ItemizedPropType.Old"/>
    ''' is the value prior to the value change and the property
    ''' <see cref="ItemizedPropType.New"/> is the value to which the value
    ''' changed regardless of validity.
    ''' </para>
    ''' </remarks>
    Public Event AfterChangingMaxGenerations As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised after a <see cref="MaxGenerations"/> value has changed and
    ''' the new value passed validation.
    ''' </summary>
    Public Event ChangedMaxGenerations As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInteger))

    ''' <summary>
    ''' Raised after an attempt to change the value of the
    ''' <see cref="MaxGenerations"/> property fails.
    ''' </summary>
    Public Event ChangeMaxGenerationsCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInteger))

#End Region ' MaxGenerations

#Region " ChangingMaxTime "

    ''' <summary>
    ''' Raised after instance values have been validated as changing
    ''' and before the instance changes a value.  This allows canceling of
    ''' the value change.
    ''' </summary>
    Public Event ChangingMaxTime As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Raised immediately (or as soon as is reasonably possible) after a
    ''' <see cref="MaxTime"/> value has changed, regardless of
    ''' validity.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' The event args itemized property <see cref="ItemizedPropType.Old"/>
    ''' is the value prior to the value change and the property
    ''' <see cref="ItemizedPropType.New"/> is the value to which the value
    ''' changed regardless of validity.
    ''' </para>
    ''' </remarks>
    Public Event AfterChangingMaxTime As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Raised after a <see cref="MaxTime"/> value has changed and
    ''' the new value passed validation.
    ''' </summary>
    Public Event ChangedMaxTime As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of Double))

#End Region ' MaxTime

#End Region ' Event Handling/Plumbing

End Class
