' Declares the events an Evaluator exposes around removing direct assemblies, changing a direct
' assembly mapping, and adding or removing direct evaluator parameters. Every handler takes the
' Evaluator as a typed sender plus an argument object specific to that kind of change.
Imports System.ComponentModel.DataAnnotations
Imports System.Numerics
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Events
Imports Common.Util
Imports Common.ValueExpressionSet


Partial Public MustInherit Class Evaluator
    Inherits Common.Entities.Entity
    ''' <summary>
    ''' Removal events use String-typed list arguments, so the removed entries are reported as
    ''' strings.
    ''' </summary>
    Public Event RemovedDirectAssembly As EventHandler(Of Evaluator, ModifiedListWithUndoEventArgs(Of String))

    Public Event RemoveDirectAssemblyCanceled As EventHandler(Of Evaluator, ModifyListCanceledEventArgs(Of String))

    ''' <summary>
    ''' All four mapping events share the ResponseFunction and String type pair, so one handler
    ''' signature pattern fits the whole change sequence.
    ''' </summary>
    Public Event ChangingDirectAssemblyMapping As EventHandler(Of Evaluator, ModifyingDependentValueEventArgs(Of ResponseFunction, String))

    Public Event AfterChangingDirectAssemblyMapping As EventHandler(Of Evaluator, ModifyingDependentValueEventArgs(Of ResponseFunction, String))

    Public Event ChangedDirectAssemblyMapping As EventHandler(Of Evaluator, ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String))

    Public Event ChangeDirectAssemblyMappingCanceled As EventHandler(Of Evaluator, ModifyDependentValueCanceledEventArgs(Of ResponseFunction, String))

    ''' <summary>
    ''' The changing and after-changing events share ParameterChangingEventArgs, so a single handler
    ''' method can subscribe to both.
    ''' </summary>
    Public Event AddingDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangingEventArgs)

    Public Event AfterAddingDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangingEventArgs)

    Public Event AddedDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangedEventArgs)

    Public Event AddDirectEvaluatorParameterCanceled As EventHandler(Of Evaluator, ParameterChangeCanceledEventArgs)

    ''' <summary>
    ''' Removal reuses the same argument types as addition.
    ''' </summary>
    Public Event RemovingDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangingEventArgs)

    Public Event AfterRemovingDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangingEventArgs)

    Public Event RemovedDirectEvaluatorParameter As EventHandler(Of Evaluator, ParameterChangedEventArgs)
End Class
