Option Strict On
Option Explicit On
Option Infer Off

Imports MDT
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Tuples
Imports Common.Undoing
Imports MELVARIA.DatesTimes
Imports MELVARIA.InputForecast
Imports MELVARIA.MarketEntities
Imports MELVARIA.Options.ParameterStudy
Imports MELVARIA.UI.Interfaces
Imports MELVARIA.UI.Validation

Namespace Global.MDT
Partial Public Class ParameterStudyConfig

#Region "Events"

  ''' <summary>
  ''' Occurs when deleting <paramref name="item"/>.
  ''' </summary>
  Public Event RemovingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))

  ''' <summary>
  ''' Occurs after removing <paramref name="item"/>.
  ''' </summary>
  Public Event AfterRemovingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))

  ''' <summary>
  ''' Occurs after deleting <paramref name="item"/>.
  ''' </summary>
  Public Event RemovedNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))

  ''' <summary>
  ''' Occurs when in the process of deleting <paramref name="item"/> and it is canceled.
  ''' </summary>
  Public Event RemoveNaturalGasGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))

  ''' <summary>
  ''' Occurs when adding <paramref name="item"/>.
  ''' </summary>
  Public Event AddingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs after adding <paramref name="item"/>.
  ''' </summary>
  Public Event AfterAddingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs after adding <paramref name="item"/>.
  ''' </summary>
  Public Event AddedWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs when in the process of adding <paramref name="item"/> and it is canceled.
  ''' </summary>
  Public Event AddWindGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs when deleting <paramref name="item"/>.
  ''' </summary>
  Public Event RemovingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs after removing <paramref name="item"/>.
  ''' </summary>
  Public Event AfterRemovingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs after deleting <paramref name="item"/>.
  ''' </summary>
  Public Event RemovedWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))

  ''' <summary>
  ''' Occurs when in the process of deleting <paramref name="item"/> and it is canceled.
  ''' </summary>
  Public Event RemoveWindGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))

#End Region

End Class
End Namespace
