Imports System.Numerics

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Util
Imports Common.Logging
Imports DRANONO

''' <summary>
''' Represents a microgrid sizing capability solver.
''' </summary>
<TypeNameAttribute("microgrid sizing capability solver")> _
Public Class MicrogridSizingSolver
  Inherits SingularSearchSpaceSolver

  ''' <summary>
  ''' The type of delegate for handling when the evaluation status has changed.
  ''' </summary>
  ''' <param name="sender">The singular search space solver that is doing the object evaluations.</param>
  ''' <param name="update">Current status of the iterative search object.</param>
  ''' <remarks>This type can be used to track the progress of the search space solver.</remarks>
  Public Delegate Sub EvaluationStatusUpdatedEventHandler(ByVal sender As MicrogridSizingSolver, ByVal update As String)

  ''' <summary>
  ''' Event raised when the runstatus has progressed.
  ''' </summary>
  ''' <remarks>This event can be used to track the progress of the search
  ''' space solver.</remarks>
  Public Event EvaluationStatusUpdated As EvaluationStatusUpdatedEventHandler

#Region "Public Overrides"

  ''' <summary>
  ''' Gets the textual name of this Microgrid sizing capability solver.
  ''' </summary>
  ''' <value>The textual name of this Microgrid sizing capability solver.</value>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of MicrogridSizingSolver)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Clones this Microgrid sizing capability solver without an associated system of systems.
  ''' </summary>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied Microgrid Sizing Capability Solver.</param>
  ''' <returns>An exact copy of this Microgrid sizing capability solver except that it has 
  ''' no model.</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New MicrogridSizingSolver(Me, copyUID)
  End Function

  ''' <summary>
  ''' Clones this Microgrid sizing capability solver.
  ''' </summary>
  ''' <param name="forSOS">The system of systems for which the constraint 
  ''' is being cloned.</param>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied Microgrid Sizing Capability Solver.</param>
  ''' <returns>An exact copy of this Microgrid sizing capability solver.</returns>
  Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
    ' A clone must belong to a system of systems. Use the other overload to clone without one.
    If (forSOS Is Nothing) Then Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for a null system of systems.")
    Return New MicrogridSizingSolver(Me, forSOS, copyUID)
  End Function

  ''' <summary>
  ''' Verifies this singular search space and returns the error log.
  ''' </summary>
  ''' <param name="errLog">The log to which errors should be reported.</param>
  ''' <returns>An error log with errors encountered in verifying this 
  ''' singular search space solver.</returns>
  ''' <remarks>Any errors encountered are reported to the error log.</remarks>
  Public Overridable Function VerifySinglularSearchSpace(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Verifies the usability of this solver and returns the error log.
  ''' </summary>
  ''' <param name="errLog">The log to which errors
  ''' should be reported.</param>
  ''' <returns>An error log with errors encountered in verifying this 
  ''' singular search space solver.</returns>
  ''' <remarks>Any errors encountered are reported to the error log.</remarks>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' The search space checks run before the base usability checks, all writing into the same
    ' log.
    VerifySinglularSearchSpace(errLog)

    Return MyBase.VerifyUsability(errLog)
  End Function

#End Region

#Region "Shared / System Log Registration"

  'Log entries
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MicrogridSizingSolver), False)

  Shared Sub New()
    ' Entry 0 reports a search space size other than 1. The size fills the {0} placeholder.
    LOGENTMGR.Prototype(ERRS.SPACE_NOT_SINGULAR) = Logging.UtilFuncs.MakePrototype(LogCategories.Information, _
      "The microgrid sizing solver cannot be used on a search space size of {0}.", _
      "The microgrid sizing search space solver can only be used when the size of the search space is 1.", _
      "The invalid search space size.")

    ' This confirms that the entries registered here belong to MicrogridSizingSolver.
    LOGENTMGR.AssertEntityType(GetType(MicrogridSizingSolver))
  End Sub

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    ' Base prototypes are listed first, followed by this solver's own.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all the log entries in the given registry.
  ''' </summary>
  ''' <param name="reg">The registry into which the entries should be 
  ''' registered.</param>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)

    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

  ''' <summary>
  ''' Creates an empty upgrade configuration to be used as the base for 
  ''' evaluation iterations in this solver.
  ''' </summary>
  ''' <param name="upgList">The variable extractor containing the
  ''' values of applied design variables if any. Null if none yet exist.</param>
  ''' <param name="desMap">The design space, which will have any units
  ''' that need to be allocated allocated.</param>
  ''' <returns>An SOS upgrade configuration that represents this search
  ''' space object.</returns>
  Public Overrides Function CreateUpgradeConfig(ByVal upgList As IVariableExtractor, Optional ByVal desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
    '' Always make a base configuration first
    Dim retConfig As New MSCUpgradeConfiguration(SystemOfSystems)
    Dim vals As New List(Of Double)
    ' The value list is empty, so the configuration is loaded with no applied design variable
    ' values. The upgList and desMap arguments are not passed on; the design space always comes
    ' from GetDesignSpace.
    SOSConfigurationFormulator.LoadUpgradeConfiguration(retConfig, vals, SystemOfSystems, GetDesignSpace, Nothing)
    Return retConfig
  End Function

  ''' <summary>
  ''' Sets up this singular search space solver for execution, but does not
  ''' actually run anything.
  ''' </summary>
  ''' <param name="errLog">The log to which errors should be reported.</param>
  ''' <returns>The log to which errors should be reported.</returns>
  Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Setup(errLog)

    ' Path validation runs after the base setup and reports into the same log.
    MSCConstraint.ValidatePaths(errLog)

    ' Only the first model is examined. If it is missing or not an MSCModel, setup ends after
    ' path validation and the market prices are left unmanaged.
    Dim model As MSCModel = TryCast(SystemOfSystems.Models.FirstOrDefault(), MSCModel)
    If (model Is Nothing) Then Return errLog

    '' Manages microgrid electricity market prices if they can be updated by user input
    model.MicrogridSizingCapability.Market.ManageElectricityMarketPrices()

    Return errLog
  End Function

  ''' <summary>
  ''' Runs the sizing analyses.
  ''' </summary>
  ''' <param name="errLog">The log to which errors should be reported.</param>
  ''' <returns>A log to which errors should be reported.</returns>
  ''' <remarks>Any errors encountered are reported to the error log.</remarks>
  Public Overrides Function Run(Optional ByVal errLog As Log = Nothing) As Log

    'hook up events for status and errors
    If (SystemOfSystems IsNot Nothing AndAlso SystemOfSystems.Models.Count > 0) Then
      For Each constRes As ModelConstraint In SystemOfSystems.Models(0).Constraints
        ' Handlers are attached before the base run so that status updates raised during
        ' constraint evaluation are forwarded through this solver's event.
        Dim constraint As MSCConstraint = TryCast(constRes, MSCConstraint)

        If (constraint IsNot Nothing) Then
          AddHandler constraint.EvaluationStatusUpdated, AddressOf constraint_EvaluationStatusUpdated
        End If
      Next
    End If

    errLog = MyBase.Run(errLog)

    'unhook events for status
    If (SystemOfSystems IsNot Nothing AndAlso SystemOfSystems.Models.Count > 0) Then
      For Each constRes As ModelConstraint In SystemOfSystems.Models(0).Constraints
        ' The handlers are detached after each run so that repeated runs do not stack duplicate
        ' handlers on the same constraints.
        Dim constraint As MSCConstraint = TryCast(constRes, MSCConstraint)

        If (constraint IsNot Nothing) Then
          RemoveHandler constraint.EvaluationStatusUpdated, AddressOf constraint_EvaluationStatusUpdated
        End If
      Next
    End If

    '' Update results/ verifies output, if any
    If (SystemOfSystems IsNot Nothing AndAlso SystemOfSystems.Models.Count > 0) Then

      For Each constRes As ModelConstraint In SystemOfSystems.Models(0).Constraints
        Dim constraint As MSCConstraint = TryCast(constRes, MSCConstraint)

        If (constraint IsNot Nothing) Then
          Dim model As MSCModel = TryCast(SystemOfSystems.Models(0), MSCModel)
          Dim msc As MicrogridSizingCapability = Nothing
          If (model IsNot Nothing) Then
            msc = model.MicrogridSizingCapability
          End If

          'Skip verification of investments cost constraint if no purchases are possible
          If (constraint.GetType = GetType(MSCInvestmentsCostConstraint) AndAlso (msc IsNot Nothing)) Then
            ' Only battery and solar purchase permissions decide whether the investments output
            ' is verified.
            If (msc.Battery.AllowPurchase OrElse msc.SolarGenerator.AllowPurchase) Then
              constraint.VerifyOutput(errLog)
            End If
          Else
            constraint.VerifyOutput(errLog)
          End If
        End If
      Next

    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Executes the first step of the search space solver.
  ''' </summary>
  Protected Overrides Function StepOne(ByVal errLog As Log) As Boolean
    Try
      ' This cast holds because CreateUpgradeConfig always builds an MSCUpgradeConfiguration. An
      ' override that returned another type would make this throw, and the failure would be
      ' logged by the outer Catch.
      Dim newConfig As MSCUpgradeConfiguration = CType(Me.CreateUpgradeConfig(Nothing, Nothing), MSCUpgradeConfiguration)
      Dim respGroups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = Me.ResponseFunctionGroups
      Evaluator.ComputeAllResponses(newConfig, errLog)

      ' A failure while assessing fitness is passed on to the outer handler, so it is logged and
      ' the configuration is not recorded as a solution.
      FitnessAssessor.AssessFitness(newConfig, respGroups, errLog)

      Dim data As NewIterationData = New NewIterationData(mySOS, 0, 1)
      data.AddConfiguration(newConfig)
      Solutions.Add(data)
    Catch ex As Exception
      ' If an exception reaches this point, the configuration is not added to Solutions, and the
      ' failure appears only as a log entry.
      errLog.AddEntry(LogCategories.Error, "Exception of type " & ex.GetType.FullName & " was caught while evaluating design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True) & """.", Nothing)
    End Try
    ' The step counter advances whether or not the evaluation succeeded.
    SetCurrentStep(CurrentStep + 1)
    Return False
  End Function

  ''' <summary>
  ''' Handles when the evaluation status has progressed.
  ''' </summary>
  ''' <param name="update">Current status of the iterative search object.</param>
  Private Sub constraint_EvaluationStatusUpdated(ByVal sender As MSCConstraint, ByVal update As String)
    ' The constraint's update text is forwarded unchanged, with this solver as the sender.
    RaiseEvent EvaluationStatusUpdated(Me, update)
  End Sub

#Region "Construction"

  ''' <summary>
  ''' Constructs a microgrid sizing capability solver based on the site given.
  ''' </summary>
  ''' <param name="forMSC">The site that has the microgrid sizing model.</param>
  Public Sub New(ByVal forMSC As MicrogridSizingCapability)
    ' forMSC must not be Nothing, since its Site and SystemOfSystems are read before any other
    ' check.
    Me.New(forMSC.Site, _
           New MSCEvaluator(forMSC.SystemOfSystems), _
           New SummingFlatSOSFitnessAssessor(forMSC.SystemOfSystems, DefaultNormalizer))
  End Sub

  ''' <summary>
  ''' Constructs a microgrid sizing capability solver based on the site and 
  ''' the given evaluator and fitness assessor.
  ''' </summary>
  ''' <param name="forSite">The site that has the microgrid sizing model.</param>
  ''' <param name="evaler">The evaluator to be used in evaluations.</param>
  ''' <param name="ftnsAssessor">The fitness assessor to use during optimization
  ''' routines.</param>
  ''' <remarks>All responses related to the Microgrid sizing capabilities are added to a single group.</remarks>
  Public Sub New(ByVal forSite As Site, ByVal evaler As Evaluator, ByVal ftnsAssessor As FitnessAssessor)
    MyBase.New(forSite, evaler, ftnsAssessor)
    Me.StringID = "Microgrid Sizing Solver"

    ''Set response function group(s)
    Dim group As New ResponseFunctionGroup("Overall")

    'Objective functions for the solver
    ResponseFunctionGroups.Add(group)

    ' Every site constraint and every model constraint goes into the single "Overall" group, so
    ' all of them are assessed together.
    For Each constraint As SOSConstraint In forSite.Constraints
      group.ResponseFunctions.Add(constraint)
    Next
    For Each siteModel As Model In forSite.Models
      For Each constraint As ModelConstraint In siteModel.Constraints
        group.ResponseFunctions.Add(constraint)
      Next
    Next

  End Sub


  ''' <summary>
  ''' Creates a microgrid sizing capability solver based on the copy given.
  ''' </summary>
  ''' <param name="copy">The original to copy from.</param>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied microgrid sizing capability solver.</param>
  Public Sub New(ByVal copy As MicrogridSizingSolver, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub

  ''' <summary>
  ''' Creates a microgrid sizing capability solver based on the copy given.
  ''' </summary>
  ''' <param name="copy">The object to copy from.</param>
  ''' <param name="sos">The system of systems that owns the microgrid sizing capability solver 
  ''' being constructed.</param>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied microgrid sizing capability solver.</param>
  Public Sub New(ByVal copy As MicrogridSizingSolver, ByVal sos As SystemOfSystems, Optional ByVal copyUID As Boolean = False)
    ' The solver has no state of its own, so copying the base is enough. Any field added later
    ' must be copied here, or clones will lose it.
    MyBase.New(copy, sos, copyUID)

    'No additional properties

  End Sub

  ''' <summary>
  ''' Creates a generic microgrid sizing capability solver with no models.
  ''' </summary>
  Public Sub New(ByVal forSOS As SystemOfSystems)
    MyBase.New(forSOS)
  End Sub

#End Region

End Class

''' <summary>
''' Evaluates a configuration by running the baseline cost model and then, when investments are
''' allowed, the investments model with the baseline cost as a reference.
''' </summary>
<TypeNameAttribute("MSC evaluator")> _
Public Class MSCEvaluator
  Inherits BasicSOSEvaluator

#Region "Public Overrides"


  ''' <summary>
  ''' Computes all the responses for the combinatorial microgrid sizing capability configuration.
  ''' </summary>
  ''' <param name="config">The SOS upgrade configuration to evaluate responses for.</param>
  ''' <param name="errLog">The log to which problems should be recorded.</param>
  ''' <returns>A log with any errors, warnings, etc., that were generated.</returns>
  ''' <remarks>
  ''' This method updates the performance summary info for the configuration, in 
  ''' addition to each of the responses in the configuration.
  ''' </remarks>
  Public Overrides Function ComputeAllResponses(ByVal config As SOSUpgradeConfiguration, Optional ByVal errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
    ValidateLog(errLog)

    IncrementEvaluationsInProgress(1)

    Try

      Dim model As MSCModel = Nothing
      Dim mscconfig As MSCUpgradeConfiguration = TryCast(config, MSCUpgradeConfiguration)

      ' Only MSCUpgradeConfiguration can hold the cost strings and investment results set below.
      If (mscconfig Is Nothing) Then Throw New ApplicationError("Attempt made to compute responses for " & Me.GetTypeAndIDString & " failed.")

      ' Only the first model of the configuration is evaluated, and it must be an MSCModel.
      If (config.Models.Count > 0) Then
        model = TryCast(config.Models(0), MSCModel)
      End If

      If (model Is Nothing) Then Throw New ApplicationError("Attempt made to compute responses for " & Me.GetTypeAndIDString & " failed.")

      ''initialize the yearly and monthly estimation of a system
      Dim microgrid As MicrogridSizingCapability = model.MicrogridSizingCapability
      Dim costconst As MSCBaselineCostConstraint = microgrid.BaselineCostConstraint
      If (costconst Is Nothing) Then Throw New ApplicationError("Unable to locate the baseline sizing cost constraint.")

      Dim ipcostconst As MSCInvestmentsCostConstraint = microgrid.InvestmentsCostConstraint
      If (ipcostconst Is Nothing) Then Throw New ApplicationError("Unable to locate the investments sizing cost constraint.")

      '' Transfer Solver Type to Constraint(s)
      costconst.SolverType = microgrid.Solver
      '' Verify no problems occur when writing the MSC input file
      costconst.WriteMSCInputFile(microgrid, errLog)

      ' This checks the whole log, not only the input file write. Any error already in errLog
      ' before this evaluation also stops the first run.
      If (Not errLog.HasErrors) Then
        costconst.Evaluate(mscconfig, True)
        ' This assigns rather than appends, so annotations from an earlier evaluation of this
        ' configuration are replaced. Later steps append to what is written here.
        mscconfig.Annotations = costconst.GetExecutionOutput() '' Output response to check for problems
        mscconfig.BaselineCostStr = costconst.GetCostsString()

        'Invoke second run to fill in responses if microgrid allows any investments  
        If (microgrid.AllowsAnyInvestments) Then
          ' The baseline run must finish before this point, because its total energy cost
          ' becomes the reference for the investments run. It is written into that run's input
          ' file and later passed to GetCostsString. If the baseline evaluation is moved or
          ' skipped, the investments run gets no valid reference cost.
          Dim minCosts As Double = costconst.GetTotalEnergyCost()

          '' Transfer Solver Type to the investments constraint
          ipcostconst.SolverType = microgrid.Solver

          '' Generate input file containing lowest production cost, verify no problems occur when writing to file
          ipcostconst.WriteMSCInputFile(microgrid, errLog, minCosts)

          ' Errors logged while writing or evaluating the baseline also count here, so any
          ' earlier error stops the second run.
          If (Not errLog.HasErrors) Then
            ipcostconst.Evaluate(mscconfig, True)
            mscconfig.Annotations &= Environment.NewLine & ipcostconst.GetExecutionOutput()

            'Initialize DER names list
            Dim derNames As New Collections.List(Of String)(microgrid.DERs.Count)
            For Each derItem As DER In microgrid.DERs
              derNames.Add(derItem.StringID)
            Next

            'Initialize Wind Gen names list
            Dim winGenNames As New Collections.List(Of String)(microgrid.WindGenerators.Count)
            For Each windGen As MSCWindGenerator In microgrid.WindGenerators
              winGenNames.Add(windGen.StringID)
            Next

            ' The baseline cost is passed along with the investment costs so that both can
            ' appear in the costs string.
            mscconfig.InvestmentCostStr = ipcostconst.GetCostsString(minCosts)
            mscconfig.DERInvestments = ipcostconst.GetDERInvestments(derNames)
            mscconfig.ContInvestments = ipcostconst.GetContinuousInvestments()
            mscconfig.WindInvestments = ipcostconst.GetWindInvestments(winGenNames)
          Else
            ' Annotations are appended here, so text from the first run is kept.
            config.Annotations &= "Errors writing to file. The second run of the MSC model was not executed."
          End If

        Else
          config.Annotations &= Environment.NewLine & "The input indicates no purchases are allowed. A second run of the MSC model was not executed."
        End If

      Else
        config.Annotations &= "Errors writing to file. The first run of the MSC model was not executed."
      End If

      ' OnDoneExecute is called on both constraints even when a run was skipped because of write
      ' errors or because no investments are allowed.
      costconst.OnDoneExecute()

      If (ipcostconst IsNot Nothing) Then
        ipcostconst.OnDoneExecute()
      End If

    Finally
      ' These run in the Finally block so the in-progress and complete counters stay balanced
      ' when a constraint is missing or a run throws. The exception still reaches the caller
      ' after this.
      UpdateVisitationStats(config)

      DecrementEvaluationsInProgress(1)
      IncrementEvaluationsComplete(1)
    End Try

    ' No additional configurations are generated, so the second element of the pair is always
    ' Nothing.
    Return New Pair(Of Log, List(Of SOSUpgradeConfiguration))(errLog, Nothing)
  End Function

#End Region

#Region "Cloneable"

  ''' <summary>
  ''' Clones this evaluator without an associated system of systems.
  ''' </summary>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied evaluator.</param> 
  ''' <returns>An exact copy of this evaluator except it has no associated 
  ''' system of systems.</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New MSCEvaluator(Me, copyUID)
  End Function

  ''' <summary>
  ''' Clones this evaluator.
  ''' </summary>
  ''' <param name="forSOS">The system of systems for which the constraint 
  ''' is being cloned.</param>
  ''' <param name="copyUID">Specifies whether or not to preserve the UID on the 
  ''' copied evaluator.</param>
  ''' <returns>An exact copy of this evaluator.</returns>
  Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
    ' A clone must belong to a system of systems. Use the other overload to clone without one.
    If (forSOS Is Nothing) Then Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for a null system of systems.")
    Return New MSCEvaluator(Me, forSOS, copyUID)
  End Function

#End Region

#Region "Construction"

  ''' <summary>
  ''' Basic constructor for an evaluator associated with an SOS.
  ''' </summary>
  ''' <param name="forModel">The system of systems for which the evaluator is being created.</param>
  Public Sub New(ByVal forModel As SystemOfSystems)
    ' The evaluator's name comes from the "Name" entry of its type name attribute.
    Me.New(forModel, Util.UtilFuncs.GetTypeName(Of MSCEvaluator)("Name"))
  End Sub

  ''' <summary>
  ''' Basic constructor with the given name.
  ''' </summary>
  ''' <param name="forModel">The system of systems for which the evaluator is being created.</param>
  ''' <param name="name">The name to assign to the evaluator.</param>
  Protected Sub New(ByVal forModel As SystemOfSystems, ByVal name As String)
    MyBase.New(forModel, name)

  End Sub

  ''' <summary>
  ''' Cloning constructor.
  ''' </summary>
  ''' <param name="copy">The evaluator to basically copy.</param>
  ''' <param name="forModel">The system of systems for which the evaluator is being created.</param>
  ''' <param name="copyUID">True to copy uIDs, false to generate new ones.</param>
  Public Sub New(ByVal copy As BasicSOSEvaluator, ByVal forModel As SystemOfSystems, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forModel, copyUID)

  End Sub


  ''' <summary>
  ''' Cloning constructor without an associated system of systems.
  ''' </summary>
  ''' <param name="copy">The evaluator to basically copy.</param>
  ''' <param name="copyUID">True to copy uIDs, false to generate new ones.</param>
  Public Sub New(ByVal copy As BasicSOSEvaluator, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

  End Sub

#End Region

End Class
