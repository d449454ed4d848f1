Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading
Imports System.Runtime.CompilerServices
Imports TSO = TMO.SOSTechnologyOption
Imports TMT = TMO.ModelTechnologySuboption
Imports TST = TMO.SOSTechnologySuboption
Imports TMG = TMO.ModelTechnology


Imports Common
Imports Common.Collections
Imports Common.Collections.ReadOnly
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Evaluation
Imports TMO.UtilFuncs

Partial Public MustInherit Class Evaluator
    Inherits Entity

#Region "Configuration properties"

#Region "File information"

#Region "Directory"

    ''' <summary>
    ''' Resets the file directory without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetIndirectFileDirectory(ByVal toVal As String)
        myIndirectHelper.FileDirectory = toVal
    End Sub

#End Region

#Region "Parameter file name pattern"

    ''' <summary>
    ''' Resets the parameter file pattern without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetIndirectParameterFilePattern(ByVal toVal As String)
        myIndirectHelper.ParameterFilePattern = toVal
    End Sub

#End Region

#Region "Results file name pattern"

    ''' <summary>
    ''' Sets the result file name pattern for this evaluator.  It should be in the form of a printf pattern with a single integer
    ''' variable to be filled in with the unique evaluator number to allow uniqueness of file names among parallel 
    ''' evaluations.  Implementing classes may change this value to something that is unique among the file directories
    ''' being used, but they should store the given value internally and call CheckIndirectFilePath
    ''' whenever preparing to save a file using this pattern.
    ''' </summary>
    Public WriteOnly Property IndirectResultFilePattern(ByVal undos As IUndoPack) As String
    Set(ByVal fPat As String)
        ' The helper's current value is captured as the undo target, and
        ' ResetIndirectResultFilePattern writes it back on rollback. A canceled change leaves
        ' the helper untouched.
        UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.IndirectResultFilePattern),
                                                  myIndirectHelper.ResultFilePattern,
                                                  fPat,
                                                  AddressOf ResetIndirectResultFilePattern,
                                                  ChangingIndirectResultFilePatternEvent,
                                                  AfterChangingIndirectResultFilePatternEvent,
                                                  ChangedIndirectResultFilePatternEvent,
                                                  ChangeIndirectResultFilePatternCanceledEvent,
                                                  AddressOf RaisePropertyChanged,
                                                  RESULT_PAT_PROP, "Indirect Result File Pattern change",
                                                  String.Empty, undos)
    End Set
    End Property
    ''' <summary>
    ''' Performs path checks on the existing value of the indirect result file name pattern property.  It is the responsibility of implementing classes to call this method
    ''' whenever that may change.  Implementing classes may set the IndirectResultFilePattern after checking
    ''' before calling this method.
    ''' </summary>
    Public Overridable Function CheckIndirectResultFilePattern(Optional ByVal errLog As Log = Nothing) As Log
        ' This goes through the overridable Test method, so overriding
        ' TestIndirectResultFilePattern changes both the check and the test.
        Return TestIndirectResultFilePattern(IndirectResultFilePattern, errLog)
    End Function
    ''' <summary>
    ''' TestHas whether the given path is an acceptable path for the result file name pattern to use, but does neither modify the pattern nor take any
    ''' other action involmentary.
    ''' It is the responsibility of implementing classes to call this method
    ''' whenever the file directory may change.
    ''' </summary>
    Public Overridable Function TestIndirectResultFilePattern(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        Return myIndirectHelper.TestResultFilePattern(potential, errLog)
    End Function
    ''' <summary>
    ''' Resets the result file pattern without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetIndirectResultFilePattern(ByVal toVal As String)
        myIndirectHelper.ResultFilePattern = toVal
    End Sub

#End Region

#End Region

#Region "Evaluator path"

#Region "Indirect evaluator exe name"

    ''' <summary>
    ''' Gets or sets the name of the file used to execute indirect evaluations.  Implementing classes may
    ''' change this value but they should store the given value internally, call CheckIndirectEvaluationDriver
    ''' before using it.
    ''' This value need not support undo.
    ''' 
    ''' It is up to the implementing class to determine
    ''' whether the given value is able to be used to execute indirect evaluations and to abort those evaluations
    ''' with an exception.
    ''' </summary>
    Public Property IndirectEvaluationDriver As String
        Get
            Return myIndirectHelper.EvaluationDriver
        End Get
        Set(ByVal value As String)
            ' When the value is unchanged, the setter returns before any undo pack is built or
            ' any event is raised.
            If value = IndirectEvaluationDriver Then Return
            ' Property assignment takes the same undoable path as SetIndirectEvaluationDriver.
            ' It records an undo entry and raises the changing and changed events, which can
            ' cancel the change.
            Me.SetIndirectEvaluationDriver(BuildChangeUndoPack(Of String)(
                                            "indirect evaluation driver", Me, IndirectEvaluationDriver, value, Nothing), value)
        End Set
    End Property
    ''' <summary>
    ''' Sets the name of the file used to execute indirect evaluations.  Implementing classes may
    ''' change this value but they should store the given value internally, call CheckIndirectEvaluationDriver
    ''' before using it.
    ''' 
    ''' It is up to the implementing class to determine
    ''' whether the given value is able to be used to execute indirect evaluations and to abort those evaluations
    ''' with an exception.
    ''' </summary>
    Public Sub SetIndirectEvaluationDriver(ByVal undos As IUndoPack, ByVal driver As String)
        UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.IndirectEvaluationDriver),
                                                  myIndirectHelper.EvaluationDriver,
                                                  driver,
                                                  AddressOf ResetIndirectEvaluationDriver,
                                                  ChangingIndirectEvaluationDriverEvent,
                                                  AfterChangingIndirectEvaluationDriverEvent,
                                                  ChangedIndirectEvaluationDriverEvent,
                                                  ChangeIndirectEvaluationDriverCanceledEvent,
                                                  AddressOf RaisePropertyChanged,
                                                  EVAL_DRIVER_PROP, "Indirect Evaluation Driver change",
                                                  String.Empty, undos)
    End Sub
    ''' <summary>
    ''' Performs path checks on the existing value of the indirect driver file name property.  It is the responsibility of implementing classes to call this method
    ''' whenever that may change.  Implementing classes may set the IndirectEvaluationDriver after checking
    ''' before calling this method.
    ''' 
    ''' It is up to the implementing class to determine
    ''' whether the value of the IndirectEvaluationDriver is able to be used to execute indirect evaluations and to abort those evaluations
    ''' with an exception.
    ''' </summary>
    Public Overridable Function CheckIndirectEvaluationDriver(Optional ByVal errLog As Log = Nothing) As Log
        ' The current value is checked through the overridable test, so subclass rules apply
        ' to both paths.
        Return TestIndirectEvaluationDriver(IndirectEvaluationDriver, errLog)
    End Function
    ''' <summary>
    ''' TestHas whether the given path is an acceptable path for the driver to use, but does neither modify the path nor take any
    ''' other action involmentary.
    ''' It is the responsibility of implementing classes to call this method
    ''' whenever the file directory may change.
    '''
    ''' It is up to the implementing class to determine
    ''' whether the given value is able to be used to execute indirect evaluations and to abort those evaluations
    ''' with an exception.
    ''' </summary>
    Public Overridable Function TestIndirectEvaluationDriver(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        Return myIndirectHelper.TestEvaluationDriver(potential, errLog)
    End Function
    ''' <summary>
    ''' Resets the evaluation driver without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetIndirectEvaluationDriver(ByVal toVal As String)
        myIndirectHelper.EvaluationDriver = toVal
    End Sub

#End Region

#Region "Purge indirect files"

    ''' <summary>
    ''' Gets or sets the flag signifying whether files used for indirect evaluations should be purged.  Note setting this value to true 
    ''' may cause loss of files in used directories.
    ''' </summary>
    Public Property PurgeIndirectFiles As Boolean
        Get
            Return myIndirectHelper.PurgeFiles
        End Get
        Set(ByVal value As Boolean)
            ' An equal value returns early, so no undo entry or events are produced for it.
            If value = PurgeIndirectFiles Then Return
            Me.SetPurgeIndirectFiles(BuildChangeUndoPack(Of Boolean)(
                                        "purging of indirect files", Me, PurgeIndirectFiles, value, Nothing), value)
        End Set
    End Property
    ''' <summary>
    '''  Sets the flag signifying whether files used for indirect evaluations should be purged.  Note setting this value to true 
    ''' may cause loss of files in used directories.
    ''' </summary>
    Public Sub SetPurgeIndirectFiles(ByVal undos As IUndoPack, ByVal driver As Boolean)
        UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.PurgeIndirectFiles),
                                                  myIndirectHelper.PurgeFiles,
                                                  driver,
                                                  AddressOf ResetPurgeIndirectFiles,
                                                  ChangingPurgeIndirectFilesEvent,
                                                  AfterChangingPurgeIndirectFilesEvent,
                                                  ChangedPurgeIndirectFilesEvent,
                                                  ChangePurgeIndirectFilesCanceledEvent,
                                                  AddressOf RaisePropertyChanged,
                                                  PURGE_FILE_PROP, "Purge Indirect Files change",
                                                  String.Empty, undos)
    End Sub
    ''' <summary>
    ''' Performs path checks on the existing value of the purge files flag.  It is the responsibility of implementing classes to call this method
    ''' whenever that may change.  Implementing classes may set the PurgeIndirectFiles after checking
    ''' before calling this method.
    ''' </summary>
    Public Overridable Function CheckPurgeIndirectFiles(Optional ByVal errLog As Log = Nothing) As Log
        ' Same pattern as the other checks: the current flag is passed to the overridable
        ' test.
        Return TestPurgeIndirectFiles(PurgeIndirectFiles, errLog)
    End Function
    ''' <summary>
    ''' TestHas whether the new value is acceptable for this property, but does neither modify the original value nor take any
    ''' other action involmentary.
    ''' </summary>
    Public Overridable Function TestPurgeIndirectFiles(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
        Return myIndirectHelper.TestPurgeFiles(potential, errLog)
    End Function
    ''' <summary>
    ''' Resets the flag for the purge indirect files property without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetPurgeIndirectFiles(ByVal toVal As Boolean)
        myIndirectHelper.PurgeFiles = toVal
    End Sub

#End Region

#End Region

#End Region

#Region "Direct evaluation"

    ''' <summary>
    ''' Gets the list of assemblies this evaluator can draw evalutor classes from when performing direct evalutions.  Includes both 
    ''' the mapped and unmapped assemblies.  Unless specified otherwise, implementing classes should, after
    ''' using the add method for unmapped assemblies or a mapping for an assembly, call AssemblyDict.UpdateList() 
    ''' to contain both the mapped and unmapped assemblies.
    ''' 
    ''' Implementing classes should override the OnAddingAssembly or OnAddedAssembly to accept or reject assemblies without a
    ''' valid potential IEvaluator
    ''' and possibly to set the parameters.
    ''' </summary>
    Public ReadOnly Property DirectAssemblies As IListWithUndo(Of String)
        Get
            Return myDirectHelper.Assemblies
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the technology assembly in which the evaluator class used to calculate results of the given technology lies.
    ''' </summary>
    Public Property DirectAssembly(ByVal ofRF As ResponseFunction) As String
        Get
            Return myDirectHelper.Assembly(ofRF)
        End Get
        Set(ByVal value As String)
            ' The value is written straight to the helper. Any mapping events the helper
            ' raises are re-raised by the forwarding handlers below with this evaluator as
            ' sender.
            myDirectHelper.Assembly(ofRF) = value
        End Set
    End Property
    ''' <summary>
    ''' TestHas whether the value(s) for the assemblies used to perform direct ecaluations using this evaluator are correct.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAllAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAllAssemblies(errLog)
    End Function
    ''' <summary>
    ''' TestHas whether the value is correct.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAssembly(ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAssembly(assm, errLog)
    End Function
    ''' <summary>
    ''' TestHas whether there are any assemblies used to perform direct ecaluations using this evaluator are correct.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestHasAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestHasAssemblies(errLog)
    End Function
    ''' <summary>
    ''' Gets list of evaluator classes that this evaluator can use for direct evaluations and that are stored in the given assembly.
    ''' Unless specified otherwise, implementing classes should, after
    ''' using the add method for unmapped evaluator classes, call DirectEvaluatorClasses.UpdateList()
    ''' 
    ''' Implementing classes should override the OnAddingEvaluatorClass or OnAddedEvaluatorClass to accept or reject classes without a
    ''' valid potential IEvaluator.
    ''' </summary>
    Public ReadOnly Property DirectEvaluatorClasses(ByVal ofAssm As String) As IReadOnlyKeyedCollection(Of String, Type)
        Get
            Return myDirectHelper.EvaluatorTypes(ofAssm)
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the mapped value for the evaluator class to be used for direct evaluations for the given response function output.
    ''' </summary>
    Public Property DirectEvaluator(ByVal ofRF As ResponseFunction) As Type
        Get
            Return myDirectHelper.Evaluator(ofRF)
        End Get
        Set(ByVal value As Type)
            ' Same as DirectAssembly: the helper owns the change, and its class-mapping events
            ' are forwarded by the handlers below.
            myDirectHelper.Evaluator(ofRF) = value
        End Set
    End Property
    ''' <summary>
    ''' TestHas if the mappings for all evaluator in assemblies used to perforem direct evaluations by this evaluator
    ''' are correct.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAllAssemblyMappings(Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAllAssemblyMappings(errLog)
    End Function
    ''' <summary>
    ''' TestHas if all evaluator classes in assemblies that this evaluator uses to perform direct evaluation are correct.
    ''' Implementing classes should update the list of Direct evaluator classes to contain all evaluator classes in 
    ''' all mapped assemblies.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAllEvaluatorClassTypes(Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAllEvaluatorClassTypes(errLog)
    End Function
    ''' <summary>
    ''' TestHas the evaluator class type.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestEvaluatorClassType(ByVal t As Type, Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestEvaluatorClassType(t, errLog)
    End Function
    ''' <summary>
    ''' TestHas the relationship between respFunc and the assm it belongs to.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAssemblyMapping(ByVal respFunc As ResponseFunction, ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAssemblyMapping(respFunc, assm, errLog)
    End Function
    ''' <summary>
    ''' TestHas the mapping for the evaluator class used to calculate results for each response function.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAllEvaluatorMappings(Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAllAssemblyMappings(errLog)
    End Function
    ''' <summary>
    ''' TestHas the mapping for the evaluator class used to calculate results for the response function.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestEvaluatorMapping(ByVal respFunc As ResponseFunction, ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        Return myDirectHelper.TestAssemblyMapping(respFunc, assm, errLog)
    End Function
    ''' <summary>
    ''' TestHas all variables used for the given response function input for direct evaluations.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestAllResponseFunctionDirectInput(Optional ByVal errLog As Log = Nothing) As Log
        ' The validated log is handed to every per-function test, so all entries accumulate in
        ' one log that is returned at the end.
        errLog = ValidateLog(errLog)
        For Each rf As ResponseFunction In GetAllDirectResponseFunctions()
            TestResponseFunctionDirectInput(rf, errLog)
        Next
        Return errLog
    End Function
    ''' <summary>
    ''' TestHas the values of all variables and datatype mappings used for the valuator during direct valuation for the given response function.  Logs errors
    ''' via standard logging procedures.
    ''' </summary>
    Public Overridable Function TestResponseFunctionDirectInput(ByVal respFunc As ResponseFunction, Optional ByVal errLog As Log = Nothing) As Log
        errLog = ValidateLog(errLog)
        ' An unselected response function is skipped and the log is returned unchanged; this
        ' is not treated as an error.
        If Not respFunc.IsSelected Then Return errLog
        Return myDirectHelper.TestResponseFunctionInput(respFunc, errLog)
    End Function

#End Region

#Region "Behavioral stuff"

#Region "Is batch flag"

    ''' <summary>
    ''' Gets/sets whether this evaluator should perform as a batch evalutor where the evaluator drives
    ''' the values of the independetn variables.  If false, then this evaluator allows the external caller
    ''' to set these values.  
    ''' NOT CURRENTLY USED IN TMO... This value need not support undo.
    ''' </summary>
    Public Property IsBatchEvaluator As Boolean
        Get
            Return _isBatchEval
        End Get
        Set(ByVal value As Boolean)
            ' This setter has no equal-value check, so every assignment builds an undo pack
            ' and goes through SetIsBatchEvaluator. This happens even when the flag already
            ' holds the value.
            Dim ubp As New UndoPack("Change of is batch evaluator flag for " & GetTypeAndIDString() & " from " & CStr(_isBatchEval) & " to " & CStr(value))
            Me.SetIsBatchEvaluator(ubp, value)
        End Set
    End Property
    ''' <summary>
    ''' Sets whether this evaluator should perform as a batch evalutor where the evaluator drives
    ''' the values of the independetn variables.  If false, then this evaluator allows the external caller
    ''' to set these values.  
    ''' </summary>
    Public Sub SetIsBatchEvaluator(ByVal undos As IUndoPack, ByVal value As Boolean)
        UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(Me.IsBatchEvaluator), _isBatchEval, value,
                                                  ChangingIsBatchEvaluatorEvent,
                                                  AfterChangingIsBatchEvaluatorEvent,
                                                  ChangedIsBatchEvaluatorEvent,
                                                  ChangeIsBatchEvaluatorCanceledEvent,
                                                  AddressOf RaisePropertyChanged,
                                                  IS_BAT_EVAL_PROP, "Is batch evaluator change", String.Empty, undos)
    End Sub
    ''' <summary>
    ''' Performs path checks on the existing value of the is batch evaluator flag.  It is the responsibility of implementing classes to call this method
    ''' whenever that may change.
    ''' 
    ''' Prior to calling this method, implementing classes may set the IsBatchEvaluator after checking
    ''' before calling this method.
    ''' </summary>
    Public Overridable Function CheckIsBatchEvaluator(Optional ByVal errLog As Log = Nothing) As Log
        Return TestIsBatchEvaluator(_isBatchEval, errLog)
    End Function
    ''' <summary>
    ''' TestHas whether the given value is acceptable for using for the is batch evaluator flag, but does neither modify the pattern nor take any
    ''' other action involmentary.
    ''' It is the responsibility of implementing classes to call this method
    ''' whenever the file directory may change.
    ''' </summary>
    Public Overridable Function TestIsBatchEvaluator(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
        ' The base accepts any value and only validates the log. Overrides add their own
        ' rules, and CheckIsBatchEvaluator picks them up.
        Return ValidateLog(errLog)
    End Function
    ''' <summary>
    ''' Resets the is batch evaluator flag without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' Used as the reset function when implementing undo.
    ''' </summary>
    Protected Sub ResetIsBatchEvaluator(ByVal toVal As Boolean)
        _isBatchEval = toVal
    End Sub

#End Region
#End Region

#Region "Verification"

    ''' <summary>
    ''' Checks all configuration values of this evaluator and logs any problems found.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = ValidateLog(errLog)
        ' Every check runs whatever earlier ones reported, so one pass collects all problems
        ' into the same log. The base entity's verification runs last and supplies the return
        ' value.
        CheckIndirectEvaluationDriver(errLog)
        CheckIndirectFileDirectory(errLog)
        CheckIndirectParameterFilePattern(errLog)
        CheckIndirectResultFilePattern(errLog)
        CheckPurgeIndirectFiles(errLog)
        CheckIsBatchEvaluator(errLog)
        CheckTrackVisitationStatistics(errLog)
        ' CheckStringID returns an entry instead of writing to a log, so its result is added
        ' here explicitly.
        errLog.AddEntry(CheckStringID())
        TestAllAssemblies(errLog)
        TestAllAssemblyMappings(errLog)
        TestAllEvaluatorClassTypes(errLog)
        TestAllEvaluatorMappings(errLog)
        TestAllResponseFunctionDirectInput(errLog)
        Return MyBase.VerifyUsability(errLog)
    End Function

#End Region

#Region "References"

    ''' <summary>
    ''' Resolves all references held by this evaluator using the default ID resolution.
    ''' </summary>
    Public Overloads Overrides Sub ResolveAllReferences()
        ResolveAllReferences(AddressOf ResolveID)
    End Sub
    ''' <summary>
    ''' Resolves all references held by this evaluator using the given ID transform.
    ''' </summary>
    Public Overridable Overloads Sub ResolveAllReferences(ByVal guidTransform As Converter(Of Guid, Guid))
        ' Passing Nothing behaves exactly like the parameterless overload, which uses
        ' ResolveID.
        If guidTransform Is Nothing Then guidTransform = AddressOf ResolveID
        ' Base references are resolved before the helpers, and each helper receives only its
        ' own set of response functions.
        MyBase.ResolveAllReferences()
        myDirectHelper.ResolveAllReferences(GetAllDirectResponseFunctions(), guidTransform)
        myIndirectHelper.ResolveAllReferences(GetAllIndirectResponseFunctions(), guidTransform)
    End Sub

#End Region

#Region "Equality"

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim otherEval As Evaluator = TryCast(obj, Evaluator)
        ' Equality against any object goes through the = operator. Non-evaluators and Nothing
        ' give False without reaching it.
        Return otherEval IsNot Nothing AndAlso Me = otherEval
    End Function

    ''' <summary>
    ''' The base entity is compared under the same ID map before the flags and both helpers. The
    ''' first mismatch returns False.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim otherEval As Evaluator = TryCast(other, Evaluator)
        If otherEval Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return _isBatchEval = otherEval._isBatchEval AndAlso
               _trackVisStats = otherEval._trackVisStats AndAlso
               myIndirectHelper.Equals(otherEval.myIndirectHelper, idMap) AndAlso
               myDirectHelper.Equals(otherEval.myDirectHelper, idMap)
    End Function

    ''' <summary>
    ''' This mirrors the ID-map Equals but relies on the base and both helpers' NonGUIDEquals,
    ''' so identity values do not take part.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherEval As Evaluator = TryCast(other, Evaluator)
        If otherEval Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return _isBatchEval = otherEval._isBatchEval AndAlso
               _trackVisStats = otherEval._trackVisStats AndAlso
               myIndirectHelper.NonGUIDEquals(otherEval.myIndirectHelper) AndAlso
               myDirectHelper.NonGUIDEquals(otherEval.myDirectHelper)
    End Function

    ''' <summary>
    ''' The reference check makes two Nothing operands, or the same instance, equal before any
    ''' field is read. The Entity comparison runs first, so the evaluator fields are compared
    ''' only when the base data already matches.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As Evaluator, ByVal o2 As Evaluator) As Boolean
        If o1 Is o2 Then Return True
        If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then Return False
        ' This compares helpers with plain Equals, without an ID map, so it can differ from
        ' the Equals overload that takes a GUIDMapManager.
        Return o1._trackVisStats = o2._trackVisStats AndAlso
               o1._isBatchEval = o2._isBatchEval AndAlso
               o1.myIndirectHelper.Equals(o2.myIndirectHelper) AndAlso
               o1.myDirectHelper.Equals(o2.myDirectHelper)
    End Operator

    ''' <summary>
    ''' It is defined as the negation of =, so the two operators cannot disagree.
    ''' </summary>
    Public Shared Operator <>(ByVal o1 As Evaluator, ByVal o2 As Evaluator) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' The base class writes its data first, then both helpers as named children, then the two
    ''' flags. Deserialize reads the helpers back by type and the flags by these same keys.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        into.AddChild(myIndirectHelper, typeTag, "IndirectHelper", errLog)
        into.AddChild(myDirectHelper, typeTag, "DirectHelper", errLog)
        into.AddBoolean("IsBatchEvaluator", _isBatchEval)
        into.AddBoolean("TrackVisitationStats", _trackVisStats)
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal [from] As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
        Dim indirectNode As IInputArchiveNode = [from].FirstChildOfType(GetType(IndirectEvaluationHelper), False)
        ' The child is located by type, not by the "IndirectHelper" name written in Serialize,
        ' and only the first deserialized item is kept. When the node is absent, the current
        ' helper is left as it is rather than cleared.
        If indirectNode IsNot Nothing Then myIndirectHelper = indirectNode.Deserialize(Of IndirectEvaluationHelper)(typeTag, errLog).First
        Dim directNode As IInputArchiveNode = [from].FirstChildOfType(GetType(DirectEvaluationHelper), False)
        ' Because the field is declared WithEvents, assigning a new helper here moves every
        ' Handles subscription below from the old helper to the new one. Events keep being
        ' forwarded after loading. If no DirectHelper child is found, the existing helper and
        ' its subscriptions stay in place.
        If directNode IsNot Nothing Then myDirectHelper = directNode.Deserialize(Of DirectEvaluationHelper)(typeTag, errLog).First
        ' A missing "IsBatchEvaluator" entry yields False. The keys read here must stay
        ' identical to the ones written in Serialize.
        _isBatchEval = ExtractBoolean([from], "IsBatchEvaluator", False, errLog, StringID, "")
        ' This flag is assigned through the TrackVisitationStatistics property, while
        ' _isBatchEval on the previous line is written straight to the field with no undo or
        ' change events. The count maps are created or released by
        ' me_ChangedTrackVisitationStatistics, which is tied to the changed event.
        TrackVisitationStatistics = ExtractBoolean([from], "TrackVisitationStats", False, errLog, StringID, "")
        Return errLog
    End Function

#End Region

#Region "Evaluation support"

    Protected Sub RaiseEvaluationBegin(ByVal sol As SOSUpgradeConfiguration)
        ' RaiseEvent runs the handlers synchronously on the calling thread before returning.
        RaiseEvent OnEvaluationBegin(Me, sol)
    End Sub

    Protected Sub RaiseEvaluationEnd(ByVal sol As SOSUpgradeConfiguration)
        RaiseEvent OnEvaluationEnd(Me, sol)
    End Sub

    ''' <summary>
    ''' Updates the visitation statistics for the given configuration when tracking is enabled.
    ''' </summary>
    Protected Sub UpdateVisitationStats(ByVal forConfig As SOSUpgradeConfiguration)
        ' When tracking is off, the count maps may be Nothing, so this early return has to
        ' stay ahead of any update.
        If Not TrackVisitationStatistics Then Return
        ' Feasibility is computed once for the whole configuration. The same value is applied
        ' to the system-level suboptions and to every model's suboptions below.
        Dim isFeasible As Boolean = Not forConfig.HasAnyLimitViolations(True, True)
        UpdateResponseFuncVisitationStats(forConfig)
        Me.UpdateTechOptionVisitationStats(Of SOSTechnologySuboption)(forConfig.GetUpgradeMaps().Values, isFeasible)
        ' Each model configuration gets its own response-function and suboption updates. A
        ' configuration with no model configs updates only the system-level entries.
        For Each modelConfig As ModelUpgradeConfiguration In forConfig.ModelUpgradeConfigs.Values
            UpdateResponseFuncVisitationStats(modelConfig)
            Me.UpdateTechOptionVisitationStats(Of ModelTechnologySuboption)(modelConfig.GetUpgradeMaps().Values, isFeasible)
        Next
    End Sub

    Protected Function IncrementEvaluationNumber(Optional ByVal amt As Integer = 1) As Integer
        ' Interlocked.Add returns the value after adding, so concurrent evaluations each
        ' receive a distinct number. For example, with _evalNum at 4, two threads calling with
        ' amt 1 get 5 and 6 in some order. That number is what the result file pattern fills
        ' in to keep file names apart.
        Return Interlocked.Add(_evalNum, amt)
    End Function

    Protected Function IncrementEvaluationsComplete(Optional ByVal amt As Integer = 1) As Integer
        Return Interlocked.Add(_evalsComplete, amt)
    End Function

    Protected Function IncrementEvaluationsInProgress(Optional ByVal amt As Integer = 1) As Integer
        Return Interlocked.Add(_evalsInProgress, amt)
    End Function

    Protected Function DecrementEvaluationsInProgress(Optional ByVal amt As Integer = 1) As Integer
        ' This negates the amount and reuses the atomic add. For example,
        ' DecrementEvaluationsInProgress(2) with 5 in progress returns 3. Passing a negative
        ' amount increments instead.
        Return IncrementEvaluationsInProgress(-amt)
    End Function

    ''' <summary>
    ''' This exposes the helper instance itself, not a copy, so subclasses can change it without
    ''' undo.
    ''' </summary>
    Protected ReadOnly Property IndirectHelper As IndirectEvaluationHelper
        Get
            Return myIndirectHelper
        End Get
    End Property

    Protected ReadOnly Property DirectHelper As DirectEvaluationHelper
        Get
            Return myDirectHelper
        End Get
    End Property

    ''' <summary>
    ''' Resets the indirect window style without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' </summary>
    Protected Sub ResetIndirectWindowStyle(ByVal toVal As ProcessWindowStyle)
        myIndirectHelper.WindowStyle = toVal
    End Sub

    ''' <summary>
    ''' Resets the track visitation statistics flag without noting the change or checking constraints.  This method should only be used for rollback purposes.
    ''' </summary>
    Protected Sub ResetTrackVisitationStatistics(ByVal toVal As Boolean)
        _trackVisStats = toVal
    End Sub

#End Region

#Region "Direct helper event forwarding"

    Private Sub myDirectHelper_AddingAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingListEventArgs(Of String)) Handles myDirectHelper.AddingAssembly
        ' The sender is replaced with this evaluator, while the args object is passed through
        ' as is. A cancel set by a subscriber therefore reaches the helper's own args.
        RaiseEvent AddingDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_AfterAddingAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingListEventArgs(Of String)) Handles myDirectHelper.AfterAddingAssembly
        RaiseEvent AfterAddingDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_AddedAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifiedListWithUndoEventArgs(Of String)) Handles myDirectHelper.AddedAssembly
        RaiseEvent AddedDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_AddAssemblyCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myDirectHelper.AddAssemblyCanceled
        RaiseEvent AddDirectAssemblyCanceled(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangedAssemblyMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String)) Handles myDirectHelper.ChangedAssemblyMapping
        RaiseEvent ChangedDirectAssemblyMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangedEvaluationClassMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, Type)) Handles myDirectHelper.ChangedEvaluationClassMapping
        RaiseEvent ChangedDirectEvaluationClassMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangeEvaluationClassMappingCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyDependentValueCanceledEventArgs(Of ResponseFunction, Type)) Handles myDirectHelper.ChangeEvaluationClassMappingCanceled
        RaiseEvent ChangeDirectEvaluationClassMappingCanceled(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangingEvaluationClassMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingDependentValueEventArgs(Of ResponseFunction, Type)) Handles myDirectHelper.ChangingEvaluationClassMapping
        RaiseEvent ChangingDirectEvaluationClassMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_AfterChangingEvaluationClassMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingDependentValueEventArgs(Of ResponseFunction, Type)) Handles myDirectHelper.AfterChangingEvaluationClassMapping
        RaiseEvent AfterChangingDirectEvaluationClassMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangeAssemblyMappingCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyDependentValueCanceledEventArgs(Of ResponseFunction, String)) Handles myDirectHelper.ChangeAssemblyMappingCanceled
        RaiseEvent ChangeDirectAssemblyMappingCanceled(Me, args)
    End Sub

    Private Sub myDirectHelper_ChangingDirectAssemblyMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingDependentValueEventArgs(Of ResponseFunction, String)) Handles myDirectHelper.ChangingAssemblyMapping
        RaiseEvent ChangingDirectAssemblyMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_AfterChangingAssemblyMapping(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingDependentValueEventArgs(Of ResponseFunction, String)) Handles myDirectHelper.AfterChangingAssemblyMapping
        RaiseEvent AfterChangingDirectAssemblyMapping(Me, args)
    End Sub

    Private Sub myDirectHelper_RemovedAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifiedListWithUndoEventArgs(Of String)) Handles myDirectHelper.RemovedAssembly
        RaiseEvent RemovedDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_RemoveAssemblyCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myDirectHelper.RemoveAssemblyCanceled
        RaiseEvent RemoveDirectAssemblyCanceled(Me, args)
    End Sub

    Private Sub myDirectHelper_RemovingAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingListEventArgs(Of String)) Handles myDirectHelper.RemovingAssembly
        RaiseEvent RemovingDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_AfterRemovingAssembly(ByVal sender As DirectEvaluationHelper, ByVal args As ModifyingListEventArgs(Of String)) Handles myDirectHelper.AfterRemovingAssembly
        RaiseEvent AfterRemovingDirectAssembly(Me, args)
    End Sub

    Private Sub myDirectHelper_AddingEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangingEventArgs) Handles myDirectHelper.AddingEvaluatorParameter
        ' Parameter events wrap the helper's args in new evaluator-level args instead of
        ' passing them through. This differs from the assembly and mapping events above.
        RaiseEvent AddingDirectEvaluatorParameter(Me, New ParameterChangingEventArgs(args))
    End Sub

    Private Sub myDirectHelper_AfterAddingEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangingEventArgs) Handles myDirectHelper.AfterAddingEvaluatorParameter
        RaiseEvent AfterAddingDirectEvaluatorParameter(Me, New ParameterChangingEventArgs(args))
    End Sub

    Private Sub myDirectHelper_AddedEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangedEventArgs) Handles myDirectHelper.AddedEvaluatorParameter
        RaiseEvent AddedDirectEvaluatorParameter(Me, New ParameterChangedEventArgs(args))
    End Sub

    Private Sub myDirectHelper_AddEvaluatorParameterCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangeCanceledEventArgs) Handles myDirectHelper.AddEvaluatorParameterCanceled
        RaiseEvent AddDirectEvaluatorParameterCanceled(Me, New ParameterChangeCanceledEventArgs(args))
    End Sub

    Private Sub myDirectHelper_RemovingEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangingEventArgs) Handles myDirectHelper.RemovingEvaluatorParameter
        RaiseEvent RemovingDirectEvaluatorParameter(Me, New ParameterChangingEventArgs(args))
    End Sub

    Private Sub myDirectHelper_AfterRemovingEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangingEventArgs) Handles myDirectHelper.AfterRemovingEvaluatorParameter
        RaiseEvent AfterRemovingDirectEvaluatorParameter(Me, New ParameterChangingEventArgs(args))
    End Sub

    Private Sub myDirectHelper_RemovedEvaluatorParameter(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangedEventArgs) Handles myDirectHelper.RemovedEvaluatorParameter
        RaiseEvent RemovedDirectEvaluatorParameter(Me, New ParameterChangedEventArgs(args))
    End Sub

    Private Sub myDirectHelper_RemoveEvaluatorParameterCanceled(ByVal sender As DirectEvaluationHelper, ByVal args As DirectEvaluationHelper.ParameterChangeCanceledEventArgs) Handles myDirectHelper.RemoveEvaluatorParameterCanceled
        RaiseEvent RemoveDirectEvaluatorParameterCanceled(Me, New ParameterChangeCanceledEventArgs(args))
    End Sub

#End Region

#Region "Visitation statistics"

    ''' <summary>
    ''' Creates or clears the visitation count maps when the tracking flag changes.
    ''' </summary>
    Private Sub me_ChangedTrackVisitationStatistics(ByVal sender As Evaluator, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles Me.ChangedTrackVisitationStatistics
        ' The maps are created only when missing, with initial capacities of 50, 500 and 50;
        ' these are sizes only, not limits. Turning tracking off sets them to Nothing, so
        ' turning it back on always starts with empty counts.
        If args.NewValue Then
            If _subOptCtMap Is Nothing Then _subOptCtMap = New UIDDictionary(Of TechnologySuboption, Pair(Of CountAccumulator, CountAccumulator))(50)
            If _subPairOptCtMap Is Nothing Then _subPairOptCtMap = New Common.Collections.Dictionary(Of Integer, Pair(Of CountAccumulator, CountAccumulator))(500)
            If _respFuncCtMap Is Nothing Then _respFuncCtMap = New UIDDictionary(Of ResponseFunction, Pair(Of CountAccumulator, CountAccumulator))(50)
        Else
            ' The dictionaries are cleared before the reference is dropped, so any other
            ' holder of the same dictionary also sees it empty.
            If _subOptCtMap IsNot Nothing Then _subOptCtMap.Clear()
            _subOptCtMap = Nothing
            If _subPairOptCtMap IsNot Nothing Then _subPairOptCtMap.Clear()
            _subPairOptCtMap = Nothing
            If _respFuncCtMap IsNot Nothing Then _respFuncCtMap.Clear()
            _respFuncCtMap = Nothing
        End If
    End Sub

#End Region

End Class
