Imports Common.Events
Imports Common.Events.BasicFunctionality
Imports Common.Serialization
Imports Common.Undoing

Partial Public Class DirectEvaluationHelper
	Implements ISerializable, ComponentModel.INotifyPropertyChanged

	''' <summary>
	''' Event that is raised before adding one or multiple <see cref="Core.EvaluationParameter" />(s)
	''' that allows to cancel the operation, e.g. if invalid input is provided.
	''' </summary>
	Public Event AddingEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangingEventArgs)
	''' <summary>
	''' Event that is raised after adding one or multiple <see cref="Core.EvaluationParameter" />(s) but
	''' before performing any work based on this change. See <see cref="AddedEvaluatorParameter"/> if required.
	''' </summary>
	Public Event AfterAddingEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangingEventArgs)
	''' <summary>
	''' Event that is raised if a(n) <see cref="Core.EvaluationParameter" /> value has been added.
	''' </summary>
	Public Event AddedEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangedEventArgs)
	''' <summary>
	''' Event that is raised if adding a(n) <see cref="Core.EvaluationParameter" /> has been canceled for
	''' any reason (e.g. invalid input by the user)
	''' </summary>
	Public Event AddEvaluatorParameterCanceled As EventHandler(Of DirectEvaluationHelper, ParameterChangeCanceledEventArgs)
	''' <summary>
	''' Event that is raised before removing one or multiple <see cref="Core.EvaluationParameter" />(s)
	''' that allows to cancel the operation, e.g. if the parameter was still in use.
	''' </summary>
	Public Event RemovingEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangingEventArgs)
	''' <summary>
	''' Event that is raised after removing one or multiple <see cref="Core.EvaluationParameter" />(s) but
	''' before performing any work based on this change. See <see cref="RemovedEvaluatorParameter"/> if required.
	''' </summary>
	Public Event AfterRemovingEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangingEventArgs)
	''' <summary>
	''' Event that is raised if a(n) <see cref="Core.EvaluationParameter" /> value has been removed.
	''' </summary>
	Public Event RemovedEvaluatorParameter As EventHandler(Of DirectEvaluationHelper, ParameterChangedEventArgs)
	''' <summary>
	''' Event that is raised if removing a(n) <see cref="Core.EvaluationParameter" /> has been canceled for
	''' any reason (e.g. still in use)
	''' </summary>
	Public Event RemoveEvaluatorParameterCanceled As EventHandler(Of DirectEvaluationHelper, ParameterChangeCanceledEventArgs)


	''' <summary>
	''' Event that is raised before the assembly mapping is changed, to optionally cancel the operation.
	''' </summary>
	Public Event ChangingAssemblyMapping As EventHandler(Of DirectEvaluationHelper, ModifyingDependentValueEventArgs(Of ResponseFunction, String))

	''' <summary>
	''' Event that is raised after the assembly mapping has been changed (i.e. assigned to the Value.Value).
	''' </summary>
	Public Event AfterChangingAssemblyMapping As EventHandler(Of DirectEvaluationHelper, ModifyingDependentValueEventArgs(Of ResponseFunction, String))

	''' <summary>
	''' Event that is raised after the assembly mapping has been changed.
	''' </summary>
	Public Event ChangedAssemblyMapping As EventHandler(Of DirectEvaluationHelper, ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String))

	''' <summary>
	''' Event that is raised if the assembly mapping change has been cancelled.
	''' </summary>
	Public Event ChangeAssemblyMappingCanceled As EventHandler(Of DirectEvaluationHelper, ModifyDependentValueCanceledEventArgs(Of ResponseFunction, String))

End Class
