Imports System.ComponentModel
Imports System.Reflection
Imports Common.Collections
Imports Common.Entities
Imports Common.Tuples
Imports RENDAVAN
Imports Common.Util
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Events

Partial Public Class DirectEvaluationHelper
	Implements System.ComponentModel.INotifyPropertyChanged, Common.Serialization.ISerializable

	''' <summary>Removes the specified parameter from the specified evaluator type.</summary>
	''' <param name="forEvalType">Type of evaluator to remove parameter from.</param>
	''' <param name="key">Key corresponding to the parameter to remove.</param>
	Public Function RemoveParameter(ByVal forEvalType As System.Type, ByVal key As String, ByVal undos As Common.Undoing.IUndoPack) As Boolean
		Dim subDict As Common.Collections.Dictionary(Of String, String) = Nothing
		If Not _evalParams.TryGetValue(forEvalType, subDict) Then Return False
		Dim paramVal As String = Nothing
		If Not subDict.TryGetValue(key, paramVal) Then Return False
		Dim assm As String = FindAssembly(forEvalType)
		' The event args are built only when a removing event has a handler; with no such
		' handler the removal cannot be cancelled.
		If RemovingEvaluatorParameterEvent IsNot Nothing OrElse AfterRemovingEvaluatorParameterEvent IsNot Nothing Then
			Dim paramChangingArgs As New ParameterChangingEventArgs( _
			  assm, forEvalType, key, paramVal, Nothing, "", False)
			' Both the Removing and AfterRemoving handlers run before Cancel is read, so a
			' handler on either event can still veto the removal.
			RaiseEvent RemovingEvaluatorParameter(Me, paramChangingArgs)
			RaiseEvent AfterRemovingEvaluatorParameter(Me, paramChangingArgs)
			If paramChangingArgs.Cancel Then
				RaiseEvent RemoveEvaluatorParameterCanceled(Me, New ParameterChangeCanceledEventArgs(paramChangingArgs))
				Return False
			End If
		End If
		Try
			'remove parameter
			Dim UndoArgs() As Object = {forEvalType, key, paramVal}
			Dim RedoArgs() As Object = {forEvalType, key}
			' The undo is queued before the dictionary changes. If undos is Nothing this call
			' throws inside the Try, so the parameter stays, RemoveEvaluatorParameterCanceled
			' is raised with the error text if anyone listens, and False is returned.
			undos.Add(New UndoableComplimentaryMethodCall(Me, _
			  ADD_PARAM_METH, REMOVE_PARAM_METH, _
			  UndoArgs, RedoArgs, ""))
			subDict.Remove(key)
			' A type that loses its last parameter is dropped from _evalParams, so _evalParams
			' holds only types with at least one parameter. A later removal for that type
			' returns False at the first lookup.
			If subDict.Count = 0 Then _evalParams.Remove(forEvalType)
			RaiseEvent RemovedEvaluatorParameter(Me, New ParameterChangedEventArgs( _
			 assm, forEvalType, key, paramVal, undos))
		Catch ex As Exception
			If RemoveEvaluatorParameterCanceledEvent IsNot Nothing Then
				Dim paramChangingArgs As New ParameterChangeCanceledEventArgs( _
				  assm, forEvalType, key, paramVal, Nothing, "", False)
				paramChangingArgs.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
				RaiseEvent RemoveEvaluatorParameterCanceled(Me, paramChangingArgs)
			End If
			Return False
		End Try
		' Raised only after a successful removal, since every failure path returns before
		' this.
		RaisePropertyChanged("Parameters")
		Return True
	End Function

	Public ReadOnly Property EvaluatorTypes(ByVal ofAssm As String) As IReadOnlyKeyedCollection(Of String, System.Type)
		Get
			Dim subDict As Common.Collections.IKeyedCollection(Of String, System.Type) = Nothing
			' Returns Nothing when no classes are loaded for ofAssm.
			_evaluators.TryGetValue(ofAssm, subDict)
			Return subDict
		End Get
	End Property

	''' <summary>Gets or sets the name of the assembly from which the class used to 
	''' directly evaluate <paramref name="ofRF" /> should be loaded.</summary>
	''' <param name="ofRF">The <see cref="ResponseFunction" /> object for which 
	''' direct evaluations will be performed by the evaluator class to be loaded 
	''' from the assembly to get or set.</param>
	''' <value>A <see cref="String" /> containing the full path to the assembly 
	''' from which the class used to directly evaluate <paramref name="ofRF" /> should 
	''' be loaded.</value>
	''' <returns>A <see cref="String" /> containing the full path to the class used 
	''' to directly evaluate <paramref name="ofRF" />, or <c>Nothing</c> if the   
	''' assembly has not been specified for <paramref name="ofRF" />.</returns>
	Public Property Assembly(ByVal ofRF As ResponseFunction) As String
		Get
			Dim assm As String = Nothing
			_resAssemblyMap.TryGetValue(ofRF, assm)
			Return assm
		End Get
		Set(ByVal value As String)
			Assembly(ofRF, Nothing) = value
		End Set
	End Property

	''' <summary>Gets or sets the name of the assembly from which the class used to 
	''' directly evaluate <paramref name="ofRF" /> should be loaded.</summary>
	''' <param name="ofRF">The <see cref="ResponseFunction" /> object for which 
	''' direct evaluations will be performed by the evaluator class to be loaded 
	''' from the assembly to get or set.</param>
	''' <param name="undos">An <see cref="IUndoPack" /> to which any changes to 
	''' this <see cref="DirectEvaluationHelper" /> will be added, and to which 
	''' and corresponding <see cref="IUndoable" /> object to revert this method's 
	''' changes will be added if setting the assembly is successful and an object to 
	''' contain the changes are provided.</param>
	''' <value>A <see cref="String" /> containing the full path to the assembly 
	''' from which the class used to directly evaluate <paramref name="ofRF" /> should 
	''' be loaded.</value>
	''' <returns>A <see cref="String" /> containing the full path to the class used 
	''' to directly evaluate <paramref name="ofRF" />, or <c>Nothing</c> if the   
	''' assembly has not been specified for <paramref name="ofRF" />.</returns>
	Public Property Assembly(ByVal ofRF As ResponseFunction, ByVal undos As IUndoPack) As String
		Get
			Return Assembly(ofRF)
		End Get
		Set(ByVal value As String)
			Dim oldVal As String = Assembly(ofRF)
			' Nothing and an empty string are not equal here. Setting "" on an unmapped
			' function therefore still raises the change events and records an undo, though
			' the map is unchanged.
			If oldVal Is Nothing AndAlso value Is Nothing Then Return
			If oldVal IsNot Nothing AndAlso value IsNot Nothing AndAlso oldVal = value Then Return
			Dim changingArgs As New _
			   ModifyingDependentValueEventArgs(Of ResponseFunction, String)( _
			   oldVal, value, ofRF, "Changing assembly mapped to " & ofRF.GetTypeAndIDString, False)
			RaiseEvent ChangingAssemblyMapping(Me, changingArgs)
			RaiseEvent AfterChangingAssemblyMapping(Me, changingArgs)
			If changingArgs.Cancel Then
				RaiseEvent ChangeAssemblyMappingCanceled(Me, New _
				 ModifyDependentValueCanceledEventArgs(Of ResponseFunction, String)(changingArgs))
			Else
				Dim oldStr As String = oldVal
				' "None" is used only in the undo description; the stored value stays oldVal.
				If String.IsNullOrEmpty(oldStr) Then oldStr = "None"
				Dim newStr As String = value
				If String.IsNullOrEmpty(newStr) Then newStr = "None"
				Dim undo As New UndoablePropertyChange(Me, ASSEMBLY_PROP, _
				 oldVal, value, "Change of evaluation assembly for " & ofRF.GetTypeAndIDString() & _
				 " of " & ofRF.Owner.GetTypeAndIDString() & " from """ & _
				 oldStr & """ to """ & newStr & """.", ofRF)
				' Without a caller's pack a local one is made, so the undo still reaches
				' handlers through ChangedAssemblyMapping.
				If undos Is Nothing Then undos = New UndoPack
				undos.Add(undo)
				If String.IsNullOrEmpty(value) Then
					_resAssemblyMap.Remove(ofRF)
					RemoveHandler ofRF.ChangedEvaluationMode, AddressOf respFunc_ChangedEvaluationMode
				Else
					_resAssemblyMap(ofRF) = value
					' The handler is added only when a function goes from unmapped to mapped,
					' and removed only when its mapping is cleared. Switching between two
					' assemblies keeps exactly one subscription.
					If String.IsNullOrEmpty(oldVal) Then
						AddHandler ofRF.ChangedEvaluationMode, AddressOf respFunc_ChangedEvaluationMode
					End If
				End If
				RaiseEvent ChangedAssemblyMapping(Me, New _
				 ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String)( _
				 oldVal, value, ofRF, undos))
				RaisePropertyChanged("Assembly")
			End If
		End Set
	End Property

	''' <summary>Checks all response function/assembly mappings contained by this 
	''' helper to see if the assemblies specified can be found by this helper.</summary>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add 
	''' details of any errors protecting the assembly mappings.</param>
	''' <returns>The <see cref="Log" /> to which details of any errors protecting 
	''' the assembly mappings were added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestAllAssemblyMappings(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		For Each kvp As KeyValuePair(Of ResponseFunction, String) In _resAssemblyMap
			TestAssemblyMapping(kvp.Key, kvp.Value, errLog)
		Next
		Return errLog
	End Function

	''' <summary>Checks that the given assembly is among those known to this 
	''' DirectEvaluationHelper, logging entries if not.</summary>
	''' <param name="assm">The assembly that's mapped to for respFunc.</param>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add 
	''' details of any errors protecting the assembly mappings.</param>
	''' <returns>The <see cref="Log" /> to which details of any errors protecting 
	''' the assembly mapping was added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestAssemblyMapping(ByVal respFunc As ResponseFunction, ByVal assm As String, _
	 Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		If Not myAssemblies.Contains(assm) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.AssemblyNotFound, _
			 errLog, TMODriver.LogEntryRegistry, _
			 respFunc.GetTypeAndIDString, assm)
		End If

		Return errLog
	End Function

	''' <summary>Tests the ResponseFunction specified by <paramref name="respFunc" /> 
	''' for parameters appropriate for direct evaluation by the routines known to this 
	''' DirectEvaluationHelper and logs appropriate entries if not.</summary>
	''' <param name="respFunc">The <see cref="ResponseFunction" /> to check for 
	''' appropriate mappings.</param>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add 
	''' details of any errors detected.</param>
	''' <returns>The <see cref="Log" /> to which details of any errors detected 
	''' were added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestResponseFunctionInput(ByVal respFunc As ResponseFunction, _
	   Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		Dim assm As String = Nothing
		' Checks stop at the first missing mapping, and the assembly mapping is required
		' before the evaluator class is looked at.
		If Not _resAssemblyMap.TryGetValue(respFunc, assm) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.NoEvaluationAssemblyAssigned, _
			 errLog, TMODriver.LogEntryRegistry, _
			 respFunc.GetTypeAndIDString)
			Return errLog
		End If
		Dim et As System.Type = Nothing
		If Not _resEvalTypeMap.TryGetValue(respFunc, et) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.NoEvaluatorClassAssigned, _
			 errLog, TMODriver.LogEntryRegistry, _
			 respFunc.GetTypeAndIDString)
			Return errLog
		End If
		TestAssemblyMapping(respFunc, assm, errLog)
		TestEvaluatorMapping(respFunc, et, errLog)
		Return errLog
	End Function

	''' <summary>Checks all mappings of ResponseFunction to evaluator class 
	''' type, logging entries for invalid mappings.</summary>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add 
	''' details of any errors detected.</param>
	''' <returns>The <see cref="Log" /> to which details of any errors detected 
	''' were added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestAllEvaluatorClassTypes(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		' Many functions may share one evaluator class, so each distinct type is tested once;
		' Nothing entries are skipped.
		Dim testedET As New HashSet(Of System.Type)(_resEvalTypeMap.Count)
		For Each et As System.Type In _resEvalTypeMap.Values
			If et Is Nothing Then Continue For
			If testedET.Contains(et) Then Continue For
			TestEvaluatorClassType(et, errLog)
			testedET.Add(et)
		Next
		Return errLog
	End Function

	Public Overridable Function TestEvaluatorClassType(ByVal t As System.Type, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		If t Is Nothing Then Return errLog

		If Not IsA(t, GetType(ITMODirectEvaluator), False) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.MappedEvaluatorDoesntImplementITMODirectEvaluator, _
			 errLog, TMODriver.LogEntryRegistry, _
			 t.AssemblyQualifiedName)
		End If

		Dim dc As ConstructorInfo = GetDefaultConstructor(t)
		Dim pc As ConstructorInfo = GetParameterConstructor(t)
		' Only a type with neither constructor is logged; one with just a parameter
		' constructor passes.
		If dc Is Nothing AndAlso pc Is Nothing Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.MappedEvaluatorDoesntHaveDefaultConstructor, _
			 errLog, TMODriver.LogEntryRegistry, _
			 t.AssemblyQualifiedName)
		End If

		If t.IsAbstract Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.MappedEvaluatorIsAbstract, _
			 errLog, TMODriver.LogEntryRegistry, _
			 t.AssemblyQualifiedName)
		End If
		Dim params As IReadOnlyDictionary(Of String, String) = Me(t)
		' Parameters reach an evaluator only through its parameter constructor, so with only a
		' default constructor they would be ignored. The entry carries their count, for
		' example 3 parameters on a class lacking that constructor.
		If params IsNot Nothing AndAlso params.Count > 0 AndAlso pc Is Nothing Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.MappedEvaluatorIgnoresParams, _
			 errLog, TMODriver.LogEntryRegistry, _
			 params.Count, t.AssemblyQualifiedName)
		End If

		Return errLog
	End Function

	''' <summary>Gets or sets the class type from the named assembly used to 
	''' directly evaluate <paramref name="ofRF" />.</summary>
	''' <param name="ofRF">The <see cref="ResponseFunction" /> object for which 
	''' direct evaluations are performed by the evaluator to get or set.</param>
	''' <value>A <see cref="System.Type" /> corresponding to the class that should 
	''' be used to directly evaluate <paramref name="ofRF" />, or <c>Nothing</c> if the   
	''' evaluator type has not been specified for <paramref name="ofRF" />.</value>
	''' <returns>The <see cref="System.Type" /> used to directly evaluate 
	''' <paramref name="ofRF" /></returns>
	Public Property Evaluator(ByVal ofRF As ResponseFunction) As System.Type
		Get
			Dim evalType As System.Type = Nothing
			_resEvalTypeMap.TryGetValue(ofRF, evalType)
			Return evalType
		End Get
		Set(ByVal value As System.Type)
			Evaluator(ofRF, Nothing) = value
		End Set
	End Property

	''' <summary>Gets or sets the class type from the named assembly used to 
	''' directly evaluate <paramref name="ofRF" />.</summary>
	''' <param name="ofRF">The <see cref="ResponseFunction" /> object for which 
	''' direct evaluations are performed by the evaluator to get or set.</param>
	''' <param name="undos">An <see cref="IUndoPack" /> to which any changes to 
	''' this <see cref="DirectEvaluationHelper" /> will be added, and to which 
	''' and corresponding <see cref="IUndoable" /> object to revert this method's 
	''' changes will be added if setting the assembly is successful and an object to 
	''' contain the changes are provided.</param>
	''' <value>A <see cref="System.Type" /> corresponding to the class that should 
	''' be used to directly evaluate <paramref name="ofRF" />, or <c>Nothing</c> if the   
	''' evaluator type has not been specified for <paramref name="ofRF" />.</value>
	''' <returns>The <see cref="System.Type" /> used to directly evaluate 
	''' <paramref name="ofRF" /></returns>
	Public Property Evaluator(ByVal ofRF As ResponseFunction, ByVal undos As IUndoPack) As System.Type
		Get
			Return Evaluator(ofRF)
		End Get
		Set(ByVal value As System.Type)
			Dim oldVal As System.Type = Evaluator(ofRF)
			' The value is resolved before the comparison, and the comparison is by reference.
			' A type that resolves to the one already mapped is a no-op with no events.
			value = ResolveType(value)
			If oldVal Is value Then Return
			Dim changingArgs As New _
			   ModifyingDependentValueEventArgs(Of ResponseFunction, System.Type)( _
			   oldVal, value, ofRF, "Changing assembly mapped to " & ofRF.GetTypeAndIDString, False)
			RaiseEvent ChangingEvaluationClassMapping(Me, changingArgs)
			RaiseEvent AfterChangingEvaluationClassMapping(Me, changingArgs)
			If changingArgs.Cancel Then
				RaiseEvent ChangeEvaluationClassMappingCanceled(Me, New _
				 ModifyDependentValueCanceledEventArgs(Of ResponseFunction, System.Type)(changingArgs))
			Else
				Dim oldStr As String = "None"
				If oldVal IsNot Nothing Then oldStr = oldVal.Name
				Dim newStr As String = "None"
				If value IsNot Nothing Then newStr = value.Name
				Dim undo As New UndoablePropertyChange(Me, EVALUATOR_PROP, _
				 oldVal, value, "Change of evaluation class type for " & ofRF.GetTypeAndIDString() & _
				 " of " & ofRF.Owner.GetTypeAndIDString() & " from """ & _
				 oldStr & """ to """ & newStr & """.", False, ofRF)
				If undos Is Nothing Then undos = New UndoPack
				undos.Add(undo)
				If value Is Nothing Then
					_resEvalTypeMap.Remove(ofRF)
				Else
					_resEvalTypeMap(ofRF) = value
				End If

				RaiseEvent ChangedEvaluationClassMapping(Me, _
				 New ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, System.Type)( _
				 oldVal, value, ofRF, undos))
				RaisePropertyChanged("Evaluator")
				' Caches are cleared after handlers have seen the change, so nothing cached
				' from the old class is reused.
				ClearCaches()
			End If
		End Set
	End Property

	''' <summary>Checks all mappings of ResponseFunction to assembly name, 
	''' logging entries for invalid mappings.</summary>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add 
	''' details of any errors detected.</param>
	''' <returns>The <see cref="Log" /> to which details of any errors detected 
	''' were added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestAllEvaluatorMappings(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		For Each kvp As KeyValuePair(Of ResponseFunction, String) In _resAssemblyMap
			TestAssemblyMapping(kvp.Key, kvp.Value, errLog)
		Next
		For Each kvp As KeyValuePair(Of ResponseFunction, System.Type) In _resEvalTypeMap
			TestEvaluatorMapping(kvp.Key, kvp.Value, errLog)
		Next
		Return errLog
	End Function

	''' <summary>Checks that the given class type is among those mapped to evaluate the 
	''' given ResponseFunction, returning an empty Log if so (or if <paramref name="et" />
	''' is Nothing), adding entries to the given Log if not.</summary>
	''' <param name="respFunc">The <see cref="ResponseFunction" /> that's mapped to 
	''' <paramref name="et" />.</param>
	''' <param name="et">The <see cref="System.Type" /> that evaluates 
	''' <paramref name="respFunc" />, or Nothing.</param>
	''' <param name="errLog">The <see cref="Log" />, if any, to which to add details of 
	''' any errors that may protect <paramref name="et" /> being used to directly evaluate 
	''' <paramref name="respFunc" />.</param>
	''' <returns>The <see cref="Log" /> to which details of any error protecting 
	''' <paramref name="et" /> being used to directly evaluate <paramref name="respFunc" />
	''' were added (<paramref name="errLog" /> or a newly 
	''' created <see cref="Log" /> if <paramref name="errLog" /> was Nothing).</returns>
	Public Overridable Function TestEvaluatorMapping(ByVal respFunc As ResponseFunction, ByVal et As System.Type, _
	  Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		If et Is Nothing Then Return errLog

		Dim assm As String = Nothing
		_resAssemblyMap.TryGetValue(respFunc, assm)
		' The class is only checked against the classes loaded from the function's own mapped
		' assembly. An assembly with no entry in _evaluators is logged the same way as a class
		' missing from it.
		If String.IsNullOrEmpty(assm) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.AttemptToMapEvalTypeButNoAssmMapped, _
			 errLog, TMODriver.LogEntryRegistry, _
			 respFunc.GetTypeAndIDString, et.AssemblyQualifiedName)
			Return errLog
		End If

		Dim ets As IKeyedCollection(Of String, System.Type) = Nothing
		_evaluators.TryGetValue(assm, ets)
		If ets Is Nothing OrElse Not ets.Contains(et) Then
			LOGENTMGR.AddEntryIf(Of String)(TMODriver.LogEntryKeys.AttemptToMapEvalTypeNotInAssmMapped, _
			 errLog, TMODriver.LogEntryRegistry, _
			 respFunc.GetTypeAndIDString, et.AssemblyQualifiedName, assm)
			Return errLog
		End If

		Return errLog
	End Function

	''' <summary>Performs direct evaluations using the named routines for the 
	''' indicated ResponseFunctions for events that start and end in a given SOS entry.</summary>
	''' <param name="responses">A dictionary containing collections of (key, rf) 
	''' pairs of ResponseFunctions to be evaluated, indexed by the objects to which 
	''' they apply.</param>
	''' <param name="evalNum">The 0-based index ("Eval number") of the SOS entry
	''' state where evaluations will begin.  Response functions that will start 
	''' or end in "Eval number" 1 will end in state 0 or 1 respectively.</param>
	''' <param name="upgConfig">The <see cref="SOSUpgradeConfiguration" /> through 
	''' which the start and end dates for the evaluations are determined.</param>
	''' <returns>A nested dictionary containing the results of the evaluations, 
	''' indexed by the object that owns each event (or other object through which 
	''' the event is accessible) and the evaluation key ("Eval1", "Eval2", etc.).</returns>
	''' <exception cref="ArgumentNullException">If <paramref name="responses" />
	''' is Nothing.</exception>
	''' <remarks>This routine provides no details regarding the reason a response 
	''' function may be uneligible for evaluation, or failed to evaluate.</remarks>
	Public Overridable Function Evaluate(ByVal responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)), _
	   ByVal upgConfig As SOSUpgradeConfiguration, ByVal evalNum As Integer, Optional ByVal errLog As Log = Nothing) As EvalResp

		' The upgrade map is obtained first. The entry for upgConfig is then dropped from
		' _injectionMap under _imLock, so a later call with the same configuration does not
		' reuse it. The evaluations themselves run outside the lock.
		Dim injMap As RENDAVAN.SOSUpgradeMap = GetUpgradeMap(responses, upgConfig, evalNum)
		Dim lockTaken As Boolean = False
		Try
			' Enter is inside the Try and reports through lockTaken, so Exit runs only if the
			' lock was really taken, even when Enter throws.
			_imLock.Enter(lockTaken)
			_injectionMap.Remove(upgConfig)
		Finally
			If lockTaken Then _imLock.Exit()
		End Try
		Return PerformEvaluations(responses, injMap)

	End Function

	Public Function FindAssembly(ByVal forEvalType As System.Type) As String
		' The load location of the type's own assembly is tried first. The fallback matches by
		' simple type name only, so when two loaded assemblies hold a class with the same
		' Name, the first one enumerated wins. String.Empty, not Nothing, means no match.
		Dim assm As String = forEvalType.Assembly.Location
		If myAssemblies.Contains(assm) Then Return assm

		For Each kvp As KeyValuePair(Of String, IKeyedCollection(Of String, System.Type)) In _evaluators
			If kvp.Value.ContainsKey(forEvalType.Name) Then Return kvp.Key
		Next
		Return String.Empty
	End Function

	Public Overridable Function ReloadEvaluatorClasses(ByVal assembly As String) As IKeyedCollection(Of String, System.Type)
		SyncLock _evaluators
			' The old entry is removed before the file check, so a missing file leaves the
			' assembly with no loaded classes and returns Nothing. The key stays the
			' unresolved name, while the file check and the load use the name with environment
			' variables expanded.
			_evaluators.Remove(assembly)
			Dim resolvedAssmName As String = ResolveEnvironmentVariables(assembly)
			If Not System.IO.File.Exists(resolvedAssmName) Then Return Nothing
			Dim evalClassSet As IKeyedCollection(Of String, System.Type) = LoadEvaluatorClasses(resolvedAssmName)
			_evaluators.Add(assembly, evalClassSet)
			' Cleared so the caches are not left holding results built before this reload.
			ClearCaches()
			Return evalClassSet
		End SyncLock
	End Function

	' Tell any users of this class's ResponseFunctionToEvaluatorMap Property
	' to re-call it.
	Public Sub ClearCaches()
		' Each cache is locked on its own, so the three are not cleared as one atomic step.
		SyncLock _evalerCache : _evalerCache.Clear() : End SyncLock
		SyncLock _tiCache : _tiCache.Clear() : End SyncLock
		SyncLock _desRespCache : _desRespCache.Clear() : End SyncLock
	End Sub

	Public Sub ResolveAllReferences(ByVal allRFs As IReadOnlyKeyedCollection(Of Guid, ResponseFunction), _
		Optional ByVal guidTransform As System.Converter(Of Guid, Guid) = Nothing)
		If _resDat Is Nothing Then Return
		If guidTransform Is Nothing Then guidTransform = AddressOf NullConverter

		'resolve assembly mappings
		If _resDat.AssmMap2Resolve IsNot Nothing Then
			' Resolved entries are collected and removed after the loop, since removing from
			' the collection being enumerated would break the For Each. Entries whose function
			' or class is not yet available stay for a later call.
			Dim added As New List(Of Pair(Of Guid, String))(_resDat.AssmMap2Resolve.Count)
			For Each kvp As Pair(Of Guid, String) In _resDat.AssmMap2Resolve
				Dim rf As ResponseFunction = Nothing
				Dim mappedGuid As Guid = guidTransform.Invoke(kvp.First)
				If Not allRFs.TryGetItem(mappedGuid, rf) Then Continue For
				_resAssemblyMap.Add(rf, kvp.Second)
				' Mappings read from saved data get the same ChangedEvaluationMode handler as
				' ones set through Assembly.
				AddHandler rf.ChangedEvaluationMode, AddressOf respFunc_ChangedEvaluationMode
				added.Add(kvp)
			Next
			For Each mapped As Pair(Of Guid, String) In added
				_resDat.AssmMap2Resolve.Remove(mapped)
			Next
		End If

		'resolve evaluator type mappings
		If _resDat.EvtMap2Resolve IsNot Nothing Then
			' This pass needs the assembly mappings resolved above and that assembly's classes
			' already loaded into _evaluators. The class is looked up by name only within the
			' function's mapped assembly.
			Dim added As New List(Of Pair(Of Guid, String))(_resDat.EvtMap2Resolve.Count)
			For Each kvp As Pair(Of Guid, String) In _resDat.EvtMap2Resolve
				Dim rf As ResponseFunction = Nothing
				Dim mappedGuid As Guid = guidTransform.Invoke(kvp.First)
				If Not allRFs.TryGetItem(mappedGuid, rf) Then Continue For
				Dim mappedAssm As String = Nothing
				If Not _resAssemblyMap.TryGetValue(rf, mappedAssm) Then Continue For
				Dim mappedEt As IKeyedCollection(Of String, System.Type) = Nothing
				If Not _evaluators.TryGetValue(mappedAssm, mappedEt) Then Continue For
				Dim evalType As System.Type = Nothing
				If mappedEt.TryGetItem(kvp.Second, evalType) Then
					_resEvalTypeMap.Add(rf, evalType)
					added.Add(kvp)
				End If
			Next
			For Each mapped As Pair(Of Guid, String) In added
				_resDat.EvtMap2Resolve.Remove(mapped)
			Next
		End If

		'resolve evaluator parameters
		If _resDat.EvalParams2Resolve IsNot Nothing Then
			Dim added As New List(Of Tuple(Of String, String, IDictionary(Of String, String)))(_resDat.EvalParams2Resolve.Count)
			For Each t As Tuple(Of String, String, IDictionary(Of String, String)) In _resDat.EvalParams2Resolve
				Dim evalerSet As IKeyedCollection(Of String, System.Type) = Nothing
				' Parameters are stored by assembly and class name, and apply only once that
				' assembly's classes are loaded.
				If Not _evaluators.TryGetValue(t.First, evalerSet) Then Continue For
				Dim evaler As System.Type = Nothing
				If evalerSet.TryGetItem(t.Second, evaler) Then
					_evalParams(evaler) = New  _
					   Common.Collections.Dictionary(Of String, String)(t.Third.AsReadOnlyDictionary())
					added.Add(t)
				End If
			Next
			For Each mapped As Tuple(Of String, String, IDictionary(Of String, String)) In added
				_resDat.EvalParams2Resolve.Remove(mapped)
			Next
		End If

		' Pending data is kept until Resolve reports everything done, so this method can be
		' called again after more assemblies or functions become available.
		If _resDat.Resolve() Then _resDat = Nothing
	End Sub

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Me Then Return True
		Dim other As DirectEvaluationHelper = TryCast(obj, DirectEvaluationHelper)
		Return Not other Is Nothing AndAlso Me = other
	End Function
	'ISerializable overload
	Public Overridable Overloads Function Equals(ByVal other As Object, ByVal idMap As GUIDMapManager) As Boolean
		' idMap is not used.
		Return Equals(other)
	End Function

End Class
