Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports RENDAVAN

Partial Public Class DirectEvaluationHelper
  Implements ISerializable, System.ComponentModel.INotifyPropertyChanged

#Region "Class Variables"

  ''' <summary>
  ''' These four members are found by name and parameter types when the class is first used.
  ''' Renaming those members or changing their parameter lists leaves the fields Nothing without
  ''' raising any error here.
  ''' </summary>
  Private Shared ReadOnly ASSEMBLY_PROP As PropertyInfo = GetType(DirectEvaluationHelper).GetProperty("Assembly", {GetType(ResponseFunction)})
  Private Shared ReadOnly EVALUATOR_PROP As PropertyInfo = GetType(DirectEvaluationHelper).GetProperty("Evaluator", {GetType(ResponseFunction)})
  Private Shared ReadOnly ADD_PARAM_METH As MethodInfo = GetType(DirectEvaluationHelper).GetMethod("AddParameter", {GetType(Type), GetType(String), GetType(String)})
  Private Shared ReadOnly REMOVE_PARAM_METH As MethodInfo = GetType(DirectEvaluationHelper).GetMethod("RemoveParameter", {GetType(Type), GetType(String)})
  ''' <summary>
  ''' This single instance is shared by every helper, so nothing may add entries to it.
  ''' </summary>
  Private Shared ReadOnly EMPTY_PARAMS As New Dictionary(Of String, String)
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DirectEvaluationHelper), False)
  Private Shared etLockObj As Object = New Object
  ''' <summary>
  ''' EvalTime and NumEvals are shared totals that build up across every helper instance in the
  ''' process, not per model.
  ''' </summary>
  Public Shared EvalTime As New TimeSpan(0L)
  Public Shared NumEvals As Integer = 0

#End Region

#Region "Private Variables"

  Private ReadOnly _evalParams As New Dictionary(Of Type, Dictionary(Of String, String))                                    '** Stores the parameters to use in constructing instances of direct evaluators for TMO
  Private ReadOnly _resAssemblyMap As New UIDDictionary(Of ResponseFunction, String)                                         '** Indicates the assembly to use for each response function
  Private ReadOnly _resEvalTypeMap As New UIDDictionary(Of ResponseFunction, Type)                                           '** Indicates the type of the evaluator to use for each response function
  Private ReadOnly _evalInstances As New Dictionary(Of Type, ITMODirectEvaluator)                                            '** Caches instances of known direct evaluators for efficiency
  Private ReadOnly _evaluators As New Dictionary(Of String, IKeyedCollection(Of String, Type))                               '** Stores a mapping of assembly paths to the types that are in that assembly and can be used for direct evaluation by TMO
  Private ReadOnly _evalerCache As New Dictionary(Of ITMODirectEvaluator, List(Of String))(10)
  Private ReadOnly _tiCache As New UIDDictionary(Of IUniquelyIdentified, TimeframeInformation)(20)
  Private ReadOnly _desRespCache As New UIDDictionary(Of IUniquelyIdentified, RENDAVAN.KeyedCollection(Of String, RequestedResponse))(5)
  Private ReadOnly _assmResolver As AssemblyResolver = New AssemblyResolver(Me)
  Private ReadOnly _injectionMap As New UIDDictionary(Of SOSUpgradeConfiguration, SOSUpgradeMap)(100)
  ''' <summary>
  ''' SpinLock is a structure. The field is left writable so that Enter and Exit act on the field
  ''' itself rather than on a copy, as they would for a ReadOnly field.
  ''' </summary>
  Private _imLock As New System.Threading.SpinLock

#End Region

#Region "Private Utility Functions"

  '** Find an entity in a collection matching a Name pattern
  Private Function FindEntityByTypeAndName(Of EntT As IEntity)(inCol As IEnumerable(Of EntT), byName As String, Optional tnPattern As String = Nothing, Optional throwIfNotFound As Boolean = True) As EntT
    For Each ent In inCol
      ' A Nothing pattern uses the default type-and-ID format.
      Dim tnVal = If(tnPattern Is Nothing, ent.GetTypeAndIDString(), ent.GetTypeAndIDString(tnPattern))
      If tnVal = byName Then Return ent
    Next
    ' When throwIfNotFound is False, the result is the default of EntT, which is Nothing for
    ' reference types.
    If throwIfNotFound Then Throw New ApplicationError("Unable to find entity of type " & GetType(EntT).Name & " with name " & byName & ".")
    Return Nothing
  End Function

  '** Find an entity in a collection matching a Name pattern
  Private Function FindEntityByName(Of EntT As IEntity)(inCol As IEnumerable(Of EntT), byName As String, Optional throwIfNotFound As Boolean = True) As EntT
    For Each ent In inCol
      If ent.StringID = byName Then Return ent
    Next
    If throwIfNotFound Then Throw New ApplicationError("Unable to find entity of type " & GetType(EntT).Name & " with name " & byName & ".")
    Return Nothing
  End Function


  '** Converts a dictionary whose key is of type DateRange to one whose key is a DatePair
  Private Shared Function ConvertToDIDictionary(tmoDict As IReadOnlyDictionary(Of DateRange, Double)) As IDictionary(Of DatePair, Double)
    Dim rv As New Dictionary(Of DatePair, Double)(tmoDict.Count)
    For Each kvp In tmoDict
      rv.Add(New DatePair(kvp.Key.Lower, kvp.Key.Upper), kvp.Value)
    Next kvp
    Return rv
  End Function


  '** Return the name of a Type with no concern for Generic Type parameters
  Private Shared Function GetTypeName(fromType As Type) As String
    ' For generic types Name keeps the arity suffix and drops the arguments. For example,
    ' List(Of Integer) gives "List`1".
    Return fromType.Name
  End Function

  '** Resolve a type within our set of loaded types.
  Private Function ResolveType(t As Type) As Type
    ' Nothing passes straight through.
    If t Is Nothing Then Return t

    '** First see if the exact type is loaded directly
    For Each ag In _evaluators
      For Each itm In ag.Value
        If t Is itm Then Return t
      Next itm
    Next ag

    '** Next see if "TypeEquals" thinks they are matching
    For Each ag In _evaluators
      For Each itm In ag.Value
        If TypeEquals(t, itm) Then Return itm
      Next itm
    Next ag

    ' If nothing matches, the input type comes back unchanged, not Nothing, so callers cannot
    ' use the result to tell whether the type was found.
    Return t

  End Function

  '** Determine if two types are equal despite the Loading environment
  Private Shared Function TypeEquals(t1 As Type, t2 As Type) As Boolean
    If t1 Is t2 Then Return True
    ' Reference equality fails when the same type is loaded twice in different load contexts.
    ' Matching both the GUID and the assembly-qualified name still pairs such copies.
    Return (t1.GUID.Equals(t2.GUID) AndAlso t1.AssemblyQualifiedName.Equals(t2.AssemblyQualifiedName))
  End Function

  '** Find the Default (no args and public) Constructor for a type.  Null is returned if a suitable constructor isn't found.
  Private Function GetDefaultConstructor(forType As Type) As ConstructorInfo
    Dim thisCI As ConstructorInfo
    thisCI = forType.GetConstructor(Type.EmptyTypes)
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    Return Nothing
  End Function

  '** Find a constructor that takes a dictionary of strings as its only argument
  Private Function GetParameterConstructor(forType As Type) As ConstructorInfo
    Dim thisCI As ConstructorInfo
    ' The first match wins, in this order. A type that has both an IDictionary and a Dictionary
    ' constructor is built through the IDictionary one.
    thisCI = forType.GetConstructor({GetType(System.Collections.Generic.IDictionary(Of String, String))})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    thisCI = forType.GetConstructor({GetType(System.Collections.Generic.Dictionary(Of String, String))})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    thisCI = forType.GetConstructor({GetType(Common.Collections.IReadOnlyDictionary(Of String, String))})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    thisCI = forType.GetConstructor({GetType(Common.Collections.IDictionary(Of String, String))})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    thisCI = forType.GetConstructor({GetType(Common.Collections.Dictionary(Of String, String))})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    thisCI = forType.GetConstructor({GetType(System.Collections.IDictionary)})
    If thisCI IsNot Nothing AndAlso thisCI.IsPublic Then Return thisCI
    Return Nothing
  End Function

  '** Find a Constuctor that matches a specific set of argument types.
  Private Function GetParameterConstructor(forType As Type, argTypes As Type()) As ConstructorInfo
    ' This returns Nothing when no constructor has exactly these argument types.
    Return forType.GetConstructor(argTypes)
  End Function

  '** Map out the Direct Evaluator instances to ResponseFunctions for the purposes of evaluation
  Private Function GatherResponses(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))) As Dictionary(Of ITMODirectEvaluator, List(Of String))

    '** Iterate the sets of ResponseFunctions by ID
    SyncLock _evalerCache

      '** Look to see if the cache is loaded
      If _evalerCache.Count > 0 Then Return _evalerCache

      '** Look to see if there are ANY ResponseFunctions
      If responses.Count = 0 Then Return _evalerCache

      '** Gather the direct evaluators to the response descriptors that they will supply
      Try
      For Each idItem In responses
        For Each kvp In idItem.Value

          '** Get the evaluator
          Dim de = GetEvaluator(kvp.Value)
          ' If this throws partway through, the entries already added are cleared so that the
          ' next call builds the mapping again from the start.
          If de Is Nothing Then Throw New Exception("No evaluator could be obtained for " & kvp.Value.GetTypeAndIDString() & ".")

          '** Build up the reverse mapping
          Dim evLst As List(Of String) = Nothing
          If Not _evalerCache.TryGetValue(de, evLst) Then
            evLst = New List(Of String)(5)
            _evalerCache.Add(de, evLst)
          End If
          ' One evaluator instance can serve many responses, so keys pile up under it. The same
          ' key arriving under two IDs is listed twice.
          evLst.Add(kvp.Key)
        Next kvp
      Next idItem
      Catch
        _evalerCache.Clear()
        Throw
      End Try

    End SyncLock

    ' This is the live cache dictionary, returned outside the lock, so every caller shares it.
    Return _evalerCache

  End Function

#End Region

#Region "Constructor(s)"

  Shared Sub New()
    ' The prototype numbers 0 to 12 are the message codes used when logging. The count of {n}
    ' placeholders in each message must match the length of its argument description array.
    LOGENTMGR.Prototype(ERRS.NO_ASSMS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Direct evaluator has no evaluation assemblies on record.",
      "At least one response function is marked for direct evaluation and there are no assemblies from which to extract suitable evaluation classes.  You must specify at least 1 suitable .NET assembly (typically a DLL or EXE).",
      New String() {})
    LOGENTMGR.Prototype(ERRS.ASSM_NO_EXIST) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "The assembly file ""{0}"" does not exist.",
      "An assembly file path and name have been supplied that cannot be found.  Make sure that the specified path and file exist.  Note that if there are any environment variables in the displayed path, then they failed to resolve.  At the point where this message is created, all environment variables that could be replaced have been.",
      New String() {"The path and name of the assembly."})
    LOGENTMGR.Prototype(ERRS.ASSM_NO_CLASSES) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "The assembly file ""{0}"" does not contain any classes that can be used as Evaluators.  i.e. those that implement the RENDAVAN.ITMODirectEvaluator interface.",
      "The specified assembly file has been found but does not export any types that implement the indicated interface.  Only class types that implement that interface may be considered for use as TMO direct evaluators." & Environment.NewLine & "Exported types are those that are visible outside of the supplied assembly.",
      New String() {"The path and name of the assembly."})
    LOGENTMGR.Prototype(ERRS.ASSM_LOAD_ERROR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "An attempt to load evaluator classes from assembly ""{0}"" failed with exception of type {1} reading ""{2}"".  Is the supplied assembly a .NET assembly?",
      "An exception was thrown while trying to load the code from the supplied assembly.  Only code from assemblies targeting the .NET frameworks 2.0-3.5 can be used by TMO.",
      New String() {"The path and name of the assembly.", "The type of the thrown exception.", "The full message, including inner exception message text, of the thrown exception."})
    LOGENTMGR.Prototype(ERRS.INVALID_RF_ASSM_MAPPING) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Cannot map {0} to ""{1}"" because it is not in the master list of evaluation assemblies.",
      "An attempt was made to map the supplied response function to an unrecognized assembly.  The indicated assembly is not in the master list of assemblies for the evaluator. First add the indicated assembly and then try the operation again.",
      New String() {"The type and name of the response function.", "The path and name of the assembly."})
    LOGENTMGR.Prototype(ERRS.NO_RF_ASSM_MAPPING) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "There is no direct evaluation assembly mapped to {0}.",
      "The indicated response function is marked for direct evaluation but has not yet been assigned a direct evaluation assembly.  Supply one from the master list." & Environment.NewLine & "If you receive this message, you will also have to assign an evaluation class after you assign the assembly.",
      New String() {"The type and name of the response function."})
    LOGENTMGR.Prototype(ERRS.NO_RF_CLS_MAPPING) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "There is no direct evaluation class mapped to {0}.",
      "The indicated response function is marked for direct evaluation but has not yet been assigned a direct evaluation class.  Supply one from the list of classes for the chosen assembly.",
      New String() {"The type and name of the response function."})
    LOGENTMGR.Prototype(ERRS.NON_DIRECT_EVAL_CLS_TYPE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Type ""{0}"" does not implement the RENDAVAN.ITMODirectEvaluator interface and thus cannot be used to perform direct evaluations.",
      "The type in question does not implement the required interface as stated.  Only those classes that properly implement the ITMODirectEvaluator interface can be used as direct evaluator classes.  You must either specify an alternate class or modify the code of the chosen class to implement the required interface.",
      New String() {"The assembly qualified name of the type."})
    LOGENTMGR.Prototype(ERRS.NO_SUITABLE_CLS_CTOR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Type ""{0}"" does not have a public default constructor nor one that accepts a dictionary of string-string pairs and thus cannot be used to perform direct evaluations.",
      "Every direct evaluator class type must be instantiated by TMO. As such, TMO searches for suitable constructors on the type.  First it tries to find one that takes a dictionary of strings mapped to strings ([string, string]).  If it finds such a constructor, it uses it no matter what.  Otherwise, it looks for a default (""argument-less"") constructor.  If it can't find one such constructor, then this error occurs.",
      New String() {"The assembly qualified name of the type."})
    LOGENTMGR.Prototype(ERRS.ABSTRACT_EVAL_CLS_TYPE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Type ""{0}"" is abstract and thus cannot be instantiated. Therefore it cannot be used to perform direct evaluations.",
      "Every direct evaluator class type must be instantiated by TMO. As such, they cannot be abstract.  They must be instantiable.  Either make the supplied class type instantiable or specify a different, instantiable class.",
      New String() {"The assembly qualified name of the type."})
    LOGENTMGR.Prototype(ERRS.INCORRECT_PARAM_CT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "There are {0} parameters specified to be supplied to the constructor of the direct evaluator class of type {1} but that class does not have a publicly available constructor taking a dictionary of strings to accept the parameters.  The parameters will be ignored.",
      "Parameters have been defined for a direct evaluator class that does not seem to have a constructor capable of accepting them.  This is only a warning.  You may choose to ignore it.  Otherwise, either remove the parameters or modify the class code to include a suitable constructor.",
      New String() {"The number of parameters supplied.", "The assembly qualified name of the type."})
    LOGENTMGR.Prototype(ERRS.MISSING_ASSM_FOR_MAPPING) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Cannot map {0} to evaluator class ""{1}"" because no assembly has yet been assigned to it.",
      "An attempt was made to map the supplied response function to a class prior to the specification of an assembly.  The assembly mapping must be performed first.  That is how the list of suitable classes can be known.  Please first assign an assembly and then assign a class type.",
      New String() {"The type and name of the response function.", "The assembly qualified name of the class type."})
    LOGENTMGR.Prototype(ERRS.INVALID_EVAL_CLS_FOR_ASSM) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "Cannot map {0} to ""{1}"" because it is not in the list of evaluators for assembly ""{2}"".",
      "An attempt was made to map the supplied response function to a class that is not in the list of suitable classes exported by the mapped assembly.  Only classes in the can be used.  Please choose another class or change the assembly mapping to the correct one.",
      New String() {"The type and name of the response function.", "The assembly qualified name of the class type.", "The path and name of the assembly."})
    ' This check runs after every prototype has been registered.
    LOGENTMGR.AssertEntityType(GetType(DirectEvaluationHelper))
  End Sub

  Public Sub New()
  End Sub

#End Region

#Region "Event Handlers"

  '** Handle the event of adding an assembly to TMO's usage
  Private Sub me_AddingAssembly(sender As DirectEvaluationHelper, args As ModifyingListEventArgs(Of String)) Handles Me.AddingAssembly

    '** Make sure the assembly that is to be added isn't already in the list
    If myAssemblies.Contains(args.Item) Then
      ' Cancelling here stops the duplicate before it enters myAssemblies.
      args.CancelWithReason("A direct evaluator cannot have duplicate assemblies.  An assembly with the name " & """" & args.Item & """" & " is already on record.", LogCategories.Error)
    End If

  End Sub

  '** Handle the event of adding an assembly to TMO's usage
  Private Sub me_AddedAssembly(sender As DirectEvaluationHelper, args As ModifiedListWithUndoEventArgs(Of String)) Handles Me.AddedAssembly

    '** Add the evaluator classes from this assembly so that it can be used to calculate values for response functions
    Try
      ' Any exception while reading the assembly is swallowed, so adding an assembly never fails
      ' at this point.
      ReloadEvaluatorClasses(args.Item)
    Catch ex As Exception
    End Try

  End Sub

  '** Clean up the collections specific to an assembly that is getting removed
  Private Sub me_RemovedAssembly(sender As DirectEvaluationHelper, args As ModifiedListWithUndoEventArgs(Of String)) Handles Me.RemovedAssembly

    '** Clear out parameters that were keyed to the assembly that is being removed
    Dim keyList As New List(Of Type)(_evalParams.Keys)
    For Each key In keyList
      If FindAssembly(key) = args.Item Then ClearParameters(key, args.UndoPack)
    Next key

    '** Erase the listing of Evaluator classes for the assembly
    SyncLock _evaluators
      _evaluators.Remove(args.Item)
      ' Matching response functions are gathered first, because setting Assembly alters
      ' _resAssemblyMap. That map cannot change while it is being enumerated.
      Dim mapList As New List(Of ResponseFunction)(_resAssemblyMap.Count)
      For Each kvp In _resAssemblyMap
        If kvp.Value = args.Item Then mapList.Add(kvp.Key)
      Next kvp
      For Each resFunc In mapList
        ' This reuses the removal's UndoPack, so undoing the removal also restores these
        ' mappings.
        Me.Assembly(resFunc, args.UndoPack) = Nothing
      Next resFunc
    End SyncLock

    '** Clear the caches
    ClearCaches()

  End Sub

  '** Handle the event of changing a ResponseFunction's assembly mapping
  Private Sub me_ChangedAssemblyMapping(sender As DirectEvaluationHelper, args As ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String)) Handles Me.ChangedAssemblyMapping
    ' A class mapping is only valid for classes from the mapped assembly, so any assembly change
    ' resets it. Sharing the UndoPack means one undo restores both mappings.
    Me.Evaluator(args.Dependent, args.UndoPack) = Nothing
  End Sub

  '** Handle the event of changing a ResponseFunction's assembly mapping
  Private Sub me_ChangingAssemblyMapping(sender As DirectEvaluationHelper, args As ModifyingDependentValueEventArgs(Of ResponseFunction, String)) Handles Me.ChangingAssemblyMapping
    ' Clearing a mapping (Nothing or empty) is always allowed. Only new, non-empty assemblies
    ' are tested.
    If String.IsNullOrEmpty(args.NewValue) Then Exit Sub
    Dim tst = TestAssemblyMapping(args.Dependent, args.NewValue, Nothing)
    If tst.HasErrors Then args.CancelWithReason(tst)
  End Sub

  '** Handle the event of changing a ResponseFunction's evaluator class mapping
  Private Sub me_ChangingEvaluationClassMapping(sender As DirectEvaluationHelper, args As ModifyingDependentValueEventArgs(Of ResponseFunction, System.Type)) Handles Me.ChangingEvaluationClassMapping
    ' Only a non-Nothing class is tested, so clearing the class mapping is always allowed.
    If args.NewValue Is Nothing Then Exit Sub
    Dim tst = TestEvaluatorMapping(args.Dependent, args.NewValue, Nothing)
    If tst.HasErrors Then args.CancelWithReason(tst)
  End Sub

  '** Deals with changes to evaluation mode of responses that might influence direct evaluation setup
  Private Sub respFunc_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum))
    ' This acts only when leaving Direct mode. Both mappings are cleared under the same
    ' UndoPack, so undoing the mode change brings them back together.
    If args.OldValue = ResponseFunction.EvaluationModeEnum.Direct Then
      Me.Assembly(sender, args.UndoPack) = Nothing
      Me.Evaluator(sender, args.UndoPack) = Nothing
    End If
  End Sub

#End Region

End Class
