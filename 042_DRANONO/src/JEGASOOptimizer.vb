Imports Common.Logging
Imports SOLLENIX.FrontEnd.Managed

Public MustInherit Class JEGASOOptimizer
  Inherits SOLLENIXInterface

#Region "Setup/Teardown Methods"

  Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log
    ' A seed of 0 gives a time-seeded generator, and any other seed makes the local search
    ' decisions repeatable. Setup must run before PerformLocalSearch, which locks on this
    ' generator.
    _locSrchRNG = If(RandomSeed = 0, New Random(), New Random(CInt(RandomSeed)))
    Return MyBase.Setup(errLog)
  End Function

  ' NOTE: Presently, SOS-level SOLLENIX supports a default fitness assessor setup
  '   where overall fitness is computed as a weighted sum with all weights equal.
  '   This method sets up the proper algorithm configuration to achieve that result.
  ''' <summary>
  ''' Loads the SOLLENIX algorithm configuration information for a standard non-GA
  ''' single objective algorithm using the settings specified in this
  ''' <see cref="JEGASOOptimizer">JEGASOOptimizer</see>.  One should generally not
  ''' need to override this method as all of the settings for a standard non-GA
  ''' single objective GA should have been specified with the
  ''' <see cref="JEGASOOptimizer">JEGASOOptimizer</see>.
  ''' </summary>
  ''' <param name="config">The <see cref="MAlgorithmConfig">MAlgorithmConfig</see>
  ''' instance to which the algorithm configuration should be loaded.</param>
  ''' <param name="pdb">The <see cref="MParameterDatabase">MParameterDatabase</see>
  ''' to which possible additional algorithm configuration data can be loaded.</param>
  ''' <returns>
  ''' True if successful, False otherwise.
  ''' </returns>
  Protected Overrides Function LoadAlgorithmConfiguration(ByVal config As MAlgorithmConfig, ByVal pdb As MParameterDatabase) As Boolean
    config.SetAlgorithmType(MAlgorithmConfig.AlgType.SOGA)
    If Not MyBase.LoadAlgorithmConfiguration(config, pdb) Then Return False
    config.SetFitnessAssessorName("weighted_sum_only")
    config.SetSelectorName("favor_feasible")
    config.SetNichePressureApplicatorName("null_niching")
    config.SetPostProcessorName("null_postprocessor")
    ' One weight of 1 for the single objective, so the weighted sum equals that objective.
    Dim weights As New DoubleVector(1)
    weights.Add(1)
    pdb.AddDoubleVectorParam("responses.multi_objective_weights", weights)
    pdb.AddDoubleParam("method.constraint_penalty", 1.0)
    ' Niching is null here, so there are no niched designs to cache.
    pdb.AddBooleanParam("method.sollenix.cache_niched_designs", False)
    Return True
  End Function

#End Region

#Region " Miscellaneous Methods "

  Protected Overrides Sub PerformLocalSearch( _
      ByVal fromSol As SOSUpgradeConfiguration, _
      ByVal seedDes As MDesign, _
      ByVal spaceMap As DesignSpaceMap, _
      ByVal injections As List(Of MDesign), _
      ByVal hardConCt As Integer)

    ' DETERMINE IF WE SHOULD DO A LOCAL SEARCH THIS ITERATION
    Dim myProb As Double = LocalSearchProbability
    ' A probability of zero or less turns local search off. It returns before a random number is
    ' drawn, so a seeded sequence is not consumed.
    If myProb <= 0.0 Then Return
    Dim i As Integer = CurrentStep
    ' Iterations before the start iteration are skipped, also without drawing a number.
    If i < LocalSearchStartIteration Then Return
    Dim rand As Double
    ' System.Random is not thread-safe. The lock keeps concurrent callers from corrupting its
    ' state.
    SyncLock _locSrchRNG
      rand = _locSrchRNG.NextDouble()
    End SyncLock
    ' NextDouble is in [0, 1), so a probability of 0.25 runs the search on about a quarter of
    ' eligible iterations. A probability of 1 or more runs it every time.
    If rand > LocalSearchProbability Then Return

    ' DO THE LOCAL SEARCH AND ADD THE BEST POINT IF IT IS BETTER
    Dim des As DesignSpace = GetDesignSpace()
    ' A model solver's configuration holds its own model alone, so its list is the seed design's
    ' own variables (which fromSol was built from), laid out over the whole design space.
    Dim initial As Common.Collections.IList(Of Double) = If(TypeOf Me Is IModelSolver, New Common.Collections.List(Of Double)(BuildIndexList(seedDes)), SOSConfigurationFormulator.GetUpgradeList(fromSol, des, Nothing))
    Dim locres As Common.Util.Pair(Of Common.Collections.List(Of Double), SOSUpgradeConfiguration) = _
        PerformLexicographicEnumeration(initial, fromSol, spaceMap, ResponseSetExtractor, Date.MinValue)
    ' An unchanged upgrade list means the enumeration found nothing better, so nothing is
    ' injected.
    If Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(initial, locres.First, Nothing) Then Return

    ' Variables are written by position, so the upgrade list order must match the design's
    ' variable order.
    Dim injectM As MDesign = MDesign.Create(seedDes)
    Dim v As ULong = 0
    For Each scalar As Double In locres.First
      injectM.SetVariable(v, scalar)
      v += 1
    Next
    injectM.SetTag(locres.Second)
    ' Objective 0 is the only objective, and it carries the configuration's overall fitness.
    injectM.SetObjective(0, locres.Second("Overall Fitness"))
    RecordConValues(mySOS, injectM, locres.Second, hardConCt)
    injections.Add(injectM)

  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Gets the random number generator used by this optimizer for local searches.
  ''' </summary>
  ''' <remarks></remarks>
  Private _locSrchRNG As Random

#End Region

#Region "Constructors"
  Shared Sub New()
    ' This runs once per type. The default ConvergerName set in the instance constructor must be
    ' one of these keys.
    CONV_METH_MAPPINGS.Add("Average Fitness Tracking", "average_fitness_tracker")
    CONV_METH_MAPPINGS.Add("Best Fitness Tracking", "best_fitness_tracker")
  End Sub

  ''' <summary>
  ''' Constructor used for creation of new instances.
  ''' </summary>
  ''' <param name="forSOS">The SystemOfSystems to which this algorithm will belong.
  ''' </param>
  Protected Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
    MyBase.New(name, forSOS)
    ConvergerName = "Average Fitness Tracking"
    AlgorithmName = "SOGA"
  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance of JEGASOOptimizer to copy</param>
  ''' <param name="forSOS">Another SystemOfSystems to use in cases where the one
  ''' from <paramref name="copy">copy</paramref> is not desired.</param>
  ''' <param name="copyUID">If True, the resultant copy will keep the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise a new one will be
  ''' generated for it.</param>
  ''' <remarks></remarks>
  Protected Sub New( _
      ByVal copy As JEGASOOptimizer, _
      ByVal forSOS As SystemOfSystems, _
      Optional ByVal copyUID As Boolean = True)

    MyBase.New(copy, forSOS, copyUID)

  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance of JEGASOOptimizer to copy</param>
  ''' <param name="copyUID">If True, the resultant copy will keep the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise a new one will be
  ''' generated for it.</param>
  Protected Sub New(ByVal copy As JEGASOOptimizer, _
      Optional ByVal copyUID As Boolean = True)

    Me.New(copy, copy.SystemOfSystems, copyUID)

  End Sub
#End Region

End Class
