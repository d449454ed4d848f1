Imports Common.Collections
Imports Common.Util
Imports Common.Identified

''' <summary>
''' Converts between a flat vector of choice variables and an SOSUpgradeConfiguration. Both
''' directions must follow the same variable order for a vector to round-trip.
''' </summary>
Public Class SOSConfigurationFormulator

       Public Shared Function GetUpgradeConfiguration(indices As IReadOnlyList(Of [Double]), forSOS As SystemOfSystems,
                                                      Optional spaceMap As DesignSpace = Nothing,
                                                      Optional dates As IReadOnlySortedIndexSet(Of DateRange) = Nothing) As SOSUpgradeConfiguration
           Dim c As New SOSUpgradeConfiguration(forSOS)
           LoadUpgradeConfiguration(c, indices, forSOS, spaceMap, dates)
           Return c
       End Function

       Public Shared Function GetUpgradeConfiguration(extractor As IVariableExtractor, forSOS As SystemOfSystems,
                                                      Optional spaceMap As DesignSpace = Nothing,
                                                      Optional dates As IReadOnlySortedIndexSet(Of DateRange) = Nothing) As SOSUpgradeConfiguration
           Dim c As New SOSUpgradeConfiguration(forSOS)
           LoadUpgradeConfiguration(c, extractor, forSOS, spaceMap, dates)
           Return c
       End Function

       Public Shared Sub LoadUpgradeConfiguration(upgConfig As SOSUpgradeConfiguration, indices As IReadOnlyList(Of Double),
                                                  forSOS As SystemOfSystems,
                                                  Optional spaceMap As DesignSpace = Nothing,
                                                  Optional dates As IReadOnlySortedIndexSet(Of DateRange) = Nothing)
           LoadUpgradeConfiguration(upgConfig, new SolverInterface.ListExtractor(indices), forSOS, spaceMap, dates)
       End Sub

       Public Shared Sub LoadUpgradeConfiguration(upgConfig As SOSUpgradeConfiguration, extractor As IVariableExtractor,
                                                  forSOS As SystemOfSystems,
                                                  Optional spaceMap As DesignSpace = Nothing,
                                                  Optional dates As IReadOnlySortedIndexSet(Of DateRange) = Nothing)
           ' Without a map, the complete design space is used, so the variables must follow that
           ' layout.
           If spaceMap Is Nothing Then spaceMap = MapCompleteDesignSpace(forSOS)
           'Extract roadmaps for all SOSTechnologyOption's
           Dim lastVariableUsed As Integer = 0
           If dates Is Nothing Then dates = forSOS.EnumerateTimeframeRanges
           ' The multi-update loader runs only when some selected option is not single-update.
           Dim sosDesMap As DesignSpaceMap = spaceMap(forSOS)
           'Extract and load sub technology roadmaps for single update options.
           Dim usedSingleUpdateOptions As Integer = LoadSingleUpdateRoadmaps(extractor, forSOS, sosDesMap, dates, upgConfig,
                                                                             lastVariableUsed)
           'If continue to read more variables, read multi-update (steady state) SOSTechnologyOption's roadmaps.
           If usedSingleUpdateOptions < forSOS.SelectedTechnologyOptions.Count Then _
               usedSingleUpdateOptions += LoadMultiUpdateRoadmaps(extractor, forSOS, sosDesMap, dates, upgConfig, lastVariableUsed)
           'Now extract each applicable Model's ModelUpgradeConfigurations.
           For Each m As Model In forSOS.SelectedModels
               Dim mDesMap As DesignSpaceMap = spaceMap(m)
               ' A selected model without a design space map cannot be read, so loading stops
               ' with an error.
               If mDesMap Is Nothing Then _
                   Throw New Common.Exceptions.ApplicationError("Unable to find a design space map for " & m.GetTypeAndIDString & _
                                                    " when constructing an upgrade configuration for " & forSOS.GetTypeAndIDString & _
                                                    ".")
               ' Model variables are located by their bounds in the design space, not by the
               ' counter left by the option loaders.
               Dim bounds As Pair(Of Integer, Integer) = spaceMap.Bounds(m)
               ' This runs after both option loaders, so every option roadmap has already been
               ' added to upgConfig before any model configuration is built.
               Dim mUpgConfig As ModelUpgradeConfiguration = ModelConfigurationFormulator.GetUpgradeConfiguration(
                                                                     extractor, bounds.First, bounds.Second, m, upgConfig.SharedUpgrades, mDesMap, Nothing)
               upgConfig(m) = mUpgConfig
           Next
           'Finally, and third, load all of the EchelonResponseSets.
           For Each e As Echelon In forSOS.Subechelons
               LoadAllEchelonResponseSets(e, upgConfig)
           Next
       End Sub

       Public Shared Function GetUpgradeList(sosConfig As SOSUpgradeConfiguration, Optional dSpace As DesignSpace = Nothing,
                                             Optional dates As IReadOnlySortedIndexSet(Of DateTime) = Nothing) As IList(Of [Double])
           Dim sos As SystemOfSystems = sosConfig.SystemOfSystems
           If dSpace Is Nothing Then
               ' This is the same complete design space that MapCompleteDesignSpace builds.
               dSpace = New DesignSpace(sos)
           End If
           If dates Is Nothing Then
               dates = sos.EnumerateTimeframe
           End If
           ' Sets the capacity only; the list starts empty and grows as slots are added.
           Dim list As New List(Of [Double])(dSpace.TotalVariables)
           Dim sosDesMap As DesignSpaceMap = dSpace(sos)
           Dim singleDesMap As SingleOptionDesignSpaceMap = sosDesMap.SingleChoiceOptionDesignSpaceMap
           For i As Integer = 0 To singleDesMap.NumVariables - 1
               Dim index As Integer = list.Count
               ' Each slot is reserved as -1 before it is filled. A missing roadmap or date
               ' leaves -1 there, and later slots keep their positions.
               list.Add(-1)
               Dim option1 As SOSTechnologyOption = CType(singleDesMap.GetOption(i), SOSTechnologyOption)
               Dim roadmap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = sosConfig.Roadmap(option1)
               If roadmap Is Nothing Then Continue For
               Dim subOptLastKP As KeyValuePair(Of DateRange, SOSTechnologySuboption) = roadmap.Last
               ' The last roadmap entry holds the chosen suboption. Its lower bound is the SOS
               ' start when the roadmap has one range, and the upgrade date when it was split.
               list(index) = singleDesMap.GetOptionChoiceIndex(option1, subOptLastKP.Value, subOptLastKP.Key.Lower)
           Next
           Dim multiDesMap As MultiOptionDesignSpaceMap = sosDesMap.MultiChoiceOptionDesignSpaceMap
           For j As Integer = 0 To multiDesMap.NumVariables - 1
               Dim index1 As Integer = list.Count
               list.Add(-1)
               Dim optionAndDate As [Pair](Of Integer, DateTime) = multiDesMap.GetOptionAndDate(j)
               ' First is a position in SelectedTechnologyOptions, matching the counter used when
               ' loading multi-update roadmaps.
               Dim option1 As SOSTechnologyOption = sos.SelectedTechnologyOptions(optionAndDate.First)
               Dim linkDate As DateTime = optionAndDate.Second
               Dim roadmap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = sosConfig.Roadmap(option1)
               If roadmap Is Nothing Then Continue For
               Dim subOption As SOSTechnologySuboption = Nothing
               ' Only the date this variable is tied to is looked up. The other ranges of the
               ' roadmap yield no value here.
               If Not roadmap.TryGetValue(linkDate, subOption) Then Continue For
               list(index1) = multiDesMap.GetOptionChoiceIndex(option1, subOption, linkDate)
           Next
           For Each whichModel As Model In sos.SelectedModels
               Dim modelDesMap As DesignSpaceMap = dSpace(whichModel)
               If modelDesMap Is Nothing Then _
                   Throw New Common.Exceptions.ApplicationError("Unable to find a design space map for " _
                                                                & whichModel.GetTypeAndIDString & _
                                                                " when constructing an upgrade list for " & sos.GetTypeAndIDString & _
                                                                "." & If(whichModel.IsSelected, "", " Note that it is not selected."))
               Dim modelUpgConfig As ModelUpgradeConfiguration = sosConfig(whichModel)
               If modelUpgConfig Is Nothing Then _
                   Throw New Common.Exceptions.ApplicationError("Unable to find a model upgrade configuration for " _
                                                                & whichModel.GetTypeAndIDString & " when constructing an upgrade list for " _
                                                                & sos.GetTypeAndIDString & ".")
               Dim bounds As [Pair](Of Integer, Integer) = dSpace.Bounds(whichModel)
               ' Model values are appended after all option values, in SelectedModels order.
               list.AddRange(ModelConfigurationFormulator.GetUpgradeList(modelUpgConfig, modelDesMap, Nothing))
           Next
           Return list
       End Function

	''' <summary>Maps a <see cref="DesignSpace"/> for a Systems of Systems 'sos'.  That design space is entirely limited to 'False' values due
	''' to the constraints and limitations of the System as created by the user who provides 'ofSOS'.</summary>
	''' <param name="ofSOS">A <see cref="SystemOfSystems"/>.</param>
	''' <returns>A new <see cref="DesignSpaceMap"/>, limited in design space to the limitations in the passed <paramref name="ofSOS"/>.</returns>
	Public Shared Function MapDesignSpace(ofSOS As SystemOfSystems) As DesignSpaceMap
		Return New DesignSpaceMapImpl(ofSOS)
	End Function

       ''' <summary>Maps a complete <see cref="DesignSpace"/> for a Systems of Systems 'ofSOS', ignoring any unused constraints and allowing for
       ''' the maximum permitted design space for this set of <see cref="ModelConstraints"/>. aka Mapping problems not reachable by the user.</summary>
       Public Shared Function MapCompleteDesignSpace(ofSOS As SystemOfSystems) As DesignSpace
           Return New DesignSpace(ofSOS)
       End Function

       ''' <summary>Loads all roadmaps for the executionally selected (aka being used) but single-upgrade-only <see cref="SOSTechnologyOption"/> 's of a 
       ''' <see cref="SystemOfSystems"/> and adds the resulting <see cref="DateRangeMap(Of SOSTechnologySuboption)"/>'s into an upgrade configuration.</summary>
       ''' <param name="extractor">An <see cref="IVariableExtractor"/> from which to extract the value for each variable used in this part of the
       ''' <see cref="SystemOfSystems"/> recruiting.</param>
       ''' <param name="forSOS">The <see cref="SystemOfSystems"/> in which these SOSTechnologyOption's are found.</param>
       ''' <param name="sosDesMap">A <see cref="DesignSpaceMap"/> which describes the design space relevant to this <paramref name="forSOS"/>.</param>
       ''' <param name="dates">The dates of the decision to buy,develop,or upgrade technology'.</param>
       ''' <param name="upgConfig">A <see cref="SOSUpgradeConfiguration"/> to which all of the pertinent sosTechnologyOption's should be loaded.</param>
       ''' <param name="index">The variable index at which to find the next desired variable to load in the 'upgConfig' (increment-able).</param>
       ''' <returns>The number of single update options.</returns>
       ''' <remarks>It may seem silly, at first, to take the time to extract values for each of these but, just think that you might be executing
       ''' a Monte Carlo analysis, where the value of each of these variables can vary, and therefore the roadmaps must be re-built</remarks>
       Private Shared Function LoadSingleUpdateRoadmaps(extractor As IVariableExtractor, forSOS As SystemOfSystems, _
                                              ByVal sosDesMap As DesignSpaceMap, dates As IReadOnlySortedIndexSet(Of DateRange), _
                                              upgConfig As SOSUpgradeConfiguration, ByRef index As Integer) As Integer
           Dim numSingle As Integer = 0
           Dim singleOptionDesMap As SingleOptionDesignSpaceMap = sosDesMap.SingleChoiceOptionDesignSpaceMap
           For Each opt As SOSTechnologyOption In forSOS.SelectedTechnologyOptions
               If Not opt.IsSingleUpdate Then Continue For
               numSingle += 1
               'Map the DateRange to the SOSTechnologySuboption for this SOSTechnologyOption.
               Dim roadmap As New DateRangeMap(Of SOSTechnologySuboption)(dates.Count, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)
               Dim subOptAndDate As New [Pair](Of TechnologySuboption, DateTime)()
               ' An option fixed by the design space consumes no variable, so index advances only
               ' when a choice is read.
               If Not singleOptionDesMap.TryRetrieveOptionConstant(opt, subOptAndDate.First, subOptAndDate.Second) Then
                   ' CType from Double to Integer rounds to the nearest integer, with ties to
                   ' even. So 2.5 gives choice 2 and 3.5 gives choice 4.
                   Dim subOptIndex As Integer = CType(extractor(index), Integer)
                   index += 1
                   subOptAndDate = singleOptionDesMap.GetOptionChoice(opt, subOptIndex)
               End If
               ' This is a reference comparison. Choosing the baseline keeps the maintained
               ' baseline over the whole SOS range, whatever date came with it.
               If subOptAndDate.First Is opt.BaselineSuboption Then
                   roadmap.AddNoConflict(forSOS.DateRange, opt.MaintainBaselineSuboption, False)
               ElseIf subOptAndDate.Second = forSOS.StartDate Then
                   roadmap.AddLastNoConflict(forSOS.DateRange, CType(subOptAndDate.First, SOSTechnologySuboption), False)
               Else
                   ' The baseline range ends MARGIN before the upgrade date so it cannot overlap
                   ' the upgrade range that starts on that date.
                   Dim baseRange As New DateRange(forSOS.DateRange.Lower, subOptAndDate.Second - DateRange.MARGIN, True)
                   roadmap.AddLastNoConflict(baseRange, opt.MaintainBaselineSuboption, True)
                   Dim upRange As New DateRange(subOptAndDate.Second, forSOS.DateRange.Upper, True)
                   roadmap.AddLastNoConflict(upRange, CType(subOptAndDate.First, SOSTechnologySuboption), True)
               End If
               upgConfig.AddUpgrade(opt, roadmap)
           Next
           ' Returns the number of single-update options, whether or not each one consumed a
           ' variable.
           Return numSingle
       End Function

       ''' <summary>Loads up the <see cref="DateRangeMap"/> for each <see cref="SOSTechnologySuboption"/> which is 'active' for any of the
       ''' <see cref="SOSTechnologyOption"/> in this <see cref="SystemOfSystems"/> <paramref name="forSOS"/>; For each 'active' multi-update 
       ''' <see cref="SOSTechnologyOption"/> within the <see cref="SystemOfSystems"/> <paramref name="forSOS"/>, evaluates what the Sub-options
       ''' roadmap should be (modifies it) and adds that to the <see cref="SOSTechnologyOption"/>-keyed Dictionary.</summary>
       ''' <param name="extractor">An <see cref="IVariableExtractor"/> from which to extract the value for each variable used in this part of the
       ''' <see cref="SystemOfSystems"/> recruiting.</param>
       ''' <param name="forSOS">A <see cref="SystemOfSystems"/> to which these multi-update options and roadmaps belong.</param>
       ''' <param name="sosDesMap">A <see cref="DesignSpaceMap"/> which describes the design space relevant to this <paramref name="forSOS"/>.</param>
       ''' <param name="dates">The dates of the decision to buy,develop,or upgrade technology'.</param>
       ''' <param name="upgConfig">The <see cref="SOSUpgradeConfiguration"/> into which all of the SOSTechnologyOption's are to be loaded.</param>
       ''' <param name="index">The variable index at which to find the next desired variable to load in the 'upgConfig' (increment-able).</param>
       Private Shared Function LoadMultiUpdateRoadmaps(extractor As IVariableExtractor, forSOS As SystemOfSystems, _
                                           ByVal sosDesMap As DesignSpaceMap, dates As IReadOnlySortedIndexSet(Of DateRange), _
                                           upgConfig As SOSUpgradeConfiguration, ByRef index As Integer) As Integer
           Dim numMulti As Integer = 0
           Dim multiOptionDesMap As MultiOptionDesignSpaceMap = sosDesMap.MultiChoiceOptionDesignSpaceMap
           ' Counts every selected option, single or multi. At each multi option it therefore
           ' equals that option's position in SelectedTechnologyOptions, which is the value the
           ' map entries hold in First.
           Dim numSingle As Integer = 0
           Dim multiIndex As Integer = 0
           For Each opt As SOSTechnologyOption In forSOS.SelectedTechnologyOptions
               If opt.IsSingleUpdate Then
                   numSingle += 1
                   Continue For
               End If
               numMulti += 1
               'Map the DateRange to the SOSTechnologySuboption for this SOSTechnologyOption.
               Dim roadmap As New DateRangeMap(Of SOSTechnologySuboption)(dates.Count, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)
               Dim subOptAndDate As New [Pair](Of Integer, DateTime)
               Dim first As Boolean = True
               For Each singleDateRange As DateRange In dates
                   If first Then subOptAndDate = multiOptionDesMap.GetOptionAndDate(multiIndex)
                   ' The held map entry is used only when it names this option's position and
                   ' this range's start. Otherwise first stays False, no variable is read for
                   ' this range, and the same entry is compared again at the next range. Entries
                   ' must therefore be ordered by option position, then in the order of dates.
                   first = ((subOptAndDate.First = numSingle) AndAlso (subOptAndDate.Second = singleDateRange.Lower))
                   Dim subOptIndex As Integer = -1
                   If first Then
                       subOptIndex = CType(extractor(index), Integer)
                       index += 1
                       multiIndex += 1
                   End If
                   ' A subOptIndex of -1 marks a range with no variable of its own, so the choice
                   ' for it comes from the map alone.
                   Dim subOpt As SOSTechnologySuboption = CType(multiOptionDesMap.GetOptionChoice(numSingle, singleDateRange.Lower, subOptIndex), SOSTechnologySuboption)
                   roadmap.AddLastNoConflict(singleDateRange, subOpt, False)
               Next
               upgConfig.AddUpgrade(opt, roadmap)
               numSingle += 1
           Next
           ' Returns the number of multi-update options, not the number of variables read.
           Return numMulti
       End Function

       ''' <summary>Iterates the enumerable of a <see cref="SOSTechnologySuboption"/>'s usability from the beginning, through to, but NOT AFTER,
       ''' <paramref name="upTo"/>, countin the total times that subOpt is usable.  Returns this number of times.</summary>
       Private Shared Function CountTimes(subOpt As SOSTechnologySuboption, upTo As DateTime) As Integer
           Dim order As IReadOnlySortedIndexSet(Of DateTime) = subOpt.EnumerateTimeframe
           Dim count As Integer = 0
           For Each d As DateTime In order
               If d >= upTo Then Return count
               If subOpt.UsabilityProbability(d) > 0 Then count += 1
           Next
           Return -1
       End Function

       ''' <summary>Loads all of the downstream <see cref="EchelonResponseSet"/>'s into the appropriate 
       ''' <see cref="SOSUpgradeConfiguration.EchelonResponse(Echelon)"/>.</summary>
       Private Shared Sub LoadAllEchelonResponseSets(forEch As Echelon, into As SOSUpgradeConfiguration)
           ' Every echelon below the SOS gets a fresh response set, replacing any stored one,
           ' with recursion through all levels.
           into.EchelonResponse(forEch) = New EchelonResponseSet(forEch)
           For Each e As Echelon In forEch.Subechelons
               LoadAllEchelonResponseSets(e, into)
           Next
       End Sub

       Private Class DesignSpaceMapImpl : Inherits DesignSpaceMap
           Public Sub New(sos As SystemOfSystems)
               MyBase.New(sos, New ListBaseView(Of SOSTechnologyOption, TechnologyOption)(sos.SelectedTechnologyOptions))
               ' Mapping runs only after the base constructor has received the selected options
               ' as a TechnologyOption view.
               Me.MapTheSpace()
           End Sub
       End Class

   End Class
