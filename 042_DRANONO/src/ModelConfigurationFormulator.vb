Imports PELMETRABandit
Imports PELMETRABandit.BayesBanditsImpl
Imports TMO.UncertaintyAnalysis
Imports TMO.UnitConverter
Imports Common.Util
Imports Common.Identified

''' <summary>
''' Contains the implementation for identifying the TMO model configurations represented by a plan tree partition
''' </summary>
''' <remarks></remarks>
Public Class ModelConfigurationFormulator

    ''' <summary>
    ''' The design space map is a construct that can be used to convert design space vectors into an upgrade configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DesignSpaceMapImpl
        Inherits DesignSpaceMap

        ''' <summary>
        ''' Initializes a design space map implementation for the given model
        ''' </summary>
        ''' <param name="m">The model for which to create a design space map</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal m As Model)
            ' Only the selected local options are mapped; shared options get no design
            ' variables. MapTheSpace runs after the base constructor so the option list is
            ' already set.
            MyBase.New(m, New Common.Collections.ListBaseView(Of ModelTechnologyOption, TechnologyOption)(m.SelectedLocalTechnologyOptions))
            MapTheSpace()
        End Sub

    End Class

    ''' <summary>
    ''' Instantiates a new ModelConfigurationFormulator
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Gets the upgrade configuration of the given model based on the given variable extractor; the low 'n' high indicies refer the lower and upper bounds of the plan tree partition
    ''' that is to be used to yield the upgrade configuration
    ''' </summary>
    ''' <param name="extractor"></param>
    ''' <param name="lowInd"></param>
    ''' <param name="hiInd"></param>
    ''' <param name="forModel"></param>
    ''' <param name="shConfig"></param>
    ''' <param name="spaceMap"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUpgradeConfiguration(ByVal extractor As IVariableExtractor, ByVal lowInd As Integer, ByVal hiInd As Integer, ByVal forModel As Model, ByVal shConfig As SharedUpgradeConfiguration,
                                                   Optional ByVal spaceMap As DesignSpaceMap = Nothing, Optional ByVal dates As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = Nothing) As ModelUpgradeConfiguration
        Dim ret As New ModelUpgradeConfiguration(forModel, shConfig)  'Object that stores the upgrade configuration being generated
        If spaceMap Is Nothing Then spaceMap = MapDesignSpace(forModel)

        ' index is passed by reference, so the multi-update loader starts reading where the
        ' single-update loader stopped; single-choice variables must therefore come before
        ' multi-choice ones in the vector.
        Dim index As Integer = lowInd
        If dates Is Nothing Then dates = forModel.EnumerateTimeframeRanges()
        'Populate the singly-valued upgrade roadmaps
        Dim numSingle As Integer = LoadSingleUpdateRoadmaps(extractor, forModel, spaceMap, dates, ret, index)
        ' Shared options take their roadmaps from shConfig, not the extractor, so they consume
        ' no design variables and leave index unchanged.
        If forModel.SelectedSharedTechnologyOptions.Count > 0 Then LoadSharedSingleUpdateRoadmaps(forModel, ret, shConfig)
        'Populate the multiply-valued upgrade roadmaps
        If numSingle < forModel.SelectedLocalTechnologyOptions.Count Then numSingle += LoadMultiUpdateRoadmaps(extractor, forModel, spaceMap, dates, ret, index)
        If forModel.SelectedSharedTechnologyOptions.Count > 0 Then LoadSharedMultiUpdateRoadmaps(forModel, ret, shConfig)

        Return ret
    End Function

    ''' <summary>
    ''' Deprecated (old lingering overload) - now calls the primary overload with all the dates (and with the low and high indexes set to the lowest and highest indexes)
    ''' </summary>
    ''' <param name="extractor"></param>
    ''' <param name="ndv"></param>
    ''' <param name="forModel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUpgradeConfiguration(ByVal extractor As IVariableExtractor, ByVal ndv As Integer, ByVal forModel As Model, ByVal shConfig As SharedUpgradeConfiguration, Optional ByVal spaceMap As DesignSpaceMap = Nothing) As ModelUpgradeConfiguration
        ' ndv is the number of design variables, so the partition covers indices 0 to ndv - 1;
        ' dates are left out, so the full set of timeframe ranges is used.
        Return GetUpgradeConfiguration(extractor, 0, ndv - 1, forModel, shConfig, spaceMap)
    End Function

    ''' <summary>
    ''' Generates a design space vector representative of the given upgrade configuration - by upgrade configuration it is meant that the list contains the chosen suboption at a distinct date range
    ''' instead of the full space of supplied suboptions
    ''' </summary>
    ''' <param name="modConfig"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUpgradeList(ByVal modConfig As ModelUpgradeConfiguration, Optional ByVal spaceMap As DesignSpaceMap = Nothing, Optional ByVal dates As Common.Collections.IReadOnlySortedIndexSet(Of Date) = Nothing) As Common.Collections.IList(Of Double)
        Dim ofModel As Model = modConfig.Model
        If spaceMap Is Nothing Then spaceMap = New DesignSpaceMapImpl(ofModel)
        If dates Is Nothing Then dates = ofModel.EnumerateTimeframe()

        'Create the list to return
        Dim ret As New Common.Collections.List(Of Double)(spaceMap.NumVariables)
        'Go through the single-valued options and map over the suboption to the list
        Dim singleOpt As SingleOptionDesignSpaceMap = spaceMap.SingleChoiceOptionDesignSpaceMap
        For optInd As Integer = 0 To singleOpt.NumVariables - 1
            Dim index As Integer = ret.Count
            ' The -1 is added before any lookup so each option keeps its slot in the vector;
            ' it stays -1 when the option has no roadmap.
            ret.Add(-1)
            'Get the option and find its last suboption applied
            Dim currOpt As ModelTechnologyOption = singleOpt.GetOption(optInd)
            Dim currRoadmap As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = modConfig.SuboptionRoadmap(currOpt)
            If currRoadmap Is Nothing Then Continue For
            ' The chosen suboption of a single option is on the last range, after any leading
            ' baseline range, and that range's lower bound is the date the choice starts, as
            ' built by LoadSingleUpdateRoadmaps.
            Dim lastSubopt As KeyValuePair(Of DateRange, ModelTechnologySuboption) = currRoadmap.Last
            ret(index) = singleOpt.GetOptionChoiceIndex(currOpt, lastSubopt.Value, lastSubopt.Key.Lower)
        Next

        'Go through the multi-valued options and map over the suboptions to the list
        Dim multiOpt As MultiOptionDesignSpaceMap = spaceMap.MultiChoiceOptionDesignSpaceMap
        For optInd As Integer = 0 To multiOpt.NumVariables - 1
            Dim index As Integer = ret.Count
            ret.Add(-1)
            'Get the option-index map; get the option; get the suboption roadmap;
            Dim optAndDate As Pair(Of Integer, Date) = multiOpt.GetOptionAndDate(optInd)
            ' First is a position in SelectedLocalTechnologyOptions, counted over all local
            ' options, as in LoadMultiUpdateRoadmaps.
            Dim currOpt As ModelTechnologyOption = ofModel.SelectedLocalTechnologyOptions(optAndDate.First)
            Dim subOptDate As Date = optAndDate.Second
            Dim currRoadmap As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = modConfig.SuboptionRoadmap(currOpt)
            If currRoadmap Is Nothing Then Continue For

            'Fetch the suboption on the roadmap active at the time of the given option
            Dim currSubOpt As ModelTechnologySuboption = Nothing
            ' When no suboption is active at this option's date, the slot keeps -1.
            If Not currRoadmap.TryGetValue(subOptDate, currSubOpt) Then Continue For
            'Determine the suboption index on the list and store
            ret(index) = multiOpt.GetOptionChoiceIndex(currOpt, currSubOpt, subOptDate)

        Next
        Return ret
    End Function

    ''' <summary>
    ''' Maps a design space for the given model
    ''' </summary>
    ''' <param name="ofModel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MapDesignSpace(ByVal ofModel As Model) As DesignSpaceMap
        Return New DesignSpaceMapImpl(ofModel)
    End Function

    ''' <summary>
    ''' Maps the complete design space of the supplied model; unlike MapDesignSpace, options and suboptions
    ''' not applicable to the given model are still included in any pertinent DesignSpace object that is
    ''' returned by this function
    ''' </summary>
    ''' <param name="ofModel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MapCompleteDesignSpace(ByVal ofModel As Model) As DesignSpace
        Return New DesignSpace(ofModel.SystemOfSystems)
    End Function

    Private Shared Sub LoadSharedSingleUpdateRoadmaps(ByVal forModel As Model, ByVal ret As ModelUpgradeConfiguration, ByVal shConfig As SharedUpgradeConfiguration)
        For Each shOpt As SharedModelTechnologyOption In forModel.SelectedSharedTechnologyOptions
            ' Only single-update shared options are loaded here; the multi-update ones follow
            ' after the local multi-update roadmaps.
            If Not shOpt.IsSingleUpdate Then Continue For
            Dim sopt As SOSTechnologyOption = shOpt.Parent
            Dim upgMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = shConfig.GetUpgradeMap(sopt)
            If upgMap Is Nothing Then upgMap = AddBaselineUpgrade(shConfig, sopt)
            ' Each system-of-systems suboption is converted to this model's own suboption;
            ' entries are appended in the order the upgrade map enumerates them.
            Dim optMap As New DateRangeMap(Of ModelTechnologySuboption)(upgMap.Count, True)
            For Each upg As KeyValuePair(Of DateRange, SOSTechnologySuboption) In upgMap
                optMap.AddLastNoConflict(upg.Key, forModel.GetSharedTechnologySuboption(upg.Value), False)
            Next
            ret.AddUpgrade(shOpt, optMap)
        Next
    End Sub

    Private Shared Sub LoadSharedMultiUpdateRoadmaps(ByVal forModel As Model, ByVal ret As ModelUpgradeConfiguration, ByVal shConfig As SharedUpgradeConfiguration)
        For Each shOpt As SharedModelTechnologyOption In forModel.SelectedSharedTechnologyOptions
            ' Same conversion as the single-update case, restricted to multi-update shared
            ' options.
            If shOpt.IsSingleUpdate Then Continue For
            Dim sopt As SOSTechnologyOption = shOpt.Parent
            Dim upgMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = shConfig.GetUpgradeMap(sopt)
            If upgMap Is Nothing Then upgMap = AddBaselineUpgrade(shConfig, sopt)
            Dim optMap As New DateRangeMap(Of ModelTechnologySuboption)(upgMap.Count, True)
            For Each upg As KeyValuePair(Of DateRange, SOSTechnologySuboption) In upgMap
                optMap.AddLastNoConflict(upg.Key, forModel.GetSharedTechnologySuboption(upg.Value), False)
            Next
            ret.AddUpgrade(shOpt, optMap)
        Next
    End Sub

    ''' <summary>
    ''' A model solver's configuration holds no roadmaps of the system's options (they are no variables of
    ''' the model): a shared option of the model keeps its maintained baseline over the whole timeframe, as
    ''' a baseline choice does in <see cref="SOSConfigurationFormulator"/>, and the shared configuration holds it.
    ''' </summary>
    Private Shared Function AddBaselineUpgrade(ByVal shConfig As SharedUpgradeConfiguration, ByVal sopt As SOSTechnologyOption) As IReadOnlyDateRangeMap(Of SOSTechnologySuboption)
        Dim upgMap As New DateRangeMap(Of SOSTechnologySuboption)(1, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)
        upgMap.AddNoConflict(shConfig.SystemOfSystems.DateRange, sopt.MaintainBaselineSuboption, False)
        shConfig.AddUpgrade(sopt, upgMap)
        Return upgMap
    End Function

    ''' <summary>
    ''' Loads the given number of single update roadmaps, extracting the appropriate variables using the given index formatter at an initial value of the index; upon return,
    ''' the index will be updated; the model contains the overarching Plan and Configuration Variables, including number of roadmaps; ret contains the object to be returned
    ''' </summary>
    ''' <param name="extractor"></param>
    ''' <param name="forModel"></param>
    ''' <param name="ret"></param>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadSingleUpdateRoadmaps(ByVal extractor As IVariableExtractor, ByVal forModel As Model, ByVal spaceMap As DesignSpaceMap, ByVal dates As Common.Collections.IReadOnlySortedIndexSet(Of DateRange), ByVal ret As ModelUpgradeConfiguration, ByRef index As Integer) As Integer
        Dim numSingle As Integer = 0 'Counts the number of single-update technologies
        Dim singleOpt As SingleOptionDesignSpaceMap = spaceMap.SingleChoiceOptionDesignSpaceMap

        For Each op As ModelTechnologyOption In forModel.SelectedLocalTechnologyOptions
            If op.IsSingleUpdate = False Then Continue For
            numSingle += 1
            Dim roadmap As New DateRangeMap(Of ModelTechnologySuboption)(dates.Count, UniquelyIdentifiedComparer(Of ModelTechnologySuboption).INSTANCE)
            Dim currSubOpt As Pair(Of TechnologySuboption, Date) = Nothing

            ' When the map holds a fixed choice for this option, no design variable is read
            ' and index is not advanced.
            Dim found As Boolean = singleOpt.TryRetrieveOptionConstant(op, currSubOpt.First, currSubOpt.Second)
            If found = False Then
                ' CInt rounds half to even, so a variable of 2.5 selects choice 2 and 3.5
                ' selects choice 4.
                Dim chosen As Integer = CInt(extractor(index))
                index += 1
                currSubOpt = singleOpt.GetOptionChoice(op, chosen)
            End If

            ' A baseline choice is compared by reference and is replaced by
            ' MaintainBaselineSuboption for the whole plan.
            If currSubOpt.First Is op.BaselineSuboption Then
                'Must convert baseline suboption into the appropriate one
                roadmap.AddNoConflict(forModel.DateRange, op.MaintainBaselineSuboption, False)
            Else
                'If the option suboption is starting on the first time period (IE the option becomes
                'available at the first time period), then we can just add the options to ranges starting
                'at the first time period.  If not, then construct an appropriate range for the baseline
                'and one for the new option.
                If currSubOpt.Second = forModel.StartDate Then
                    'If the option's starting date is at the start of the plan, then no
                    'baseline ranges required
                    roadmap.AddLastNoConflict(forModel.DateRange, CType(currSubOpt.First, ModelTechnologySuboption), False)
                Else
                    'For a starting date after the beginning of the plan, need to add range for
                    'baseline and the optimized choice
                    roadmap.AddLastNoConflict(New DateRange(forModel.DateRange.Lower, currSubOpt.Second - DateRange.MARGIN, True), op.MaintainBaselineSuboption, True)
                    ' The baseline range ends DateRange.MARGIN before the choice date so the
                    ' two ranges do not overlap; for a choice starting at D, the baseline
                    ' covers the plan start up to D minus MARGIN and the choice covers D up to
                    ' the plan end. The baseline is added first because ranges are appended in
                    ' order.
                    roadmap.AddLastNoConflict(New DateRange(currSubOpt.Second, forModel.DateRange.Upper, True), CType(currSubOpt.First, ModelTechnologySuboption), True)
                End If
            End If

            'Add the roadmap to the configuration being returned
            ret.AddUpgrade(op, roadmap)
        Next

        Return numSingle
    End Function

    ''' <summary>
    ''' Loads the given number of multi update roadmaps, extracting the appropriate variables using the given index formatter at an initial value of the index; upon return,
    ''' the index will be updated; the model contains the overarching Plan and Configuration Variables, including number of roadmaps; ret contains the object to be returned
    ''' </summary>
    ''' <param name="extractor"></param>
    ''' <param name="forModel"></param>
    ''' <param name="ret"></param>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadMultiUpdateRoadmaps(ByVal extractor As IVariableExtractor, ByVal forModel As Model, ByVal spaceMap As DesignSpaceMap, ByVal dates As Common.Collections.IReadOnlySortedIndexSet(Of DateRange), ByVal ret As ModelUpgradeConfiguration, ByRef index As Integer) As Integer
        Dim numMulti As Integer = 0
        Dim multiOpt As MultiOptionDesignSpaceMap = spaceMap.MultiChoiceOptionDesignSpaceMap
        Dim multiCount As Integer = 0 'Tracks where we are in the design space index map - when we find a multi option, increment count
        Dim currSubInd As Integer = 0 'Tracks the current suboption index in the choice vector
        For Each op As ModelTechnologyOption In forModel.SelectedLocalTechnologyOptions
            If op.IsSingleUpdate = True Then
                multiCount += 1 'increment line count
                Continue For
            End If
            numMulti += 1
            Dim roadmap As New DateRangeMap(Of ModelTechnologySuboption)(dates.Count, UniquelyIdentifiedComparer(Of ModelTechnologySuboption).INSTANCE)

            Dim currSubOpt As Pair(Of Integer, Date) = Nothing
            Dim onCurrLine As Boolean = True

            'For each possible year, get the design space map value; if it is equal to
            '-1, then there is no selection of a suboption made for
            'the current time; else, add a non-baseline optimized suboption to the
            'roadmap

            For Each yr As DateRange In dates
                ' A new map entry is fetched only after the previous one was consumed; an
                ' entry that was not matched belongs to a later date or option and is kept
                ' until that date comes up.
                If onCurrLine Then currSubOpt = multiOpt.GetOptionAndDate(currSubInd)
                'Check to determine whether the option/time period are consistent with the
                'current suboption index (to see if it is active)
                onCurrLine = (currSubOpt.First = multiCount) AndAlso (currSubOpt.Second = yr.Lower)

                'Get the index of the active sub option
                Dim subOptInd As Integer = -1
                If onCurrLine Then
                    ' A date without a matching entry consumes no variable and passes -1,
                    ' leaving the map to decide the suboption for a date with no choice.
                    subOptInd = CInt(extractor(index))
                    index += 1
                    currSubInd += 1
                End If
                Dim sub_m As ModelTechnologySuboption = CType(multiOpt.GetOptionChoice(multiCount, yr.Lower, subOptInd), ModelTechnologySuboption)
                ' Every date range gets an entry, in date order, so the roadmap covers the
                ' whole timeframe whether or not a variable was read for it.
                roadmap.AddLastNoConflict(yr, sub_m, False)
            Next

            'Add the roadmap to the configuration being returned
            ret.AddUpgrade(op, roadmap)
            ' Incremented after the roadmap is built so that it equals the position of the
            ' next option in SelectedLocalTechnologyOptions.
            multiCount += 1 'increment line count
        Next

        Return numMulti
    End Function

    ''' <summary>
    ''' Just counts the number of times a suboption is available to the user between the option's inception and the given start date
    ''' </summary>
    ''' <param name="subOpt"></param>
    ''' <param name="upTo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CountTimes(ByVal subOpt As ModelTechnologySuboption, ByVal upTo As Date) As Integer
        ' Counts the dates before upTo on which the suboption has a usability probability
        ' above zero; for dates d1, d2, d3 with probabilities 0, 0.5, 1 and upTo equal to d3
        ' the count is 1.
        Dim dates As Common.Collections.IReadOnlySortedIndexSet(Of Date) = subOpt.EnumerateTimeframe()
        Dim count As Integer = 0
        For Each dt As Date In dates
            If dt >= upTo Then Return count
            If subOpt.UsabilityProbability(dt) > 0 Then count += 1
        Next
        ' Reached only when upTo lies after every date of the timeframe.
        Return -1
    End Function

    'Below is a utility class to help facilitate the shared loading process from the value of a list already obtained, rather than an IVariableExtractor
    Private Class ListExtractor
        Private _list As Common.Collections.IReadOnlyList(Of Double)
        Public Function Extract(ByVal index As Integer) As Double
            ' The index is passed straight to the list, so the list's own bounds rules apply.
            Return _list(index)
        End Function

        Public Sub New(ByVal lst As Common.Collections.IReadOnlyList(Of Double))
            _list = lst
        End Sub
    End Class

End Class
