Imports System.Threading
Imports Common.Identified
Imports Common.Logging
Imports Common
Imports Common.Responses
Imports TMO.UIDManagement
Imports Oxy.PhysicalQuantities

''' <summary>
''' Subtype of <see cref="ModelEvaluator"/> that only evaluates internal <see cref="ResponseFunction"/>s.
''' </summary>
''' <remarks>
''' Prior to evaluating its internal dependencies, a <see cref="BasicModelEvaluator"/> will load items
''' into the evaluator's caches for <see cref="ModelDependencyNode"/>s depending on how the represented
''' dependencies are evaluated. This way the caches will only contain the <see cref="ModelDependencyNode"/>
''' items that need to be evaluated at a given invocation of <see cref="ModelEvaluator.ComputeAllResponses()"/>
''' such that the internal functions cache will only contain <see cref="ModelConstraint"/>s
''' that need to be evaluated etc.
''' </remarks>
<Common.Util.TypeName("basic model evaluator")>
Public Class BasicModelEvaluator
    Inherits ModelEvaluator
    Implements IDisposable

#Region "Fields"
    ''' <summary>
    ''' Spinlock for caches locking
    ''' </summary>
    Private _cacheSpinLock As New SpinLock

    ''' <summary>
    ''' Flag for if the caches have been loading.
    ''' </summary>
    Private _cachesLoaded As Boolean = False

    ''' <summary>
    ''' Cache for internal <see cref="ModelResource"/>s of an evaluator. 
    ''' </summary>
    Private ReadOnly _resCache As New Common.Collections.List(Of ModelResource)(0)

    ''' <summary>
    ''' Cache for internal <see cref="ModelConstraint"/>s of an evaluator.
    ''' </summary>
    Private ReadOnly _conCache As New Common.Collections.List(Of ModelConstraint)(0)

    ''' <summary>
    ''' Cache for internal <see cref="ModelSuboptionDependency"/>s of an evaluator.
    ''' </summary>
    Private ReadOnly _sodCache As New Common.Collections.List(Of ModelSuboptionDependency)(0)

    ''' <summary>
    ''' Cache for <see cref="ResponseFunction"/>s that are meant to be evaluated
    ''' externally via the indirect evaluation mechanism.
    ''' </summary>
    Private ReadOnly _erCache As New Common.Collections.Dictionary(Of String, ResponseFunction)(20)

    ''' <summary>
    ''' Cache for <see cref="ResponseFunction"/>s that are meant to be evaluated
    ''' externally via a direct evaluation mechanism.
    ''' </summary>
    Private ReadOnly _drCache As New Common.Collections.Dictionary(Of String, ResponseFunction)(20)

    Private _disposedValue As Boolean
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of BasicModelEvaluator)(Me, "Name")
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Evaluate the external, internal functions for the model associated to 
    ''' this evaluator. As well as the attached model's constraints.
    ''' 
    ''' Sets responses for all of the internal response functions in the model
    ''' as well as updates the appropriate weakest conditions of the model.
    ''' 
    ''' Evaluates the model associated to this evaluator locally one version. Does not
    ''' dive into system- or subsystem-level system of systems. Constraints are only 
    ''' evaluated if they are selected (<see cref="ModelConstraint.IsSelected"/>=True).
    ''' </summary>
    ''' <param name="errLog">
    ''' Log for keeping track of errors, warnings and information messages
    ''' that arise during evaluation.
    ''' </param>
    ''' <param name="sosConfig">
    ''' The system of systems upgrade configuration for 
    ''' which we are evaluating our model to.
    ''' </param>
    ''' <returns>
    ''' The passed in log and a possibly-empty list of system of systems configurations
    ''' AKA upgrade paths. Such configurations are identified as needed to 
    ''' account for design dependent parameters and similar resource/model-config
    ''' dependency relations.
    ''' </returns>
    Public Overrides Function ComputeAllResponses(sosConfig As SOSUpgradeConfiguration,
                                                  Optional ByVal errLog As Log = Nothing) As Common.Util.Pair(Of Log, Common.Collections.List(Of SOSUpgradeConfiguration))
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' This stays Nothing unless direct evaluation reports extra configurations, so callers
        ' can receive Nothing rather than an empty list.
        Dim injection As Common.Collections.List(Of SOSUpgradeConfiguration) = Nothing
        Dim count As Integer = -1

        'If ever going to have a case of multiple evaluations happening on 
        'configurations not by increasing evaluation number order this will need updated
        If sosConfig.EvaluationNumber = -1 Then
            ' An EvaluationNumber of -1 means the configuration has not been numbered yet. It
            ' takes the value returned by IncrementEvaluationNumber, for example 7, and later
            ' evaluations of the same configuration reuse 7 instead of drawing a new number.
            count = IncrementEvaluationNumber(1)
            sosConfig.EvaluationNumber = count
        Else
            count = sosConfig.EvaluationNumber
        End If

        ' The in-progress count is raised before the Try, and the Finally lowers it, so every
        ' increment is matched even on an early Return or an exception.
        IncrementEvaluationsInProgress(1)

        Try
            ' The begin and end notifications are always paired through the Finally, including
            ' when the upgrade configuration is missing or the caches fail to load.
            TMODriver.INSTANCE.OnBeginEvaluation(sosConfig)

            Dim upgradeConfig As ModelUpgradeConfiguration = sosConfig(myModel)

            ' A missing configuration is logged, not thrown. The Finally still counts it as a
            ' completed evaluation.
            If upgradeConfig Is Nothing Then
                errLog.AddEntry(LogCategories.Error, $"An upgrade configuration could not be found for {myModel.GetTypeAndIDString} in the supplied upgrade configuration for {mySOS.GetTypeAndIDString}.")
                Return Common.Util.UtilFuncs.MakePair(errLog, injection)
            End If

            Dim cachesGotten As Boolean = False
            Try
                ' _cacheSpinLock is a mutable structure. It must stay a non-ReadOnly field and
                ' must never be copied into a local, or Enter and Exit would act on separate
                ' copies. cachesGotten becomes True only when the lock is actually taken, so
                ' Exit is called only in that case.
                _cacheSpinLock.Enter(cachesGotten)
                ' The check is made inside the lock, so only one thread runs LoadCaches. After
                ' that, calls skip loading until ClearCaches resets the flag.
                If Not _cachesLoaded Then
                    LoadCaches()
                End If
            Catch ex As Exception
                errLog.AddEntry(LogCategories.Error, "Unable to load the caches when doing evaluation. Cannot continue.")
                Return Common.Util.UtilFuncs.MakePair(errLog, injection)
            Finally
                If cachesGotten Then _cacheSpinLock.Exit()
            End Try

            'Load up caches and just evaluate the internal dependencies.
            'This decreases how much we need to evaluate

            'Evaluate internal constraints first
            If _conCache.Count > 0 Then
                ' Order of evaluation is constraints, then suboption dependencies, then
                ' resources, then indirect and finally direct external functions. Constraints
                ' and resources take this model's upgrade configuration, while suboption
                ' dependencies take the whole system of systems configuration.
                For Each c As ModelConstraint In _conCache
                    c.Evaluate(upgradeConfig, True)
                Next
            End If

            If _sodCache.Count > 0 Then
                For Each sd As ModelSuboptionDependency In _sodCache
                    sd.Evaluate(sosConfig, True)
                Next
            End If

            If _resCache.Count > 0 Then
                For Each r As ModelResource In _resCache
                    r.Evaluate(upgradeConfig, True)
                Next
            End If

            If _erCache.Count > 0 Then
                ' The helper takes a map from each entity to its response functions keyed by
                ' ID string. Only this model is put in, hence the capacity of 1.
                Dim modelDependencyAndConfigs As New Common.Databinding.UIDDictionary(Of IUniquelyIdentified, Common.Collections.IReadOnlyDictionary(Of String, ResponseFunction))(1)
                modelDependencyAndConfigs.Add(myModel, _erCache)

                ' The evaluation number is passed along so external results can be matched to
                ' this configuration.
                Dim itresp As Common.Collections.IReadOnlyDictionary(Of ResponseFunction, Response) = IndirectHelper.Evaluate(modelDependencyAndConfigs, sosConfig, count, errLog)
                For Each resThing As KeyValuePair(Of ResponseFunction, Response) In itresp
                    ' Each result is written onto the upgrade configuration, replacing any
                    ' earlier response for the same function.
                    upgradeConfig.Response(resThing.Key) = resThing.Value
                Next
            End If

            If _drCache.Count > 0 Then
                Dim modelDependencyAndConfigs As New Common.Databinding.UIDDictionary(Of IUniquelyIdentified, Common.Collections.IReadOnlyDictionary(Of String, ResponseFunction))(1)
                modelDependencyAndConfigs.Add(myModel, _drCache)
                Dim ditresp As DirectEvaluationHelper.EvalResp = DirectHelper.Evaluate(modelDependencyAndConfigs, sosConfig, count, errLog)

                Dim retRespRes As DirectEvaluationHelper.EvaluationResponse = Nothing
                ' Unlike the indirect path, direct evaluation must return an entry for this
                ' model. Otherwise the exception propagates to the caller after the Finally
                ' has run.
                If Not ditresp.TryGetItem(myModel, retRespRes) Then
                    Throw New Exception("Unable to find direct evaluation results for " & myModel.GetTypeAndIDString)
                End If

                For Each ditrIt As KeyValuePair(Of ResponseFunction, Response) In retRespRes.Responses
                    upgradeConfig.Response(ditrIt.Key) = ditrIt.Value
                Next
                ' The annotations are replaced wholesale by those from direct evaluation, not
                ' merged.
                upgradeConfig.Annotations = retRespRes.Annotations

                ' Extra configurations found by direct evaluation are passed back to the
                ' caller. The list is created only when there is something to add.
                If ditresp.Injections.Count > 0 Then
                    If injection Is Nothing Then
                        injection = New Common.Collections.List(Of SOSUpgradeConfiguration)(5)
                    End If
                    injection.AddRange(ditresp.Injections)
                End If
            End If

        Finally
            ' The statistics and counters are updated before OnEndEvaluation, so its handlers
            ' already see this evaluation counted as complete.
            UpdateVisitationStats(sosConfig)
            DecrementEvaluationsInProgress(1)
            IncrementEvaluationsComplete(1)

            TMODriver.INSTANCE.OnEndEvaluation(sosConfig)
        End Try
        Return Common.Util.UtilFuncs.MakePair(errLog, injection)
    End Function

    ''' <summary>
    ''' Clears all of this evaluator's caches, then those of the parent.
    ''' </summary>
    Public Overrides Sub ClearCaches()
        ' Resetting _cachesLoaded makes the next ComputeAllResponses reload from the model's
        ' current contents. This method does not take _cacheSpinLock.
        _drCache.Clear()
        _erCache.Clear()
        _conCache.Clear()
        _sodCache.Clear()
        _resCache.Clear()
        _cachesLoaded = False
        MyBase.ClearCaches()
    End Sub

    ''' <summary>
    ''' Loads into the caches based on the free evaluations and which mode of evaluation
    ''' we wish to use for the <see cref="ModelDependencyNode"/>s. 
    ''' </summary>
    Public Sub LoadCaches()
        ' Only selected items are cached. Internal ones go into the typed lists, Indirect ones
        ' into _erCache, and every other mode into _drCache.
        Dim myDeps As Model = myModel
        Dim sosTypeAndID As String = myDeps.SystemOfSystems.GetTypeAndIDString("{0} - {1}")
        Dim modelTypeAndID As String = myDeps.GetTypeAndIDString("{0} - {1}")

        ' External keys take the form "SOS type - SOS ID/model type - model ID/item type -
        ' item ID", which prefixes each item with its model and system of systems.
        Dim myIDStuff As String = sosTypeAndID & "/" & modelTypeAndID & "/"

        'Internal constraints and such.
        If myDeps.Constraints.Count > 0 Then
            ' Capacity grows to the total constraint count, an upper bound that covers
            ' unselected and external constraints as well.
            If _conCache.Capacity < myDeps.Constraints.Count Then
                _conCache.Capacity = myDeps.Constraints.Count
            End If
            For Each con As ModelConstraint In myDeps.Constraints
                If Not con.IsSelected Then Continue For

                Select Case con.EvaluationMode
                    Case ResponseFunction.EvaluationModeEnum.Internal
                        _conCache.Add(con)
                    Case Else
                        Dim myID As String = myIDStuff & con.GetTypeAndIDString("{0} - {1}")
                        ' Any mode other than Internal and Indirect falls through to the
                        ' direct cache.
                        Select Case con.EvaluationMode
                            Case ResponseFunction.EvaluationModeEnum.Indirect
                                _erCache.Add(myID, con)
                            Case Else
                                _drCache.Add(myID, con)
                        End Select
                End Select
            Next con
        End If

        Dim necessitationSDeps As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, NecessitationModelSuboptionDependency) = myDeps.NecessitationSuboptionDependencies
        Dim obviationSDeps As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ObviationModelSuboptionDependency) = myDeps.ObviationSuboptionDependencies

        ' Necessitation and obviation dependencies share the one _sodCache, so its capacity is
        ' sized for both together.
        Dim count As Integer = necessitationSDeps.Count + obviationSDeps.Count
        If _sodCache.Capacity < count Then
            _sodCache.Capacity = count
        End If

        If necessitationSDeps.Count > 0 Then
            For Each nsd In necessitationSDeps
                If Not nsd.IsSelected Then Continue For

                Select Case nsd.EvaluationMode
                    Case ResponseFunction.EvaluationModeEnum.Internal
                        _sodCache.Add(nsd)
                    Case Else
                        Dim myID As String = myIDStuff & nsd.GetTypeAndIDString("{0} - {1}")

                        Select Case nsd.EvaluationMode
                            Case ResponseFunction.EvaluationModeEnum.Indirect
                                _erCache.Add(myID, nsd)
                            Case Else
                                _drCache.Add(myID, nsd)
                        End Select
                End Select
            Next
        End If

        If obviationSDeps.Count > 0 Then
            For Each nsd In obviationSDeps
                If Not nsd.IsSelected Then Continue For

                Select Case nsd.EvaluationMode
                    Case ResponseFunction.EvaluationModeEnum.Internal
                        _sodCache.Add(nsd)
                    Case Else
                        Dim myID As String = myIDStuff & nsd.GetTypeAndIDString("{0} - {1}")
                        Select Case nsd.EvaluationMode
                            Case ResponseFunction.EvaluationModeEnum.Indirect
                                _erCache.Add(myID, nsd)
                            Case Else
                                _drCache.Add(myID, nsd)
                        End Select
                End Select
            Next
        End If

        ' The flag is set last, so a load that throws part-way through leaves it False.
        _cachesLoaded = True
    End Sub

    ''' <summary>
    ''' Overriden <see cref="ModelEvaluator.Clone(Boolean)"/>
    ''' </summary>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    ''' <returns>A <see cref="BasicModelEvaluator"/> instance as an equivalent copy, non-connected except to its parent.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' The copy constructor does not copy the caches. The clone starts with _cachesLoaded
        ' False and loads on its first evaluation.
        Return New BasicModelEvaluator(Me, copyUID)
    End Function

    ''' <summary>
    ''' Overriden <see cref="ModelEvaluator.Clone(Model, Boolean)"/>
    ''' </summary>
    ''' <param name="forModel">The <see cref="Model"/> to which the cloned evaluator is attached, the cloned evaluator's 
    ''' <see cref="ModelEvaluator.Parent"/> property will equal <paramref name="forModel"/>, as 
    ''' well as the reciprocal relation</param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    ''' <returns>A <see cref="BasicModelEvaluator"/> instance as an equivalent copy.</returns>
    Public Overrides Function Clone(ByVal forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        ' This behaves like Clone above, except that the clone is attached to forModel.
        Return New BasicModelEvaluator(Me, forModel, copyUID)
    End Function

#Region "Overrides"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim se As BasicModelEvaluator = TryCast(obj, BasicModelEvaluator)
        If se Is Nothing Then Return False
        Return Me = se
    End Function

    ''' <summary>
    ''' An evaluator of a different type is never equal, even if the base comparison would
    ''' match. Otherwise the base compares using idMap.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim oe As BasicModelEvaluator = TryCast(other, BasicModelEvaluator)

        If oe Is Nothing Then Return False
        Return MyBase.Equals(other, idMap)
    End Function

    ''' <summary>
    ''' As with Equals, the type check comes before the base comparison.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim oe As BasicModelEvaluator = TryCast(other, BasicModelEvaluator)

        If oe Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

#End Region

    ''' <summary>
    ''' This only records that disposal happened. The caches are left as they are.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Helper that ensures the map of external response functions exists, creating an empty one if needed.
    ''' </summary>
    Private Shared Function ValidateExternRespMap(ByRef externResps As Common.Collections.Dictionary(Of String, ResponseFunction)) As Common.Collections.Dictionary(Of String, ResponseFunction)
        ' externResps is ByRef, so the caller's variable receives the new dictionary when it
        ' was Nothing.
        If externResps Is Nothing Then
            externResps = New Common.Collections.Dictionary(Of String, ResponseFunction)(10)
        End If

        Return externResps
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor setting the main evaluator field for the system of systems we would like to evaluate
    ''' on behalf of and the model we are to evaluate.
    ''' </summary>
    ''' <param name="forModel">The <see cref="Model"/> for which this evaluator is.
    ''' In order to retain the relation that this evaluator knows about the model, we need
    ''' to ensure that this evaluator is a value in <paramref name="forModel"/>.EvaluatorCatalog.
    ''' This will set the parent of this evaluator be <paramref name="forModel"/> and if you
    ''' wish to get the evaluator's model you can get the parent BUT check that the parent
    ''' is indeed non-null and that the <see cref="IModelEntity.ParentIsModel"/> property is True.
    ''' </param>
    Public Sub New(ByVal forModel As Model)
        ' The default name is the one returned for this type's "Name" by GetTypeName, the same
        ' source TypeName uses.
        Me.New(forModel, Common.Util.UtilFuncs.GetTypeName(Of BasicModelEvaluator)("Name"))
    End Sub

    ''' <summary>
    ''' Constructor setting the main evaluator field for the system of system we would like to evaluate
    ''' on behalf of and the model we are to evaluate.
    ''' </summary>
    ''' <param name="forModel">The <see cref="Model"/> for which this evaluator is.
    ''' In order to retain the relation that this evaluator knows about the model, we need
    ''' to ensure that this evaluator is a value in <paramref name="forModel"/>.EvaluatorCatalog.
    ''' This will set the parent of this evaluator be <paramref name="forModel"/> and if you
    ''' wish to get the evaluator's model you can get the parent BUT check that the parent
    ''' is indeed non-null and that the <see cref="IModelEntity.ParentIsModel"/> property is True.
    ''' </param>
    ''' <param name="name">The name of this evaluator</param>
    Protected Sub New(ByVal forModel As Model, ByVal name As String)
        MyBase.New(forModel, name)
    End Sub

    ''' <summary>
    ''' Copy constructor copying all set properties and non-pointer MyDependencies from
    ''' <paramref name="copy"/>. The caches are not copied; they are loaded fresh for the copy.
    ''' </summary>
    ''' <param name="copy">Makes copy of the passed in <see cref="BasicModelEvaluator"/>, loading dependencies
    ''' fresh for the copy.</param>
    ''' <param name="forModel">The <see cref="Model"/> to which the cloned case is attached, the cloned case's 
    ''' <see cref="CoactiveElement.ParentBO"/> property will equal <paramref name="forModel"/>, as 
    ''' well as the reciprocal relation: containing map will be set to <paramref name="forModel"/>.
    ''' </param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    Public Sub New(ByVal copy As BasicModelEvaluator, ByVal forModel As Model, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor copying all set properties and non-pointer MyDependencies from <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">Makes copy of the passed in <see cref="ModelEvaluator"/>, loading dependencies
    ''' fresh for the copy</param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    Public Sub New(ByVal copy As BasicModelEvaluator, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

    ''' <summary>
    ''' Standard copy constructor that implicity creates this <see cref="Evaluator"/> 
    ''' </summary>
    ''' <param name="copy">Makes a copy of the passed in <see cref="SOSEvaluator"/>,
    ''' loading dependencies fresh for the copy</param>
    ''' <param name="forModel">The <see cref="Model"/> to which the cloned case is attached,
    ''' the cloned case's 
    ''' <see cref="CoactiveElement.ParentBO"/> property will equal <paramref name="forModel"/>, as 
    ''' well as the reciprocal relation: containing map will be set to <paramref name="forModel"/>.
    ''' </param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    Public Sub New(ByVal copy As SOSEvaluator, ByVal forModel As Model, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    ''' <summary>
    ''' Standard copy constructor that implicity implements this <see cref="Evaluator"/> 
    ''' </summary>
    ''' <param name="copy">Makes a copy of the passed in <see cref="ModelEvaluator"/>, 
    ''' loading dependencies fresh for the copy</param>
    ''' <param name="forModel">The <see cref="Model"/> to which the cloned case is attached, the cloned case's 
    ''' <see cref="CoactiveElement.ParentBO"/> property will equal <paramref name="forModel"/>, as 
    ''' well as the reciprocal relation: containing map will be set to <paramref name="forModel"/>.
    '''</param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    Public Sub New(ByVal copy As ModelEvaluator, ByVal forModel As Model, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    ''' <summary>
    ''' Standard Copy constructor that will implicitly implement the <see cref="Model"/> in <paramref name="copy"/>
    ''' </summary>
    ''' <param name="copy">Makes a copy of the passed in <see cref="ModelEvaluator"/>, 
    ''' loading dependencies fresh for the copy</param>
    ''' <param name="copyUID">True to copy the uid and copy the datetime of the original</param>
    Public Sub New(copy As ModelEvaluator, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region
End Class
