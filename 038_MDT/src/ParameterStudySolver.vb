' Runs a parameter study on a site: it sweeps a single design variable through each of its option
' choices and evaluates and scores one choice per step. The constructor that takes a configuration
' works on a clone of the site and copies the configuration's spec selections into it, making
' unselected design-option realizations taboo. Setup builds the result set and a solution vector
' whose first entry is the current choice index. Each StepOne call turns that vector into an
' upgrade configuration, evaluates and scores it, records it, then advances the index until every
' choice of the swept variable has been visited. VerifyUsability checks that exactly one variable
' has more than one selection.
Imports Common.Logging

<Common.Util.TypeName("parameter study solver")>
Public Class ParameterStudySolver
    Inherits DRANONO.SolverInterface
    Implements DRANONO.ISOSSolver, ISiteEntity, IMDTSolver

    Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, Common.Events.ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, Common.Events.ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, Common.Events.ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, Common.Events.ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled
    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

    ''' <summary>
    ''' Holds the same object as mySOS, cast to Site; the constructors set it from SystemOfSystems.
    ''' </summary>
    Private WithEvents mySite As Site
    ''' <summary>
    ''' Cached design space, built on first use by GetDesignSpace; copies start without it and
    ''' rebuild their own.
    ''' </summary>
    Private _dSpace As DRANONO.DesignSpace = Nothing
    Private _solutions As DRANONO.NewIterationDataSet
    Private _evaluator As DRANONO.SOSEvaluator
    Private _ftnsAssessor As DRANONO.SOSFitnessAssessor
    ''' <summary>
    ''' Solution vector fed to the configuration formulator; index 0 is the choice index being swept
    ''' and doubles as CurrentStep. It stays Nothing until Setup runs.
    ''' </summary>
    Private _currSol As Common.Collections.List(Of Double)

    Public Property Configuration As ParameterStudyConfig

    Public ReadOnly Property RunLog As Common.Logging.Log = New Common.Logging.Log()

    Public Overrides ReadOnly Property AllData As DRANONO.IterationDataSet
        Get
            Return _solutions
        End Get
    End Property

    Public Property Site As Site Implements ISiteEntity.Site
        Get
            ' The site is the system of systems given to the base constructor, which for the
            ' configured constructor is a clone rather than the caller's site.
            Return DirectCast(mySOS, Site)
        End Get
        Set(s As Site)
            Throw New Common.Exceptions.ApplicationError("Cannot reset the site on a Solver.")
        End Set
    End Property

    Public WriteOnly Property Site(undos As Common.Undoing.IUndoPack) As Site Implements ISiteEntity.Site
        Set(s As Site)
            Throw New Common.Exceptions.ApplicationError("Cannot reset the site on a Solver.")
        End Set
    End Property

    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
    End Sub

    Public Sub Install(into As Site, Optional undos As Common.Undoing.IUndoPack = Nothing) Implements ISiteEntity.Install
        Throw New Common.Exceptions.ApplicationError("Cannot install a solver into a site.")
    End Sub

    ''' <summary>
    ''' Only raises OnRemoved with the undo pack; it does no cleanup of its own.
    ''' </summary>
    Public Overridable Sub OnDeleted(undos As Common.Undoing.IUndoPack) Implements ISiteEntity.OnDeleted
        RaiseEvent OnRemoved(Me, New Common.Events.UndoPackEventArgs(undos))
    End Sub

    Public Overrides Sub RemoveCurrentData()
        ' _solutions is only created by Setup or Deserialize, so this needs one of them to have
        ' run first.
        _solutions.Clear()
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ParameterStudySolver)(Me, "Name")
        End Get
    End Property

    Public Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
        Return New ParameterStudySolver(Me, forSite, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As DRANONO.SystemOfSystems, Optional copyUID As Boolean = False) As DRANONO.ISOSEntity
        If forSOS Is Nothing Then
            Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString() & " for a null system of systems.")
        End If
        Dim forSite As Site = TryCast(forSOS, Site)
        If forSite Is Nothing Then
            Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString() & " for " & forSOS.GetTypeAndIDString() & " which is not a Site")
        End If
        ' Same copy path as the ISiteEntity overload, reached only once forSOS is known to be a
        ' Site.
        Return New ParameterStudySolver(Me, forSite, copyUID)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New ParameterStudySolver(Me, copyUID)
    End Function

    Public Overrides Function ComputeSolutionSpaceSize() As System.Numerics.BigInteger
        Dim spaceMap As DRANONO.SingleOptionDesignSpaceMap = FindCurrentDesignSpaceMap()
        ' Returns 0 when the iterable entity is neither a microgrid nor a water entity; otherwise
        ' the choice count of the first option variable, which is the number of steps a full sweep
        ' takes.
        Return If(spaceMap Is Nothing, 0, spaceMap.TotalOptionChoiceIndices(0))
    End Function

    Public Overrides Property Evaluator As DRANONO.Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As DRANONO.Evaluator)
            ' Nothing is accepted and clears the evaluator; any non-SOS evaluator throws before
            ' the field changes, so a failed set leaves the old one in place.
            Dim sosEval As DRANONO.SOSEvaluator = TryCast(value, DRANONO.SOSEvaluator)
            If value IsNot Nothing AndAlso sosEval Is Nothing Then
                Throw New Common.Exceptions.ApplicationError("A " & Me.GetTypeAndIDString() & " requires an SOSEvaluator.  One of type """ & value.GetType().Name & """ has been supplied.")
            End If
            Dim oldEval As DRANONO.SOSEvaluator = _evaluator
            _evaluator = sosEval
            ' The previous evaluator is passed after the swap so base-class listeners can see both
            ' the old and the new value.
            MyBase.OnChangedEvaluator(oldEval)
        End Set
    End Property

    Public Overrides Property FitnessAssessor As DRANONO.FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As DRANONO.FitnessAssessor)
            ' Same rule as Evaluator: Nothing or an SOSFitnessAssessor only, with the old assessor
            ' reported after the swap.
            Dim sosAssessor As DRANONO.SOSFitnessAssessor = TryCast(value, DRANONO.SOSFitnessAssessor)
            If value IsNot Nothing AndAlso sosAssessor Is Nothing Then
                Throw New Common.Exceptions.ApplicationError("A " & Me.GetTypeAndIDString() & " requires an SOSFitnessAssessor.  One of type """ & value.GetType().Name & """ has been supplied.")
            End If
            Dim oldAssessor As DRANONO.SOSFitnessAssessor = _ftnsAssessor
            _ftnsAssessor = sosAssessor
            MyBase.OnChangedFitnessAssessor(oldAssessor)
        End Set
    End Property

    Private Property ISOSSolver_Evaluator As DRANONO.SOSEvaluator Implements DRANONO.ISOSSolver.Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As DRANONO.SOSEvaluator)
            ' Routed through the public setter so the type check and change notification also run
            ' for the interface path.
            Evaluator = value
        End Set
    End Property

    Private Property ISOSSolver_FitnessAssessor As DRANONO.SOSFitnessAssessor Implements DRANONO.ISOSSolver.FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As DRANONO.SOSFitnessAssessor)
            FitnessAssessor = value
        End Set
    End Property

    Public Overrides ReadOnly Property CurrentStep As Integer
        Get
            ' Before Setup, and on a solver that was never set up, the step reads as 0.
            If _currSol IsNot Nothing Then
                Return CInt(_currSol(0))
            End If
            Return 0
        End Get
    End Property

    Public Overrides Function CreateUpgradeConfig(extractor As DRANONO.IVariableExtractor, Optional desMap As DRANONO.DesignSpace = Nothing) As DRANONO.SOSUpgradeConfiguration
        Dim upgradeConfig As New SiteUpgradeConfiguration(Me.Site)
        ' Unlike BuildUpgradeConfiguration, this passes a new empty solution list rather than the
        ' current step's values.
        Dim sol As New Common.Collections.List(Of Double)(GetDesignSpace().TotalVariables)
        DRANONO.SOSConfigurationFormulator.LoadUpgradeConfiguration(upgradeConfig, sol, Me.Site, GetDesignSpace(), Nothing)
        Return upgradeConfig
    End Function

    Public Overrides Function GetDesignSpace() As DRANONO.DesignSpace
        If _dSpace Is Nothing Then
            ' Mapped once per solver instance; later calls, including every StepOne, reuse this
            ' map.
            _dSpace = DRANONO.SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        End If
        Return _dSpace
    End Function

    Public Overrides Function Setup(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Clears the run log first so messages from a previous run are not merged into this run's
        ' result.
        RunLog.Clear()
        _solutions = New DRANONO.NewIterationDataSet(mySOS, "Results of " & Me.StringID & " @ " & DateTime.Now.ToString())
        ' Seeds the result set with iteration 0 at fitness Double.MinValue; StepOne appends each
        ' configuration to the last data item of the last iteration, so the set must not be empty.
        Dim initData As New DRANONO.NewIterationData(mySOS, 0, Double.MinValue)
        _solutions.Add(initData)
        MyBase.Reset()
        MyBase.Start()
        MyBase.RaiseBeforeSetupEvent()
        GetDesignSpace()
        MyBase.RaiseAfterSetupEvent()
        Dim dSpace As DRANONO.DesignSpace = GetDesignSpace()
        ' Capacity is TotalVariables, but only TotalOptionVariables zeros are added, so the sweep
        ' starts at choice 0 and every other option variable is fixed at index 0.
        _currSol = New Common.Collections.List(Of Double)(dSpace.TotalVariables)
        For i As Integer = 0 To dSpace.TotalOptionVariables - 1
            _currSol.Add(0.0)
        Next
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(RunLog)
    End Function

    Public Overrides Function TakeDown(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base takedown runs first, and the step number is read afterwards so both takedown
        ' events report the same step.
        errLog = MyBase.TakeDown(errLog)
        Dim stepNum As Integer = CurrentStep
        MyBase.RaiseBeforeTakeDownEvent(stepNum)
        MyBase.RaiseAfterTakeDownEvent(stepNum)
        MyBase.Finish()
        Return errLog
    End Function

    Protected Overrides Function StepOne(errLog As Common.Logging.Log) As Boolean
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Read before the step is evaluated. With 4 choices, steps use indices 0, 1, 2 and 3, and
        ' after index 3 the next step would be 4, so the method returns False.
        Dim numChoices As Integer = FindCurrentDesignSpaceMap().TotalOptionChoiceIndices(0)
        ' The upgrade configuration is built from _currSol, so it reflects the index set at the
        ' end of the previous call.
        Dim upgradeConfig As SiteUpgradeConfiguration = BuildUpgradeConfiguration(Me.Site)
        upgradeConfig.RealizedSite = UtilFuncs.ApplyUpgrades(upgradeConfig, Me.Site)
        Dim rfGroups As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, DRANONO.ResponseFunctionGroup) = MyBase.ResponseFunctionGroups
        Dim iterations As Common.Collections.IReadOnlyList(Of Integer)
        Dim nextStep As Integer
        Try
            ' An evaluation failure is logged and the step continues, so fitness is still assessed
            ' and the configuration recorded for that choice.
            Evaluator.ComputeAllResponses(upgradeConfig, RunLog)
        Catch ex As Exception
            RunLog.AddEntry(Common.Logging.LogCategories.Error, "Exception of type " & ex.GetType().FullName & " was caught while evaluating a design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True) & """.", Nothing)
        End Try
        FitnessAssessor.AssessFitness(upgradeConfig, rfGroups, RunLog)
        iterations = _solutions.Iterations
        ' Looks up the data items of the newest iteration only; with the seed added by Setup this
        ' is iteration 0 throughout the sweep.
        Dim dataItems As Common.Collections.IReadOnlyList(Of DRANONO.IterationData) = _solutions.DataItems(iterations.Last())
        If dataItems Is Nothing Then
            Throw New Exception("Empty iteration data set list encountered in Parameter Study solver Step method.")
        End If
        Dim lastData As DRANONO.NewIterationData = DirectCast(dataItems.Last(), DRANONO.NewIterationData)
        ' The "Overall Fitness" transformed response becomes the user data of the item before the
        ' configuration is attached.
        lastData.SetUserData(upgradeConfig.TransformedResponse("Overall Fitness"))
        lastData.AddConfiguration(upgradeConfig)
        MyBase.RaiseAfterSteppedEvent(-1)
        nextStep = CInt(_currSol(0)) + 1
        ' False ends the sweep and leaves _currSol(0) at the last evaluated index; on that path
        ' the run log is not merged into errLog.
        If nextStep >= numChoices Then
            Return False
        Else
            _currSol(0) = nextStep
            errLog.Merge(RunLog)
            Return True
        End If
    End Function

    Public Overrides Function CheckHasResponseFunctionGroups(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Performs no group checks; it only makes sure a log exists to return.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Likewise performs no checks on the functions in the groups.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Without a configuration there is nothing to sweep, so the base checks are also skipped.
        If Configuration Is Nothing Then
            Return errLog
        End If
        ' Counts the variables that have more than one selection. For example, one battery with
        ' three specs and every other entity with one gives 1, which passes. A diesel generator
        ' with two more specs makes it 2 and logs the error that all other variables must be
        ' fixed.
        Dim numMult As Integer = FindNumMultiple()
        If numMult = 0 Then
            errLog.AddEntry(Common.Logging.LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(Me.StringID) & " requires 2 or more selections.", Nothing)
        ElseIf numMult > 1 Then
            errLog.AddEntry(Common.Logging.LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(Me.StringID) & " requires that all variables not being swept be fixed.", Nothing)
        End If
        ' The sweep-specific errors above are added before the base class adds its own checks to
        ' the same log.
        Return MyBase.VerifyUsability(errLog)
    End Function

    Public Sub LoadTechnologyOptions(intoSite As Site) Implements IMDTSolver.LoadTechnologyOptions
        UtilFuncs.LoadAllTechnologyOptions(intoSite)
    End Sub

    Public Sub LoadDependencies(intoSite As Site) Implements IMDTSolver.LoadDependencies
        UtilFuncs.LoadAllDependencies(intoSite)
    End Sub

    Public Overrides Function Deserialize(typeTag As Object, from As Common.Serialization.IInputArchiveNode, forVersion As Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base state is restored first; the result set is replaced only when the archive holds
        ' a NewIterationDataSet child, otherwise the current _solutions is kept.
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim solNode As Common.Serialization.IInputArchiveNode = from.FirstChildOfType(GetType(DRANONO.NewIterationDataSet), True)
        If solNode IsNot Nothing Then
            _solutions = solNode.Deserialize(Of DRANONO.NewIterationDataSet)(typeTag, errLog, mySOS).First
        End If
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Site-level constraints resolve IDs against the site, while each selected model's
        ' constraints resolve against that model, so IDs are looked up in the scope that owns
        ' them.
        Me.ResolveResponseFunctionGroupReferences(Of DRANONO.SOSConstraint)(mySOS.Constraints, Function(id As Guid) mySOS.ResolveID(id))
        For Each model As DRANONO.Model In mySOS.SelectedModels
            Me.ResolveResponseFunctionGroupReferences(Of DRANONO.ModelConstraint)(model.Constraints, Function(id As Guid) model.ResolveID(id))
        Next
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Return errLog
    End Function

    Protected Function BuildUpgradeConfiguration(forSite As Site) As SiteUpgradeConfiguration
        Dim upgradeConfig As New SiteUpgradeConfiguration(forSite)
        ' Uses the shared _currSol, so its contents decide which option choices the returned
        ' configuration realizes.
        DRANONO.SOSConfigurationFormulator.LoadUpgradeConfiguration(upgradeConfig, _currSol, forSite, GetDesignSpace(), Nothing)
        Return upgradeConfig
    End Function

    Private Function FindCurrentDesignSpaceMap() As DRANONO.SingleOptionDesignSpaceMap
        ' Requires Configuration to be set. A microgrid entity is checked before a water entity,
        ' so an entity that is both uses its microgrid's map.
        Dim iterEntity As ISiteEntity = Configuration.FindIterableEntity()
        Dim mgEntity As IMicrogridEntity = TryCast(iterEntity, IMicrogridEntity)
        Dim wnEntity As IWaterEntity = TryCast(iterEntity, IWaterEntity)
        Dim dSpace As DRANONO.DesignSpace = GetDesignSpace()
        If mgEntity IsNot Nothing Then
            Dim mg As Microgrid = mgEntity.Microgrid
            Return dSpace.SubMap(mg).SingleChoiceOptionDesignSpaceMap
        ElseIf wnEntity IsNot Nothing Then
            Dim wn As WaterNetwork = wnEntity.WaterNetwork
            Return dSpace.SubMap(wn).SingleChoiceOptionDesignSpaceMap
        Else
            Return Nothing
        End If
    End Function

    Private Function FindNumMultiple() As Integer
        Dim numMult As Integer = 0
        numMult += CountNumMultiple(Of Battery, BatterySpec)(Configuration.BatterySelections, True)
        ' Each check stops as soon as two multiples are known, since VerifyUsability only
        ' distinguishes 0, 1 and more than 1.
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of DieselGenerator, DieselGeneratorSpec)(Configuration.DieselGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of DieselTank, DieselTankSpec)(Configuration.DieselTankSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of PropaneGenerator, PropaneGeneratorSpec)(Configuration.PropaneGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of PropaneTank, PropaneTankSpec)(Configuration.PropaneTankSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of Inverter, InverterSpec)(Configuration.InverterSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of Line, LineSpec)(Configuration.LineSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(Configuration.NaturalGasGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of SolarGenerator, SolarGeneratorSpec)(Configuration.SolarGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of Switch, SwitchSpec)(Configuration.SwitchSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of Transformer, TransformerSpec)(Configuration.TransformerSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of UninterruptiblePowerSupply, UPSSpec)(Configuration.UPSSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of WindGenerator, WindGeneratorSpec)(Configuration.WindGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        numMult += CountNumMultiple(Of HydroGenerator, HydroGeneratorSpec)(Configuration.HydroGeneratorSelections, True)
        If numMult > 1 Then Return numMult
        ' Design options are counted last, with the same more-than-one-selection rule as the
        ' physical components.
        numMult += CountNumMultiple(Of IComplexOption, IComplexOptionRealization)(Configuration.DesignOptionSelections, True)
        Return numMult
    End Function

    ''' <summary>
    ''' Counts dictionary entries whose list has more than one element. With shortGT1 it returns on
    ''' the second such entry, so the result is exact only up to 2.
    ''' </summary>
    Private Shared Function CountNumMultiple(Of T, S)(sels As Common.Collections.IDictionary(Of T, Common.Collections.IList(Of S)), Optional shortGT1 As Boolean = True) As Integer
        Dim count As Integer = 0
        For Each sel As Common.Collections.IList(Of S) In sels.Values
            If sel.Count > 1 Then
                count += 1
                ' Stops early once the count passes 1, because callers only need to know that more
                ' than one multiple exists.
                If shortGT1 AndAlso count > 1 Then
                    Return count
                End If
            End If
        Next
        Return count
    End Function

    Private Sub CopyConfigSpecs()
        CopyConfigSpecs(Me.Site)
    End Sub

    Private Sub CopyConfigSpecs(intoSite As Site)
        ' Every microgrid of the target site gets its spec lists replaced; only the microgrid
        ' owning the configured design option also has that option resolved and collapsed.
        For Each mg As Microgrid In intoSite.Microgrids
            Dim cfgDesOpt As MicrogridDesignOption = TryCast(Configuration.DesOptOfEntity, MicrogridDesignOption)
            ' Matching is by GUID, which works because the configured constructor clones the site
            ' with copyUID set to True.
            If cfgDesOpt IsNot Nothing AndAlso cfgDesOpt.Microgrid.GUID = mg.GUID Then
                Dim mgDesOpt As MicrogridDesignOption = mg.DesignOptions(Configuration.DesOptOfEntity.GUID)
                mgDesOpt.ResolveAllReferences()
                Dim selReal As IComplexOptionRealization = Configuration.SelectedRealizations(Configuration.DesOptOfEntity)
                ' The selected realization is installed into the microgrid, and then the design
                ' option is removed so it is no longer a choice.
                mgDesOpt.FindRealization(selReal.StringID).Install(mg, Nothing)
                mg.DesignOptions.Remove(mgDesOpt)
            End If
            CopyAllEntitySpecs(mg)
        Next

        ' For every microgrid design option in the selections, all realizations become taboo and
        ' then only the selected ones are freed, which limits the space to the user's picks.
        For Each sel As KeyValuePair(Of IComplexOption, Common.Collections.IList(Of IComplexOptionRealization)) In Configuration.DesignOptionSelections
            Dim selDesOpt As MicrogridDesignOption = TryCast(sel.Key, MicrogridDesignOption)
            If selDesOpt IsNot Nothing Then
                Dim siteDesOpt As MicrogridDesignOption = Me.Site.Microgrids(selDesOpt.Microgrid.GUID).DesignOptions(selDesOpt.GUID)
                siteDesOpt.MakeAllRealizationsTaboo()
                For Each real As IComplexOptionRealization In sel.Value
                    siteDesOpt.IsTaboo(real.StringID) = False
                Next
            End If
        Next
    End Sub

    Private Sub CopyAllEntitySpecs(mg As Microgrid)
        ' Non-bus components are looked up directly in the microgrid's own collections.
        CopyEntitySpecs(Of DieselTankSpec, DieselTank)(Configuration.DieselTankSelections, mg.DieselTanks)
        CopyEntitySpecs(Of PropaneTankSpec, PropaneTank)(Configuration.PropaneTankSelections, mg.PropaneTanks)
        CopyEntitySpecs(Of LineSpec, Line)(Configuration.LineSelections, mg.Lines)
        CopyEntitySpecs(Of SwitchSpec, Switch)(Configuration.SwitchSelections, mg.Switches)
        CopyEntitySpecs(Of TransformerSpec, Transformer)(Configuration.TransformerSelections, mg.Transformers)
        ' Bus-mounted components are reached through their bus; each lambda names the bus
        ' collection that holds that component type.
        CopyBusEntitySpecs(Of BatterySpec, Battery)(Configuration.BatterySelections, mg.Busses, Function(b As Bus, uid As Guid) b.Batteries(uid))
        CopyBusEntitySpecs(Of DieselGeneratorSpec, DieselGenerator)(Configuration.DieselGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.DieselGenerators(uid))
        CopyBusEntitySpecs(Of PropaneGeneratorSpec, PropaneGenerator)(Configuration.PropaneGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.PropaneGenerators(uid))
        CopyBusEntitySpecs(Of InverterSpec, Inverter)(Configuration.InverterSelections, mg.Busses, Function(b As Bus, uid As Guid) b.Inverters(uid))
        CopyBusEntitySpecs(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(Configuration.NaturalGasGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.NaturalGasGenerators(uid))
        CopyBusEntitySpecs(Of SolarGeneratorSpec, SolarGenerator)(Configuration.SolarGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.SolarGenerators(uid))
        CopyBusEntitySpecs(Of UPSSpec, UninterruptiblePowerSupply)(Configuration.UPSSelections, mg.Busses, Function(b As Bus, uid As Guid) b.UninterruptiblePowerSupplies(uid))
        CopyBusEntitySpecs(Of WindGeneratorSpec, WindGenerator)(Configuration.WindGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.WindGenerators(uid))
        CopyBusEntitySpecs(Of HydroGeneratorSpec, HydroGenerator)(Configuration.HydroGeneratorSelections, mg.Busses, Function(b As Bus, uid As Guid) b.HydroGenerators(uid))
    End Sub

    Private Sub CopyAllEntitySpecs(wn As WaterNetwork)
    End Sub

    ''' <summary>
    ''' Replaces the specification list of each selected entity of masterList with its
    ''' selections; selected entities of other microgrids are left to their own lists.
    ''' </summary>
    Private Shared Sub CopyEntitySpecs(Of SpecT As Specification, EntityT As {Common.Identified.IUniquelyIdentified, ISpecified(Of SpecT)})(selList As Common.Collections.IDictionary(Of EntityT, Common.Collections.IList(Of SpecT)), masterList As Common.Collections.IReadOnlyKeyedCollection(Of Guid, EntityT))
        For Each sel As KeyValuePair(Of EntityT, Common.Collections.IList(Of SpecT)) In selList
            ' The key may come from another site; only an entity with the same GUID in masterList
            ' is edited.
            If Not masterList.ContainsKey(sel.Key.GUID) Then Continue For
            Dim entity As EntityT = masterList(sel.Key.GUID)
            ' Clearing first makes the entity's list exactly match the selection instead of adding
            ' to its old specs.
            entity.Specifications.Clear()
            Common.Collections.UtilFuncs.CopyTo(Of SpecT, Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SpecT))(sel.Value, entity.Specifications)
        Next
    End Sub

    ''' <summary>
    ''' Bus entities are found in two steps: first the bus by GUID, then the entity on that bus
    ''' by GUID. Entities on busses of other microgrids are skipped.
    ''' </summary>
    Private Shared Sub CopyBusEntitySpecs(Of SpecT As Specification, EntityT As {IBusEntity, ISpecified(Of SpecT)})(selList As Common.Collections.IDictionary(Of EntityT, Common.Collections.IList(Of SpecT)), busList As Common.Collections.IReadOnlyKeyedCollection(Of Guid, Bus), getMeth As Func(Of Bus, Guid, EntityT))
        For Each sel As KeyValuePair(Of EntityT, Common.Collections.IList(Of SpecT)) In selList
            Dim entity As EntityT = sel.Key
            If Not busList.ContainsKey(entity.Bus.GUID) Then Continue For
            Dim entBus As Bus = busList(entity.Bus.GUID)
            ' sel.Key may belong to another site; the entity actually edited is the one with that
            ' GUID on the matching bus of busList.
            entity = getMeth(entBus, entity.GUID)
            entity.Specifications.Clear()
            Common.Collections.UtilFuncs.CopyTo(Of SpecT, Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SpecT))(sel.Value, entity.Specifications)
        Next
    End Sub

    Public Sub New(forSite As Site)
        ' Uses the given site directly, with no configuration, and installs the default evaluator
        ' and summing fitness assessor.
        MyBase.New("Parameter Study Solver", forSite)
        Dim sos As DRANONO.SystemOfSystems = SystemOfSystems
        mySite = DirectCast(sos, Site)
        Evaluator = New DRANONO.BasicSOSEvaluator(sos)
        FitnessAssessor = New DRANONO.SummingFlatSOSFitnessAssessor(sos, DRANONO.SolverInterface.DefaultNormalizer)
    End Sub

    Public Sub New(forSite As Site, forConfig As ParameterStudyConfig)
        ' The site is cloned with its GUIDs kept, so the spec copying below edits the clone and
        ' GUID lookups against configuration entities still match.
        MyBase.New("Parameter Study Solver", DirectCast(forSite.Clone(True), Site))
        Dim sos As DRANONO.SystemOfSystems = SystemOfSystems
        mySite = DirectCast(sos, Site)
        Configuration = forConfig
        ' Evaluator and fitness assessor are created only when a configuration is given; otherwise
        ' they are left as they are.
        If Configuration IsNot Nothing Then
            CopyConfigSpecs()
            Evaluator = New DRANONO.BasicSOSEvaluator(sos)
            FitnessAssessor = New DRANONO.SummingFlatSOSFitnessAssessor(sos, DRANONO.SolverInterface.DefaultNormalizer)
        End If
    End Sub

    Public Sub New(copy As ParameterStudySolver, Optional copyUID As Boolean = False)
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

    Public Sub New(copy As ParameterStudySolver, forSOS As DRANONO.SystemOfSystems, Optional copyUID As Boolean = False)
        MyBase.New(copy, forSOS, copyUID)
        If copy._evaluator IsNot Nothing Then
            ' Evaluator and assessor are cloned for the target system of systems and stored
            ' directly in the fields, so no change notification fires during construction.
            _evaluator = DirectCast(copy._evaluator.Clone(forSOS, copyUID), DRANONO.SOSEvaluator)
        End If
        If copy._ftnsAssessor IsNot Nothing Then
            _ftnsAssessor = DirectCast(copy._ftnsAssessor.Clone(forSOS, copyUID), DRANONO.SOSFitnessAssessor)
        End If
        mySite = TryCast(SystemOfSystems, Site)
        ' The configuration object is shared with the source solver rather than copied, and its
        ' specs are applied again to the new site.
        Configuration = copy.Configuration
        If Configuration IsNot Nothing Then
            CopyConfigSpecs()
        End If
    End Sub
End Class
