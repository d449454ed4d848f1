Imports Common.Util
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified

''' <summary>
''' Defines a generic ROC Constraint
''' </summary>
Public MustInherit Class ROCDistributionConstraint
  Inherits SOSConstraint

#Region "Constants"

  Public Const UNITS_FIXED As String = ""   'Empty string

#End Region ' Constants

#Region "Properties"

  ''' <summary>
  ''' Accessor for the metric data associated with this entity
  ''' </summary>
  Protected _myData As ROCMetricData = Nothing

  ''' <summary>
  ''' Read only accessor for the distribution data
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property MetricData() As ROCMetricData
    Get
      Return _myData
    End Get
  End Property

#End Region ' Properties

#Region "Methods"

  ''' <summary>
  ''' Provides access to the response function's value for the case when all choices are present.
  ''' Derived classes must override this function to access SOSEval to get the time and cost data for the appropriate metric.
  ''' </summary>
  Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
    Dim result As Response = Nothing

    ' 20170822 -- We all agree that fixing this "ROC Focused/DOT Focused"/pointypointy in the reports is above and beyond what our sponsors can afford.

    Return result
  End Function

  ''' <summary>
  ''' Gathers all of the technology suboptions present in the upgrade considered during the specified date range.
  ''' Does not filter out the value assumption (only one of which can be simultaneously present).
  ''' </summary>
  ''' <param name="inConfig">SOSUpgradeConfiguration. Required.</param>
  ''' <param name="forDR">DateRange. ModelSequentialSpiral configuration specifying which architecture's technologies to collect. 
  ''' Required. </param>
  ''' <returns>HashSet(Of IIsPresentInSolution). Contains the police options used in the upgrade.</returns>
  Protected Function GatherAllSelections(inConfig As SOSUpgradeConfiguration, forDR As DateRange) As HashSet(Of IIsPresentInSolution)
    ' Membership is decided by the unique-id comparer, so a selection reached from more than one
    ' loop is held only once. 24 is only the starting capacity.
    Dim result As New HashSet(Of IIsPresentInSolution)(24, UniquelyIdentifiedComparer(Of IIsPresentInSolution).INSTANCE)

    ' Add all technology suboptions
    For Each sosTOpt As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In inConfig.Upgrades
      ' Every upgraded option adds its suboption for forDR with no presence check, unlike the
      ' compound options below.
      result.Add(sosTOpt.Value(forDR))
    Next

    ' Add all present SOS level compound variables. Does not check for inclusion in an upgrade
    For Each sosCOpt As SOSCompoundOption In inConfig.SystemOfSystems.CompoundOptions
      ' Compound options come from the whole system of systems and are kept only when present
      ' for this configuration and date range.
      If sosCOpt.IsPresent(inConfig, forDR) Then
        result.Add(sosCOpt)
      End If
    Next

    For Each mcNode As ModelUpgradeConfiguration In inConfig.ModelUpgradeConfigs.Values
      ' Add all upgraded technology suboptions
      For Each modTOpt As KeyValuePair(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) In mcNode.Upgrades
        result.Add(modTOpt.Value(forDR))
      Next

      ' Add all present model compound variables
      For Each modNetCOpt As ModelCompoundOption In mcNode.Model.CompoundOptions
        If modNetCOpt.IsPresent(inConfig, forDR) Then
          result.Add(modNetCOpt)
        End If
      Next
    Next

    Return result
  End Function

  ''' <summary>
  ''' Handles an attempt to change the string id, a violation of TMO rules. 
  ''' </summary>
  ''' <param name="sender">The object attempting the change</param>
  ''' <param name="args">The arguments for the value change.</param>
  Private Sub me_ChangingStringID(ByVal sender As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
    ' Renames are always cancelled, so a subclass keeps the name it passes to the base
    ' constructor.
    args.CancelWithReason("ROC Metric names cannot be changed.", Common.Logging.LogCategories.Error)
  End Sub

  ''' <summary>
  ''' Gathers and orders all of the current options that can be indexed by the ROC metric data
  ''' </summary>
  ''' <returns>The full semantic ordering for choices that can be indexed by the ROC metric data</returns>
  Private Function GatherOptionOrder() As IDictionary(Of IIsPresentInSolution, Integer)
    ' Each option's value is its position in the walk below, numbered from 0 with no gaps.
    ' Changing the loop order renumbers every option after the change.
    Dim result As New UIDDictionary(Of IIsPresentInSolution, Integer)(64)
    Dim nextIndex As Integer = 0

    ' SOS technology suboptions come first, then SOS compound options, then each model's local
    ' technology suboptions followed by its compound options. Example: SOS options with 3 and 2
    ' suboptions take 0 to 4, one SOS compound option takes 5, and the first model starts at 6.
    For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
      For Each subOpt As TechnologySuboption In opt.Suboptions
        result.Add(subOpt, nextIndex)
        nextIndex += 1
      Next
    Next

    For Each opt As SOSCompoundOption In mySOS.CompoundOptions
      result.Add(opt, nextIndex)
      nextIndex += 1
    Next

    For Each model As Model In mySOS.Models
      ' Only the model's local technology options are numbered here.
      For Each opt As ModelTechnologyOption In model.LocalTechnologyOptions
        For Each subOpt As TechnologySuboption In opt.Suboptions
          result.Add(subOpt, nextIndex)
          nextIndex += 1
        Next
      Next

      For Each opt As ModelCompoundOption In model.CompoundOptions
        result.Add(opt, nextIndex)
        nextIndex += 1
      Next
    Next

    Return result
  End Function

#Region "Helper Classes"

  ''' <summary>
  ''' Comparer allowing a set of pairs to be sorted by the semantic ordering of the selection type. We don't care about
  ''' the second value in the Pair (the response) so it can be any type, but the comparer must be typed
  ''' </summary>
  ''' <typeparam name="T">The disregarded type of the associated response</typeparam>
  Private Class SpecOrderComp(Of T)
    Implements IComparer(Of Pair(Of IIsPresentInSolution, T))

    ''' <summary>
    ''' Retrieves the semantic order of the selection option in the first pair
    ''' </summary>
    Private ReadOnly _orderMap As IDictionary(Of IIsPresentInSolution, Integer)

    ''' <summary>
    ''' Compares two choices based on their semantic orderings.
    ''' </summary>
    ''' <param name="x">The first option to compare.</param>
    ''' <param name="y">The second option to compare.</param>
    ''' <returns></returns>
    Public Function Compare(x As Pair(Of IIsPresentInSolution, T), y As Pair(Of IIsPresentInSolution, T)) As Integer _
        Implements IComparer(Of Pair(Of IIsPresentInSolution, T)).Compare
      ' Both options must be keys in the order map, or the lookup fails. The second value of
      ' each pair is ignored, so pairs with the same option compare as equal.
      Return _orderMap(x.First).CompareTo(_orderMap(y.First))
    End Function

    ''' <summary>
    ''' Instantiates a comparer for sorting selection options into semantic order using the provided mapping
    ''' </summary>
    ''' <param name="orderMap">The mapping of options to their semantic orders</param>
    Public Sub New(orderMap As IDictionary(Of IIsPresentInSolution, Integer))
      ' The map is held by reference, so later changes to it change the ordering this comparer
      ' reports.
      _orderMap = orderMap
    End Sub
  End Class

#End Region ' Helper Classes

#End Region ' Methods

#Region "Construction, Copying and Cloning"

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC constraint.
  ''' Typically, this constructor is only used where this object is being derived from,
  ''' though some of the regression tester routines use this constructor.
  ''' </summary>
  ''' <param name="sos"></param>
  ''' <param name="data"></param>
  Public Sub New(sos As SystemOfSystems, data As ROCMetricData)
    Me.New(sos, data, String.Empty)
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC constraint based on information taken from an XMI input file.
  '''  Typically, this constructor is only used where this object is being derived from,
  ''' though some regression tests use this constructor.
  ''' </summary>
  ''' <param name="proto"></param>
  ''' <param name="data"></param>
  ''' <param name="forSOS">The owning system of systems.</param>
  Public Sub New(proto As SystemOfSystems.ConstraintPrototype, data As ROCMetricData, forSOS As SystemOfSystems)
    MyBase.New(forSOS, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse)
    ' The data is set after the base constructor returns. ROC constraints carry no benefit
    ' index.
    _myData = data
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC constraint.
  ''' Typically, this constructor is only used where this object is being derived from,
  ''' though some regression tests use this constructor.
  ''' </summary>
  ''' <param name="sos"></param>
  ''' <param name="data"></param>
  Public Sub New(sos As SystemOfSystems, data As ROCMetricData,
           name As String, Optional units As String = UNITS_FIXED, Optional improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
           Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = False,
           Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    MyBase.New(sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode:=evalMode)
    _myData = data
  End Sub

  ''' <summary>
  ''' Copy constructor Facilitates the concept of a DAG and acquiring a new UID.
  ''' Allows a new SOS to be provided.
  ''' </summary>
  ''' <param name="copy">The original object being copied.</param>
  ''' <param name="forSOS">The SOS that is the parent of this object</param>
  ''' <param name="copyUID">Determine if the UID of the original object is used.</param>
  Public Sub New(copy As ROCDistributionConstraint, forSOS As SystemOfSystems, data As ROCMetricData, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSOS, copyUID)
    ' The copy takes the data passed in, not the original's.
    _myData = data
  End Sub

  ''' <summary>
  ''' Copy c$tor
  ''' </summary>
  ''' <param name="copy">The object being copied</param>
  ''' <param name="data"></param>
  ''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
  Public Sub New(copy As ROCDistributionConstraint, data As ROCMetricData, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    ' The copy takes the data passed in, not the original's.
    _myData = data
  End Sub

#End Region ' Construction, Copying and Cloning

End Class
