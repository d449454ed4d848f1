Imports System.Numerics
Imports SOLLENIX.FrontEnd.Managed
Imports Common.Collections
Imports Common.Logging
Imports Common.Entities
Imports Common.Serialization
Imports Common.Util
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Events
Imports Common
Imports DRANONO

''' <summary>
''' Defines a solver which can perform optimization-based sizing of a Site.
''' </summary>
<TypeName("solver")> _
Public Class Solver
  Inherits SOLLENIXFlatMOSOSOptimizer
  Implements ISiteEntity, IMDTSolver

#Region "Disabled ISiteEntity Implementation"

  ''' <summary>
  ''' See <see cref="ISiteEntity.Install" />, but do not call this
  ''' one as it will always throw an exception.
  ''' </summary>
  ''' <param name="into">The site into which to install.</param>
  ''' <param name="undos">Never used.</param>
  ''' <exception cref="ApplicationError">
  ''' Always.
  ''' </exception>
  Public Shadows Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing) _
      Implements ISiteEntity.Install
    ' A solver is bound to its site only through its constructor, so installing one into a site
    ' is always rejected.
    Throw New ApplicationError("Cannot install a solver into a site.")
  End Sub

  ''' <summary>
  ''' Load relevant <see cref="PropertyEntry">PropertyEntries</see> into the given object.
  ''' </summary>
  ''' <param name="pe">Not used.</param>
  ''' <param name="sr">Not Used.</param>
  Public Overridable Shadows Sub LoadPropertyEntries( _
      ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing) Implements ISiteEntity.LoadPropertyEntries
    'No implementation yet.
  End Sub

  ''' <summary>
  ''' The undo pack is passed on to OnRemoved handlers so that they can record their own
  ''' reversible changes in it.
  ''' </summary>
  Public Overridable Sub OnDeleted(ByVal undos As IUndoPack) Implements ISiteEntity.OnDeleted
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

#End Region

  ''' <summary>
  ''' Keys for the log entry prototypes that this class owns in LOGENTMGR.
  ''' </summary>
  Private Enum ERRS
    SHOULD_STORE_DISCARDS
  End Enum

  Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
      Implements ISiteEntity.ChangingSite
  Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
      Implements ISiteEntity.AfterChangingSite
  Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) _
      Implements ISiteEntity.ChangedSite
  Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) _
      Implements ISiteEntity.ChangeSiteCanceled
  Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

  ''' <summary>
  ''' A private log entry manager to help handle consistency in log entries.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Solver), False)
  ''' <summary>
  ''' The prototype must be registered here, before any instance calls CheckStoreDiscards or
  ''' RegisterAllLogEntries looks it up.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.SHOULD_STORE_DISCARDS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Recommendation, _
                                                                              "MDT recommends that the solver settings be changed to " & _
                                                                              "store all previously evaluated solutions.", _
                                                                              "By storing all previously evaluated solutions, the " & _
                                                                              "MDT can prevent re-evaluation of solutions that get " & _
                                                                              "generated more than once by chance.  This can cut " & _
                                                                              "down on the runtime and prevent the stochastic " & _
                                                                              "nature of the simulation to cause the same " & _
                                                                              "configurations to have slightly different results " & _
                                                                              "associated with them.")

    LOGENTMGR.AssertEntityType(GetType(Solver))
  End Sub

  ''' <summary>
  ''' Creates a new, empty instance of a <see cref="Solver"/>.
  ''' </summary>
  Public Sub New(ByVal forSite As Site)
    MyBase.New(forSite)

    ' These are construction defaults only. The copy constructor leaves them to the base copy.
    Me.NicherName = "No Niching"
    Me.StringID = "Multi-Objective Optimizer"
    Me.HistoryLength = 1
    ' Both constructors set this to False, so a copied solver never tracks visitation
    ' statistics, whatever its source did.
    Me.Evaluator.TrackVisitationStatistics = False

  End Sub

  Public Sub New(ByVal copy As Solver, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.Site, copyUID)
  End Sub

  Public Sub New(ByVal copy As Solver, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forSite, copyUID)

    Me.Evaluator.TrackVisitationStatistics = False
  End Sub

  ''' <summary>
  ''' The design's tag holds its SiteUpgradeConfiguration. An untagged design has not been
  ''' evaluated yet. A tagged one is returned as True without being simulated again.
  ''' </summary>
  Public Overrides Function Evaluate(ByVal des As MDesign, ByVal injections As System.Collections.Generic.List(Of SOLLENIX.FrontEnd.Managed.MDesign)) As Boolean
    'For now we ignore injections.

    Dim sol As SiteUpgradeConfiguration = TryCast(des.GetTag(), SiteUpgradeConfiguration)
    If sol Is Nothing Then
      Try
        'Case 1: Solution has not yet been evaluated or discovered ill-conditioned earlier
        'Evaluate it.
        Dim swSite As Site = Me.Site
        Dim rfGroups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = Me.ResponseFunctionGroups
        sol = Me.BuildUpgradeConfiguration(swSite, des)
        sol.RealizedSite = UtilFuncs.ApplyUpgrades(sol, swSite)

        Me.Evaluator.ComputeAllResponses(sol, Me.RunLog)
        Me.FitnessAssessor.AssessFitness(sol, rfGroups, Me.RunLog)
        ' The tag is set only once responses and fitness have succeeded. A design that throws
        ' before this point stays untagged.
        des.SetTag(sol)
        Solver.RecordObjValues(des, sol, rfGroups)
        SOLLENIXInterface.RecordConValues(mySOS, des, sol, Me.HardConstraintCount)
        Return True
      Catch ex As Exception
        ' sol is still Nothing if BuildUpgradeConfiguration threw. The pair stored in UserData
        ' then holds the index list and Nothing.
        Me.RunLog.AddEntry(LogCategories.Error, _
                           String.Concat("Exception of type ", ex.GetType.FullName, _
                                         " was caught while evaluating design reading: """, _
                                         Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True), """", Environment.NewLine, _
                                         "The associated design will be considered " & _
                                         "ill-conditioned by SOLLENIX and discarded."), Nothing).UserData = _
          Common.Util.UtilFuncs.MakePair(SOLLENIXInterface.BuildIndexList(des), sol)
        ' False tells SOLLENIX to treat the design as ill-conditioned, as the log message says.
        Return False
      End Try
    Else
      'Case 2: Solution was evaluated but discovered ill-equipped for one reason or another (infeasible)
      'Do nothing
      Return True
    End If
  End Function

  ''' <summary>
  ''' Constructs an <see cref="SiteUpgradeConfiguration"/> which represents the given design
  ''' and is based on the given site.
  ''' </summary>
  ''' <param name="forSite">The site on which to base the result</param>
  ''' <param name="forDes">The <see cref="MDesign"/> for which to form the result.</param>
  ''' <returns>A formed site upgrade configuration representing the given design.</returns>
  Protected Function BuildUpgradeConfiguration(ByVal forSite As Site, ByVal forDes As MDesign) As SiteUpgradeConfiguration
    Dim toReturn As New SiteUpgradeConfiguration(forSite)

    Dim extractHelper As New SOLLENIXInterface.MDesignExtractionHelper(forDes)

    SOSConfigurationFormulator.LoadUpgradeConfiguration(toReturn, _
                                                        extractHelper, _
                                                        forSite, _
                                                        GetDesignSpace(), _
                                                        Nothing)

    Return toReturn
  End Function

  ''' <summary>
  ''' The objective index is the position of the group in rfGroups. It must follow the same order
  ''' in which the objectives were declared to SOLLENIX.
  ''' </summary>
  Private Shared Sub RecordObjValues(ByVal des As MDesign, _
                                     ByVal sol As SiteUpgradeConfiguration, _
                                     ByVal rfGroups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup))
    'tell the des about the objective values
    For rfIndex As Integer = 0 To rfGroups.Count - 1
      ' Each transformed response is looked up by the group's type-and-ID string.
      Dim rfVal As Double = sol.TransformedResponse(rfGroups(rfIndex).GetTypeAndIDString())
      des.SetObjective(CType(rfIndex, ULong), rfVal)
    Next rfIndex
  End Sub

#Region "TypeNameAttribute Methods"

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Solver)(Me, "Name")
    End Get
  End Property
#End Region

#Region "ISiteEntity Members"

  ''' <summary>
  ''' The site is the system of systems given at construction. Both setters throw, so it cannot be
  ''' changed afterwards.
  ''' </summary>
  Public Shadows Property Site() As Site Implements ISiteEntity.Site
    Get
      Return CType(mySOS, Site)
    End Get
    Set(ByVal value As Site)
      Throw New ApplicationError("Cannot reset the site on a Solver.")
    End Set
  End Property

  Public Shadows WriteOnly Property Site(ByVal undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(ByVal value As Site)
      Throw New ApplicationError("Cannot reset the site on a Solver.")
    End Set
  End Property
#End Region


  Public Overrides Sub GetEntryPrototypes(ByVal into As Collections.List(Of LogEntryPrototype))
    ' Base prototypes come first, then this class's own.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' See <see cref="Entities.Entity.RegisterAllLogEntries"/>, but use this one.
  ''' </summary>
  ''' <param name="reg"></param>
  Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Common.Entities.Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  ''' <summary>
  ''' The recommendation is added only when discards are not stored and
  ''' ShouldRecommendStoringDiscards is True.
  ''' </summary>
  Public Overrides Function CheckStoreDiscards(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.CheckStoreDiscards(errLog)

    If Not MyBase.StoreDiscards AndAlso _
       Me.ShouldRecommendStoringDiscards Then

      LOGENTMGR.AddEntryIf(ERRS.SHOULD_STORE_DISCARDS, errLog, Me, MDT.Driver.LogEntryRegistry)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' The size comes from the site's search space and is returned as a BigInteger.
  ''' </summary>
  Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
    Return Me.Site.ComputeSizeOfSearchSpace
  End Function

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    Return New Solver(Me, copyUID)
  End Function

  Public Overrides Function Clone(ByVal forSOS As DRANONO.SystemOfSystems, Optional ByVal copyUID As Boolean = False) As DRANONO.ISOSEntity
    ' A clone needs a non-null Site. Any other system of systems is rejected with an
    ' ApplicationError.
    If forSOS Is Nothing Then
      Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for a null system of systems.")
    End If

    Dim swSite As Site = TryCast(forSOS, Site)

    If swSite Is Nothing Then
      Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & _
                                 forSOS.GetTypeAndIDString & " which is not a Site")
    End If

    Return New Solver(Me, swSite, copyUID)
  End Function

  Public Overloads Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
    Return New Solver(Me, forSite, copyUID)
  End Function

  ''' <summary>
  ''' FullNames is reset both before and after loading, so no value set before or during the load
  ''' survives it.
  ''' </summary>
  Public Sub LoadTechnologyOptions(ByVal intoSite As Site) Implements IMDTSolver.LoadTechnologyOptions
    intoSite.FullNames = Nothing
    UtilFuncs.LoadAllTechnologyOptions(intoSite)
    intoSite.FullNames = Nothing
  End Sub

  Public Sub LoadDependencies(ByVal intoSite As Site) Implements IMDTSolver.LoadDependencies
    UtilFuncs.LoadAllDependencies(intoSite)
  End Sub

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
                                        ByVal forVersion As Version, _
                                        Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

    ' This value overwrites any StringID that was read from the archive.
    Me.StringID = "Multi-Objective Optimizer"

    Return errLog
  End Function

  Public Overrides Function Setup(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Setup(errLog)

    Return errLog
  End Function

  Public Overrides Function TakeDown(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    ' Temporary junctions are removed from the site before the base teardown runs.
    Me.Site.UninstallAllTemporaryJunctions()
    Return MyBase.TakeDown(errLog)
  End Function

End Class
