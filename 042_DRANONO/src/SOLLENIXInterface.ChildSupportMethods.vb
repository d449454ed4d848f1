Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms

Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Numeric
Imports Common.Util

Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.VisualBasic


Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader
    Implements VBJEGAProblemConfigLoader
    Implements MEvaluationFunctor


#Region " Data Members "

    ' A timestamp format that is useful also for naming logging files
    '

    ' Declares where log files are located.
    ' 

    ' Declare some globals for filesystem logging.
    ' This is where the SOLLENIX control information is logged to.
    ' 

    ' This is where SOLLENIX messages are logged to (population information may be).
    ' 

    ' This object hijacks cerr in the MObjective object (wherever that's written
    ' directly to cerr since I cannot get at a direct interface to the virtuals).
    ' 

#End Region ' Data Members

    ' This is the start of the new code that employs configurations rather
    '   than working straight from the JEGAIF.

#Region " Support Methods for Children "

    ''' <summary>
    ''' Builds the upgrade configurations for the given values and sets them.
    ''' </summary>
    ''' <param name="indices">
    ''' The values from which the configurations are made.
    ''' </param>
    ''' <returns>
    ''' A new set of upgrades built from the given indices.
    ''' </returns>
    Protected MustOverride Function BuildUpgradeConfiguration( _
        ByVal indices As IVariableExtractor _
        ) As SOSUpgradeConfiguration

    ''' <summary>
    ''' Load any hard constraints from the given response function over
    ''' the given response data corresponding to the given date range.
    ''' </summary>
    ''' <param name="respFunc">
    ''' The response function from which to extract the constraints.
    ''' </param>
    ''' <param name="respData">
    ''' The response data from which to extract the limits.
    ''' </param>
    ''' <param name="dr">
    ''' The date range for which this load is happening.
    ''' </param>
    ''' <param name="config">
    ''' The configuration into which to load the constraints.
    ''' </param>
    ''' <returns>
    ''' 1 if the constraint was added, 0 otherwise.
    ''' </returns>
    Protected Shared Function LoadHardConstraint( _
        ByVal respFunc As ResponseFunction, _
        ByVal respData As ResponseData, _
        ByVal dr As DateRange, _
        ByVal config As MProblemConfig _
        ) As Integer

        ' The result is a count so callers can sum how many constraints were added. Soft or
        ' zero-importance data adds none.
        If Not respData.IsHard OrElse respData.RelativeImportance = 0.0 Then
            Return 0
        End If

        If Not respFunc.IsSelected Then Return 0

        ' The constraint name combines the function, its owner and the date range. Whatever
        ' this call returns decides 1 or 0.
        If config.AddNonlinearTwoSidedInequalityConstraint( _
            "Limit " + respFunc.GetTypeAndIDString() + _
            " of " + respFunc.Owner.GetTypeAndIDString() + _
            " in range " + dr.ToString(respFunc.DateDisplayFormat), _
            respFunc.LowerLimit(respData), _
            respFunc.UpperLimit(respData) _
            ) Then
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Records the given configurations constraint values into the given 
    ''' MDesign.  This one does the whole SoS.
    ''' </summary>
    ''' <param name="ofSOS">
    ''' The SOS for which the design is being evaluated.
    ''' </param>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="config">
    ''' The configuration from which to pull the values.
    ''' </param>
    ''' <param name="numHC">
    ''' The maximum number of hard constraints to add.
    ''' </param>
    ''' <remarks>
    ''' This method starts the process to register all of the values
    ''' using <c>RecordConValueFor</c>, the strtConNum of which will
    ''' start at 0.
    ''' </remarks>
    Protected Shared Sub RecordConValues( _
        ByVal ofSOS As SystemOfSystems, _
        ByVal des As MDesign, _
        ByVal config As SOSUpgradeConfiguration, _
        Optional ByVal numHC As Integer = Integer.MaxValue _
        )
        ' A zero budget records nothing and leaves no constraint numbered.
        If numHC = 0 Then Return

        ' A running counter for the numHC
        '
        Dim cNum = 0UI
        ' cNum is passed ByRef through every overload below, so constraint indices run 0, 1,
        ' 2... across the whole tree in traversal order. That order is necessitation
        ' dependencies, obviation dependencies, configuration constraints, subechelons, then
        ' models. Reordering these loops renumbers the constraints recorded in the design.
        ' hcSet counts the values recorded so far against numHC.
        Dim hcSet As Integer = 0

        For Each cur In ofSOS.NecessitationSuboptionDependencies
            hcSet += RecordConValueFor(cur, des, config.Response(cur), cNum)
            ' The cap is checked only after each response function. One function can record
            ' several values (period, cumulative and single), so the total can end above
            ' numHC.
            If hcSet >= numHC Then Return
        Next

        For Each cur In ofSOS.ObviationSuboptionDependencies
            hcSet += RecordConValueFor(cur, des, config.Response(cur), cNum)
            If hcSet >= numHC Then Return
        Next

        For Each cur In config.Constraints
            hcSet += RecordConValueFor(cur, des, config.Response(cur), cNum)
            If hcSet >= numHC Then Return
        Next

        ' Call record for the echelons with the total number of constraints and end
        '   number for them from our level.
        '
        For Each ech In ofSOS.Subechelons
            ' numHC - hcSet is the remaining budget. It is always positive here, because
            ' reaching numHC returns first.
            hcSet += RecordConValues( _
                ech, des, config, cNum, numHC - hcSet)
            If hcSet >= numHC Then Return
        Next

        ' Call record for the models with the total number of constraints and end
        '   number for them from our level.
        '
        For Each [mod] In config.ModelUpgradeConfigs.Values
            hcSet += RecordConValues( _
                [mod].Model, des, [mod], cNum, numHC - hcSet)
            If hcSet >= numHC Then Return
        Next
    End Sub

    ''' <summary>
    ''' Records the given configurations constraint values into the given 
    ''' MDesign.  This one only does the given node and its children.
    ''' </summary>
    ''' <param name="ofEch">
    ''' The echelon for which the design is being evaluated.
    ''' </param>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="config">
    ''' The configuration from which to pull the values.
    ''' </param>
    ''' <param name="cNum">
    ''' The current constraint index.
    ''' </param>
    ''' <param name="numHC">
    ''' The maximum number of hard constraints to add.
    ''' </param>
    ''' <remarks>
    ''' This method starts the process to register all of the values
    ''' using <c>RecordConValueFor</c>, the strtConNum of which will
    ''' start at 0.
    ''' </remarks>
    Protected Shared Function RecordConValues( _
        ByVal ofEch As Echelon, _
        ByVal des As MDesign, _
        ByVal config As SOSUpgradeConfiguration, _
        Optional ByRef cNum As UInteger = 0, _
        Optional ByVal numHC As Integer = Integer.MaxValue _
        ) As Integer
        Dim hcSet As Integer = 0
        ' numHC = 0 returns before anything is recorded.
        If numHC = 0 Then Return hcSet

        ' Grab the response set for this node.
        '
        Dim respToUse = config.EchelonResponse(ofEch)

        ' Record all direct constraints.
        '
        For Each cur In ofEch.Constraints
            hcSet += RecordConValueFor(cur, des, respToUse.Response(cur), cNum)
            If hcSet >= numHC Then Return hcSet
        Next

        For Each [sub] In ofEch.Subechelons
            ' The whole SOS configuration is passed down, so each subechelon looks up its own
            ' response set through EchelonResponse.
            hcSet += RecordConValues([sub], des, config, cNum, numHC - hcSet)
            If hcSet >= numHC Then Return hcSet
        Next

        Return hcSet
    End Function

    ''' <summary>
    ''' Records the given configurations constraint values into the given 
    ''' MDesign.  This one only does the given node and its children.
    ''' </summary>
    ''' <param name="ofModel">
    ''' The model for which the design is being evaluated.
    ''' </param>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="config">
    ''' The configuration from which to pull the values.
    ''' </param>
    ''' <param name="cNum">
    ''' The current constraint index.
    ''' </param>
    ''' <param name="numHC">
    ''' The maximum number of hard constraints to add.
    ''' </param>
    ''' <remarks>
    ''' This method starts the process to register all of the values
    ''' using <c>RecordConValueFor</c>, the strtConNum of which will
    ''' start at 0.
    ''' </remarks>
    Protected Shared Function RecordConValues( _
        ByVal ofModel As Model, _
        ByVal des As MDesign, _
        ByVal config As ModelUpgradeConfiguration, _
        Optional ByRef cNum As UInteger = 0, _
        Optional ByVal numHC As Integer = Integer.MaxValue _
        ) As Integer
        Dim hcSet = 0

        If numHC = 0 Then Return hcSet

        ' We cannot be on the right node.
        '
        For Each cur In ofModel.NecessitationSuboptionDependencies
            Dim rp = config.Response(cur)
            hcSet += RecordConValueFor(cur, des, rp, cNum)
            If hcSet >= numHC Then Return hcSet
        Next

        ' We cannot be on the right node.
        '
        For Each cur In ofModel.ObviationSuboptionDependencies
            Dim rp = config.Response(cur)
            hcSet += RecordConValueFor(cur, des, rp, cNum)
            If hcSet >= numHC Then Return hcSet
        Next

        ' Register all of the other constraints.
        '
        For Each cur In ofModel.Constraints
            hcSet += RecordConValueFor(cur, des, config.Response(cur), cNum)
            If hcSet >= numHC Then Return hcSet
        Next

        Return hcSet
    End Function

    ''' <summary>
    ''' Records the given value pair(s) into the given MDesign based on the
    ''' values in the given response functions and response sets.
    ''' </summary>
    ''' <param name="respFunc">
    ''' The response function from which to pull the response types.
    ''' </param>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="resp">
    ''' The response from which to grab the values.
    ''' </param>
    ''' <param name="strtConNum">
    ''' The ID with which to start the sequential numbering for the indices.
    ''' </param>
    Protected Shared Function RecordConValueFor( _
        ByVal respFunc As ResponseFunction, _
        ByVal des As MDesign, _
        ByVal resp As Response, _
        ByRef strtConNum As UInteger _
        ) As Integer
        ' An unselected function records nothing and leaves strtConNum unchanged.
        If Not respFunc.IsSelected Then Return 0

        Dim retVal As Integer = 0
        Dim rds = respFunc.GetEvaluationResponseData()

        ' Period values are recorded first, then cumulative values, then the single value.
        ' This order fixes their constraint indices.
        If respFunc.UsePeriodResponses Then
            retVal += RecordCumulativeConValues( _
                respFunc, des, rds.Period, resp.PeriodValues, strtConNum)
        End If

        If respFunc.UseCumulativeResponses Then
            retVal += RecordCumulativeConValues( _
                respFunc, des, rds.Cumulative, resp.CumulativeValues, strtConNum)
        End If

        If rds.SingleValue IsNot Nothing Then
            retVal += RecordConValueFor(rds.SingleValue, des, resp.SingularValue, strtConNum)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Records the given value pair(s) into the given MDesign based on the
    ''' data in the given response data and response set.
    ''' </summary>
    ''' <param name="respData">
    ''' The response data from which to pull the hard status.
    ''' </param>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="response">
    ''' The response from which to grab the values.
    ''' </param>
    ''' <param name="conNum">
    ''' The ID with which to start the sequential numbering for the 
    ''' indices.
    ''' </param>
    Protected Shared Function RecordConValueFor( _
        ByVal respData As ResponseData, _
        ByVal des As MDesign, _
        ByVal response As Double, _
        ByRef conNum As UInteger _
        ) As Integer
        ' Only hard data consumes a constraint index. Soft data leaves conNum where it was.
        If respData.IsHard Then
            des.SetConstraint(conNum, response)
            conNum += 1UI
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Records the given value pair(s) into the given MDesign based on the
    ''' data in the given response data and response set.
    ''' </summary>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="response">
    ''' The response from which to grab the values.
    ''' </param>
    ''' <param name="objNum">
    ''' The ID with which to start the sequential numbering for the 
    ''' indices.
    ''' </param>
    Protected Shared Sub RecordObjValueFor( _
        ByVal des As MDesign, ByVal response As Double, ByRef objNum As UInteger)
        ' Objectives use their own counter, numbered the same way as constraints.
        des.SetObjective(objNum, response)
        objNum += 1UI
    End Sub

    ''' <summary>
    ''' Sets the given problem configuration to have the correct number of 
    ''' Constraints and Objectives as well as the add'l params.
    ''' </summary>
    ''' <param name="config">
    ''' The problem configuration to be effected.
    ''' </param>
    ''' <returns>
    ''' True if this setting of the problem configuration should continue.
    ''' </returns>
    ''' <remarks>
    ''' Does not actually set the number of objectives since we cannot 
    ''' detect whether or not a given response function's values are 
    ''' necessary for effective fitness computation.
    ''' </remarks>
    Protected Overridable Function LoadProblemConfiguration( _
        ByVal config As MProblemConfig _
        ) As Boolean
        ' Discard tracking comes from the StoreDiscards and MaxStoredDiscards settings.
        ' Overrides that add constraints or objectives can return False to stop loading.
        config.SetDiscardTracking(StoreDiscards)
        config.SetMaxDiscardCacheSize(MaxStoredDiscards)

        Return True
    End Function

    ''' <summary>
    ''' The interface entry point forwards to the overridable method so children can extend
    ''' loading.
    ''' </summary>
    Private Function _
        loadConfiguration( _
        ByVal config As MProblemConfig _
        ) As Boolean Implements VBJEGAProblemConfigLoader.LoadConfiguration

        Return LoadProblemConfiguration(config)
    End Function

    ''' <summary>
    ''' Resets the final step, used for calculating iteration numbers.
    ''' </summary>
    Protected Sub ResetFinalStep(Optional ByVal toVal As Integer = 0)
        _finalStep = toVal
    End Sub

    ''' <summary>
    ''' Builds an upgrade configuration from the given design.
    ''' Design may not be null.
    ''' </summary>
    ''' <param name="forDes">
    ''' The design to be used.
    ''' </param>
    ''' <returns>
    ''' A configuration of Upgrades built from the given design.
    ''' </returns>
    Protected Function BuildUpgradeConfiguration( _
        ByVal forDes As MDesign _
        ) As SOSUpgradeConfiguration

        ' The three overloads only wrap their source in an extractor, so every path builds the
        ' configuration through the same override.
        Dim de = New MDesignExtractionHelper(forDes)
        Return BuildUpgradeConfiguration(de)
    End Function

    ''' <summary>
    ''' Builds an upgrade configuration from the given solution.
    ''' Solution may not be null, but the index of the given solution
    ''' will be ignored in favor of its values.
    ''' </summary>
    ''' <param name="forSol">
    ''' The solution to be used.
    ''' </param>
    ''' <returns>
    ''' A configuration of Upgrades built from the given solution.
    ''' </returns>
    Protected Function _
        BuildUpgradeConfiguration(ByVal forSol As MSolution) As SOSUpgradeConfiguration
        Dim de = New MSolutionExtractionHelper(forSol)
        Return BuildUpgradeConfiguration(de)
    End Function

    ''' <summary>
    ''' Builds an upgrade configuration from the given list of Indices.
    ''' </summary>
    ''' <param name="indices">
    ''' The list of indices to build the configuration.  May not be null.
    ''' </param>
    ''' <returns>
    ''' A configuration built from the given indices.
    ''' </returns>
    Protected Function _
        BuildUpgradeConfiguration( _
        ByVal indices As IReadOnlyList(Of Double) _
        ) As SOSUpgradeConfiguration
        Dim se = New ListExtractor(indices)
        Return BuildUpgradeConfiguration(se)
    End Function

    ''' <summary>
    ''' Perform some form of Stackelberg iterations.
    ''' </summary>
    ''' <param name="dsMap">
    ''' The DSM to which to limit the Stackelberg iterations.
    ''' </param>
    ''' <returns>
    ''' A list of designs improved by running the Stackelberg algorithm.
    ''' </returns>
    ''' <remarks>
    ''' EVERY variable in the DSMap is treated as an option variable.
    ''' 
    ''' This is a method that can be used by children in order to perform
    ''' Stackelberg runs in any case.
    ''' </remarks>
    Protected Function _
        PerformStackelbergIterations(ByVal dsMap As DesignSpaceMap, _
                                     ByVal rsExtract As IResponseSetExtractor _
        ) As IReadOnlyCollection(Of SOSUpgradeConfiguration)
        ' We start with an empty design.
        '
        Dim dv = New List(Of Double)(dsMap.NumVariables)
        ' The starting vector holds choice 0 for every variable.
        For i = 0 To dsMap.NumVariables - 1
            dv.Add(0)
        Next

        ' Start out empty.
        '
        Dim nPr As Pair(Of List(Of Double), SOSUpgradeConfiguration)
        nPr = Nothing

        ' Make a place to hold our current version
        '
        Dim cur As List(Of Double) = Nothing
        Dim allSOSs As New LinkedList(Of SOSUpgradeConfiguration)

        ' Loop until nothing changes.
        '
        Dim iter = 0
        ' Get our running time limit...
        '
        Dim runTime = DateTime.Now + _enumTimeout
        ' runTime is computed once before this loop, so every pass shares one deadline. A zero
        ' _enumTimeout sets the deadline to now, and one pass still runs. A timeout that
        ' pushes the sum past DateTime.MaxValue throws ArgumentOutOfRangeException. The loop
        ' stops once a pass returns the same values it was given (cur against dv), or once the
        ' deadline has passed.
        Do
            ' Reset our current best.
            '
            cur = dv

            ' Perform a lexicographic enumeration on the current vector.
            '
            nPr = PerformLexicographicEnumeration(cur, dsMap, rsExtract, runTime)

            ' If we did something, put the current in the history list 
            ' and update our best design.
            '
            dv = nPr.First
            ' AddFirst keeps the newest configuration at the head, so the returned history
            ' runs from the last pass back to the first.
            allSOSs.AddFirst(nPr.Second)

            ' Inc our count for the iteration #.
            '
            iter += 1
        Loop While DateTime.Now < runTime AndAlso Not ItemListEquality(cur, dv, Nothing)

        ' Done, return the history
        '
        Return allSOSs
    End Function

    ''' <summary>
    ''' Perform a lexicographic enumeration around a given center point.
    ''' </summary>
    ''' <param name="initDes">
    ''' The design in which the enumeration will be taking place.
    ''' </param>
    ''' <param name="dsMap">
    ''' The design satisfaction map which will be used.
    ''' </param>
    ''' <param name="endTm">
    ''' A time limit for the enumeration process.
    ''' </param>
    ''' <returns>
    ''' The best recorded design and associated upgrade configuration if any
    ''' were found (if nothing was found, the pair is returned of the given
    ''' design and a configuration evaluated around it).
    ''' </returns>
    ''' <remarks>
    ''' EVERY variable in the DSMap is treated as an option variable.
    ''' This is a method that can be used by children in order to perform
    ''' Stackelberg runs.
    ''' </remarks>
    Protected Function PerformLexicographicEnumeration( _
        ByVal initDes As IList(Of Double), _
        ByVal dsMap As DesignSpaceMap, _
        ByVal rsExtract As IResponseSetExtractor, _
        Optional ByVal endTm As DateTime = Nothing _
        ) As Pair(Of List(Of Double), SOSUpgradeConfiguration)
        Dim tmpLog = New Log()

        Dim listEx = New ListExtractor(initDes)
        Dim config = BuildUpgradeConfiguration(listEx)

        ' We have to evaluate the initial design.
        '
        Evaluator.ComputeAllResponses(config, tmpLog)
        Dim bestCV = config.CumulativeViolation(True, True)
        ' Fitness is assessed here too, because the overload below reads Overall Fitness and
        ' the cumulative violation straight from the config without evaluating it.
        FitnessAssessor.AssessFitness(config, ResponseFunctionGroups, tmpLog)

        Return PerformLexicographicEnumeration( _
            initDes, config, dsMap, rsExtract, endTm)
    End Function

    ''' <summary>
    ''' Perform a lexicographic enumeration around a given center point.
    ''' </summary>
    ''' <param name="initDes">
    ''' The design in which the enumeration will be taking place.
    ''' </param>
    ''' <param name="config">
    ''' The configuration for which the enumeration will be derived, also the
    ''' one which will be used as the "best available" until something better
    ''' is found during the enumeration.
    ''' </param>
    ''' <param name="dsMap">
    ''' The design satisfaction map which will be used.
    ''' </param>
    ''' <param name="endTm">
    ''' The time limit to place on this enumeration process.
    ''' </param>
    ''' <returns>
    ''' The best recorded design and associated upgrade configuration if any
    ''' were found (if nothing was found, the pair is returned of the given
    ''' design and a configuration evaluated around it).
    ''' </returns>
    ''' <remarks>
    ''' EVERY variable in the DSMap is treated as an option variable.
    ''' This is a method that can be used by children in order to perform
    ''' Stackelberg runs.
    ''' </remarks>
    Protected Function PerformLexicographicEnumeration( _
        ByVal initDes As IList(Of Double), _
        ByVal config As SOSUpgradeConfiguration, _
        ByVal dsMap As DesignSpaceMap, _
        ByVal rsExtract As IResponseSetExtractor, _
        Optional ByVal endTm As DateTime = Nothing _
        ) As Pair(Of List(Of Double), SOSUpgradeConfiguration)
        Dim tmpLog = New Log()

        ' A copy, so the caller's list is never changed here. PerformStackelbergIterations
        ' relies on this: it keeps the vector it passed in and compares it with the one
        ' returned to tell whether a pass changed anything.
        Dim bestDVs = New List(Of Double)(initDes)
        Dim listEx = New ListExtractor(bestDVs)
        Dim bestCV = config.CumulativeViolation(True, True)
        Dim bestFit = config("Overall Fitness")

        ' We don't have to evaluate the initial design since we got
        '   passed in a config.
        '
        Dim bestSOS = config
        Dim localCV = bestCV

        ' An omitted endTm arrives as DateTime.MinValue and is treated as no limit.
        If endTm = DateTime.MinValue Then
            endTm = DateTime.MaxValue
        End If

        ' Enumerate first the options then the sequences.  Both blocks
        ' are repeated identically.
        '
        ' Count the variables as we go, from where the map's variables stand in the design space
        ' (a model's follow the system's and the models' before it; a map of no variables has -1).
        Dim vNum = Math.Max(GetDesignSpace().Bounds(DirectCast(dsMap.TimeframeProvider, Common.Identified.IUniquelyIdentified)).First, 0)
        ' vNum runs on from the single-choice block into the multi-choice block. The design
        ' vector must therefore hold all single-choice variables first, then the multi-choice
        ' ones, in the order of these two maps.
        Dim sdsMap = dsMap.SingleChoiceOptionDesignSpaceMap
        Dim rfGroups = ResponseFunctionGroups
        ' Coordinate-wise sweep: each variable tries every choice while the others stay at
        ' their best values, then it is fixed at its winner before the next one. For example,
        ' with 4 choices and a current index of 2, the choices tried are 0, 1 and 3.
        For varInd = 0 To sdsMap.NumVariables - 1
            ' Enumerate the options
            Dim optVal = sdsMap.TotalOptionChoiceIndices(varInd) - 1
            ' bestCurVar starts at the current choice, so the variable keeps it when no
            ' candidate wins. The sweep below leaves bestDVs(vNum) at the last choice it
            ' tried, and the assignment after the loop puts the best one back before the next
            ' variable is swept. Without that, later candidates would be built on a rejected
            ' value.
            Dim bestCurVar = CInt(bestDVs(vNum))
            Dim quitLoop = False

            ' If my (vNum+1) is ahead of curInd for OPTION and is not the
            '   best thing I've seen yet, enumerate forward.
            '
            Dim curOptInd = CInt(bestDVs(vNum))
            For i = 0 To optVal
                ' We are going to start at the upper part that is
                '   not already examined.  If we are at the
                '   option that was already considered, continue
                '
                If i = curOptInd Then
                    Continue For
                End If

                ' Move out to the option's level here and get the
                '   response for it.
                '
                ' Move the variable
                bestDVs(vNum) = i

                ' Get the configuration
                config = BuildUpgradeConfiguration(listEx)

                ' We have to evaluate the configuration.
                '
                Evaluator.ComputeAllResponses(config, tmpLog)
                localCV = config.CumulativeViolation(True, True)

                ' Skip ahead if the stuff violates more
                '
                If localCV > bestCV Then
                    ' Only candidates with strictly more cumulative violation than the current
                    ' best are dropped, and they are dropped before fitness is assessed. Equal
                    ' violation still competes on fitness. This Continue also skips the
                    ' deadline check at the bottom of the loop, as does the skip of the
                    ' current choice.
                    Continue For
                End If

                FitnessAssessor.AssessFitness(config, rfGroups, Nothing)

                ' With the base QualityCompare this compares the two Overall Fitness values.
                ' Only a result of exactly 1 replaces the incumbent, which happens when the
                ' candidate's fitness is greater than bestSOS's. A tie gives 0 and keeps the
                ' incumbent, so among equal designs the first one found wins.
                Dim c = QualityCompare(bestSOS, config)

                ' If c == 1, then the current config is worse than 
                '   the new one
                '
                If c = 1 Then
                    bestCurVar = i
                    bestSOS = config
                    bestCV = localCV
                End If

                ' Jump out if we're out of time
                '
                If DateTime.Now >= endTm Then
                    ' On timeout the variable being swept still takes its best choice after
                    ' the loop. Variables not yet reached keep their input values.
                    quitLoop = True
                    Exit For
                End If
            Next

            ' The best thing is in bestCurVar, so set the current DV to be it
            ' and move on.
            '
            bestDVs(vNum) = bestCurVar
            vNum += 1

            ' Jump out if we're out of time
            '
            If quitLoop Then Exit For
        Next

        ' Enumerate then the sequences.
        '
        ' PERFORM THE LEXICOGRAPHIC ENUMERATION
        '
        Dim mdsMap = dsMap.MultiChoiceOptionDesignSpaceMap
        ' quitLoop belongs to each block, so a timeout in the single-choice block does not
        ' skip this one. This block starts anyway and stops at its own deadline check.
        For varInd = 0 To mdsMap.NumVariables - 1
            ' Enumerate the options
            Dim optVal = mdsMap.TotalOptionChoiceIndices(varInd) - 1
            Dim bestCurVar = CInt(bestDVs(vNum))
            Dim quitLoop = False

            ' If my (varInd+1) is ahead of curInd for OPTION and is not the
            '   best thing I've seen yet, enumerate forward.
            '
            Dim curOptInd = CInt(bestDVs(vNum))
            For i = 0 To optVal
                ' We are going to start at the upper part that is
                '   not already examined.  If we are at the
                '   option that was already considered, continue
                '
                If i = curOptInd Then
                    Continue For
                End If

                ' Move out to the option's level here and get the
                '   response for it.
                '
                ' Move the variable
                bestDVs(vNum) = i

                ' Get the configuration
                config = BuildUpgradeConfiguration(listEx)

                ' We have to evaluate the configuration.
                '
                Evaluator.ComputeAllResponses(config, tmpLog)
                localCV = config.CumulativeViolation(True, True)

                ' Skip ahead if the stuff violates more
                '
                If localCV > bestCV Then
                    Continue For
                End If

                FitnessAssessor.AssessFitness(config, rfGroups, Nothing)

                Dim c = QualityCompare(bestSOS, config)

                ' If c == 1, then the current config is worse than 
                '   the new one
                '
                If c = 1 Then
                    bestCurVar = i
                    bestSOS = config
                    bestCV = localCV
                End If

                ' Jump out if we're out of time
                '
                If DateTime.Now >= endTm Then
                    quitLoop = True
                    Exit For
                End If
            Next

            ' The best thing is in bestCurVar, so set the current DV to be it
            ' and move on.
            '
            bestDVs(vNum) = bestCurVar
            vNum += 1

            ' Jump out if we're out of time
            '
            If quitLoop Then Exit For
        Next

        ' If nothing improved, the values match initDes and bestSOS is the config that was
        ' passed in.
        Return MakePair(bestDVs, bestSOS)
    End Function

    ''' <summary>
    ''' Responsible for comparing the quality of two given configurations.
    ''' </summary>
    ''' <param name="config1">
    ''' The first configuration to compare.
    ''' </param>
    ''' <param name="config2">
    ''' The second configuration to compare.
    ''' </param>
    ''' <returns>
    ''' -1 if config1 is more desirable than config2,
    '''  0 if they are "equal",
    '''  1 if config1 is less desirable than config2 (as the domination compare of the
    ''' multi-objective optimizers gives it, and as the enumeration reads it).
    ''' </returns>
    Protected Overridable Function QualityCompare( _
        ByVal config1 As SOSUpgradeConfiguration, _
        ByVal config2 As SOSUpgradeConfiguration _
        ) As Integer
        ' Both configurations must already hold Overall Fitness, set by
        ' FitnessAssessor.AssessFitness. The enumeration assesses every candidate before it
        ' compares.
        Dim f1 As Double = config1("Overall Fitness")
        Dim f2 As Double = config2("Overall Fitness")
        ' Overall Fitness is maximized, so the higher one is the more desirable.
        Return f2.CompareTo(f1)
    End Function

    ''' <summary>
    ''' Builds the index list for the given design and returns it.
    ''' </summary>
    ''' <param name="des">
    ''' The design from which to build the list.
    ''' </param>
    ''' <returns>
    ''' The index list matching the given design's indices.
    ''' </returns>
    Protected Shared Function BuildIndexList(ByVal des As MDesign) As IReadOnlyList(Of Double)
        ' One entry per design variable, in variable order, matching the index layout the
        ' extractors read.
        Dim ndv = CType(des.GetNDV(), UInteger)
        Dim indices = New List(Of Double)(CInt(ndv))
        For i As UInteger = 0 To ndv - 1UI
            indices.Add(des.GetVariableRep(i))
        Next
        Return indices
    End Function

    ''' <summary>
    ''' Builds the index list for the given solution and returns it.
    ''' </summary>
    ''' <param name="sol">
    ''' The solution from which to build the list.
    ''' </param>
    ''' <returns>
    ''' The index list matching the given solutions's indices.
    ''' </returns>
    Protected Shared Function BuildIndexList(ByVal sol As MSolution) As IReadOnlyList(Of Double)
        Dim ndv = CType(sol.GetNDV(), UInteger)
        Dim indices = New List(Of Double)(CInt(ndv))
        For i As UInteger = 0 To ndv - 1UI
            indices.Add(sol.GetVariableRep(i))
        Next
        Return indices
    End Function

    ''' <summary>
    ''' Records the given cumulative response values into the given MDesign 
    ''' based on the values in the given response function and response
    ''' sets.
    ''' </summary>
    ''' <param name="des">
    ''' The design into which to record the values.
    ''' </param>
    ''' <param name="respFunc">
    ''' The response function for which the record is happening.
    ''' </param>
    ''' <param name="rds">
    ''' The collection of required response sets.
    ''' </param>
    ''' <param name="resps">
    ''' The collection of responses for all nodes involved.
    ''' </param>
    ''' <param name="strtConNum">
    ''' The ID with which to start the sequential numbering for the 
    ''' indices.
    ''' </param>
    ''' <returns>
    ''' The total number of hard constraints encountered.
    ''' </returns>
    ''' <remarks>
    ''' Children MUST NOT set the strtConNum before calling since this method
    ''' needs to track it for record keeping with the given MDesign.
    ''' </remarks>
    Private Shared Function RecordCumulativeConValues( _
        ByVal respFunc As ResponseFunction, _
        ByVal des As MDesign, _
        ByVal rds As IReadOnlyDateRangeMap(Of ResponseData), _
        ByVal resps As IReadOnlyDateRangeMap(Of Double), _
        ByRef strtConNum As UInteger _
        ) As Integer
        ' Unselected functions consume no indices.
        If Not respFunc.IsSelected Then Return 0

        Dim retVal As Integer = 0

        ' For each response data, find the applicable given responses
        '   and make a single constraint for it.
        '
        For Each rd In rds
            ' We don't care about soft constraints here.
            '
            If Not rd.Value.IsHard OrElse rd.Value.RelativeImportance = 0.0 Then
                ' This is the same test LoadHardConstraint applies. Soft or zero-importance
                ' data records nothing and consumes no constraint index.
                Continue For
            End If

            ' We need to scan through the responses in date range order
            '   as there is no guarantee that there are any responses in
            '   the expected date range(s) or at all,
            '
            Dim resp As Double = 0.0
            ' resp starts at zero, so a hard range with no overlapping response still records
            ' 0 and uses up an index. Every overlapping response range adds to the same
            ' constraint.
            For Each r In resps
                ' If this date range intersects, compute the proper
                ' values and add it.
                '
                If rd.Key.Intersects(r.Key) Then
                    Dim violation = respFunc.ViolationAmount(r.Value, rd.Value)
                    ' Only positive violations count, weighted by the days the two ranges
                    ' share. For example, data covering days 10 to 40, a response covering
                    ' days 30 to 60 and a violation of 2.5 add 2.5 * 10 = 25. Ranges that only
                    ' touch share zero days and add nothing.
                    If violation > 0.0 Then
                        ' Weight the cumulative value by the number of days
                        '   it violates in this range.
                        '
                        resp += violation * (MathExt.Min(rd.Key.Upper, r.Key.Upper) - MathExt.Max(rd.Key.Lower, r.Key.Lower)).TotalDays
                    End If
                End If

                ' Break out of the loop if the lowest of the response
                '   range is greater than the right side of my response
                '   data range
                '
                If r.Key.Lower > rd.Key.Upper Then
                    ' This early exit assumes resps enumerates in ascending Lower order. The
                    ' range that trips it has already been tested above and cannot overlap.
                    Exit For
                End If
            Next

            ' Record the constraint value
            '
            retVal += RecordConValueFor(rd.Value, des, resp, strtConNum)
        Next

        Return retVal
    End Function

#End Region ' Support Methods for Children

#Region " Change Methods "

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingAlgorithmName _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingAlgorithmName
        ' Each Changing handler runs the matching Test method on the proposed value.
        ' CancelIfErrors rejects the change when that test reports errors, so the current
        ' value stays.
        args.CancelIfErrors(TestAlgorithmName(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingConvergerName _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingConvergerName
        args.CancelIfErrors(TestConvergerName(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMaxEvaluations _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingMaxEvaluations
        args.CancelIfErrors(TestMaxEvaluations(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMaxGenerations _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingMaxGenerations
        args.CancelIfErrors(TestMaxGenerations(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMaxTime _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingMaxTime
        args.CancelIfErrors(TestMaxTime(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingNumTrackedGenerations _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingNumTrackedGenerations
        args.CancelIfErrors(TestNumTrackedGenerations(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingTrackedPercentChange _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingTrackedPercentChange
        args.CancelIfErrors(TestTrackedPercentChange(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingCrosserName _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingCrosserName
        args.CancelIfErrors(TestCrosserName(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingCrossoverRate _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingCrossoverRate
        args.CancelIfErrors(TestCrossoverRate(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingNumCrossoverPoints _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingNumCrossoverPoints
        args.CancelIfErrors(TestNumCrossoverPoints(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMutatorName _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingMutatorName
        args.CancelIfErrors(TestMutatorName(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMutationRate _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingMutationRate
        args.CancelIfErrors(TestMutationRate(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingEvaluationConcurrency _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingEvaluationConcurrency
        args.CancelIfErrors(TestEvaluationConcurrency(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingPopulationSize _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingPopulationSize
        args.CancelIfErrors(TestPopulationSize(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingLoggingLevel _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingLoggingLevel
        args.CancelIfErrors(TestLoggingLevel(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingLogBehavior _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingLogBehavior
        args.CancelIfErrors(TestLogBehavior(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingRandomSeed _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingRandomSeed
        args.CancelIfErrors(TestRandomSeed(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingPrintEachPop _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Boolean)) _
        Handles Me.ChangingPrintEachPop
        args.CancelIfErrors(TestPrintEachPop(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingStoreDiscards _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Boolean)) _
        Handles Me.ChangingStoreDiscards
        args.CancelIfErrors(TestStoreDiscards(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingMaxStoredDiscards _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of UInteger)) _
        Handles Me.ChangingMaxStoredDiscards
        args.CancelIfErrors(TestMaxStoredDiscards(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingHistoryLength _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Integer)) _
        Handles Me.ChangingHistoryLength
        args.CancelIfErrors(TestHistoryLength(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingUseEnumerativeInitialization _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Boolean)) _
        Handles Me.ChangingUseEnumerativeInitialization
        args.CancelIfErrors(TestUseEnumerativeInitialization(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingEnumerativeTimeout _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of TimeSpan)) _
        Handles Me.ChangingEnumerativeTimeout
        args.CancelIfErrors(TestEnumerativeTimeout(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub _
        SOLLENIXInterface_ChangingInitializerName(ByVal sender As SOLLENIXInterface, _
                                              ByVal args As ModifyingValueEventArgs(Of String)) _
        Handles Me.ChangingInitializerName
        args.CancelIfErrors(TestInitializerName(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingLocalSearchProbability _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingLocalSearchProbability
        args.CancelIfErrors(TestLocalSearchProbability(args.NewValue, Nothing))
    End Sub

    ''' <summary> Handles the Changing event of the me (this) object. </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    Private Sub me_ChangingLocalSearchStartIteration _
        (ByVal who As SOLLENIXInterface, ByVal args As ModifyingValueEventArgs(Of Integer)) _
        Handles Me.ChangingLocalSearchStartIteration
        args.CancelIfErrors(TestLocalSearchStartIteration(args.NewValue, Nothing))
    End Sub

#End Region ' Change Methods

#Region " Shared File System Logger Managers "

    ' Responsible for clean-up actions at shutdown.
    '
    Private Shared Sub application_Exit(ByVal sender As Object, ByVal e As EventArgs)
        ' The hijackers are detached (disposed) first, so cerr and cout are no longer redirected while
        ' the writers below are flushed and closed.
        CERRHIJ.Dispose()
        COUTHIJ.Dispose()

        ' Close the file output stuff.
        '
        CERRTXT.Flush()
        CERRTXT.Close()

        ' Close the file output stuff.
        '
        COUTTXT.Flush()
        COUTTXT.Close()

        ' This handler is shared, so it is unhooked after running to keep it from being called
        ' again.
        RemoveHandler Application.ApplicationExit, AddressOf application_Exit
    End Sub

    ' Called to remove old log files from the system.
    '
    Private Shared Sub ManageOldLogFiles(Optional ByVal oldDays As Integer = 30)
        ' Any exception ends the whole pass, and files after the failing one are not examined.
        Try
            ' Only the top level of APP_DATA_PATH is searched. Files in subfolders are never
            ' touched.
            Dim fNames = My.Computer.FileSystem.GetFiles( _
                APP_DATA_PATH, FileIO.SearchOption.SearchTopLevelOnly)

            For Each f As String In fNames
                ' This returns the name of the file without any path.
                '
                If String.IsNullOrEmpty(f) Then Continue For
                f = Path.GetFileName(f)

                ' My files should be named either:
                ' 1) "SOLLENIX-" + timestamp + ".log", 
                ' 2) "cerr_" + timestamp + ".log", or
                ' 3) "cout_" + timestamp + ".log".
                '
                If String.IsNullOrEmpty(f) OrElse _
                    Not (f.StartsWith("SOLLENIX-") OrElse _
                    f.StartsWith("cerr_") OrElse _
                    f.StartsWith("cout_")) Then Continue For

                Dim d = f.LastIndexOf("."c)
                ' All three accepted prefixes are 5 characters long. The stamp is therefore
                ' the text between them and the last '.'. LOG_FNAME_DATE_FMT has no '.', so
                ' that dot is the extension's. A name with no '.' makes the length negative,
                ' and Substring throws.
                Dim stamp = f.Substring(5, d - 5)
                Dim r = DateTime.MinValue
                ' Only names whose stamp parses exactly in LOG_FNAME_DATE_FMT are candidates
                ' for deletion. Any other file is left alone.
                If Date.TryParseExact(stamp, LOG_FNAME_DATE_FMT, Nothing, DateTimeStyles.None, r) Then
                    ' The age is in fractional local days. With the default of 30, a file 30.5
                    ' days old is deleted and one 29.9 days old is kept.
                    If (DateTime.Now - r).TotalDays > oldDays Then
                        My.Computer.FileSystem.DeleteFile(Path.Combine(APP_DATA_PATH, f))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region ' Shared File System Logger Managers

End Class
