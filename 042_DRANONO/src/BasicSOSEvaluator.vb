Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util


''' <summary>A type of <see cref="Evaluator">evaluator</see> that delegates the process of computing the <see cref="ResponseFunction.Responses">responses</see></summary>
''' <remarks>
''' Classes that inherit from <see cref="BasicSOSEvaluator"/> must override <see cref="ComputeAllResponses"/> to evaluate all <see cref="SystemOfSystems"/> related criteria onto the passed <see cref="SOSUpgradeConfiguration"/>;
''' a <see cref="ModelEvaluator"/> should be created and its evaluation methods called on the (new) child configurations created from the base configuration, though for most cases a single model evaluator will suffice.
''' </remarks>
<Serializable()> <TypeNameAttribute("basic system of systems evaluator")>
Public Class BasicSOSEvaluator
  Inherits SOSEvaluator
  Implements IDisposable

#Region "Constructors"

  ''' <inheritdoc cref="SOSEvaluator(SystemOfSystems, String)"/>
  Public Sub New(ByVal sos As SystemOfSystems)
    ' The default name is taken from this type through UtilFuncs.GetTypeName.
    Me.New(sos, Common.Util.UtilFuncs.GetTypeName(Of BasicSOSEvaluator)("Name"))
  End Sub

  ''' <inheritdoc cref="SOSEvaluator.New(SystemOfSystems, String)"/>
  Protected Sub New(ByVal sos As SystemOfSystems, ByVal name As String)
    MyBase.New(sos, name)
  End Sub

  ''' <summary>Copy constructor</summary>
  ''' <param name="copy">The <see cref="BasicSOSEvaluator">basic SOS evaluator</see> to copy</param>
  ''' <param name="forSOS">The <see cref="SystemOfSystems">SOS</see> that owns the copy</param>
  ''' <param name="copyUID">Flag specifying whether (True) or not (False) to copy the unique ID of <paramref name="copy"/> onto the <see cref="BasicSOSEvaluator">new evaluator</see></param>
  Public Sub New(ByVal copy As BasicSOSEvaluator, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
    ' Unlike the other copy constructors, this overload copies the unique ID by default.
    MyBase.New(copy, forSOS, copyUID)
  End Sub

  ''' <summary>Copy constructor</summary>
  ''' <param name="copy">The <see cref="BasicSOSEvaluator">basic SOS evaluator</see> to copy</param>
  ''' <param name="copyUID">Flag specifying whether (True) or not (False) to copy the unique ID of <paramref name="copy"/> onto the <see cref="BasicSOSEvaluator">new evaluator</see></param>
  Public Sub New(ByVal copy As BasicSOSEvaluator, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

  ''' <summary>Copy constructor</summary>
  ''' <param name="copy">The <see cref="ModelEvaluator">model evaluator</see> to copy</param>
  ''' <param name="forSOS">The <see cref="SystemOfSystems">SOS</see> that owns the copy</param>
  ''' <param name="copyUID">Flag specifying whether (True) or not (False) to copy the unique ID of <paramref name="copy"/> onto the <see cref="BasicSOSEvaluator">new evaluator</see></param>
  Public Sub New(ByVal copy As ModelEvaluator, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forSOS, copyUID)
  End Sub

  ''' <summary>Copy constructor</summary>
  ''' <param name="copy">The <see cref="SOSEvaluator">SOS evaluator</see> to copy</param>
  ''' <param name="forSOS">The <see cref="SystemOfSystems">SOS</see> that owns the copy</param>
  ''' <param name="copyUID">Flag specifying whether (True) or not (False) to copy the unique ID of <paramref name="copy"/> onto the <see cref="BasicSOSEvaluator">new evaluator</see></param>
  Public Sub New(ByVal copy As SOSEvaluator, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forSOS, copyUID)
  End Sub

  ''' <summary>Copy constructor</summary>
  ''' <param name="copy">The <see cref="SOSEvaluator">SOS evaluator</see> to copy</param>
  ''' <param name="copyUID">Flag specifying whether (True) or not (False) to copy the unique ID of <paramref name="copy"/> onto the <see cref="BasicSOSEvaluator">new evaluator</see></param>
  Public Sub New(ByVal copy As SOSEvaluator, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#End Region
#Region "Members"

  ''' <summary><see cref="Threading.SpinLock">Spin-lock</see> for <see cref="_cachesLoaded">cache loading</see></summary>
  <NonSerialized()> Private _cacheSpinLock As New Threading.SpinLock
  ''' <summary>Flag indicating that the caches have already been loaded</summary>
  <NonSerialized()> Private _cachesLoaded As Boolean = False

  ''' <summary>Cache of all internally evaluated (non-mixed) <see cref="Resource">resources</see> for use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _intResCache As List(Of Resource) = New List(Of Resource)(0)
  ''' <summary>Cache of all internally evaluated (non-mixed) <see cref="Constraint">constraints</see> for use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _intConCache As List(Of Constraint) = New List(Of Constraint)(0)
  ''' <summary>Cache of all internally evaluated (non-mixed) <see cref="PerformanceMeasure">performance measures</see> for use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _intPMCache As List(Of PerformanceMeasure) = New List(Of PerformanceMeasure)(0)
  ''' <summary>Cache of all internally evaluated (non-mixed) <see cref="ReliabilityMeasure">reliability measures</see> for use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _intRMCache As List(Of ReliabilityMeasure) = New List(Of ReliabilityMeasure)(0)
  ''' <summary>Cache of all internally evaluated (non-mixed) <see cref="SuboptionDependency">suboption dependencies</see> for use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _intSODCache As List(Of SuboptionDependency) = New List(Of SuboptionDependency)(0)

  ''' <summary>
  ''' Cache of dictionaries for all indirectly evaluated <see cref="ResponseFunction">response functions</see> indexed by
  ''' unique-ID path; keyed by the <see cref="IUniquelyIdentified"/> object that owns the collection
  ''' </summary>
  <NonSerialized()> Private ReadOnly _erCache As New UIDDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))(20)
  ''' <summary>
  ''' Cache of dictionaries for all directly evaluated <see cref="ResponseFunction">response functions</see> indexed by
  ''' unique-ID path; keyed by the <see cref="IUniquelyIdentified"/> object that owns the collection
  ''' </summary>
  <NonSerialized()> Private ReadOnly _drCache As New UIDDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))(20)

  ''' <summary>Cache of all internally evaluated (mixed) <see cref="Constraint">constraints</see> for
  ''' use during evaluations</summary>
  <NonSerialized()> Private ReadOnly _mixConCache As List(Of Constraint) = New List(Of Constraint)(0)
#End Region 'Members
#Region "Properties"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of BasicSOSEvaluator)(Me, "Name")
    End Get
  End Property

#End Region 'Properties
#Region "Methods"

  ''' <inheritdoc/>
  Public Overrides Function ComputeAllResponses(ByVal config As SOSUpgradeConfiguration, Optional ByVal errLog As Common.Logging.Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
    ' The number is reserved before the in-progress count rises. The Finally always moves one
    ' evaluation from in progress to complete, even if evaluation throws.
    Dim evalNum As Integer = IncrementEvaluationNumber(1)
    IncrementEvaluationsInProgress(1)
    Try
      config.EvaluationNumber = evalNum
      Return Me.ComputeResponsesOnly(config, errLog)
    Finally
      DecrementEvaluationsInProgress(1)
      IncrementEvaluationsComplete(1)
    End Try
  End Function

  ''' <inheritdoc cref="ComputeAllResponses"/>
  ''' <remarks>Does not increment <see cref="SOSEvaluator.EvaluationNumbers"/> or <see cref="SOSEvaluator.EvaluationsStarted"/></remarks>
  Public Overridable Function ComputeResponsesOnly(ByVal config As SOSUpgradeConfiguration, Optional ByVal errLog As Common.Logging.Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
    Dim injections As List(Of SOSUpgradeConfiguration) = Nothing

    ' This method does not assign an evaluation number. The caller must have set
    ' config.EvaluationNumber beforehand, as ComputeAllResponses does.
    Dim evalNum As Integer = config.EvaluationNumber

    'Make sure we have a log object to track our errors
    ValidateLog(errLog)

    Try
      TMODriver.INSTANCE.OnBeginEvaluation(config)
      'Build the internal evaluation caches before attempting (evaluations)
      Dim lockedSpinLock As Boolean = False
      Try
        ' _cacheSpinLock is a mutable structure held in a field that is not ReadOnly. Enter and
        ' Exit must act on that field itself, so it must not be made ReadOnly or copied to a
        ' local, or the lock would be taken on a copy.
        Me._cacheSpinLock.Enter(lockedSpinLock)
        If Not Me._cachesLoaded Then
          Me.LoadCaches()
        End If
      Finally
        If lockedSpinLock Then
          Me._cacheSpinLock.Exit()
        End If
      End Try

      'Compute all responses for internally-evaluated constraints
      If Me._intConCache.Count > 0 Then
        For Each internalConstraint As Constraint In Me._intConCache
          internalConstraint.Evaluate(config, True)
        Next internalConstraint
      End If

      'Compute all responses for internally-evaluated suboption dependencies
      If Me._intSODCache.Count > 0 Then
        For Each internalSOD As SuboptionDependency In Me._intSODCache
          internalSOD.Evaluate(config, True)
        Next internalSOD
      End If

      'Compute all responses for internally-evaluated resources
      If Me._intResCache.Count > 0 Then
        For Each internalRes As Resource In Me._intResCache
          internalRes.Evaluate(config, True)
        Next internalRes
      End If

      'Compute all responses for internally-evaluated performance measures
      If Me._intPMCache.Count > 0 Then
        For Each internalPM As PerformanceMeasure In Me._intPMCache
          internalPM.Evaluate(config, True)
        Next internalPM
      End If

      'Compute all responses for internally-evaluated reliability measures
      If Me._intRMCache.Count > 0 Then
        For Each internalRM As ReliabilityMeasure In Me._intRMCache
          internalRM.Evaluate(config, True)
        Next internalRM
      End If

      'Compute all responses for indirectly-evaluated response functions
      If Me._erCache.Count > 0 Then
        ' Indirect results are written onto the response set that owns each response function.
        Dim indirectResps As IReadOnlyDictionary(Of ResponseFunction, Response) = IndirectHelper.Evaluate(Me._erCache, config, evalNum, errLog)
        For Each rsp As KeyValuePair(Of ResponseFunction, Response) In indirectResps
          Dim ownerSet As ResponseSet = Me.FindResponseSet(rsp.Key, config)
          If ownerSet Is Nothing Then ownerSet = config
          ownerSet.Response(rsp.Key) = rsp.Value
        Next rsp
      End If

      'Compute all responses for directly-evaluated response functions
      If Me._drCache.Count > 0 Then
        Dim evalResp As DirectEvaluationHelper.EvalResp = DirectHelper.Evaluate(Me._drCache, config, evalNum, errLog)

        'SOS
        Dim sosRespInfo As DirectEvaluationHelper.EvaluationResponse = Nothing
        ' The SOS entry is keyed by mySOS. Its responses go onto the configuration itself, and its
        ' annotations replace any existing ones rather than merging with them.
        If evalResp.TryGetItem(Me.mySOS, sosRespInfo) Then
          For Each rspKVP As KeyValuePair(Of ResponseFunction, Response) In sosRespInfo.Responses
            config.Response(rspKVP.Key) = rspKVP.Value
          Next rspKVP
          config.Annotations = sosRespInfo.Annotations
        End If

        'Models
        For Each mdlUpConfig As ModelUpgradeConfiguration In config.ModelUpgradeConfigs.Values
          Dim modelRespInfo As DirectEvaluationHelper.EvaluationResponse = Nothing
          ' Models with no entry in the direct results are left untouched.
          If Not evalResp.TryGetItem(mdlUpConfig.Model, modelRespInfo) Then
            Continue For
          End If
          For Each rspKVP As KeyValuePair(Of ResponseFunction, Response) In modelRespInfo.Responses
            mdlUpConfig.Response(rspKVP.Key) = rspKVP.Value
          Next rspKVP
          mdlUpConfig.Annotations = modelRespInfo.Annotations
        Next mdlUpConfig

        'Echelon
        For Each echSet As EchelonResponseSet In config.EchelonResponses.Values
          Dim echRespInfo As DirectEvaluationHelper.EvaluationResponse = Nothing
          ' Only echelons already present in config.EchelonResponses can receive direct responses.
          If Not evalResp.TryGetItem(echSet.Echelon, echRespInfo) Then
            Continue For
          End If
          For Each rspKVP As KeyValuePair(Of ResponseFunction, Response) In echRespInfo.Responses
            echSet.Response(rspKVP.Key) = rspKVP.Value
          Next rspKVP
          echSet.Annotations = echRespInfo.Annotations
        Next echSet

        If evalResp.Injections.Count > 0 Then
          ' The list is created lazily, so an evaluation with no injections allocates nothing.
          If injections Is Nothing Then
            injections = New List(Of SOSUpgradeConfiguration)(5)
          End If
          injections.AddRange(evalResp.Injections)
        End If
      End If

      'Compute all responses for internally-evaluated mixed constraints
      If Me._mixConCache.Count > 0 Then
        For Each internalMixed As Constraint In Me._mixConCache
          internalMixed.Evaluate(config, True)
        Next internalMixed
      End If
    Catch ex As Exception
      'ain't nothing we can do here
      errLog.AddEntry(LogCategories.Warning, ExtractFullMessage(ex, True, False), Nothing)
    Finally
      ' Visitation stats and the end notification run even after a failure, pairing with
      ' OnBeginEvaluation.
      UpdateVisitationStats(config)
      TMODriver.INSTANCE.OnEndEvaluation(config)
    End Try

    'Return (log, injected_configs)
    Return MakePair(errLog, injections)
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub ClearCaches()
    'Clear the caches
    Me._drCache.Clear()
    Me._erCache.Clear()
    Me._intConCache.Clear()
    Me._intSODCache.Clear()
    Me._intResCache.Clear()
    Me._intPMCache.Clear()
    Me._intRMCache.Clear()
    Me._mixConCache.Clear()
    ' Resetting the flag makes the next evaluation rebuild all caches from the current selections
    ' and evaluation modes.
    Me._cachesLoaded = False

    'Clear all model and echelon caches
    MyBase.ClearCaches()
  End Sub

#Region "ICopiable Support"

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    ' Clone without an SOS keeps the copy tied to the same owner as the base copy constructor
    ' does, and gives it a new unique ID unless copyUID is set.
    Return New BasicSOSEvaluator(Me, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
    Return New BasicSOSEvaluator(Me, forSOS, copyUID)
  End Function

#End Region 'ICopiable Support
#Region "IEquatable Support"

  ''' <inheritdoc/>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    'Same reference is always equal; null references and different types never are
    If obj Is Me Then
      Return True
    Else
      Dim other As BasicSOSEvaluator = TryCast(obj, BasicSOSEvaluator)
      ' A different type or Nothing yields False before the equality operator is reached.
      Return other IsNot Nothing AndAlso Me = other
    End If
  End Function

  ''' <inheritdoc/>
  Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    'Same reference is always equal; null references and different types never are
    If other Is Me Then
      Return True
    Else
      ' Besides the type check, equality is decided entirely by the base comparison through the ID
      ' map.
      Return TypeOf other Is BasicSOSEvaluator AndAlso MyBase.Equals(other, idMap)
    End If
  End Function

  ''' <inheritdoc/>
  Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    'Same reference is always equal; null references and different types never are
    If other Is Me Then
      Return True
    Else
      Return TypeOf other Is BasicSOSEvaluator AndAlso MyBase.NonGUIDEquals(other)
    End If
  End Function

#End Region 'IEquatable Support
#Region "IDisposable Support"

  ''' <summary>Disposal flag; if True, <see cref="Dispose"/> has been called</summary>
  Private _disposedValue As Boolean

  ''' <summary>Disposal of this object and any owned managed resources</summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    'Note - Not a lot here
    _disposedValue = True
  End Sub

  ''' <inheritdoc/>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region 'IDisposable Support
#Region "Helper Functions"

  ''' <summary>Loads the internal caches used in evaluations</summary>
  Protected Sub LoadCaches()
    ' Models load first, then echelons, then the SOS. This keeps model constraints ahead of
    ' echelon constraints, and echelon constraints ahead of SOS constraints, in the internal
    ' lists, so lower levels are evaluated first.
    Dim evalSOS As SystemOfSystems = Me.mySOS
    'Add model caches
    For Each forModel As Model In evalSOS.SelectedModels
      Me.LoadCaches(forModel)
    Next forModel
    'Add echelon caches
    For Each forEch As Echelon In evalSOS.Subechelons
      Me.LoadCaches(forEch)
    Next forEch

    'Load internal caches
    Dim sosUIDPath As String = evalSOS.GetTypeAndIDString("{0} - {1}")

    'SOS constraints
    Dim erCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    Dim drCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    If evalSOS.Constraints.Count > 0 Then
      With Me._intConCache
        ' Both lists grow by the full constraint count as an upper bound, even though each
        ' constraint lands in at most one of them.
        .Capacity += evalSOS.Constraints.Count
      End With
      With Me._mixConCache
        .Capacity += evalSOS.Constraints.Count
      End With

      For Each prcCon As SOSConstraint In evalSOS.Constraints
        ' Unselected constraints are left out of every cache, so they are never evaluated in any
        ' mode.
        If Not prcCon.IsSelected Then
          Continue For
        ElseIf prcCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
          If Me.IsMixed(prcCon) Then
            Me._mixConCache.Add(prcCon)
          Else
            Me._intConCache.Add(prcCon)
          End If
          Continue For
        End If

        Dim conUIDPath As String = sosUIDPath & "/" & prcCon.GetTypeAndIDString("{0} - {1}")

        If prcCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
          ' Dictionaries are created only when needed. An owner with no indirect or direct items
          ' gets no entry in _erCache or _drCache, and an empty cache makes ComputeResponsesOnly
          ' skip that helper altogether.
          If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          erCache.Add(conUIDPath, prcCon)
        Else
          If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          drCache.Add(conUIDPath, prcCon)
        End If
      Next prcCon
    End If

    'SOS suboption dependencies
    If evalSOS.UseSuboptionDependencies AndAlso (evalSOS.NecessitationSuboptionDependencies.Count > 0 OrElse evalSOS.ObviationSuboptionDependencies.Count > 0) Then
      With Me._intSODCache
        .Capacity += evalSOS.NecessitationSuboptionDependencies.Count + evalSOS.ObviationSuboptionDependencies.Count
      End With

      If evalSOS.NecessitationSuboptionDependencies.Count > 0 Then
        For Each prcNeccSOD As NecessitationSOSSuboptionDependency In evalSOS.NecessitationSuboptionDependencies
          If Not prcNeccSOD.IsSelected Then
            Continue For
          ElseIf prcNeccSOD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
            Me._intSODCache.Add(prcNeccSOD)
            Continue For
          End If

          Dim sodUIDPath As String = sosUIDPath & "/" & prcNeccSOD.GetTypeAndIDString("{0} - {1}")
          If prcNeccSOD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
            If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            erCache.Add(sodUIDPath, prcNeccSOD)
          Else
            If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            drCache.Add(sodUIDPath, prcNeccSOD)
          End If
        Next prcNeccSOD
      End If
      If evalSOS.ObviationSuboptionDependencies.Count > 0 Then
        For Each prcObvSOD As ObviationSOSSuboptionDependency In evalSOS.ObviationSuboptionDependencies
          If Not prcObvSOD.IsSelected Then
            Continue For
          ElseIf prcObvSOD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
            Me._intSODCache.Add(prcObvSOD)
            Continue For
          End If

          Dim sodUIDPath As String = sosUIDPath & "/" & prcObvSOD.GetTypeAndIDString("{0} - {1}")
          If prcObvSOD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
            If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            erCache.Add(sodUIDPath, prcObvSOD)
          Else
            If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            drCache.Add(sodUIDPath, prcObvSOD)
          End If
        Next prcObvSOD
      End If
    End If

    If erCache IsNot Nothing Then Me._erCache.Add(evalSOS, erCache)
    If drCache IsNot Nothing Then Me._drCache.Add(evalSOS, drCache)
    ' The flag is set only after every model, echelon and SOS entry has been added, so an
    ' evaluation never skips loading over a partly built set.
    Me._cachesLoaded = True

  End Sub

  ''' <summary>Loads the internal caches for use in evaluations</summary>
  ''' <param name="forEch">The <see cref="Echelon"/> to load the caches for</param>
  Protected Sub LoadCaches(ByVal forEch As Echelon)
    'Load all subechelon caches first...
    For Each forSubEch As Echelon In forEch.Subechelons
      Me.LoadCaches(forSubEch)
    Next forSubEch

    'Load the constraints into their appropriate caches
    Dim echUIDPath As String = forEch.GetFullTypeAndIDPath()

    Dim erCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    Dim drCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    If forEch.Constraints.Count > 0 Then
      With Me._intConCache
        .Capacity += forEch.Constraints.Count
      End With
      With Me._mixConCache
        .Capacity += forEch.Constraints.Count
      End With

      For Each internalCon As EchelonConstraint In forEch.Constraints
        If Not internalCon.IsSelected Then
          Continue For
        ElseIf internalCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
          If Me.IsMixed(internalCon) Then
            Me._mixConCache.Add(internalCon)
          Else
            Me._intConCache.Add(internalCon)
          End If
          Continue For
        End If

        Dim conUIDPath As String = echUIDPath & "/" & internalCon.GetTypeAndIDString("{0} - {1}")
        If internalCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
          If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          erCache.Add(conUIDPath, internalCon)
        Else
          If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          drCache.Add(conUIDPath, internalCon)
        End If
      Next internalCon
    End If

    If erCache IsNot Nothing Then Me._erCache.Add(forEch, erCache)
    If drCache IsNot Nothing Then Me._drCache.Add(forEch, drCache)
  End Sub

  ''' <summary>Checks whether or not the specified <paramref name="echCon"/> is a mixed response function</summary>
  ''' <param name="echCon">The <see cref="EchelonConstraint"/> to evaluate</param>
  ''' <returns>True if <paramref name="echCon"/> is a mixed response function, False otherwise</returns>
  ''' <remarks>If <paramref name="echCon"/> is not internally-evaluated, it is NOT considered to be mixed</remarks>
  Protected Function IsMixed(ByVal echCon As EchelonConstraint) As Boolean
    ' Only internally evaluated constraints can be mixed. One becomes mixed when any contributing
    ' model constraint is not internal, or when any contributing echelon constraint is itself
    ' mixed. The recursion assumes the contributing echelon constraints form no cycle.
    If echCon.EvaluationMode <> ResponseFunction.EvaluationModeEnum.Internal Then
      Return False
    End If
    For Each modelCon As ModelConstraint In echCon.ContributingModelConstraints
      If modelCon.EvaluationMode <> ResponseFunction.EvaluationModeEnum.Internal Then
        Return True
      End If
    Next modelCon
    For Each echlCon As EchelonConstraint In echCon.ContributingEchelonConstraints
      ' A contributing echelon constraint counts here only if it is itself mixed.
      If Me.IsMixed(echlCon) Then
        Return True
      End If
    Next echlCon
    Return False
  End Function

  ''' <summary>Checks whether or not the specified <paramref name="sosCon"/> is a mixed response function</summary>
  ''' <param name="sosCon">The <see cref="SOSConstraint"/> to evaluate</param>
  ''' <returns>True if <paramref name="sosCon"/> is a mixed response function, False otherwise</returns>
  ''' <remarks>If <paramref name="sosCon"/> is not internally-evaluated, it is NOT considered to be mixed</remarks>
  Protected Function IsMixed(ByVal sosCon As SOSConstraint) As Boolean
    If sosCon.EvaluationMode <> ResponseFunction.EvaluationModeEnum.Internal Then
      Return False
    End If
    For Each modelCon As ModelConstraint In sosCon.ContributingModelConstraints
      If modelCon.EvaluationMode <> ResponseFunction.EvaluationModeEnum.Internal Then
        Return True
      End If
    Next modelCon
    For Each echCon As EchelonConstraint In sosCon.ContributingEchelonConstraints
      If Me.IsMixed(echCon) Then
        Return True
      End If
    Next echCon
    Return False
  End Function

  ''' <summary>Loads the internal caches for use in evaluations</summary>
  ''' <param name="forModel">The <see cref="Model"/> to load the caches for</param>
  Protected Sub LoadCaches(ByVal forModel As Model)
    Dim modUIDPath As String = forModel.GetTypeAndIDString("{0} - {1}")

    Dim erCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    Dim drCache As Common.Collections.Dictionary(Of String, ResponseFunction) = Nothing
    If forModel.Constraints.Count > 0 Then
      With Me._intConCache
        .Capacity += forModel.Constraints.Count
      End With

      ' Model constraints are never tested for being mixed. Every selected internal model
      ' constraint goes straight to _intConCache.
      For Each modCon As ModelConstraint In forModel.Constraints
        If Not modCon.IsSelected Then
          Continue For
        ElseIf modCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
          Me._intConCache.Add(modCon)
          Continue For
        End If

        Dim conUIDPath As String = modUIDPath & "/" & modCon.GetTypeAndIDString("{0} - {1}")
        If modCon.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
          If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          erCache.Add(conUIDPath, modCon)
        Else
          If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
          drCache.Add(conUIDPath, modCon)
        End If
      Next modCon
    End If

    ' Model suboption dependencies are cached whenever either list is non-empty. Unselected ones
    ' are still skipped item by item.
    If forModel.NecessitationSuboptionDependencies.Count > 0 OrElse forModel.ObviationSuboptionDependencies.Count > 0 Then
      With Me._intSODCache
        .Capacity += forModel.NecessitationSuboptionDependencies.Count + forModel.ObviationSuboptionDependencies.Count
      End With
      If forModel.NecessitationSuboptionDependencies.Count > 0 Then
        For Each modNSD As NecessitationModelSuboptionDependency In forModel.NecessitationSuboptionDependencies
          If Not modNSD.IsSelected Then
            Continue For
          ElseIf modNSD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
            Me._intSODCache.Add(modNSD)
            Continue For
          End If

          Dim sodUIDPath As String = modUIDPath & "/" & modNSD.GetTypeAndIDString("{0} - {1}")
          If modNSD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
            If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            erCache.Add(sodUIDPath, modNSD)
          Else
            If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            drCache.Add(sodUIDPath, modNSD)
          End If
        Next modNSD
      End If
      If forModel.ObviationSuboptionDependencies.Count > 0 Then
        For Each modOSD As ObviationModelSuboptionDependency In forModel.ObviationSuboptionDependencies
          If Not modOSD.IsSelected Then
            Continue For
          ElseIf modOSD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal Then
            Me._intSODCache.Add(modOSD)
            Continue For
          End If

          Dim sodUIDPath As String = modUIDPath & "/" & modOSD.GetTypeAndIDString("{0} - {1}")
          If modOSD.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect Then
            If erCache Is Nothing Then erCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            erCache.Add(sodUIDPath, modOSD)
          Else
            If drCache Is Nothing Then drCache = New Common.Collections.Dictionary(Of String, ResponseFunction)(5)
            drCache.Add(sodUIDPath, modOSD)
          End If
        Next modOSD
      End If
    End If

    If erCache IsNot Nothing Then Me._erCache.Add(forModel, erCache)
    If drCache IsNot Nothing Then Me._drCache.Add(forModel, drCache)
  End Sub

  ''' <summary>Finds the <see cref="ResponseSet"/> that the specified response function exists in</summary>
  ''' <param name="forRespFunc">The <see cref="ResponseFunction"/> to find the owning response set for</param>
  ''' <param name="inConfig">The <see cref="SOSUpgradeConfiguration"/> to locate the response set in</param>
  ''' <returns>The <see cref="ResponseSet"/> that owns <paramref name="forRespFunc"/>. If it cannot be found, returns Nothing</returns>
  Private Function FindResponseSet(ByVal forRespFunc As ResponseFunction, ByVal inConfig As SOSUpgradeConfiguration) As ResponseSet
    ' Model ownership is checked first, then SOS, then echelon. A function that implements more
    ' than one of these interfaces resolves to the first match, and one that implements none
    ' yields Nothing.
    Dim modEnt As IModelEntity = TryCast(forRespFunc, IModelEntity)
    If modEnt IsNot Nothing Then
      Return inConfig(modEnt.Model)
    End If

    Dim sosEnt As ISOSEntity = TryCast(forRespFunc, ISOSEntity)
    If sosEnt IsNot Nothing Then
      Return inConfig
    End If

    Dim echEnt As IEchelonEntity = TryCast(forRespFunc, IEchelonEntity)
    If echEnt IsNot Nothing Then
      Return inConfig.EchelonResponse(echEnt.Echelon)
    End If

    Return Nothing
  End Function

#End Region 'Helper Functions
#End Region 'Methods

End Class 'BasicSOSEvaluator
