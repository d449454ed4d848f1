' Runs an islanded simulation of a site whose design search space holds exactly one configuration,
' evaluating that single design instead of searching. The solver is bound to its site at
' construction and refuses to be moved or installed elsewhere, while still taking part in the
' site's entity handling through ISiteEntity. Before use, VerifyUsability checks that the site's
' search space size is 1 and logs a critical entry otherwise. StepOne builds the site's upgrade
' configuration, realizes the upgraded site, computes responses and fitness, and stores the result
' as one iteration in Solutions. Its log entry prototypes live in a shared manager filled by the
' static constructor.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports TMO = DRANONO
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions

''' <summary>
''' Represents an islanded singular search space solver for a site.
''' </summary>
<Util.TypeName("islanded simulator singular search space solver")> _
Public Class IslandedSingularSearchSpaceSolver

    Inherits SingularSearchSpaceSolver

    Implements ISiteEntity


#Region "Events"

    ''' <summary>
    ''' Declared for ISiteEntity; the site cannot change here, because both Site setters throw.
    ''' </summary>
    Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite

    Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite

    Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite

    Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

    ''' <summary>
    ''' Raised by OnDeleted, carrying the undo pack of the deletion.
    ''' </summary>
    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

#End Region

#Region "Properties"

    ''' <summary> 
    ''' Returns the site corresponding to this solver. 
    ''' </summary> 
    Public Shadows Property Site As Site Implements ISiteEntity.Site 
        Get 
            ' The site is the system of systems given at construction.
            Return mySOS 
        End Get 
        Set(ByVal value As Site) 
            ' The site is fixed for the solver's lifetime, so any assignment fails.
            Throw New ApplicationError("Cannot reset the site on an islanded singular solver.")
        End Set 
    End Property 

    ''' <summary> 
    ''' Resetting the site is not supported on this solver. 
    ''' </summary> 
    Public Shadows WriteOnly Property Site(ByVal undos As IUndoPack) As Site Implements ISiteEntity.Site
        Set(ByVal s As Site)
            Throw New ApplicationError("Cannot reset the site on an islanded singular solver.")
        End Set
    End Property

#End Region

#Region "Setup and Teardown"

    ''' <summary>
    ''' Not supported: a solver cannot be installed into a site.
    ''' </summary>
    Public Shadows Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing) Implements ISiteEntity.Install
        ' A solver is attached to its site through construction rather than installation, so this
        ' ISiteEntity member throws on every call.
        Throw New ApplicationError("Cannot install a solver into a site.")
    End Sub
#End Region

#Region "Property Reporting"

    ''' <summary>
    ''' Left empty, so the solver contributes no property entries to a report.
    ''' </summary>
    Public Overridable Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing) Implements ISiteEntity.LoadPropertyEntries

    End Sub

#End Region

#Region "Deletion"

    Public Overridable Sub OnDeleted(ByVal undos As IUndoPack) Implements ISiteEntity.OnDeleted
        ' Listeners receive the undo pack so they can record their own reactions to the removal in
        ' it.
        RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
    End Sub

#End Region

#Region "Cloning and Resolution"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        Return New IslandedSingularSearchSpaceSolver(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forSOS As TMO.SystemOfSystems, Optional ByVal copyUID As Boolean = False) As TMO.ISOSEntity

        ' A null target is rejected first, so the later message can safely name the target system.
        If forSOS Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for a null system of systems.")

        Dim nSite As Site = TryCast(forSOS, Site)

        If nSite Is Nothing Then
            Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forSOS.GetTypeAndIDString() & " which is not a Site")
        End If

        ' The Site-typed overload below builds the same copy without these checks.
        Return New IslandedSingularSearchSpaceSolver(CType(Me, SingularSearchSpaceSolver), nSite, copyUID)

    End Function

    Public Overloads Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
        Return New IslandedSingularSearchSpaceSolver(CType(Me, SingularSearchSpaceSolver), forSite, copyUID)
    End Function

#End Region

#Region "Solver Utilities"

    Public Overridable Function VerifySinglularSearchSpace(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)
        'Confirm we have a singular search space:
        Dim ssSize As Numerics.BigInteger = Site.ComputeSizeOfSearchSpace
        ' The size is held as a BigInteger and passed as the entry's argument. For example, a size
        ' of 9 produces "cannot be used on a search space size of 9".
        If (ssSize <> 1) Then LOGENTMGR.AddEntryIf(ERRS.SPACE_NOT_SINGULAR, errLog, Me, Driver.LogEntryRegistry, ssSize)
        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)
        ' The singular check runs first and writes into the same log that the base checks then
        ' extend, so one log reports both.
        VerifySinglularSearchSpace(errLog)
        Return MyBase.VerifyUsability(errLog)
    End Function

    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' Base prototypes come first, then this class's own, so callers get the full set.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#End Region

#Region "Logging"

    ''' <summary>
    ''' Shared by all instances, keyed by integer codes, and tied to this solver type.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(IslandedSingularSearchSpaceSolver), False)

    Shared Sub New()
        ' The {0} in the message is filled with the search space size passed by
        ' VerifySinglularSearchSpace.
        LOGENTMGR.Prototype(ERRS.SPACE_NOT_SINGULAR) = Logging.UtilFuncs.MakePrototype(LogCategories.Critical, "The islanded singular search space solver cannot be used on a search space size of {0}.", "The islanded singular search space solver can only be used when the size of the search space is 1.", New String() {"The invalid search space size."})
        LOGENTMGR.AssertEntityType(GetType(IslandedSingularSearchSpaceSolver))
    End Sub

    Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Generic entity entries are registered before this class's own, so the registry holds
        ' both.
        Entities.Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Upgrades"

    Public Overrides Function CreateUpgradeConfig(ByVal extractor As TMO.IVariableExtractor, Optional ByVal desMap As TMO.DesignSpace = Nothing) As TMO.SOSUpgradeConfiguration
        ' Neither extractor nor desMap is read; the configuration is always built from this
        ' solver's site and design space.
        Dim sConfig As New SiteUpgradeConfiguration(Me.Site)
        Dim preVec As New Common.Collections.List(Of Double)
        ' The vector preVec is filled by the formulator but not kept; only sConfig is returned.
        TMO.SOSConfigurationFormulator.LoadUpgradeConfiguration(sConfig, preVec, Me.Site, Me.GetDesignSpace, Nothing)
        Return sConfig
    End Function

#End Region

#Region "Setup and Teardown"

    Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log
        Return MyBase.Setup(errLog)
    End Function

    Public Overrides Function TakeDown(Optional ByVal errLog As Log = Nothing) As Log
     Return MyBase.TakeDown(errLog)
    End Function
#End Region

#Region "Solving"

    ''' <summary>
    ''' Implements one step of the solver method.
    ''' </summary>
    ''' <returns>True if the step evaluated OK and contained either a feasible solution or an informative
    ''' reading.  If so, the implementation must ensure a diagnostic reading is available in the errLog.</returns>
    ''' <remarks>When True is returned, meaning no abort occurs, then the solver will prompt
    ''' the solution selector to select a solution, then proceed to the next step.  Otherwise, the 
    ''' the implementation must ensure errLog contains at least one error entry with a descriptive
    ''' message.</remarks>
    Protected Overrides Function StepOne(ByVal errLog As Log) As Boolean
        Try

            ' Nothing is passed because CreateUpgradeConfig does not read the extractor.
            Dim conf As SiteUpgradeConfiguration = CreateUpgradeConfig(Nothing)

            'Create the realized system:
            conf.RealizedSite = UtilFuncs.ApplyUpgrades(conf, Site)

            Dim groups As IKeyedCollectionWithUndo(Of Guid, TMO.ResponseFunctionGroup) = ResponseFunctionGroups

            ' Responses are computed on the configuration holding the realized site before fitness
            ' is assessed against the response function groups.
            Me.Evaluator.ComputeAllResponses(conf, errLog)
            Me.FitnessAssessor.AssessFitness(conf, groups, errLog)

            ' Wraps the one evaluated configuration as a single iteration of results.
            Dim newIt As New TMO.NewIterationData(mySOS, 0, 1.0)
            newIt.AddConfiguration(conf)
            Me.Solutions.Add(newIt)

        Catch ex As Exception
            ' Any exception is caught and recorded as an error entry with its type and full
            ' message, so control still reaches the step update below.
            errLog.AddEntry(Logging.LogCategories.Error, "Exception of type " & ex.GetType().FullName() & " was caught while evaluating design reading: """ & Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True) & """.", Nothing)
        End Try
        ' The step counter advances whether evaluation succeeded or threw, and the method returns
        ' False on both paths.
        Me.SetCurrentStep(Me.CurrentStep() + 1)
        Return False
    End Function

#End Region

#Region "Construction"

    Public Sub New(ByVal forSite As Site)
        ' Supplies a basic evaluator and a summing fitness assessor with the solver interface's
        ' default normalizer, both built for the same site.
        Me.New(forSite, New TMO.BasicSOSEvaluator(forSite), New TMO.SummingFlatSOSFitnessAssessor(forSite, TMO.SolverInterface.DefaultNormalizer))
    End Sub

    Public Sub New(ByVal forSite As Site, ByVal evaler As TMO.Evaluator, ByVal ftnsAssessor As TMO.FitnessAssessor)
        MyBase.new(forSite, evaler, ftnsAssessor)
        ' Only this constructor path sets the StringID; the copy constructors go through the base
        ' copy instead.
        Me.StringID = "Islanded Singular Search Space Solver"
    End Sub

    Public Sub New(ByVal copy As IslandedSingularSearchSpaceSolver, Optional copyUID As Boolean = False)
        ' Copies onto the same site as the source.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(copy As SingularSearchSpaceSolver, ByVal forSite As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
    End Sub

#End Region

End Class
