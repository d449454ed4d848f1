' Couples a system-of-systems object model to the SOLLENIX solver through two optimizer classes.
' The abstract SOS optimizer accepts only SOS-specific evaluators and fitness assessors, and it
' rewires response function group references: first for the SOS, then for each selected model,
' then recursively for each echelon. The model-only single-objective optimizer maps one model's
' design space and turns each solver design into an SOSUpgradeConfiguration. It computes responses
' and fitness for that configuration and writes "Overall Fitness" back as objective 0, along with
' constraint values. At each iteration it records solutions into a history-limited data set. Setup
' fills the design-space cache, LoadProblemConfiguration stores the hard-constraint count, and
' every evaluation path reads that count.
Option Strict On
Option Explicit On
Option Infer Off

Imports TMO.OptionComponents.Specific
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports TMO.OptionComponents
Imports SOLLENIX.FrontEnd.Managed
Imports System.Numerics

''' <summary>
''' Abstract base for optimizers bound to a whole SystemOfSystems; derived classes supply the SOS
''' and the concrete evaluator and assessor through the protected constructors.
''' </summary>
<Serializable()> _
Public MustInherit Class JEGAMOSOSOptimizer
    Inherits JEGAMOOptimizer
    Implements ISOSSolver

#Region "Fields"

    ''' <summary>
    ''' Backing store shared by the public FitnessAssessor property and the ISOSSolver
    ''' implementation, so both views always return the same object.
    ''' </summary>
    Private _ftnsAssessor As SOSFitnessAssessor

#End Region

#Region "Functional Methods and Properties"

    ''' <summary>
    ''' Typed backing store read by both Evaluator views; the public Evaluator setter is the only
    ''' path that validates before writing it.
    ''' </summary>
    Private Property SOSEvaluator As SOSEvaluator

    ''' <summary>
    ''' The setter routes through the public Evaluator property, so the type check and
    ''' OnChangedEvaluator run exactly as for direct assignment.
    ''' </summary>
    Private Property ISOSSolver_Evaluator As SOSEvaluator Implements ISOSSolver.Evaluator
        Get
            Return SOSEvaluator
        End Get
        Set(ByVal value As SOSEvaluator)
            Me.Evaluator = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the full design space by the owning SOS to get that SOS's variable map; derived
    ''' classes override GetDesignSpace and so change what this returns.
    ''' </summary>
    Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
        Return Me.GetDesignSpace()(Me.mySOS)
    End Function

    ''' <summary>
    ''' Accepts any FitnessAssessor by signature but stores only SOSFitnessAssessor instances;
    ''' assigning Nothing is allowed and clears the assessor.
    ''' </summary>
    Public Overloads Overrides Property FitnessAssessor() As FitnessAssessor
        Get
            Return Me._ftnsAssessor
        End Get
        Set(ByVal value As FitnessAssessor)
            ' TryCast gives Nothing for a wrong type, so the pair of tests rejects a non-null
            ' wrong type but lets an explicit Nothing through.
            Dim oldValue As SOSFitnessAssessor = TryCast(value, SOSFitnessAssessor)
            If value IsNot Nothing AndAlso oldValue Is Nothing Then
                Throw New Common.Exceptions.ApplicationError( _
                    "A " & Me.GetTypeAndIDString & " requires an SOSFitnessAssessor.  " & _
                    "One of type " & Chr(34) & value.GetType.Name & Chr(34) & _
                    " has been supplied.")
            End If
            ' The previous assessor is captured before the overwrite so the change handler
            ' receives the old value, not the new one.
            Dim ov As SOSFitnessAssessor = Me._ftnsAssessor
            Me._ftnsAssessor = oldValue
            Me.OnChangedFitnessAssessor(ov)
        End Set
    End Property
    ''' <summary>
    ''' Interface view; assignments go through the public property so validation and notification
    ''' still happen.
    ''' </summary>
    Private Property FitnessAssessor_() As SOSFitnessAssessor Implements ISOSSolver.FitnessAssessor
        Get
            Return Me._ftnsAssessor
        End Get
        Set(ByVal value As SOSFitnessAssessor)
            Me.FitnessAssessor = value
        End Set
    End Property

    ''' <summary>
    ''' Same narrowing rule as FitnessAssessor: only SOSEvaluator or Nothing is stored.
    ''' </summary>
    Public Overrides Property Evaluator() As Evaluator
        Get
            Return SOSEvaluator
        End Get
        Set(ByVal value As Evaluator)
            Dim oldValue As SOSEvaluator = TryCast(value, SOSEvaluator)
            If value IsNot Nothing AndAlso oldValue Is Nothing Then
                Throw New Common.Exceptions.ApplicationError( _
                    "A " & Me.GetTypeAndIDString & " requires an SOSEvaluator.  " & _
                    "One of type " & Chr(34) & value.GetType.Name & Chr(34) & _
                    " has been supplied.")
            End If
            ' Old value is captured first so OnChangedEvaluator can compare or detach it.
            Dim ov As SOSEvaluator = SOSEvaluator
            SOSEvaluator = oldValue
            Me.OnChangedEvaluator(ov)
        End Set
    End Property

    ''' <summary>
    ''' Checks response functions against the owning SOS rather than a single model.
    ''' </summary>
    Public Overrides Function CheckAllResponseFunctionsInGroups( _
        Optional ByVal errLog As Log = Nothing) As Log
        Return Me.CheckAllResponseFunctionsInGroups(Me.mySOS, errLog)
    End Function

    ''' <summary>
    ''' Runs after the base resolution, then resolves SOS-level groups, then model-level groups,
    ''' then echelon groups, each with its own ID converter.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Resolve DV, env and other rfgs.  The conversion function always uses the given mentor (and the extensions of its lineage)
        Dim cv As Converter(Of Guid, Guid) = Function(id As Guid) Me.mySOS.ResolveID(id)

        Me.ResolveResponseFunctionGroupReferences( _
           Of SOSConstraint)(Me.mySOS.Constraints, cv)
        Me.ResolveResponseFunctionGroupReferences( _
           Of NecessitationSOSSuboptionDependency)(Me.mySOS.NecessitationSuboptionDependencies, cv)
        Me.ResolveResponseFunctionGroupReferences( _
           Of ObviationSOSSuboptionDependency)(Me.mySOS.ObviationSuboptionDependencies, cv)

        ' The converter is replaced per model so IDs inside a model's constraints and dependencies
        ' are resolved against that model, not the SOS.
        For Each myMod As Model In Me.mySOS.SelectedModels
            cv = Function(id As Guid) myMod.ResolveID(id)
            Me.ResolveResponseFunctionGroupReferences( _
                Of ModelConstraint)(myMod.Constraints, cv)
            Me.ResolveResponseFunctionGroupReferences( _
               Of NecessitationModelSuboptionDependency)(myMod.NecessitationSuboptionDependencies, cv)
            Me.ResolveResponseFunctionGroupReferences( _
               Of ObviationModelSuboptionDependency)(myMod.ObviationSuboptionDependencies, cv)
        Next myMod

        ' Resolve Echelon constraint references
        For Each myEch As Echelon In Me.mySOS.Subechelons
            ' Each top-level echelon starts a depth-first walk through its subechelons.
            Me.ResolveEchelonGroupEntries(myEch)
        Next myEch

    End Sub

    ''' <summary>
    ''' After the base state is read, optional child nodes restore the evaluator and assessor; a
    ''' missing node leaves the current value untouched.
    ''' </summary>
    Public Overrides Function Deserialize( _
        ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forVersion As Version, _
        Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim evalNode As IInputArchiveNode = _
            from.FirstChildOfType(GetType(Evaluator), False)
        If evalNode IsNot Nothing Then
            ' Assigning through the property applies the SOSEvaluator type check; only the first
            ' deserialized object is kept.
            Me.Evaluator = evalNode.Deserialize(Of Evaluator)(typeTag, errLog, mySOS).First
        End If
        Dim ftnsNode As IInputArchiveNode = _
            from.FirstChildOfType(GetType(FitnessAssessor), False)
        If ftnsNode IsNot Nothing Then
            ' Same pattern as the evaluator: validated through the property, first result only.
            Me.FitnessAssessor = ftnsNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, mySOS).First
        End If
        Return errLog
    End Function

#End Region 'Functional Methods and Properties

#Region "Implementations helpers"

    ''' <summary>
    ''' A fresh extractor is returned on every read; no instance is cached.
    ''' </summary>
    Protected Overrides ReadOnly Property ResponseSetExtractor() As IResponseSetExtractor
        Get
            Return New SOSResponseSetExtractor
        End Get
    End Property

    ''' <summary>
    ''' Resolves this echelon's constraint references against the echelon itself, then recurses into
    ''' each subechelon so nested echelons use their own resolver.
    ''' </summary>
    Private Sub ResolveEchelonGroupEntries(ByVal forEch As Echelon)

        Dim cv As Converter(Of Guid, Guid) = Function(id As Guid) forEch.ResolveID(id)

        Me.ResolveResponseFunctionGroupReferences( _
            Of EchelonConstraint)(forEch.Constraints, cv)

        For Each n As Echelon In forEch.Subechelons
            Me.ResolveEchelonGroupEntries(n)
        Next
    End Sub

#End Region 'Implementations helpers

#Region "Constructors"

    Protected Sub New(ByVal forSOS As SystemOfSystems, _
                      ByVal name As String, _
                      ByVal evaler As SOSEvaluator, _
                      ByVal ftnsAssessor As SOSFitnessAssessor)

        ' The base constructor runs before the evaluator is set, so the base sees no evaluator
        ' during its own construction.
        MyBase.New(name, forSOS)
        ' Set this here to make sure it gets the "Evaluator" tag.
        Me.Evaluator = evaler
        ' The assessor is written straight to the field, skipping OnChangedFitnessAssessor, unlike
        ' the evaluator on the line above.
        Me._ftnsAssessor = ftnsAssessor
    End Sub

    Protected Sub New(ByVal copy As JEGAMOSOSOptimizer, _
                       ByVal forSOS As SystemOfSystems, _
                       Optional ByVal copyUID As Boolean = True)
        ' Copies base state into the target SOS; the evaluator and assessor are then cloned
        ' against that same SOS so their references point into it.
        MyBase.New(copy, forSOS, copyUID)
        ' Only a present evaluator is cloned; otherwise the new instance keeps whatever the base
        ' left.
        If copy.Evaluator IsNot Nothing Then
            Me.Evaluator = _
                DirectCast(copy.SOSEvaluator.Clone(forSOS, copyUID), SOSEvaluator)
        End If

        ' Same conditional clone for the assessor, written directly to the field.
        If copy._ftnsAssessor IsNot Nothing Then
            Me._ftnsAssessor = _
                DirectCast(copy._ftnsAssessor.Clone(forSOS, copyUID), SOSFitnessAssessor)
        End If
    End Sub

    ''' <summary>
    ''' Copies within the same SOS; unlike the three-argument form, copyUID defaults to False here,
    ''' so new IDs are generated unless asked.
    ''' </summary>
    Protected Sub New(ByVal copy As JEGAMOSOSOptimizer, _
                       Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region 'Constructors

End Class 'JEGAMOSOSOptimizer

''' <summary>
''' This object replaces the JEGASOModelOptimizer as the standard for models.
''' </summary>
<Serializable(), TypeName("SOLLENIX single objective model only optimizer")> _
Public Class JEGASOModelOnlyOptimizer
    Inherits JEGASOModelOptimizer

#Region "Fields"

    ''' <summary>
    ''' Holds a cache of the SOS-wide design space until it is used.
    ''' </summary>
    Private _dSpace As DesignSpace

    ''' <summary>
    ''' Holds a dataset on every design solution.
    ''' </summary>
    Private _solutions As NewIterationDataSet

    ''' <summary>
    ''' Stores the number of hard constraints so that the designs can be evaluated as quickly during
    ''' repair based solutions.
    ''' </summary>
    Private _hardConCt As Integer

    ''' <summary>
    ''' Flags whether Dispose(bool) has been called yet for this object.
    ''' </summary>
    Private _disposedValue As Boolean

#End Region

#Region "Functional Methods and Properties"

    ''' <summary>
    ''' Resolves the display name from this type's metadata via the "Name" key.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of JEGASOModelOnlyOptimizer)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone( _
        ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) _
        As IModelEntity
        ' Model-scoped clone: the copy binds to the given model.
        Return New JEGASOModelOnlyOptimizer(Me, forModel, copyUID)
    End Function

    Public Overrides Function Clone( _
        ByVal forSOS As SystemOfSystems, _
        Optional ByVal copyUID As Boolean = False) As ISOSEntity
        ' Finds the counterpart of this optimizer's model in the target SOS by resolving its GUID,
        ' so the clone binds to that SOS's model instance.
        Dim newMod As Model = forSOS.Models(forSOS.ResolveID(MyBase.myModel.GUID))
        Return New JEGASOModelOnlyOptimizer(Me, newMod, copyUID)
    End Function

    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        ' Uses the cached design space when Setup has filled it; otherwise it maps the model
        ' afresh without storing the result.
        Return If(Me._dSpace, ModelConfigurationFormulator.MapCompleteDesignSpace(MyBase.myModel)).ComputeSizeOfSearchSpace
    End Function

    Public Overrides Function GetDesignSpace() As DesignSpace
        ' Same cache-or-map rule; a freshly mapped space is not stored, so callers before Setup
        ' get a new map each time.
        Return If(Me._dSpace, ModelConfigurationFormulator.MapCompleteDesignSpace(MyBase.myModel))
    End Function

    Public Overrides Function CreateUpgradeConfig _
        (ByVal extractor As IVariableExtractor, Optional ByVal desMap As DesignSpace = Nothing) _
        As SOSUpgradeConfiguration
        ' Builds a configuration holding only this optimizer's model; the shared upgrades are
        ' passed by reference so the formulator can add to them.
        Dim ret As New SOSUpgradeConfiguration(MyBase.mySOS)
        ' Callers may pass a precomputed space to avoid remapping.
        If desMap Is Nothing Then desMap = Me.GetDesignSpace()
        ret.Item(MyBase.myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration( _
            extractor, desMap.TotalVariables, _
            MyBase.myModel, ret.SharedUpgrades, _
            desMap(MyBase.myModel))

        Return ret
    End Function

    Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log
        ' Refreshes the design-space cache at the start of each run so later edits to the model
        ' are reflected.
        Me._dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(MyBase.myModel)
        ' A new data set replaces the previous one, so results from an earlier run are not kept;
        ' the label includes the start time.
        Me._solutions = New NewIterationDataSet(MyBase.mySOS, "Results of " & Me.StringID & " @ " & Date.Now.ToString())
        ' The new set must take the current history length, because it does not inherit it.
        Me._solutions.HistoryLength = HistoryLength
        Return MyBase.Setup(errLog)
    End Function

    ''' <summary>
    ''' Evaluates one design; any extra configurations the evaluator produces are turned into new
    ''' designs and added to injections for the solver.
    ''' </summary>
    Public Overrides Function Evaluate(ByVal des As MDesign, ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean

        ' A design that already carries a configuration skips evaluation and goes straight to
        ' local search.
        Dim retConf As SOSUpgradeConfiguration = TryCast(des.GetTag, SOSUpgradeConfiguration)
        Try
            If retConf Is Nothing Then
                Dim rfgs As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = Me.ResponseFunctionGroups

                retConf = Me.BuildUpgradeConfiguration(des)
                ' The Second element of the result holds extra configurations produced during
                ' evaluation; it may be Nothing.
                Dim otherConfs As List(Of SOSUpgradeConfiguration) = MyBase.Evaluator.ComputeAllResponses(retConf, MyBase.RunLog).Second
                MyBase.FitnessAssessor.AssessFitness(retConf, MyBase.ResponseFunctionGroups, MyBase.RunLog)
                des.SetTag(retConf)
                ' Objective index 0 matches the single maximize objective added in
                ' LoadProblemConfiguration.
                des.SetObjective(0, retConf.Item("Overall Fitness"))
                SOLLENIXInterface.RecordConValues(MyBase.myModel, des, retConf.Item(MyBase.myModel), 0UI, Me._hardConCt)
                ' Works as a FIFO queue: each extra configuration may produce more, which are
                ' appended and handled in turn. If the first call yields [A, B] and A yields [C],
                ' the order is A, B, C, and three designs are injected.
                While otherConfs IsNot Nothing AndAlso otherConfs.Count > 0
                    Dim otherConf As SOSUpgradeConfiguration = otherConfs.Item(0)
                    otherConfs.RemoveAt(0)
                    Dim temp As List(Of SOSUpgradeConfiguration) = MyBase.Evaluator.ComputeAllResponses(otherConf, MyBase.RunLog).Second
                    If temp IsNot Nothing Then otherConfs.AddRange(temp)
                    MyBase.FitnessAssessor.AssessFitness(otherConf, MyBase.ResponseFunctionGroups, MyBase.RunLog)
                    ' Starts from the evaluated design; its variables are then overwritten from
                    ' the extra configuration.
                    Dim newDes As MDesign = MDesign.Create(des)
                    Dim it As IList(Of Double) = _
                        SOSConfigurationFormulator.GetUpgradeList( _
                        otherConf, Me.GetDesignSpace, Nothing)
                    ' Variable indices follow the order of GetUpgradeList, which must match
                    ' the design space that SOLLENIX was given.
                    Dim j As ULong = 0UL
                    ' Variables are written in sequence from index 0, so the list must cover the
                    ' same variables in the same order as the solver's design space.
                    For Each value As Double In it
                        newDes.SetVariable(j, value)
                        j += 1UL
                    Next
                    ' Tagging the new design lets a later Evaluate call skip straight to local
                    ' search for it.
                    newDes.SetTag(otherConf)
                    newDes.SetObjective(0, otherConf.Item("Overall Fitness"))
                    SOLLENIXInterface.RecordConValues(MyBase.myModel, newDes, otherConf.Item(MyBase.myModel), 0UI, Me._hardConCt)
                    injections.Add(newDes)
                End While
            End If
            ' Runs for both freshly evaluated and previously tagged designs, possibly adding more
            ' injections.
            MyBase.PerformLocalSearch(retConf, des, MyBase.GetDesignSpaceMap(), injections, Me._hardConCt)
            Return True

        Catch e As Exception
            Dim l As LogEntry = MyBase.RunLog.AddEntry(LogCategories.Error, _
                "Exception of type " & e.GetType.FullName & _
                " was caught while evaluating design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, True) & _
                """" & Environment.NewLine & "The associated design will be " & _
                "considered ill-conditioned by SOLLENIX and discarded.", Nothing)
            ' Attaches the design's index list and whatever configuration existed when the
            ' exception occurred, which may be Nothing.
            l.UserData = MakePair( _
                SOLLENIXInterface.BuildIndexList(des), retConf)
            ' False tells the caller the design failed, as the logged message states.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Batch form: builds configurations for all untagged designs, evaluates them in one call, then
    ''' writes objectives and constraints for every design.
    ''' </summary>
    Public Overrides Function SOLLENIXEvaluate(ByVal designs As DesignVector, ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean
        Dim configs As New List(Of SOSUpgradeConfiguration)(designs.Count)
        Try
            Dim retVal As Boolean = True
            ' The first pass collects only designs without a tag, so already-evaluated designs are
            ' not recomputed.
            For i As Integer = 0 To designs.Count - 1
                Dim d As MDesign = designs.Item(i)
                Dim uc As SOSUpgradeConfiguration = TryCast(d.GetTag, SOSUpgradeConfiguration)
                If uc Is Nothing Then
                    uc = Me.BuildUpgradeConfiguration(d)
                    configs.Add(uc)
                    d.SetTag(uc)
                End If
            Next
            ' With nothing new to evaluate, the evaluator and assessor are not called at all.
            If configs.Count > 0 Then
                MyBase.Evaluator.ComputeAllResponses(configs, MyBase.RunLog)
                MyBase.FitnessAssessor.AssessFitness(configs, MyBase.ResponseFunctionGroups, MyBase.RunLog)
            End If
            ' The second pass covers every design, including ones tagged before this call.
            For i As Integer = 0 To designs.Count - 1
                Dim d As MDesign = designs.Item(i)
                Dim cfg As SOSUpgradeConfiguration = TryCast(d.GetTag, SOSUpgradeConfiguration)
                If cfg Is Nothing Then Throw New Common.Exceptions.ApplicationError( _
                    "Unable to extract upgrade configuration from supposedly evaluated design.")

                Dim modCfg As ModelUpgradeConfiguration = cfg.Item(MyBase.myModel)
                ' A design without responses is marked ill-conditioned and the overall result
                ' becomes False, but the remaining designs are still processed.
                If Not modCfg.HasResponses() Then
                    d.SetIllconditioned(True)
                    retVal = False
                Else
                    d.SetObjective(0UL, cfg.Item("Overall Fitness"))
                    SOLLENIXInterface.RecordConValues(MyBase.myModel, d, modCfg, 0UI, Me._hardConCt)
                End If
            Next

            Return retVal

        Catch e As Exception
            Dim l As LogEntry = MyBase.RunLog.AddEntry(LogCategories.Error, _
                "Exception of type " & e.GetType.FullName & _
                " was caught while evaluating design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, True) & _
                """" & Environment.NewLine & "The associated design will be " & _
                "considered ill-conditioned by SOLLENIX and discarded.", Nothing)
            ' Any exception makes the whole batch return False; designs already updated keep their
            ' changes.
            Return False
        End Try

    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' Base checks run first; this override only adds an error and never removes one.
        errLog = MyBase.VerifyUsability(errLog)
        Dim alreadyHaveUpgradesComp As Boolean = False
        ' An error is logged when the model has no selected local technology options.
        If MyBase.myModel.SelectedLocalTechnologyOptions.Count = 0 AndAlso Not alreadyHaveUpgradesComp Then
            errLog.AddEntry(LogCategories.Error, _
                FirstCharUpper(MyBase.myModel.GetTypeAndIDString) & " has no selected local " & _
                "technology upgrade options or variables.  Therefore it cannot be optimized.  Please add " & _
                "technology options and/or variables and try again.", Nothing)
        End If
        Return errLog
    End Function

    Public Overrides ReadOnly Property AllData() As IterationDataSet
        Get
            ' Exposes the live data set, not a copy.
            Return Me._solutions
        End Get
    End Property

    Public Overrides Sub RemoveCurrentData()
        ' Clears the recorded history but keeps the same data set instance.
        Me._solutions.Clear()
    End Sub

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Copies within the same model.
        Return New JEGASOModelOnlyOptimizer(Me, copyUID)
    End Function

    Public Overrides Function CheckAllResponseFunctionsInGroups _
               (Optional ByVal errLog As Log = Nothing) As Log
        ' Checks against this optimizer's model instead of the whole SOS.
        Return Me.CheckAllResponseFunctionsInGroups(MyBase.myModel, errLog)
    End Function

#End Region 'Functional Methods and Properties

#Region "Implementations helpers"

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The data set is disposed only once and only on explicit disposal, not from a finalizer
        ' path.
        If Not Me._disposedValue AndAlso disposing Then
            Me._solutions.Dispose()
        End If
        ' The flag is set on both paths, so a later explicit Dispose no longer disposes the data
        ' set.
        Me._disposedValue = True
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Function Deserialize _
       (ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, _
        ByVal forVersion As System.Version, _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base restores the evaluator and assessor first; the saved solution history is then
        ' loaded if present.
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

        Dim hisNode As IInputArchiveNode = _
            from.FirstChildOfType(GetType(NewIterationDataSet), True)
        If hisNode IsNot Nothing Then
            Me._solutions = hisNode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, MyBase.mySOS).First
        End If
        ' The history length is reapplied whether or not a data set was loaded, so the current
        ' setting overrides any stored one.
        Me._solutions.HistoryLength = HistoryLength
        Return errLog
    End Function

    ''' <summary>
    ''' Accesses the stored number of hard constraints without recounting them.
    ''' </summary>
    Protected ReadOnly Property HardConstraintCount() As Integer
        Get
            ' The value is zero until LoadProblemConfiguration counts the hard constraints.
            Return Me._hardConCt
        End Get
    End Property

    ''' <summary>
    ''' Given am extractor, this instance creates an appropriate
    ''' SOSUpgradeConfiguration.
    ''' </summary>
    ''' <param name="extractor">
    ''' The extractor to use to extract variables from.
    ''' </param>
    ''' <returns>
    ''' A fully formed SOSUpgradeConfiguration ready to evaluate constraints
    ''' and responses.
    ''' </returns>
    Protected Overrides Function BuildUpgradeConfiguration( _
       ByVal extractor As IVariableExtractor) As SOSUpgradeConfiguration
        ' Only this model's slice of the design space is extracted into the configuration.
        Dim retConf As SOSUpgradeConfiguration = New SOSUpgradeConfiguration(MyBase.mySOS)
        Dim desSpace As DesignSpace = Me.GetDesignSpace()
        ' The bounds pair gives the range of this model's variables within the whole design space,
        ' passed as its two ends.
        Dim dvCts As Pair(Of Integer, Integer) = desSpace.Bounds(MyBase.myModel)
        Dim mupc As ModelUpgradeConfiguration = _
            ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, _
            dvCts.First, dvCts.Second, MyBase.myModel, _
            retConf.SharedUpgrades, Me.GetDesignSpaceMap, Nothing)
        ' Keyed by the model so later lookups such as cfg.Item(myModel) find it.
        retConf.Item(MyBase.myModel) = mupc
        Return retConf
    End Function

    ''' <summary>
    ''' Sets up the SOLLENIX problem configuration according to the model.
    ''' </summary>
    ''' <param name="config">
    ''' The problem configuration to be set up.
    ''' </param>
    ''' <returns>
    ''' True to indicate that the configuration is valid, False to indicate that
    ''' there are errors in specifying a valid SOLLENIX problem.
    ''' </returns>
    Protected Overrides Function LoadProblemConfiguration _
        (ByVal config As MProblemConfig) As Boolean

        ' The objective name is a label; evaluations set it by index 0.
        config.AddNonlinearMaximizeObjective("Fitness")

        ' Load vars
        MyBase.LoadVariables(config, Me._dSpace)

        ' Load hard constraints
        Me._hardConCt = SOLLENIXInterface.LoadHardConstraints(MyBase.myModel, config)

        ' The base configuration runs after variables and constraints are loaded, so it sees the
        ' full problem.
        Return MyBase.LoadProblemConfiguration(config)
    End Function

    ''' <summary>
    ''' Retrieves the best solutions to this point in the process of solving.
    ''' </summary>
    Protected Overrides Sub RecordBests()
        ' Records the solver's current solution set under the current step.
        Me.RecordSolutions(MyBase.Algorithm.GetCurrentSolution)
    End Sub

    ''' <summary>
    ''' Takes and records each design in the provided vector.
    ''' </summary>
    Protected Sub RecordSolutions(ByVal solVec As SolutionVector, _
                                  Optional ByVal iteration As Integer = -1)

        ' Ensure that we've got at least one point.
        If solVec.Count = 0 Then
            ' When the solver reports no solutions, the single best design is used if one exists;
            ' otherwise the vector stays empty and nothing is recorded.
            Dim fac As MSolution = MyBase.Algorithm.GetBestDesign()
            If fac IsNot Nothing Then solVec.Add(fac)
        End If

        ' If no iteration provided, grab one from the interface
        If iteration = -1 Then iteration = MyBase.CurrentStep

        ' Build the data set to ret and loop around the iteration locking in
        ' the best fitness as the first design's fitness.
        Dim ds As NewIterationData = New NewIterationData(MyBase.mySOS, iteration, Double.MinValue)
        ' The flag makes only the first design's fitness become the data's user data.
        Dim gotFit As Boolean = False
        Dim bestFit As Double = Double.MinValue
        For Each des As MSolution In solVec
            ' Untagged designs are evaluated here with no run log, so their failures are not
            ' logged.
            Dim retConf As SOSUpgradeConfiguration = TryCast(des.GetTag(), SOSUpgradeConfiguration)
            If retConf Is Nothing Then
                retConf = Me.BuildUpgradeConfiguration(des)
                MyBase.Evaluator.ComputeAllResponses(retConf, Nothing)
                MyBase.FitnessAssessor.AssessFitness(retConf, MyBase.ResponseFunctionGroups, Nothing)
            End If
            If Not gotFit Then
                bestFit = retConf.Item("Overall Fitness")
                ds.SetUserData(bestFit)
                gotFit = True
            End If

            ' Duplicate configurations, matched by GUID, are added only once.
            If Not ds.Configurations.ContainsKey(retConf.GUID) Then
                ' Add the configuration.
                ds.AddConfiguration(retConf)
            End If

        Next des

        ' An iteration with no configurations leaves the history unchanged.
        If ds.Configurations.Count > 0 Then
            ' Add the data to the data set.
            Me._solutions.Add(ds)
        End If
    End Sub

    Protected Overrides Function LoadAlgorithmConfiguration _
            (ByVal config As MAlgorithmConfig, ByVal pdb As MParameterDatabase) As Boolean
        ' A base failure stops seeding.
        If Not MyBase.LoadAlgorithmConfiguration(config, pdb) Then Return False
        If Not Me.UseEnumerativeInitialization Then Return True 'in this case, the runner handles it.
        If pdb.GetString("method.initialization_type") = "flat_file" Then Return True   'in this case, one or more flat file has been given, and the enumerative initialization is to be excluded

        'Add the design immediately about the pareto front
        Dim cfgs As IReadOnlyCollection(Of SOSUpgradeConfiguration) = _
            MyBase.PerformStackelbergIterations _
            (MyBase.GetDesignSpaceMap(), New ModelResponseSetExtractor(MyBase.myModel))
        config.SetInitializerName("double_matrix")
        ' Only one design is seeded; extra configurations are ignored by the Exit For below.
        Dim numDesignsToAdd As Integer = 1
        Dim ma As DoubleMatrix = New DoubleMatrix(numDesignsToAdd)
        Dim i As Integer = 0
        Dim dsm As DesignSpaceMap = MyBase.GetDesignSpaceMap
        For Each cfg As SOSUpgradeConfiguration In cfgs
            If i >= numDesignsToAdd Then
                Exit For
            End If
            ' Converts the model's configuration into variable values in the map's order.
            Dim upgrType As IList(Of Double) = _
                ModelConfigurationFormulator.GetUpgradeList( _
                cfg.ModelUpgradeConfigs(MyBase.myModel), dsm, Nothing)

            Dim dv As DoubleVector = New DoubleVector(dsm.NumVariables)
            ' Copies exactly NumVariables values; with 3 variables, indices 0 to 2 are taken and
            ' any further values are dropped.
            For j As Integer = 0 To dsm.NumVariables - 1
                dv.Add(upgrType(j))
            Next
            ma.Add(dv)
            i = i + 1
        Next
        ' The seeded matrix is passed to SOLLENIX through this parameter, matching the
        ' "double_matrix" initializer set above.
        pdb.AddDoubleMatrixParam("method.sollenix.design_matrix", ma)
        Return True
    End Function

    Private Overloads Function BuildUpgradeConfiguration _
        (ByVal extractor As IVariableExtractor, ByVal ct As UInteger) _
        As SOSUpgradeConfiguration
        ' Variant taking an explicit variable count instead of the model's design-space bounds.
        Dim retConf As SOSUpgradeConfiguration = New SOSUpgradeConfiguration(MyBase.mySOS)
        Dim mupc As ModelUpgradeConfiguration = _
           ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, CInt(ct), MyBase.myModel, _
           retConf.SharedUpgrades, Me.GetDesignSpaceMap)
        retConf.Item(MyBase.myModel) = mupc
        Return retConf
    End Function

    ''' <summary>
    ''' When the maximum number of solutions to hold changes,
    ''' this instance adjusts its data set accordingly.
    ''' </summary>
    Private Sub me_ChangedHistoryLength _
        (ByVal sender As SOLLENIXInterface, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Integer)) _
        Handles Me.ChangedHistoryLength
        ' Keeps the data set's limit in step with the optimizer's setting as it changes.
        Me._solutions.HistoryLength = args.NewValue
    End Sub

#End Region 'Implementations helpers

#Region "Constructors"

    ''' <summary>
    ''' Standard Constructor
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")> _
    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' Uses a fixed default name.
        Me.New("SOLLENIX Single Objective Model Optimizer", forSOS)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of this elemental type.
    ''' </summary>
    ''' <param name="name">
    ''' The name to which to initialize this named entity.
    ''' </param>
    Public Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
        ' Make sure that you add the listener that liskens for changes in the 
        ' solution listing impact of the history length first in case the
        ' following initializations desire it.
        MyBase.New(name, forSOS)
        Me._hardConCt = 0
        ' An empty data set exists from construction, so AllData and RemoveCurrentData work before
        ' Setup.
        Me._solutions = New NewIterationDataSet(MyBase.mySOS)
    End Sub

    Public Sub New(ByVal forModel As Model)
        ' Same default name as the SOS constructor.
        Me.New("SOLLENIX Single Objective Model Optimizer", forModel)
    End Sub

    Public Sub New(ByVal name As String, ByVal forModel As Model)
        ' A model constructed optimizer starts with a basic evaluator and a summing fitness
        ' assessor using the default normalizer.
        MyBase.New(forModel, name, _
                   New BasicModelEvaluator(forModel), _
                   New SummingModelFitnessAssessor(forModel, SolverInterface.DefaultNormalizer))
        Me._hardConCt = 0
        Me._solutions = New NewIterationDataSet(MyBase.mySOS)
    End Sub

    Public Sub New(ByVal copy As JEGASOModelOnlyOptimizer, _
                   ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
        ' The hard-constraint count is not copied; it stays zero until LoadProblemConfiguration
        ' runs on the copy.
        Me._hardConCt = 0
        ' History is cloned into the copy's SOS so recorded configurations belong to it.
        Me._solutions = DirectCast(copy._solutions.Clone(MyBase.mySOS, copyUID), NewIterationDataSet)
    End Sub

    Public Sub New(ByVal copy As JEGASOModelOnlyOptimizer, _
                   Optional ByVal copyUID As Boolean = False)
        ' Copies for the same model, generating new IDs by default.
        Me.New(copy, copy.myModel, copyUID)
    End Sub

#End Region 'Constructors

End Class 'JEGASOModelOnlyOptimizer
