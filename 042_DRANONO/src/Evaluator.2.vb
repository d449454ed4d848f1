#Region "Imports statements"

Imports DRANONO.Common.Entities
Imports DRANONO.Common.Events
Imports System.ComponentModel.DataAnnotations
Imports System.Diagnostics

#End Region

Partial Public MustInherit Class Evaluator
  Inherits Entity


#Region "Events"

  ''' <summary>
  ''' Event triggered when the IndirectFileDirectory is modified
  ''' </summary>
  Public Event ChangedIndirectFileDirectory As UtilFuncs.EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing the IndirectFileDirectory
  ''' </summary>
  Public Event ChangingIndirectFileDirectory As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when after Changing the IndirectFileDirectory
  ''' </summary>
  Public Event AfterChangingIndirectFileDirectory As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing IndirectFileDirectory is canceled.
  ''' </summary>
  Public Event ChangeIndirectFileDirectoryCanceled As UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when changing IndirectParameterFilePattern is canceled.
  ''' </summary>
  Public Event ChangeIndirectParameterFilePatternCanceled As UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when the IndirectResultFilePattern is modified
  ''' </summary>
  Public Event ChangedIndirectResultFilePattern As UtilFuncs.EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of String))


  ''' <summary>
  ''' Event triggered when changing the IndirectResultFilePattern
  ''' </summary>
  Public Event ChangingIndirectResultFilePattern As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when after changing the IndirectResultFilePattern
  ''' </summary>
  Public Event AfterChangingIndirectResultFilePattern As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when changing IndirectResultFilePattern is canceled.
  ''' </summary>
  Public Event ChangeIndirectResultFilePatternCanceled As UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of String))

  ''' <summary>
  ''' Event triggered when the IndirectWindowStyle is modified
  ''' </summary>
  Public Event ChangedIndirectWindowStyle As UtilFuncs.EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when changing the IndirectWindowStyle
  ''' </summary>
  Public Event ChangingIndirectWindowStyle As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when after Changing the IndirectWindowStyle
  ''' </summary>
  Public Event AfterChangingIndirectWindowStyle As UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of ProcessWindowStyle))


  ''' <summary>
  ''' Event triggered when changing IndirectWindowStyle is canceled.
  ''' </summary>
  Public Event ChangeIndirectWindowStyleCanceled As UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of ProcessWindowStyle))

#End Region

End Class
