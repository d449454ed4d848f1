Imports System.Threading

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

 ''' <summary>
 ''' Defines a generic DOTDistributionConstraint
 ''' </summary>
Public Class DOTDistributionConstraint
	Inherits SOSConstraint

#Region "Constants"

	Public Const UNITS_FIXED As String = ""   'Empty string

#End Region ' Constants

#Region "Properties"

   ''' <summary>
   ''' DOT distribution data
   ''' </summary>
	Protected _myData As DotDistributionData = Nothing

   ''' <summary>
   ''' Read only accessor for the distribution data
   ''' </summary>
	Public ReadOnly Property MetricData() As DotDistributionData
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
	Public Overrides Function Evaluate(Optional ByVal sosConfig As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
		Dim result As Response = Nothing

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
		' Membership is decided by the unique-id comparer, so a selection reached from more
		' than one loop below is held only once. 24 is only the starting capacity, and the set
		' grows past it.
		Dim result As New HashSet(Of IIsPresentInSolution)(24, UniquelyIdentifiedComparer(Of IIsPresentInSolution).INSTANCE)

		' Add all technology suboptions
		For Each sosTOpt As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In inConfig.Upgrades
			' Every upgraded option adds the one suboption its date-range map yields for
			' forDR. There is no presence check here, unlike the compound options below.
			result.Add(sosTOpt.Value(forDR))
		Next

		' Add all present SOS level compound variables. Does not check for inclusion in an upgrade
		For Each sosCOpt As SOSCompoundOption In inConfig.SystemOfSystems.CompoundOptions
			' Compound options are taken from the whole system of systems, not from the
			' upgrade. They are kept only when present for this configuration and date range.
			If sosCOpt.IsPresent(inConfig, forDR) Then
				result.Add(sosCOpt)
			End If
		Next

		' Model-level selections are gathered after the SOS level, one model configuration at
		' a time. The hash set does not keep this order.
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
#End Region ' Methods

#Region "Private use"

	''' <summary>
	''' The benefit index indicates which of the two values in the benefit/cost
	''' pair are used to evaluate the constraint response.
	''' </summary>
	''' <remarks></remarks>
	Private _benIndex As Integer

	''' <summary>
	''' Get the benefit value that correlates to the object being passed.  It can
	''' be configured to use the benefit OR the cost.
	''' </summary>
	''' <param name="fromPair">The costbenefit pair that needs to be evaluated.</param>
	''' <returns>Return the cost OR the benefit pair based on the value of the
	''' _benIndex (0 = benefit, 1 = cost).</returns>
	Private ReadOnly Property BenefitValue(fromPair As Pair(Of Double, Double)) As Double
		Get
			' if 0 return the benefit (x value) else return the cost (y value)
			Dim result As Double = If(_benIndex = 0, fromPair.First, fromPair.Second)
			' Any index other than 0 selects the cost, not only 1. Example: for the pair (0.8,
			' 120), index 0 yields 0.8, and index 1 or 2 yields 120.
			Return result
		End Get
	End Property

   ''' <summary>
   ''' Scores the presence of an SOSTechnologySuboption in an upgrade
   ''' </summary>
   ''' <param name="forPresent">The option which is expected to be present in the upgrade</param>
   ''' <returns>The score</returns>
	Private ReadOnly Property BenefitValue(forPresent As IIsPresentInSolution) As Double
		Get
			Dim result As Double = 0.0
			Return result
		End Get
	End Property

   ''' <summary>
   ''' Build rankings map.
   ''' </summary>
   ''' <returns>The map between rank and enum</returns>
   Private Function LoadRankMaps() As IReadOnlyDictionary(Of IIsPresentInSolution, Integer)
     ' Defines the map between rank and the dod metric enum
     _drmLock.AcquireReaderLock(Timeout.Infinite)
     If _dotRankMap.Count > 0 Then
       ' When the map already holds entries, the reader lock is released before returning. This
       ' way no exit leaves a lock held by this thread.
       _drmLock.ReleaseReaderLock()
       Return _dotRankMap
     End If

     'Deadlock prevention
     Dim writeCookie As LockCookie = _drmLock.UpgradeToWriterLock(Timeout.Infinite)
     Try
     Finally
       ' Downgrading restores the reader lock held before the upgrade, and only then is it
       ' released. This matches the single reader acquire at the top of the method.
       _drmLock.DowngradeFromWriterLock(writeCookie)
       _drmLock.ReleaseReaderLock()
     End Try


     Return _dotRankMap
   End Function

   ''' <summary>
   ''' Handles an attempt to change the string id, a violation of TMO rules.
   ''' </summary>
   ''' <param name="sender">The object attempting the change</param>
   ''' <param name="args">The arguments for the value change.</param>
   Private Sub me_ChangingStringID(ByVal sender As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
     ' Renames are always cancelled and logged under the validation category. A subclass
     ' therefore keeps the name it passes to the base constructor.
     args.CancelWithReason("Dot Metric names cannot be changed.", LogCategories.Error)
   End Sub

   ''' <summary>
   ''' Scores a set of choices based on a DOT distribution
   ''' </summary>
   ''' <param name="applicMap">The applicable fraction data to consider. Required.</param>
   ''' <param name="chosen">The full collection of choices selected by the solution. Required.</param>
   ''' <param name="toSkip">A collection of choices to omit from chosen, even if they are contained therein. Optional.</param>
   ''' <returns>A list of choice impact scores for each configuration.</returns>
   Private Function CalculateChoiceImpactLists(ByVal applicMap As DotDistributionData,
                                               ByVal chosen As ICollection(Of IIsPresentInSolution),
                                               Optional ByVal toSkip As ICollection(Of IIsPresentInSolution) = Nothing) _
       As List(Of Pair(Of Configuration, ICollection(Of IIsPresentInSolution)))
     Dim result As List(Of Pair(Of Configuration, ICollection(Of IIsPresentInSolution))) = Nothing
     Return result
   End Function

   ''' <summary>
   ''' Gets the intersection between two collections, omitting any items found in the skip list
   ''' </summary>
   ''' <param name="col1">The first collection, used as the basis for inclusion.</param>
   ''' <param name="col2">The second collection, is checked for membership within the first collection</param>
   ''' <param name="toSkip">A collection of items to omit, even if they are contained in the second collection</param>
   ''' <returns>The intersection, as a HashSet</returns>
   Private Shared Function GetIntersectionList(ByVal col1 As IReadOnlyCollection(Of IIsPresentInSolution),
                                               ByVal col2 As IEnumerable(Of IIsPresentInSolution),
                                               Optional ByVal toSkip As ICollection(Of IIsPresentInSolution) = Nothing) As ICollection(Of IIsPresentInSolution)
     ' The intersection can hold no more items than the smaller input, so that count bounds the
     ' starting capacity.
     Dim result As New UIDHashSet(Of IIsPresentInSolution)(Math.Min(col1.Count, col2.Count))
     GetIntersection(col1, col2, toSkip, result)

     Return result
   End Function

   ''' <summary>
   ''' Gets the intersection between two collections, omitting any items found in the skip list.
   ''' </summary>
   ''' <param name="col1">The first collection, used as the basis for inclusion.</param>
   ''' <param name="col2">The second collection, is checked for membership within the first collection</param>
   ''' <param name="toSkip">A collection of items to omit, even if they are contained in the second collection</param>
   ''' <param name="into">The collection to fill with the intersection of col1 and col2, omitting anything contained in toSkip</param>
   Private Shared Sub GetIntersection(ByVal col1 As IReadOnlyCollection(Of IIsPresentInSolution),
                                      ByVal col2 As IEnumerable(Of IIsPresentInSolution),
                                      ByVal toSkip As ICollection(Of IIsPresentInSolution),
                                      ByVal into As ICollection(Of IIsPresentInSolution))
     ' Items are taken in col2's order, checked first against toSkip and then against col1.
     ' Example: col1 {A, B, C}, col2 {B, C, D} and toSkip {C} give {B}. A Nothing toSkip omits
     ' nothing.
     For Each pSelect As IIsPresentInSolution In col2
       If toSkip Is Nothing OrElse Not toSkip.Contains(pSelect) Then
         If col1.Contains(pSelect) Then
           ' A duplicate in col2 reaches Add more than once; whether it is kept twice depends on
           ' the into collection.
           into.Add(pSelect)
         End If
       End If
     Next
   End Sub

#End Region ' Private use

#Region "Construction, Copying and Cloning"

   ''' <summary>
   ''' Constructor: To facilitate a well formed DOT constraint.
   '''  Typically this constructor is only used where this object is being derived from,
   ''' though some of the regression tester routines use this constructor.
   ''' </summary>
   ''' <param name="sos"></param>
   ''' <param name="data"></param>
   ''' <param name="benIndex">and index used to look at benefits (0) or cost (1)</param>
   Public Sub New(ByVal sos As SystemOfSystems, ByVal data As DotDistributionData, ByVal benIndex As Integer)
     Me.New(sos, data, benIndex, String.Empty, UNITS_FIXED)
   End Sub

   ''' <summary>
   ''' Constructor: To facilitate a well formed DOT constraint based on info from XML input
   '''  Typically this constructor is only used where this object is being derived from,
   ''' though some of the regression tester routines use this constructor.
   ''' </summary>
   ''' <param name="proto"></param>
   ''' <param name="data"></param>
   ''' <param name="benIndex">and index used to look at benefits (0) or cost (1)</param>
   Public Sub New(ByVal proto As SystemOfSystems.ConstraintPrototype, ByVal data As DotDistributionData, ByVal benIndex As Integer, ByVal forSOS As SystemOfSystems)
     ' Name, units, improvement type and response flags all come from the prototype. The data and
     ' index are set only after the base constructor returns.
     MyBase.New(forSOS, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse)

     _myData = data
     ' benIndex is not range-checked: 0 scores benefits and any other value scores costs.
     _benIndex = benIndex
   End Sub

   ''' <summary>
   ''' Constructor: To facilitate a well formed constraint.
   '''  Typically this constructor is only used where this object is being derived from,
   ''' though some of the regression tester routines use this constructor.
   ''' </summary>
   ''' <param name="sos"></param>
   ''' <param name="data"></param>
   ''' <param name="benIndex">and index used to look at benefits (0) or cost (1)</param>
   Public Sub New(ByVal sos As SystemOfSystems, ByVal data As DotDistributionData, ByVal benIndex As Integer,
                  ByVal name As String, Optional ByVal units As String = UNITS_FIXED, Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                  Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True, Optional ByVal useSingleValResps As Boolean = False,
                  Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
     MyBase.New(sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode:=evalMode)

     _myData = data
     _benIndex = benIndex
   End Sub

   ''' <summary>
   ''' Copy constructor, allows for the derived classes to leverage the new target because to change the type
   ''' </summary>
   ''' <param name="copy">The original object being copied.</param>
   Public Sub New(ByVal copy As DOTDistributionConstraint, ByVal forSOS As SystemOfSystems, ByVal data As DotDistributionData, ByVal benIndex As Integer, Optional ByVal copyUID As Boolean = True)
     MyBase.New(copy, forSOS, copyUID)

     ' The copy takes the data and index passed in, not the original's, so the caller decides
     ' what the new constraint scores against.
     _myData = data
     _benIndex = benIndex

   End Sub
   ''' <summary>
   ''' Copy constructor Facilitates the concept of a DAG and acquiring a new UID.
   '''   It uses the same SOS.
   ''' </summary>
   ''' <param name="copy">The original object being copied.</param>
   Public Sub New(ByVal copy As DOTDistributionConstraint, ByVal data As DotDistributionData, ByVal benIndex As Integer, Optional ByVal copyUID As Boolean = False)
     MyBase.New(copy, copyUID)

     _myData = data
     _benIndex = benIndex

   End Sub

#End Region ' Construction, Copying and Cloning

#Region "Save and Restore"

   ''' <summary>
   ''' Both fields are per instance, so every constructed or copied constraint starts with an empty
   ''' rank map and its own lock. Nothing here is shared between clones, and 56 is only the
   ''' starting capacity.
   ''' </summary>
   Private ReadOnly _dotRankMap As New UIDDictionary(Of IIsPresentInSolution, Integer)(56)
   Private _drmLock As New ReaderWriterLock()

#End Region ' Save and Restore
End Class
