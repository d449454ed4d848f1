#Region "Imports statements"

Imports Common.Entities
Imports Common.Events
Imports System.ComponentModel.DataAnnotations
Imports System.Diagnostics

#End Region

Partial Public MustInherit Class Evaluator
  Inherits Entity


#Region "Events"

  ''' <summary>
  ''' Event triggered when the IndirectFileDirectory is modified
  ''' </summary>
  Public Event ChangedIndirectFileDirectory As EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing the IndirectFileDirectory
  ''' </summary>
  Public Event ChangingIndirectFileDirectory As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when after Changing the IndirectFileDirectory
  ''' </summary>
  Public Event AfterChangingIndirectFileDirectory As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing IndirectFileDirectory is canceled.
  ''' </summary>
  Public Event ChangeIndirectFileDirectoryCanceled As EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when changing IndirectParameterFilePattern is canceled.
  ''' </summary>
  Public Event ChangeIndirectParameterFilePatternCanceled As EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when the IndirectResultFilePattern is modified
  ''' </summary>
  Public Event ChangedIndirectResultFilePattern As EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing the IndirectResultFilePattern
  ''' </summary>
  Public Event ChangingIndirectResultFilePattern As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when after changing the IndirectResultFilePattern
  ''' </summary>
  Public Event AfterChangingIndirectResultFilePattern As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when changing IndirectResultFilePattern is canceled.
  ''' </summary>
  Public Event ChangeIndirectResultFilePatternCanceled As EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when the IndirectWindowStyle is modified
  ''' </summary>
  Public Event ChangedIndirectWindowStyle As EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when changing the IndirectWindowStyle
  ''' </summary>
  Public Event ChangingIndirectWindowStyle As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when after Changing the IndirectWindowStyle
  ''' </summary>
  Public Event AfterChangingIndirectWindowStyle As EventHandler(Of Evaluator, ModifyingValueEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when changing IndirectWindowStyle is canceled.
  ''' </summary>
  Public Event ChangeIndirectWindowStyleCanceled As EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of ProcessWindowStyle))

#End Region

End Class
