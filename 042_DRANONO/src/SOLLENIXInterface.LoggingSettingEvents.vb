Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel.DataAnnotations

Imports BayesianAlgo_NS
Imports Common
Imports Common.Collections
Imports Common.Curves
Imports Common.Exceptions
Imports Common.Events
Imports Common.FileIO
Imports Common.Fitness
Imports Common.Identification
Imports Common.Mathematics

Imports Common.OrderedPairs
Imports Common.OrderedPairs.Utilities
Imports Common.Serialization
Imports Common.Structures
Imports Common.Undoing
Imports Common.Utilities


Partial Public MustInherit Class SOLLENIXInterface
	Inherits SolverInterface

#Region "Error Handling Events"

	''' <summary>
	''' Occurs when a change of the <see cref="CurrentLoggingLevel"/> is cancelled
	''' due to some problem, error, or user decision.
	''' </summary>
	Public Event ChangeLoggingLevelCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

	''' <summary>
	''' Occurs before the <see cref="LogFilename"/> is changed if it isn't cancelled.
	''' </summary>
	Public Event ChangingLogFilename As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' Occurs after the <see cref="LogFilename"/> is changed before any
	''' undo action is taken.
	''' </summary>
	Public Event AfterChangingLogFilename As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' Occurs when the property was successfully changed and any
	''' undo action has taken place.
	''' </summary>
	Public Event ChangedLogFilename As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

	''' <summary>
	''' Occurs before the <see cref="LogFilename"/> is change if it is cancelled
	''' due to some problem, error, or user decision.
	''' </summary>
	Public Event ChangeLogFilenameCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

	''' <summary>
	''' Occurs before the <see cref="LogBehavior"/> is changed if it isn't cancelled.
	''' </summary>
	Public Event ChangingLogBehavior As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' Occurs after the <see cref="LogBehavior"/> is changed before any
	''' undo action is taken.
	''' </summary>
	Public Event AfterChangingLogBehavior As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' Occurs when the <see cref="LogBehavior"/> was successfully changed
	''' and any undo action has taken place.
	''' </summary>
	Public Event ChangedLogBehavior As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

	''' <summary>
	''' Occurs before the <see cref="LogBehavior"/> is change if it is cancelled
	''' due to some problem, error, or user decision.
	''' </summary>
	Public Event ChangeLogBehaviorCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

	''' <summary>
	''' Occurs before the <see cref="PrintEachPop"/> is changed if it isn't cancelled.
	''' </summary>
	Public Event ChangingPrintEachPop As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Occurs after the <see cref="PrintEachPop"/> is changed before any
	''' undo action is taken.
	''' </summary>
	Public Event AfterChangingPrintEachPop As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Occurs when the <see cref="PrintEachPop"/> was successfully changed
	''' and any undo action has taken place.
	''' </summary>
	Public Event ChangedPrintEachPop As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' Occurs before the <see cref="PrintEachPop"/> is change if it is cancelled
	''' due to some problem, error, or user decision.
	''' </summary>
	Public Event ChangePrintEachPopCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of Boolean))


	''' <summary>
	''' Occurs before <see cref="StoreDiscards"/> is changed if it isn't cancelled.
	''' </summary>
	Public Event ChangingStoreDiscards As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Boolean))

#End Region

End Class
