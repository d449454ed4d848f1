' Holds the copy constructor and the nested types of DirectEvaluationHelper. The copy constructor
' clones the assembly list and evaluator tables, then flattens the source's resolved mappings and
' its still-pending data into a fresh ResolveData of GUID/name pairs and parameter tuples.
' AssemblyResolver hooks the current AppDomain's AssemblyResolve event and probes the hint's
' directory, then each user assembly's directory. EvaluationResponse and EvalResp gather
' per-entity responses keyed by entity. The rest are thin serializable subclasses of RENDAVAN
' types, string-keyed collections and event args for parameter changes.
Imports System.IO
Imports Common.Identified.Mapping
Imports Common.Serialization.Xml
Imports TMO.Configuration.Upgrade
Imports TMO.Configuration.Upgrade.Impl

Imports Common
Imports Common.Collections
Imports Common.Configuration
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Serialization
Imports Common.Logging
Imports Common.Structures
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports RENDAVAN
Imports RENDAVAN.DirectEvaluationHelper


Partial Public Class DirectEvaluationHelper
	Implements ISerializable
	Implements System.ComponentModel.INotifyPropertyChanged

	Public Sub New(ByVal copy As DirectEvaluationHelper)
		myAssemblies = New ObservableBindingListWithUndo(Of String)(copy.myAssemblies, SortType.Default)
		' A new Dictionary built from an existing one is a shallow copy, so the evaluator
		' instances themselves are shared between the source and the copy.
		_evalInstances = New Dictionary(Of Type, RENDAVAN.ITMODirectEvaluator)(copy._evalInstances)

		Dim c As List(Of Pair(Of Guid, String))

		' Locks the source's evaluator table while enumerating it; this only guards against
		' writers that lock the same object.
		SyncLock copy._evaluators
			_evaluators = New Dictionary(Of String, IKeyedCollection(Of String, Type))(copy._evaluators.Count)

			For Each d In copy._evaluators
				' Each type collection is rebuilt as a DelegateKeyedCollection keyed by
				' GetTypeName, so the copy can gain or lose types without touching the source's
				' collections.
				_evaluators.Add(d.Key, New DelegateKeyedCollection(Of String, Type)(Function(i) GetTypeName(i), d.Value, 0))
			Next
		End SyncLock

		' Resolved maps are not copied as live objects but flattened into pending GUID/name data,
		' so the copy starts with everything queued in ResolveData.
		_resDat = New ResolveData()

		c = New List(Of Pair(Of Guid, String))(copy._resAssemblyMap.Count)
		' The resolved entries go first and the source's own pending entries are appended after
		' them. For example, 2 resolved assembly mappings plus 1 pending pair give the copy 3
		' pending pairs.
		For Each m In copy._resAssemblyMap
			c.Add(New Pair(Of Guid, String)(m.Key.GUID, m.Value))
		Next
		If copy._resDat IsNot Nothing AndAlso copy._resDat.AssmMap2Resolve IsNot Nothing Then
			c.AddRange(copy._resDat.AssmMap2Resolve)
		End If
		_resDat.AssmMap2Resolve = c

		c = New List(Of Pair(Of Guid, String))(copy._resEvalTypeMap.Count)
		For Each r In copy._resEvalTypeMap
			' Only the type's Name is kept, without its namespace, so a later match has just the
			' short name to work from.
			c.Add(New Pair(Of Guid, String)(r.Key.GUID, r.Value.Name))
		Next
		If copy._resDat IsNot Nothing AndAlso copy._resDat.EvtMap2Resolve IsNot Nothing Then
			c.AddRange(copy._resDat.EvtMap2Resolve)
		End If
		_resDat.EvtMap2Resolve = c

		' The capacity of 10 is only an initial size; the list grows as needed.
		_resDat.EvalParams2Resolve = New List(Of Common.Tuples.Tuple(Of String, String, IDictionary(Of String, String)))(10)
		For Each u In copy._evalParams
			' Each tuple holds the assembly found by FindAssembly for the type, the type name and
			' the parameter dictionary. That dictionary is the same instance the source holds, not
			' a copy.
			_resDat.EvalParams2Resolve.Add(New Common.Tuples.Tuple(Of String, String, IDictionary(Of String, String))(copy.FindAssembly(u.Key), u.Key.Name, u.Value))
		Next
		If copy._resDat IsNot Nothing AndAlso copy._resDat.EvalParams2Resolve IsNot Nothing Then
			' The source's own unresolved parameter tuples follow its resolved ones, in the same
			' order.
			For Each p In copy._resDat.EvalParams2Resolve
				_resDat.EvalParams2Resolve.Add(p)
			Next
		End If
	End Sub

	''' <summary>
	''' Data that has been read but not yet matched to live objects: assembly mapping pairs,
	''' evaluator-type mapping pairs, and (assembly, type name, parameters) tuples.
	''' </summary>
	Private Class ResolveData
		Public AssmMap2Resolve As ICollection(Of Pair(Of Guid, String)) = Nothing
		Public EvtMap2Resolve As ICollection(Of Pair(Of Guid, String)) = Nothing
		Public EvalParams2Resolve As ICollection(Of Common.Tuples.Tuple(Of String, String, IDictionary(Of String, String))) = Nothing

		Public ReadOnly Property IsFullyResolved As Boolean
			Get
				' True only when all three pending collections are Nothing or empty.
				Return IsNullOrEmpty(AssmMap2Resolve) AndAlso
					IsNullOrEmpty(EvtMap2Resolve) AndAlso
					IsNullOrEmpty(EvalParams2Resolve)
			End Get
		End Property

		''' <summary>
		''' Returns True when nothing is pending in the given collection, whether it is Nothing or
		''' has no items; any non-empty collection gives False.
		''' </summary>
		Public Function Resolve(Of T)(ByVal col As ICollection(Of T)) As Boolean
			If col Is Nothing Then
				Return True
			Else
				If col.Count = 0 Then
					col = Nothing
					Return True
				End If
			End If

			Return False
		End Function

		Public Function Resolve() As Boolean
			' Uses And, not AndAlso, so all three checks run. The result is True only when all
			' three are empty or Nothing; for example, no parameters but one evaluator-type pair
			' gives False.
			Return Resolve(EvalParams2Resolve) And
				Resolve(EvtMap2Resolve) And
				Resolve(AssmMap2Resolve)
		End Function
	End Class


	''' <summary>
	''' Results for one entity: a response per response function, plus free-text annotations.
	''' </summary>
	Public Class EvaluationResponse
		Private _ent As Entities.IEntity
		Public ReadOnly Property Entity As Entities.IEntity
			Get
				Return _ent
			End Get
		End Property

		'''' <summary>
		'''' Assumes keys appear at most once
		'''' </summary>
		Sub MergeIn(ByVal respData As IReadOnlyDictionary(Of ResponseFunction, Response),
		 ByVal annotations As String)
			For Each kvp In respData
				' Dictionary.Add throws on a key that is already present, and pairs added earlier
				' in this call stay in place. Since _resps is the dictionary handed to the
				' constructor, the caller's dictionary changes too.
				_resps.Add(kvp.Key, kvp.Value)
			Next
			' Separates annotation blocks with one blank line; merging "B" into "A" gives "A", a
			' blank line, then "B". If _annots was Nothing, the result starts with the two
			' newlines.
			_annots &= Environment.NewLine & Environment.NewLine & annotations
		End Sub

		Private _resps As Dictionary(Of ResponseFunction, Response)
		Public ReadOnly Property Responses As IReadOnlyDictionary(Of ResponseFunction, Response)
			Get
				Return _resps
			End Get
		End Property

		Private _annots As String
		Public ReadOnly Property Annotations As String
			Get
				Return _annots
			End Get
		End Property

		Sub New(ByVal ent As Entities.IEntity,
		 ByVal respData As Dictionary(Of ResponseFunction, Response),
		 ByVal annotations As String)
			_ent = ent
			' Stored by reference: Responses exposes it as read-only, but MergeIn and the original
			' caller can still change it.
			_resps = respData
			_annots = annotations
		End Sub
	End Class

	''' <summary>
	''' Evaluation responses keyed by their entity and compared with UniquelyIdentifiedComparer,
	''' plus a list of upgrade configurations injected into the evaluation.
	''' </summary>
	Public Class EvalResp
		Inherits Common.Collections.KeyedCollection(Of IEntity, EvaluationResponse)

		Protected Overrides Function GetKeyForItem(item As EvaluationResponse) As IEntity
			Return item.Entity
		End Function

		''' <summary>
		''' A capacity of 3 is only an initial size. Injections exposes this same list read-only,
		''' and only AddInjection adds to it.
		''' </summary>
		Private _injections As New List(Of SOSUpgradeConfiguration)(3)
		Public ReadOnly Property Injections As Common.Collections.IReadOnlyList(Of SOSUpgradeConfiguration)
			Get
				Return _injections
			End Get
		End Property

		Friend Sub AddInjection(ByVal injection As SOSUpgradeConfiguration)
			_injections.Add(injection)
		End Sub

		Public Sub New()
			MyBase.New(UniquelyIdentifiedComparer(Of IEntity).INSTANCE, 0)
		End Sub
	End Class


	''' <summary>
	''' Resolves assemblies the runtime cannot find on its own. It acts only between
	''' RegisterListener and UnregisterListener; registering twice attaches the handler twice.
	''' </summary>
	Private Class AssemblyResolver
		Private _helper As DirectEvaluationHelper

		Private WithEvents _appDom As AppDomain = AppDomain.CurrentDomain
		Private _assmHint As String
		Public Property Hint As String
			Get
				Return _assmHint
			End Get
			Set(value As String)
				_assmHint = value
			End Set
		End Property

		Public Sub RegisterListener()
			AddHandler _appDom.AssemblyResolve, AddressOf appDomain_AssemblyResolve
		End Sub

		Public Sub UnregisterListener()
			RemoveHandler _appDom.AssemblyResolve, AddressOf appDomain_AssemblyResolve
		End Sub

		''' <summary>
		''' Tries the .dll name before the .exe name in one directory and returns an empty string
		''' when neither file exists.
		''' </summary>
		Private Shared Function GetAssemblyPath(ByVal nameRoot As String, ByVal assmPath As String) As String
			'Try the different extensions in order until an assembly is 
			'found or all fail.
			Dim p As String = System.IO.Path.Combine(assmPath, nameRoot & ".dll")

			If System.IO.File.Exists(p) Then
				Return p
			Else
				Dim exePath As String = System.IO.Path.Combine(assmPath, nameRoot & ".exe")

				If System.IO.File.Exists(exePath) Then
					Return exePath
				Else
					Return String.Empty
				End If
			End If
		End Function

		Private Function appDomain_AssemblyResolve(sender As Object, e As ResolveEventArgs) As System.Reflection.Assembly
			'''' Try the hint first, in case it's available
			Dim commaIdx = e.Name.IndexOf(","c)
			Dim assmName = If(commaIdx < 0, e.Name, e.Name.Substring(0, commaIdx))
			' The hint may contain environment variables. Only its directory is used, so the
			' hint's file name plays no part in the probe.
			Dim assmFilePat = ResolveEnvironmentVariables(_assmHint)

			If Not String.IsNullOrEmpty(assmFilePat) Then
				Dim dirPath = System.IO.Path.GetDirectoryName(assmFilePat)

				Dim filePath = GetAssemblyPath(assmName, dirPath)

				If Not String.IsNullOrEmpty(filePath) Then
					Dim assm = _helper.LoadAssembly(filePath)

					' The loaded assembly is accepted only when its full name exactly matches the
					' request. A file with, say, a different version is loaded but rejected, and
					' the search goes on.
					If assm.FullName = e.Name Then
						Return assm
					End If
				End If
			End If

			'''' Next, try the user-defined assemblies
			For Each assmPath In _helper.myAssemblies
				' Each user assembly's directory is probed in list order, and the first exact
				' match wins.
				Dim path2 = ResolveEnvironmentVariables(assmPath)
				Dim dirPath = IO.Path.GetDirectoryName(path2)

				Dim filePath = GetAssemblyPath(assmName, dirPath)

				If Not String.IsNullOrEmpty(filePath) Then
					Dim assm = _helper.LoadAssembly(filePath)

					If assm.FullName = e.Name Then
						Return assm
					End If
				End If
			Next

			' Returning Nothing tells the runtime this handler could not resolve the name.
			Return Nothing
		End Function

		Public Sub New(ByVal helper As DirectEvaluationHelper)
			MyBase.New()

			_helper = helper

			' Sets the same domain again that the field initializer already assigned.
			_appDom = AppDomain.CurrentDomain
		End Sub
	End Class


	''' <summary>
	''' Helps track timeframe information (too many methods pass dates in - too easy to make 
	'''  mistakes)
	''' </summary>
	<Serializable()> _
	Friend Class TimeframeInformation
		Inherits RENDAVAN.TimeframeInformation

		''' <summary>
		''' Adds no state; the arguments pass straight to the base constructor.
		''' </summary>
		Public Sub New(ByVal startDate As Date,
		 ByVal numIncs As Integer,
		 ByVal timeUnits As Units)
			MyBase.New(startDate, numIncs, timeUnits)
		End Sub
	End Class

	<Serializable()> _
	Friend Class VariableValue
		Inherits RENDAVAN.VariableValue

		Public Sub New(ByVal startDate As Date,
		 ByVal endDate As Date,
		 ByVal value As Double)
			MyBase.New(startDate, endDate, value)
		End Sub

		Public Sub New(ByVal dates As DatePair, ByVal value As Double)
			MyBase.New(dates, value)
		End Sub
	End Class

	<Serializable()> _
	Friend Class SuboptionChoice
		Inherits RENDAVAN.SuboptionChoice

		Public Sub New(ByVal subOpt As String,
		 ByVal startDate As Date,
		 ByVal endDate As Date)
			' The argument order differs from the base: subOpt comes first here but last in the
			' base call.
			MyBase.New(startDate, endDate, subOpt)
		End Sub

		Public Sub New(ByVal subOpt As String, ByVal dates As DatePair)
			MyBase.New(dates, subOpt)
		End Sub
	End Class

	<Serializable()> _
	Friend Class SOSUpgradeMap
		Inherits RENDAVAN.SOSUpgradeMap

		''' <summary>
		''' Shadows, not Overrides: a call through a RENDAVAN.SOSUpgradeMap reference binds to the
		''' base member. Both read and write the same MyBase value.
		''' </summary>
		Public Shadows Property EvaluationNumber As Integer
			Get
				Return MyBase.EvaluationNumber
			End Get
			Set(value As Integer)
				MyBase.EvaluationNumber = value
			End Set
		End Property

		''' <summary>
		''' evalNum is passed through as the base EvaluationNumber, which the shadowing property
		''' above reads and writes.
		''' </summary>
		Public Sub New(ByVal sos As String,
		 ByVal tfi As RENDAVAN.TimeframeInformation,
		 optUpgrades As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap),
		 ByVal desResps As RENDAVAN.KeyedCollection(Of String, RequestedResponse),
		 ByVal modUpgs As RENDAVAN.KeyedCollection(Of String, RENDAVAN.ModelUpgradeMap),
		 ByVal echUpgs As RENDAVAN.KeyedCollection(Of String, RENDAVAN.EchelonUpgradeMap),
		 evalNum As Integer)
			MyBase.New(sos, tfi, optUpgrades, desResps, modUpgs, echUpgs, evalNum)
		End Sub
	End Class

	<Serializable()> _
	Friend Class EchelonUpgradeMap
		Inherits RENDAVAN.EchelonUpgradeMap

		Public Sub New(ByVal echelon As String,
		 ByVal tfi As RENDAVAN.TimeframeInformation,
		 ByVal desResps As RENDAVAN.KeyedCollection(Of String, RequestedResponse))
			MyBase.New(echelon, tfi, desResps)
		End Sub
	End Class

	<Serializable()> _
	Friend Class ModelUpgradeMap
		Inherits RENDAVAN.ModelUpgradeMap


		Public Sub New(ByVal model As String,
		 ByVal tfi As RENDAVAN.TimeframeInformation,
		 ByVal optUpgrades As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap),
		 ByVal desResps As RENDAVAN.KeyedCollection(Of String, RequestedResponse))
			MyBase.New(model, tfi, optUpgrades, desResps)
		End Sub
	End Class

	<Serializable()> _
	Friend Class OptionUpgradeMap
		Inherits RENDAVAN.OptionUpgradeMap


		Public Sub New(ByVal [option] As String,
			 ByVal baseSubopt As String,
			 ByVal choices As IDictionary(Of DatePair, RENDAVAN.SuboptionChoice))
			MyBase.New([option], baseSubopt, choices)
		End Sub
	End Class

	<Serializable()> _
	Friend Class VariableUpgradeMap
		Inherits RENDAVAN.VariableUpgradeMap

		Public Sub New(ByVal variable As String,
			 ByVal baseline As Double,
			 ByVal values As IDictionary(Of DatePair, RENDAVAN.VariableValue))
			MyBase.New(variable, baseline, values)
		End Sub
	End Class

	''' <summary>
	''' Raised before a parameter changes, so a handler can cancel the change with a reason. It
	''' carries the assembly, the evaluator type, the key and the proposed value.
	''' </summary>
	Public Class ParameterChangingEventArgs
		Inherits Common.Events.ReasonedCancelEventArgs

		Public ReadOnly Property Assembly As String

		Public ReadOnly Property Evaluator As Type

		Public ReadOnly Property Key As String

		Public ReadOnly Property Value As String

		Public Sub New(ByVal assm As String,
		 ByVal evaler As Type,
		 ByVal key As String,
		 ByVal value As String,
		 Optional ByVal l As Log = Nothing,
		 Optional ByVal context As String = "",
		 Optional ByVal initCanceled As Boolean = False)
			' The log, context and initial cancel state go to the base class, which holds the
			' cancel reason.
			MyBase.New(l, context, initCanceled)

			_Assembly = assm
			_Evaluator = evaler
			_Key = key
			_Value = value
		End Sub

		Public Sub New(ByVal copy As ParameterChangingEventArgs)
			MyBase.New(copy)

			_Assembly = copy.Assembly
			_Evaluator = copy.Evaluator
			_Key = copy.Key
			_Value = copy.Value
		End Sub
	End Class

	''' <summary>
	''' Raised after a parameter has changed; the optional undo pack travels with it through the
	''' base class.
	''' </summary>
	Public Class ParameterChangedEventArgs
		Inherits UndoPackEventArgs

		Public ReadOnly Property Assembly As String

		Public ReadOnly Property Evaluator As Type

		Public ReadOnly Property Key As String

		Public ReadOnly Property Value As String


		Public Sub New(ByVal assm As String,
		 ByVal evaler As Type,
		 ByVal key As String,
		 ByVal value As String,
		 Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
			MyBase.New(undos)

			_Assembly = assm
			_Evaluator = evaler
			_Key = key
			_Value = value
		End Sub

		Public Sub New(ByVal copy As ParameterChangedEventArgs)
			MyBase.New(copy)

			_Assembly = copy.Assembly
			_Evaluator = copy.Evaluator
			_Key = copy.Key
			_Value = copy.Value
		End Sub
	End Class

	Public Class ParameterChangeCanceledEventArgs
		Inherits ReasonedCancelEventArgs

		Public ReadOnly Property Assembly As String

		Public ReadOnly Property Evaluator As Type

		Public ReadOnly Property Key As String

		Public ReadOnly Property Value As String

		Public Sub New(ByVal assm As String,
		 ByVal evaler As Type,
		 ByVal key As String,
		 ByVal value As String,
		 Optional ByVal l As Log = Nothing,
		 Optional ByVal context As String = "",
		 Optional ByVal initCanceled As Boolean = False)
			MyBase.New(l, context, initCanceled)

			_Assembly = assm
			_Evaluator = evaler
			_Key = key
			_Value = value
		End Sub

		Public Sub New(ByVal copy As ParameterChangeCanceledEventArgs)
			MyBase.New(copy)

			_Assembly = copy.Assembly
			_Evaluator = copy.Evaluator
			_Key = copy.Key
			_Value = copy.Value
		End Sub

		''' <summary>
		''' Builds the canceled notice from the changing args, carrying over the base cancel data
		''' and the four parameter values.
		''' </summary>
		Public Sub New(ByVal changing As ParameterChangingEventArgs)
			MyBase.New(changing)

			_Assembly = changing.Assembly
			_Evaluator = changing.Evaluator
			_Key = changing.Key
			_Value = changing.Value
		End Sub
	End Class

	Private Enum ERRS
		NO_ASSMS

		ASSM_NO_EXIST

		ASSM_NO_CLASSES
		ASSM_LOAD_ERROR

		INVALID_RF_ASSM_MAPPING

		NO_RF_ASSM_MAPPING
		''' <summary>
		''' No class mapped to the response function
		''' </summary>
		NO_RF_CLS_MAPPING

		NON_DIRECT_EVAL_CLS_TYPE
		NO_SUITABLE_CLS_CTOR
		ABSTRACT_EVAL_CLS_TYPE
		INCORRECT_PARAM_CT
		MISSING_ASSM_FOR_MAPPING

		INVALID_EVAL_CLS_FOR_ASSM
	End Enum


	''' <summary>
	''' Each of the five keyed collections below keys its items by one string property and overrides
	''' Clone to return its own type. Clone gives an empty collection when withContents is False.
	''' </summary>
	<Serializable()> _
	Private Class ReqRespKeyedCol
		Inherits RENDAVAN.KeyedCollection(Of String, RequestedResponse)

		Protected Overrides Function GetKeyForItem(ByVal item As RequestedResponse) As String
			Return item.Name
		End Function

		Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As RENDAVAN.KeyedCollection(Of String, RequestedResponse)
			' With contents, the copy constructor takes over the items; without them, a new empty
			' ReqRespKeyedCol is returned.
			Return If(withContents, New ReqRespKeyedCol(Me), New ReqRespKeyedCol)
		End Function

		Public Sub New()
		End Sub

		Public Sub New(ByVal copy As RENDAVAN.KeyedCollection(Of String, RequestedResponse))
			MyBase.New(copy)
		End Sub
	End Class

	<Serializable()> _
	Private Class OptUpgKeyedCol
		Inherits RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap)

		Protected Overrides Function GetKeyForItem(ByVal item As RENDAVAN.OptionUpgradeMap) As String
			' Items are keyed by their Option value, so two maps for the same option share one
			' key.
			Return item.Option
		End Function

		Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap)
			Return If(withContents, New OptUpgKeyedCol(Me), New OptUpgKeyedCol)
		End Function

		Public Sub New()
		End Sub

		Public Sub New(ByVal copy As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap))
			MyBase.New(copy)
		End Sub
	End Class

	<Serializable()> _
	Private Class VarUpgKeyedCol
		Inherits RENDAVAN.KeyedCollection(Of String, RENDAVAN.VariableUpgradeMap)

		Protected Overrides Function GetKeyForItem(ByVal item As RENDAVAN.VariableUpgradeMap) As String
			' Items are keyed by their Variable name.
			Return item.Variable
		End Function

		Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As RENDAVAN.KeyedCollection(Of String, RENDAVAN.VariableUpgradeMap)
			Return If(withContents, New VarUpgKeyedCol(Me), New VarUpgKeyedCol)
		End Function

		Public Sub New()
		End Sub

		Public Sub New(ByVal copy As RENDAVAN.KeyedCollection(Of String, RENDAVAN.VariableUpgradeMap))
			MyBase.New(copy)
		End Sub
	End Class

	<Serializable()> _
	Private Class ModUpgKeyedCol
		Inherits RENDAVAN.KeyedCollection(Of String, RENDAVAN.ModelUpgradeMap)

		Protected Overrides Function GetKeyForItem(ByVal item As RENDAVAN.ModelUpgradeMap) As String
			' Items are keyed by their Model name.
			Return item.Model
		End Function

		Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As RENDAVAN.KeyedCollection(Of String, RENDAVAN.ModelUpgradeMap)
			Return If(withContents, New ModUpgKeyedCol(Me), New ModUpgKeyedCol)
		End Function

		Public Sub New()
		End Sub

		Public Sub New(ByVal copy As RENDAVAN.KeyedCollection(Of String, RENDAVAN.ModelUpgradeMap))
			MyBase.New(copy)
		End Sub
	End Class

	<Serializable()> _
	Private Class EchUpgKeyedCol
		Inherits RENDAVAN.KeyedCollection(Of String, RENDAVAN.EchelonUpgradeMap)

		Protected Overrides Function GetKeyForItem(ByVal item As RENDAVAN.EchelonUpgradeMap) As String
			' Items are keyed by their Echelon name.
			Return item.Echelon
		End Function

		Public Sub New()
		End Sub

		Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As RENDAVAN.KeyedCollection(Of String, RENDAVAN.EchelonUpgradeMap)
			Return If(withContents, New EchUpgKeyedCol(Me), New EchUpgKeyedCol)
		End Function

		Public Sub New(ByVal copy As RENDAVAN.KeyedCollection(Of String, RENDAVAN.EchelonUpgradeMap))
			MyBase.New(copy)
		End Sub
	End Class


End Class
