' Declares the change-notification events of LSCModelEvaluator for its design file name, job
' folder and copy-back folder, plus one cancellation event for its connection string. Each of the
' three properties has four String-valued events. Their argument types separate a pending change
' (ModifyingValueEventArgs), a completed change with undo arguments
' (ModifiedValueWithUndoEventArgs) and a canceled change (ModifyValueCanceledEventArgs).
Imports System.Text.Json.Serialization
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Entities
Imports Common.ProOpta
Imports Common.Util
Imports Common.Serialization
Imports Common.Time
Imports Common.Tuples
Imports TMO.Classes.TMOTypes
Imports Common.Progress
Imports TMO.Classes.TMOClasses
Imports Common.Identified
Imports Common.Reflection
Imports Common.Logging
Imports Common.Undoing
Imports TMO.Classes
Imports Common.Databinding
Imports Common.Tuples.Tuples
Imports ProjectParameters = TMO.Classes.TMOClasses.ProjectParameters
Imports ProjectResults = TMO.Classes.TMOClasses.ProjectResults
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class LSCModelEvaluator
    Inherits BasicModelEvaluator

#Region "Events"

    ''' <summary>
    ''' The connection string gets only a cancellation event here, using the same canceled-change
    ''' argument type as the properties below.
    ''' </summary>
    Public Event ChangeLSCConnectionStringCanceled As EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' Changing and AfterChanging share ModifyingValueEventArgs, so both receive the same
    ''' pending-value data; the sender is typed as LSCModelEvaluator rather than Object.
    ''' </summary>
    Public Event ChangingDesignFileName As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    Public Event AfterChangingDesignFileName As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Unlike the pending-change events, Changed uses the undo-capable argument type.
    ''' </summary>
    Public Event ChangedDesignFileName As EventHandler(Of LSCModelEvaluator, ModifiedValueWithUndoEventArgs(Of String))

    Public Event ChangeDesignFileNameCanceled As EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' This is the same four-event pattern as the design file name, applied to the job folder.
    ''' </summary>
    Public Event ChangingJobFolder As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    Public Event AfterChangingJobFolder As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    Public Event ChangedJobFolder As EventHandler(Of LSCModelEvaluator, ModifiedValueWithUndoEventArgs(Of String))

    Public Event ChangeJobFolderCanceled As EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' This is the same four-event pattern again, applied to the copy-back folder.
    ''' </summary>
    Public Event ChangingCopyBackFolder As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    Public Event AfterChangingCopyBackFolder As EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))

    Public Event ChangedCopyBackFolder As EventHandler(Of LSCModelEvaluator, ModifiedValueWithUndoEventArgs(Of String))

    Public Event ChangeCopyBackFolderCanceled As EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of String))

#End Region

End Class
