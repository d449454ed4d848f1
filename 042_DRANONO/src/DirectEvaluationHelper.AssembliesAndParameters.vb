Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing

''' <summary>
''' A helper object that manages the evaluator plug-ins.
''' </summary>
''' <remarks></remarks>
Partial Public Class DirectEvaluationHelper
	Implements ISerializable, ComponentModel.INotifyPropertyChanged



	''' <summary>
	''' Occurs just before a user wants to change the parameter to evaluate the model.
	''' Set NewMappedType to Nothing to cancel the evaluatorClass mapping for the response.
	''' </summary>
	''' <remarks></remarks>
	Public Event ChangingEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of DirectEvaluationHelper, ModifyingDependentValueEventArgs(Of ResponseFunction, Type))
	''' <summary>
	''' Occurs just after a user changes the parameter to evaluate the model.
	''' </summary>
	''' <remarks></remarks>
	Public Event AfterChangingEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of DirectEvaluationHelper, ModifyingDependentValueEventArgs(Of ResponseFunction, Type))
	''' <summary>
	''' Occurs after the parameter is changed and <see cref="RaisePropertyChanged(String)"/> is called.
	''' </summary>
	''' <remarks></remarks>
	Public Event ChangedEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of DirectEvaluationHelper, ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, Type))
	''' <summary>
	''' Ocurs when changing the parameter is canceled.  Indicates whether  by error.
	''' </summary>
	''' <remarks></remarks>
	Public Event ChangeEvaluationClassMappingCanceled As Common.Events.UtilFuncs.EventHandler(Of DirectEvaluationHelper, ModifyDependentValueCanceledEventArgs(Of ResponseFunction, Type))

	Private WithEvents myAssemblies As New ObservableBindingListWithUndo(Of String)(0, SortType.Default)
	Public ReadOnly Property Assemblies() As IListWithUndo(Of String)
		Get
			Return Me.myAssemblies
		End Get
	End Property

	''' <summary>
	''' Lists all of the possible log entries from this helper
	''' </summary>
	''' <param name="into"></param>
	''' <remarks></remarks>
	Public Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub
	''' <summary>
	''' Registers all of the log entries for this class to be used with an error Log
	''' </summary>
	''' <param name="reg"></param>
	''' <remarks></remarks>
	Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub
	''' <summary>
	''' Checks that a path is valid for each element in <see cref="Assemblies"/>.
	''' Errors go to <paramref name="errLog"/>.
	''' </summary>
	''' <param name="errLog"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function TestAllAssemblies(Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)

		' Every path is tested even after earlier ones fail, so one log gathers all the
		' problems.
		For Each s As String In Me.myAssemblies
			Me.TestAssembly(s, errLog)
		Next

		Return errLog
	End Function
	''' <summary>
	''' Tests a particular file path that it pointes to a valid assembly.
	''' Errors go to <paramref name="errLog"/>.
	''' </summary>
	''' <param name="assm"></param>
	''' <param name="errLog"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function TestAssembly(ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		Dim path As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(assm)
		' A missing file logs entry 1 and stops before any load is tried.
		If Not IO.File.Exists(path) Then
			LOGENTMGR.AddEntryIf(ERRS.ASSM_NO_EXIST, errLog, DRANONODriver.LogEntryRegistry, path)
			Return errLog
		End If
		' The cache is keyed by the path as given, while the existence check uses the path
		' with environment variables resolved.
		Dim types As IReadOnlyKeyedCollection(Of String, Type) = EvaluatorTypes(assm)
		Try
			' An empty or missing cache entry causes one reload from the file. Entry 2 is
			' logged only if the reload also finds no evaluators.
			If types Is Nothing OrElse types.Count = 0 Then types = ReloadEvaluatorClasses(assm)
			If types Is Nothing OrElse types.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.ASSM_NO_CLASSES, errLog, DRANONODriver.LogEntryRegistry, path)
		Catch ex As Exception
			' Load failures are logged as entry 3 with the exception type and full message,
			' and are not rethrown.
			LOGENTMGR.AddEntryIf(ERRS.ASSM_LOAD_ERROR, errLog, DRANONODriver.LogEntryRegistry, path, ex.GetType().FullName, _
			 ex.ExtractFullMessage)
		End Try
		Return errLog
	End Function
	''' <summary>
	''' Checks that at least one assembly path has been given.
	''' </summary>
	''' <param name="errLog"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function TestHasAssemblies(Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		' An empty list is logged as entry 0. Paths are not checked here.
		If Me.myAssemblies.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_ASSMS, errLog, DRANONODriver.LogEntryRegistry)
		Return errLog
	End Function

#Region "Evaluator Params"

	''' <summary>
	''' Gets a set of parameters to send to an evaluator of the given type.
	''' </summary>
	''' <param name="ofEvalType"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property Parameters(ByVal ofEvalType As Type) As IReadOnlyDictionary(Of String, [String])
		Get
			' A Nothing type gets the shared empty set instead of an exception.
			If ofEvalType Is Nothing Then Return EMPTY_PARAMS
			Dim ret As Dictionary(Of String, [String]) = Nothing
			If Me._evalParams.TryGetValue(ofEvalType, ret) Then
				Return ret
			Else
				Return EMPTY_PARAMS
			End If
		End Get
	End Property
	''' <summary>
	''' Adds a parameter to send to the indicated evaluator type.
	''' </summary>
	''' <param name="forEvalType"></param>
	''' <param name="key"></param>
	''' <param name="value"></param>
	''' <remarks></remarks>
	Public Sub AddParameter(ByVal forEvalType As Type, ByVal key As String, ByVal value As String)
		' forEvalType.Name is read while building the description, so a Nothing type throws
		' here before any change.
		Dim pack = New UndoPack("Addition of parameter for evaluator type " + forEvalType.Name + _
		 " of assembly " + FindAssembly(forEvalType) + " with key " + key + " and value " + value + ".")
		Me.AddParameter(forEvalType, key, value, pack)
	End Sub
	''' <summary>
	''' Adds a parameter to send to the indicated evaluator type.
	''' </summary>
	''' <param name="forEvalType"></param>
	''' <param name="key"></param>
	''' <param name="value"></param>
	''' <param name="undos"></param>
	''' <remarks></remarks>
	Public Sub AddParameter(ByVal forEvalType As Type, ByVal key As String, ByVal value As String, ByVal undos As IUndoPack)
		forEvalType = ResolveType(forEvalType)
		Dim parms As Dictionary(Of String, String) = Nothing
		If Me._evalParams.TryGetValue(forEvalType, parms) Then
			Dim t As String = String.Empty
			If parms.TryGetValue(key, t) Then
				' Setting a key to the value it already has returns at once, with no events,
				' undo entry or property change.
				If t = value Then Return
			End If
		End If
		Dim assm As String = Me.FindAssembly(forEvalType)
		' Event arguments are only built when a handler is attached. Both events are raised
		' before Cancel is checked, so AfterAddingEvaluatorParameter handlers run even when an
		' earlier handler cancelled.
		If Me.AddingEvaluatorParameterEvent IsNot Nothing OrElse Me.AfterAddingEvaluatorParameterEvent IsNot Nothing Then
			Dim args = New ParameterChangingEventArgs(assm, forEvalType, key, value)
			RaiseEvent AddingEvaluatorParameter(Me, args)
			RaiseEvent AfterAddingEvaluatorParameter(Me, args)
			If args.Cancel Then
				RaiseEvent AddEvaluatorParameterCanceled(Me, New ParameterChangeCanceledEventArgs(args))
				Return
			End If
		End If
		Try
			If parms Is Nothing Then
				parms = New Dictionary(Of String, String)()
				Me._evalParams.Add(forEvalType, parms)
			ElseIf parms.ContainsKey(key) Then
				' An existing key is removed through RemoveParameter so the old value is
				' recorded in the same undo pack before the new value replaces it.
				Me.RemoveParameter(forEvalType, key, undos)

				' The dictionary is looked up again and recreated if absent, so the new value
				' always goes into the one held in _evalParams after the removal.
				If Not Me._evalParams.TryGetValue(forEvalType, parms) Then
					parms = New Dictionary(Of String, String)()
					Me._evalParams.Add(forEvalType, parms)
				End If
			End If
			parms.Add(key, value)
			Dim orig As Object() = {forEvalType, key}
			Dim [next] As Object() = {forEvalType, key, value}
			' Undoing calls the remove method with (type, key), and redoing calls the add
			' method with (type, key, value), so the pack can replay this addition in both
			' directions.
			undos.Add(New UndoableComplimentaryMethodCall(Me, REMOVE_PARAM_METH, ADD_PARAM_METH, orig, [next]))
			RaiseEvent AddedEvaluatorParameter(Me, New ParameterChangedEventArgs(assm, forEvalType, key, value, undos))
		Catch ex As Exception
			If Me.AddEvaluatorParameterCanceledEvent IsNot Nothing Then
				Dim cancelArgs As New ParameterChangeCanceledEventArgs(assm, forEvalType, key, value)
				cancelArgs.CancelWithReason(ex.ExtractFullMessage, LogCategories.Error)
				RaiseEvent AddEvaluatorParameterCanceled(Me, cancelArgs)
			End If
			Return
		End Try
		' Reached only on a successful addition; cancelled, failed or unchanged additions
		' raise no PropertyChanged.
		Me.RaisePropertyChanged("Parameters")
	End Sub
	''' <summary>
	''' Clears all of the parameters of the given evaluator type.
	''' </summary>
	''' <param name="forEvalType"></param>
	''' <remarks></remarks>
	Public Sub ClearParameters(ByVal forEvalType As Type)
		Dim pack = New UndoPack("Clearing of all parameters for evaluator type " + forEvalType.Name + _
		 " of assembly " + FindAssembly(forEvalType) + ".")
		Me.ClearParameters(forEvalType, pack)
	End Sub
	''' <summary>
	''' Clears all of the parameters of the given evaluator type.
	''' </summary>
	''' <param name="forEvalType"></param>
	''' <remarks></remarks>
	Public Sub ClearParameters(ByVal forEvalType As Type, ByVal undos As IUndoPack)
		' An unknown or Nothing type yields the shared empty set, so clearing it does nothing.
		Dim parms As IReadOnlyDictionary(Of String, String) = Me.Parameters(forEvalType)
		' The keys are copied first because RemoveParameter changes the dictionary being
		' enumerated.
		Dim keys As New List(Of String)(parms.Keys)
		For Each key As String In keys
			Me.RemoveParameter(forEvalType, key, undos)
		Next
	End Sub
	''' <summary>
	''' Removes a parameter to be sent to the given evaluator type.
	''' </summary>
	''' <param name="forEvalType"></param>
	''' <param name="key"></param>
	''' <remarks></remarks>
	Public Function RemoveParameter(ByVal forEvalType As Type, ByVal key As String) As Boolean
		Dim pack = New UndoPack("Removal of parameter for evaluator type " + forEvalType.Name + _
		 " of assembly " + FindAssembly(forEvalType) + " with key " + key + ".")
		Return Me.RemoveParameter(forEvalType, key, pack)
	End Function

#End Region


End Class
