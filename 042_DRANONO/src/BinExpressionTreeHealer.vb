Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Tuples
Imports Common.Units

''' <summary>
''' Heals partially specified SOSUpgradeConfigurations using a Binary Expression Tree methodology similar to that used
''' in "Learning the Maginot Line; Development of Valued Acquisitions Using Binary Expression Trees" (April 2017).
''' Note that we have made some changes to accommodate other constraints that this stuff has and that some of the
''' binary expression tree healing rules are unique to our implementation.
''' </summary>
Partial Public Class BinExpressionTreeHealer
    ''' <summary>
    ''' Drives the choice of failed branch and the order in which heal candidates are tried.
    ''' </summary>
    Private ReadOnly _rng As Random
    Private ReadOnly _randomSeed As UInt32
    Private ReadOnly _sos As SystemOfSystems
    Private ReadOnly _dSpace As DesignSpace
    ''' <summary>The dependency tree of each period (built by BuildInitialDependencyTrees).</summary>
    Private _exprTrees As DateRangeMap(Of ExpressionTree)
    ''' <summary>For each period, the branches of its tree that each option takes part in.</summary>
    Private _optionBranchMap As DateRangeMap(Of Dictionary(Of TechnologyOption, List(Of Integer)))


    ''' <summary>
    ''' Rebuilds the trees and the option-branch map together. The sensitivity study run by the
    ''' constructor is not repeated.
    ''' </summary>
    Public Sub RefreshDependencies()
        BuildInitialDependencyTrees()
    End Sub


    ''' <summary>
    ''' Each period is healed separately, starting from the caller's config rather than from the
    ''' previous period's result. The returned value is the one stored by the last period whose
    ''' search ended with no failing branch, and stays Nothing if no period ended that way.
    ''' </summary>
    Public Function Heal(config As SOSUpgradeConfiguration) As SOSUpgradeConfiguration
        Dim healedConfig As SOSUpgradeConfiguration = Nothing

        For Each dr In _sos.EnumerateTimeframeRanges()
            ' ChildNodes(0) is the And built by CreateExpressionTree. Its children are the
            ' branches HealRecur works on, in the order the option-branch indices assume.
            Dim timeFrameTree As ExpressionTree = _exprTrees(dr)
            ' A fresh list holding the same node references. HealRecur overwrites entries of
            ' this list while searching, so the cached tree for the period keeps its own
            ' branches.
            Dim branches As New List(Of ExpressionNode)(timeFrameTree.ChildNodes(0).ChildNodes.Count)
            For Each branch In timeFrameTree.ChildNodes(0).ChildNodes
                branches.Add(DirectCast(branch, ExpressionNode))
            Next

            If Not HealRecur(config,
                             branches,
                             New HashSet(Of TechnologySuboption)(8),
                             dr,
                             healedConfig) Then
                Debug.WriteLine("Failed to heal config " & config.EvaluationNumber & " in time period " & dr.ToString)
            ElseIf Not config Is healedConfig AndAlso config.Equals(healedConfig) Then
                Debug.WriteLine("Healing failed")
            End If
        Next

        Return healedConfig
    End Function

    ''' <summary>
    ''' Depth-first search for one period. It picks a failing branch and tries each of its heal
    ''' suboptions in random order. For each choice it rewrites the branches that use that
    ''' option and recurses on the rebuilt configuration. Returns True when every branch is a
    ''' literal True, or when no checked branch fails, in which case healed receives that
    ''' configuration. Returns False when a branch is a literal False or every candidate is
    ''' exhausted.
    ''' </summary>
    Private Function HealRecur(config As SOSUpgradeConfiguration,
                               branches As List(Of ExpressionNode),
                               taboos As ICollection(Of TechnologySuboption),
                               dr As DateRange,
                               ByRef healed As SOSUpgradeConfiguration,
                               Optional ByRef focusBranch As ExpressionNode = Nothing,
                               Optional failedIndicesCheck As HashSet(Of Int32) = Nothing) As Boolean
        Dim numBranchesStillTrue As Integer = 0
        'First figure out if the tree is already solved (healed); Also, since we're here, do stuff.
        Dim taboosToUse As New HashSet(Of TechnologySuboption)(taboos)
        ' taboosToUse is a copy, so suboptions added here and at the failed-candidate step
        ' stay local to this call and its descendants.
        For Each branchNode In branches
            'If I have a Not clause, and each of the suboptions underneath the NotNode has already been chosen, then force the choice of an AndNode (instead of a Not node)
            If TypeOf branchNode Is NotNode Then
                Dim opNd = TryCast(branchNode.ChildNodes(0), OperandNode)
                If Not opNd Is Nothing Then
                    If Not taboosToUse.Contains(opNd.Suboption) Then
                        taboosToUse.Add(opNd.Suboption)
                    End If
                End If
            End If

            Dim expLit = TryCast(branchNode, ExpressionLiteral)
            If expLit Is Nothing Then Continue For
            ' A literal False can no longer change with any choice, so this path is abandoned
            ' at once.
            If Not expLit.Value Then
                Return False
            End If
            numBranchesStillTrue += 1
        Next

        ' Only literal True branches count here. A branch still holding operands is not
        ' counted even when config satisfies it; that case goes on to GetFailedBranches. An
        ' empty branch list counts as solved.
        If numBranchesStillTrue = branches.Count Then
            'The tree is solved. All branches are true.
            'Nothing more to do!
            healed = config
            Return True
        End If

        If failedIndicesCheck Is Nothing Then
            'Normally, the user of this function will only set the config parameter and leave the rest of the parameters to default values.
            failedIndicesCheck = New HashSet(Of Integer)(16)
        End If
        'Get list of failed Branches!
        Dim failedBranches As List(Of ExpressionNode) = GetFailedBranches(branches, config, dr, failedIndicesCheck)
        ' GetFailedBranches has just replaced failedIndicesCheck with exactly the failing
        ' indices. This copy is the working set that each candidate extends, and
        ' failedIndicesCheck stays as the snapshot used to reset it after a failed candidate.
        Dim failedBranchIndices = New HashSet(Of Integer)(failedIndicesCheck)

        If failedBranches.Count = 0 Then
            '(!!!) I think there is a conceptual issue here. We only know that it's true with REGARDS TO THE PART OF THE TREE THAT WE LOOKED AT. So, the healed config is
            'NOT NECESSARILY THE HEALED TREE. Note that even though no branch has failed, we don't know if maybe one of our earlier taboos was not happy at the top level of the
            'tree. Therefore, ideally, the stuff at the top level of the tree should determine success...

            'In this case, since there are no remaining failed branches as we call this function recursively (until the initial call yields only a success, as a no-remaining
            'failed branches means success), a "false" here means that the thing is not solvable. THIS MEANS THAT WE MUST GO BACK AND TRY AGAIN.

            'If we don't get a false all the way back to the head, then keep taboos - BUT REMEMBER, WE MUST HAVE TESTED ALL BRANCHES TO ESTABLISH TRUTH!!!!
            'This "head" result will tell us "true" if the whole thing is solvable, false if it's not solvable with the current taboos or not solvable at all, and
            'we don't know (we can't establish) unhealable until the whole tree is explored.
            healed = config
            Return True
        End If

        Dim workingBranch As ExpressionNode = Nothing
        ' A focus branch that has already collapsed to a literal is ignored, and a failing
        ' branch is drawn instead.
        If Not focusBranch Is Nothing AndAlso Not TypeOf focusBranch Is ExpressionLiteral Then
            workingBranch = focusBranch
        End If
        If workingBranch Is Nothing Then
            'Second, try to heal one failing branch; Just pick ones, try them, Return healed when you hit a success
            'Shuffle the failed branches
            focusBranch = Nothing
            ' Next(n) returns 0 to n - 1. A single candidate is taken without drawing, so the
            ' random sequence is not advanced.
            workingBranch = failedBranches(If(failedBranches.Count > 1, _rng.Next(failedBranches.Count), 0))
        End If

        Dim healSuboptions = workingBranch.SelectHealSuboptions(config,
                                                                taboosToUse,
                                                                dr,
                                                                Nothing)
        ' No candidate for this branch means this path cannot heal it, and the caller then
        ' bars its own choice.
        If healSuboptions.Count = 0 Then Return False
        If healSuboptions.Count > 1 Then
            ' Shuffles by a random key per element. OrderBy is deferred, so the keys are drawn
            ' when the For Each below starts enumerating.
            healSuboptions = healSuboptions.OrderBy(Function(x) _rng.Next)
        End If
        For Each so In healSuboptions
            Dim savedNodesMap As New Dictionary(Of Integer, ExpressionNode)
            'Here we're ultimately going to take the chosen railroad (achieve a specific option choice) that we want to try to satisfy the failedDependency.
            'But, consider options that came from model options. Each model upgrade has a choice of options. If the chosen option leaves us with another
            'failed branch, the next chosen option definitely changes things. In this case, we don't need to explicitly follow a rails change strategy. So,
            'in this case, we should programmatically change the option in the die.Config that is generated.

            'Some model options' choices entail rails changes (others don't). Consider the terminal nodes in the binexp tree that use the chosen tech option
            'We want to set up (a) AndNode(s) which contain(s) the terminal nodes (which we build from the tech option choice). We want a Railroad that
            'accommodates these AndNode(s). So, we achieve this here. For each terminal node, we have to get the whole model upgrade: Set the chosen tech
            'option and set the chosen suboption and then run through the new railroad network to determine the changes necessary to relocate to the newly
            'chosen tech option.
            Dim optionBranches As List(Of Integer) = _optionBranchMap(dr)(so.Option)
            ' _optionBranchMap has entries only for options used by at least one branch of
            ' this period, so so.Option must be one of them or the lookup above throws.
            For Each newBrNd In optionBranches
                ' Every branch that mentions this option is rechecked by the recursive call,
                ' even if it passed before, because the new choice can turn it false.
                If Not failedBranchIndices.Contains(newBrNd) Then failedBranchIndices.Add(newBrNd)
            Next

            Dim newConfig As SOSUpgradeConfiguration = Nothing
            Dim modelOpt = TryCast(so.Option, ModelTechnologyOption)
            ' Only model options produce a new configuration. For any other option newConfig
            ' stays Nothing and no recursive call is made for this candidate.
            If Not modelOpt Is Nothing Then
                Dim isSingleOptionChoice = modelOpt.IsSingleUpdate
                Dim modelMap = _dSpace(modelOpt.Model)
                Dim cfgSnapshot = config(modelOpt.Model)
                ' opList is this model's design variable vector. Exactly one entry is
                ' overwritten below before the whole configuration is rebuilt from it.
                Dim opList = ModelConfigurationFormulator.GetUpgradeList(cfgSnapshot, modelMap, Nothing)
                Dim existingOptionSuboptionChoice = cfgSnapshot.Upgrades(modelOpt)(dr)
                ' Single-update options have one variable per option; multi-option variables
                ' are looked up per option and period start, dr.Lower.
                If isSingleOptionChoice Then
                    'So, it's single option choice: The HEAL CANDIDATE set the existing choice...we just need to fix up the one variable entry in the OPList for the changes necessary to 
                    'make the newly selected tech option
                    Dim smm = modelMap.SingleChoiceOptionDesignSpaceMap
                    Dim varib = modelMap.GetSingleChangeOptionVariableIndex(existingOptionSuboptionChoice.Option)
                    'Because I specify that it's a single choice parameter, there's only one for each Option; So, I just need to give a simple var explicit index here...
                    'like, "so.Option"
                    Dim existingChosenOptionChoiceIndex = smm.GetOptionChoiceIndex(so.Option, so, dr.Lower)
                    opList(varib) = existingChosenOptionChoiceIndex
                Else
                    'So, here we're gonna try some rails change strategy. So, we need to load the modelupgradeconfig with the railchange having already been applied.
                    Dim varib = modelMap.GetMultiOptionVariableIndex(existingOptionSuboptionChoice.Option, dr.Lower)
                    Dim newChoice = modelMap.GetMultiOptionChoiceIndex(varib, so, so.Option.SelectedSuboptions)
                    opList(varib) = newChoice
                End If


                ' A new configuration is built rather than editing config, so config is
                ' unchanged for the next candidate.
                newConfig = New SOSUpgradeConfiguration(config.SystemOfSystems)
                SOSConfigurationFormulator.LoadUpgradeConfiguration(newConfig, opList, newConfig.SystemOfSystems, _dSpace, Nothing)
            End If

            For Each trm In optionBranches
                Dim orgBranch = branches(trm)
                ' ApplyOption and the rule rewrite act on a clone, so the original node can be
                ' put back if this candidate fails.
                Dim focusedBranch = DirectCast(orgBranch.Clone, ExpressionNode)

                ' The throwaway AndNode gives RuleSet.Apply a parent in which it can swap
                ' focusedBranch for a simplified node. The result is then read back as the
                ' And's only child.
                Dim andNode As New AndNode()
                andNode.AddChild(focusedBranch)

                focusedBranch.ApplyOption(so, dr)
                ' RuleSet.Apply runs once here, unlike the repeated pass in ApplySolution.
                If RuleSet.Apply(focusedBranch) Then
                    'So, if a rule was applied, then get rid of the AndNode jerk
                    focusedBranch = DirectCast(andNode.ChildNodes(0), ExpressionNode)
                End If

                savedNodesMap(trm) = orgBranch
                ' branches is the same list object passed down the recursion, so the deeper
                ' call evaluates the rewritten branch. savedNodesMap keeps the original for
                ' each index so it can be restored below.
                branches(trm) = focusedBranch
            Next

            If Not newConfig Is Nothing Then
                If HealRecur(newConfig,
                                branches,
                                taboosToUse,
                                dr,
                                healed,
                                Nothing,
                                failedBranchIndices) Then
                    Return True
                Else
                    ' A candidate whose subtree found no solution is barred for the rest of
                    ' this loop. Since taboosToUse is passed down, it is also barred in every
                    ' later recursive call made from here.
                    If Not taboosToUse.Contains(so) Then taboosToUse.Add(so)
                    For Each brch In savedNodesMap.ReadOnlyKeys
                        branches(brch) = savedNodesMap(brch)
                    Next
                    ' Resets the working index set to the failures found on entry, dropping
                    ' the option branches the failed candidate added.
                    If Not failedIndicesCheck Is Nothing Then
                        failedBranchIndices = New HashSet(Of Integer)(failedIndicesCheck)
                    Else
                        failedBranchIndices = New HashSet(Of Integer)(16)
                    End If
                End If
            Else
                For Each brch In savedNodesMap.ReadOnlyKeys
                    branches(brch) = savedNodesMap(brch)
                Next
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' A branch fails when its probability of being true under config is exactly 0. With a
    ''' non-empty indicesToCheck, only those indices are evaluated, and the set is replaced by
    ''' the subset that still fails, so branches that now pass drop out. With an empty set,
    ''' every branch is scanned and the failing indices are added. If none fail, the set stays
    ''' empty and the next call scans everything again.
    ''' </summary>
    Private Function GetFailedBranches(branches As List(Of ExpressionNode),
                                       config As SOSUpgradeConfiguration,
                                       dr As DateRange,
                                       ByRef indicesToCheck As HashSet(Of Integer)) As List(Of ExpressionNode)

        Dim failed As New List(Of ExpressionNode)(branches.Count)
        If indicesToCheck.Count > 0 Then
            Dim newFailedIndices As New HashSet(Of Integer)
            For Each trm In indicesToCheck
                Dim prob = branches(trm).ComputeProbabilityOfTrueWithConfig(dr, config)
                If prob = 0 Then
                    newFailedIndices.Add(trm)
                    failed.Add(branches(trm))
                End If
            Next
            indicesToCheck = newFailedIndices
        Else
            Dim brNdx As Int32 = 0
            For Each br In branches
                Dim prob = br.ComputeProbabilityOfTrueWithConfig(dr, config)
                If prob = 0 Then
                    failed.Add(br)
                    If Not indicesToCheck.Contains(brNdx) Then indicesToCheck.Add(brNdx)
                End If
                brNdx += 1
            Next
        End If

        Return failed
    End Function

    ''' <summary>
    ''' Valid only if every period's tree has a probability of being true above zero; one period
    ''' at or below zero rejects it.
    ''' </summary>
    Public Function IsValidConfig(config As SOSUpgradeConfiguration, Optional status As Common.Collections.Dictionary(Of DateRange, ExpressionTree) = Nothing) As Boolean
        If status Is Nothing Then
            For Each trPack In _exprTrees
                If trPack.Value.ComputeProbabilityOfTrueWithConfig(trPack.Key, config) <= 0 Then Return False
            Next
            Return True
        End If
        For Each expPack In status
            If expPack.Value.ComputeProbabilityOfTrue(expPack.Key) <= 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Model options go into a per-model upgrade configuration and SOS options into the top
    ''' level. Keys of any other option type are skipped.
    ''' </summary>
    Public Function BuildUpgradeConfig(trm As IReadOnlyDictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption))) As SOSUpgradeConfiguration
        Dim buConfig As New SOSUpgradeConfiguration(_sos)

        For Each tecPair In trm
            'For model option:
            If TypeOf tecPair.Key Is ModelTechnologyOption Then
                'Figure out the UpgradeConfig for that model.
                'If the upgradeConfig doesn't exist, then create it;
                LoadModelUpgrade(buConfig, tecPair.Key, tecPair.Value)
            ElseIf TypeOf tecPair.Key Is SOSTechnologyOption Then
                LoadSOSUpgrade(buConfig, tecPair.Key, tecPair.Value)
            End If
        Next

        Return buConfig
    End Function

    Public Function HealConfig(trm As IReadOnlyDictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption)),
                               currDR As DateRange,
                               immutables As Dictionary(Of TechnologyOption, DateRangeMap(Of Boolean))) As Boolean

        Dim healed As Boolean = False


        Return healed
    End Function

    'Get the first implementable support time range index for the given option/suboption pair
    Public Shared Function GetFirstImplementDateRangeIndex(subopt As TechnologySuboption, drs As IReadOnlySortedIndexSet(Of DateRange)) As Int32
        ' -1 means the suboption is never implementable in these ranges. Otherwise the first
        ' range whose lower bound gives a positive probability wins: probabilities 0, 0, 0.4,
        ' 0.9 return 2.
        Dim implementableSupportTimeframeDateRangeIndex = -1
        For drNdx = 0 To drs.Count - 1
            Dim f = subopt.ImplementabilityProbability(drs(drNdx).Lower)
            If f > 0 Then
                implementableSupportTimeframeDateRangeIndex = drNdx
                Exit For
            End If
        Next

        Return implementableSupportTimeframeDateRangeIndex
    End Function

#Region "Construct SOSUpgradeConfiguration from TRM healing info"
    Private Function DeepCopy(toCopy As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption))) As Dictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption))
        Dim newTRM As New UIDDictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption))(toCopy.Count)
        For Each optPack In toCopy
            newTRM.Add(optPack.Key, New DateRangeMap(Of TechnologySuboption)(optPack.Value, True))
        Next
        Return newTRM
    End Function

    ''' <summary>
    ''' Throws ApplicationError if the option, or any scheduled suboption, is not of the model
    ''' kind.
    ''' </summary>
    Private Sub LoadModelUpgrade(intoConfig As SOSUpgradeConfiguration, tecOpt As TechnologyOption, roadMap As IReadOnlyDateRangeMap(Of TechnologySuboption))
        Dim modelOpt = TryCast(tecOpt, ModelTechnologyOption)
        If modelOpt Is Nothing Then Throw New ApplicationError("Option of type " & tecOpt.GetType.Name & " sent to method requiring a model technology option.")
        Dim modelMap As New DateRangeMap(Of ModelTechnologySuboption)(_sos.NumTimeIntervals, True)
        For Each drPack In roadMap
            Dim msu = TryCast(drPack.Value, ModelTechnologySuboption)
            If msu Is Nothing Then Throw New ApplicationError("Option of type " & drPack.Value.GetType.Name & " sent to method requiring a model technology suboption.")
            modelMap.AddLastNoConflict(drPack.Key, msu, False)
        Next
        Dim targetModel = modelOpt.Model
        Dim targetUC As ModelUpgradeConfiguration = Nothing
        ' A model's upgrade configuration is created on first use and shares
        ' intoConfig.SharedUpgrades.
        If Not intoConfig.ModelUpgradeConfigs.TryGetValue(targetModel, targetUC) Then
            targetUC = New ModelUpgradeConfiguration(targetModel, intoConfig.SharedUpgrades)
            intoConfig(targetModel) = targetUC
        End If
        targetUC.AddUpgrade(modelOpt, modelMap)
    End Sub

    Private Sub LoadSOSUpgrade(intoConfig As SOSUpgradeConfiguration, tecOpt As TechnologyOption, roadMap As IReadOnlyDateRangeMap(Of TechnologySuboption))
        Dim sosOpt = TryCast(tecOpt, SOSTechnologyOption)
        If sosOpt Is Nothing Then Throw New ApplicationError("Option of type " & tecOpt.GetType.Name & " sent to method requiring a SOS technology option.")
        Dim sosMap As New DateRangeMap(Of SOSTechnologySuboption)(_sos.NumTimeIntervals, True)
        For Each drPack In roadMap
            Dim ssu = TryCast(drPack.Value, SOSTechnologySuboption)
            If ssu Is Nothing Then Throw New ApplicationError("Option of type " & drPack.Value.GetType.Name & " sent to method requiring a SOS technology suboption.")
            sosMap.AddLastNoConflict(drPack.Key, ssu, False)
        Next
        intoConfig.AddUpgrade(sosOpt, sosMap)
    End Sub

    ''' <summary>
    ''' True only when no SOS-level option is selected and exactly one model has an upgrade
    ''' configuration.
    ''' </summary>
    Private Function IsSingleModelMap(upgConfig As SOSUpgradeConfiguration) As Boolean
        Dim sos = upgConfig.SystemOfSystems
        If sos.SelectedTechnologyOptions.Count > 0 Then Return False
        Return (upgConfig.ModelUpgradeConfigs.Count = 1)
    End Function
#End Region 'Construct SOSUpgradeConfiguration from TRM healing info

#Region "Apply Dependency Solution"
    Private Function BuildTotalRoadmap(forConfig As SOSUpgradeConfiguration) As IReadOnlyDictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption))
        Dim trm As Int32 = _sos.SelectedTechnologyOptions.Count
        For Each mdl In _sos.SelectedModels
            trm += mdl.SelectedLocalTechnologyOptions.Count
        Next

        Dim totalRoadmap As New UIDDictionary(Of TechnologyOption, DateRangeMap(Of TechnologySuboption))(trm)
        For Each sTecOpt In forConfig.Upgrades
            totalRoadmap.Add(sTecOpt.Key, DateRangeMapCloner(Of TechnologySuboption).Clone(Of SOSTechnologySuboption)(sTecOpt.Value))
        Next
        For Each md In forConfig.ModelUpgradeConfigs.Values
            For Each mTecOpt In md.Upgrades
                totalRoadmap.Add(mTecOpt.Key, DateRangeMapCloner(Of TechnologySuboption).Clone(Of ModelTechnologySuboption)(mTecOpt.Value))
            Next
        Next

        Return totalRoadmap
    End Function

#End Region 'Apply Dependency Solution

#Region "Preparation for Healing"
    ''' <summary>
    ''' The branch indices stored in _optionBranchMap are positions in ChildNodes(0).ChildNodes
    ''' of each tree after RuleSet.Apply, and HealRecur indexes its branch list by them. The
    ''' trees must be final before the map is built, and the two must always be rebuilt
    ''' together.
    ''' </summary>
    Private Sub BuildInitialDependencyTrees()
        _exprTrees = New DateRangeMap(Of ExpressionTree)(_sos.NumTimeIntervals, False)

        Dim groupedByApplicability = GroupDependenciesByApplicability()
        For Each actSODs In groupedByApplicability
            Dim byOption = GroupDependenciesByTarget(actSODs.Value)
            Dim newTree = CreateExpressionTree(byOption)
            ' Simplifies once before indexing, so the option map built below matches the
            ' branches HealRecur sees.
            RuleSet.Apply(DirectCast(newTree.First, ExpressionNode))
            _exprTrees.AddLastNoConflict(actSODs.Key, newTree, False)
        Next

        _optionBranchMap = New DateRangeMap(Of Dictionary(Of TechnologyOption, List(Of Integer)))(_sos.NumTimeIntervals, True)

        For Each dr In _exprTrees
            Dim subTypeOptionMaps As New UIDDictionary(Of TechnologyOption, List(Of Integer))(50)
            Dim ExprTreeForDR As ExpressionTree = dr.Value

            'Map the option to the term node AND (returning) the term node index

            Dim branchNodes As IReadOnlyList(Of ITreeNode(Of Object)) = ExprTreeForDR.ChildNodes(0).ChildNodes
            LoadAllOptionInfo(_sos.SelectedTechnologyOptions, branchNodes, subTypeOptionMaps)
            For Each mdl In _sos.SelectedModels
                LoadAllOptionInfo(mdl.SelectedLocalTechnologyOptions, branchNodes, subTypeOptionMaps)
            Next

            _optionBranchMap.AddLastNoConflict(dr.Key, subTypeOptionMaps, False)
        Next
    End Sub

    ''' <summary>
    ''' Records, for each option, the indices of the top-level branches that use it. An option
    ''' used by no branch gets no entry.
    ''' </summary>
    Private Shared Sub LoadAllOptionInfo(Of TechOptT As TechnologyOption)(allOpts As IEnumerable(Of TechOptT),
                                                          grandKids As IReadOnlyCollection(Of ITreeNode(Of Object)),
                                                          newMap As Dictionary(Of TechnologyOption, List(Of Integer)))
        For Each tOpt In allOpts
            Dim taggedNodes As New List(Of Int32)(grandKids.Count)
            Dim branchIndex As Int32 = 0
            For Each enode As ExpressionNode In grandKids
                If enode.UsesOption(tOpt) Then taggedNodes.Add(branchIndex)
                branchIndex += 1
            Next
            If taggedNodes.Count > 0 Then newMap.Add(tOpt, taggedNodes)
        Next
    End Sub


    Private Sub ApplySolution(sosConfig As SOSUpgradeConfiguration)
        Dim solutions As New DateRangeMap(Of ExpressionTree)(True)
        For Each dr In _sos.EnumerateTimeframeRanges
            Dim newTree = DirectCast(_exprTrees(dr).Clone, ExpressionTree)
            newTree.ApplySolution(sosConfig, dr)
            ' Applies the rule set repeatedly until a pass reports that no rule fired.
            Do Until Not RuleSet.Apply(DirectCast(newTree.First, ExpressionNode))
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Counts inNode and all its descendants. A leaf gives 1, and an And with two operands
    ''' gives 3.
    ''' </summary>
    Private Function CountNodes(inNode As ITreeNode(Of Object)) As Int32
        CountNodes = 1
        For Each chNode In inNode
            CountNodes += CountNodes(chNode)
        Next
    End Function

    ''' <summary>
    ''' Replaces every OperandNode below inNode whose suboption is toRepl (same reference) with
    ''' a literal withVal, at any depth, and returns the count. Only children are tested, so an
    ''' inNode that is itself the matching operand is left unchanged. The tree is edited in
    ''' place, so callers clone first.
    ''' </summary>
    Private Function ReplaceAllSuboptions(inNode As ExpressionNode,
                                          toRepl As TechnologySuboption,
                                          withVal As Boolean) As Int32
        Dim opFinder As New SuboptionFinderPred(toRepl)
        Dim replacements As Int32 = 0
        ' Walks children from last to first. The literal appended for a match sits past the
        ' current index and is never visited, and a removal does not shift the children still
        ' to be visited. The literal ends up last, so child order changes.
        For ndx As Integer = inNode.Count - 1 To 0 Step -1
            Dim chNode As ExpressionNode = DirectCast(inNode(ndx), ExpressionNode)
            If opFinder.Test(chNode) Then
                ' Adding before removing means inNode never has zero children in between.
                inNode.AddChild(New ExpressionLiteral(withVal, Nothing))
                inNode.RemoveChild(chNode)
                replacements += 1
            Else
                replacements += ReplaceAllSuboptions(chNode, toRepl, withVal, opFinder)
            End If
        Next

        Return replacements
    End Function

    Private Function ReplaceAllSuboptions(inNode As ExpressionNode,
                                          toRepl As TechnologySuboption,
                                          withVal As Boolean,
                                          tester As SuboptionFinderPred) As Int32
        Dim replacements As Int32 = 0
        For ndx As Integer = inNode.Count - 1 To 0 Step -1
            Dim chNode As ExpressionNode = DirectCast(inNode(ndx), ExpressionNode)
            If tester.Test(chNode) Then
                inNode.AddChild(New ExpressionLiteral(withVal, Nothing))
                inNode.RemoveChild(chNode)
                replacements += 1
            Else
                replacements += ReplaceAllSuboptions(chNode, toRepl, withVal, tester)
            End If
        Next

        Return replacements
    End Function

    ''' <summary>
    ''' Builds root → And → one Or per target suboption. Each Or holds Not(target) plus the
    ''' target's dependency terms, reading "target not chosen, or its dependencies hold". For a
    ''' target T needing A this gives Or(Not T, A).
    ''' </summary>
    Private Function CreateExpressionTree(grouped As IReadOnlyDictionary(Of TechnologySuboption, IList(Of SuboptionDependency))) As ExpressionTree
        Dim et As New ExpressionTree
        Dim abn = ExpressionTreeUtils.[And]()
        For Each subDep In grouped
            Dim orN = ExpressionTreeUtils.[Or]()
            Dim tOpt = subDep.Key.Option
            orN.AddChild(ExpressionTreeUtils.[Not](subDep.Key, _dSpace(tOpt.Owner)))
            LoadAllGroupNodes(subDep.Value, orN)
            abn.AddChild(orN)
        Next
        et.AddChild(abn)

        Return et
    End Function

    ''' <summary>
    ''' Counting stops at 2, since only "one term" versus "more" matters. A single term goes
    ''' straight into topNode, while two or more go together under one new And: terms A and B
    ''' give Or(Not T, And(A, B)). With no terms nothing is added and the Or holds only
    ''' Not(target).
    ''' </summary>
    Private Sub LoadAllGroupNodes(sods As IReadOnlyCollection(Of SuboptionDependency),
                                topNode As ExpressionNode)
        Dim numTerms As Int32 = 0
        For Each sd In sods
            numTerms += sd.SuboptionTerms.Count
            If numTerms > 1 Then Exit For
        Next
        Dim andNode As ExpressionNode = If(numTerms > 1, ExpressionTreeUtils.[And](), topNode)

        For Each sd In sods
            MakeTermNodes(sd, andNode)
        Next

        If numTerms > 1 Then topNode.AddChild(andNode)
    End Sub

    ''' <summary>
    ''' Obviation dependencies get each suboption negated; necessitation dependencies use them
    ''' as they are.
    ''' </summary>
    Private Sub MakeTermNodes(sod As SuboptionDependency, intoNode As ExpressionNode)
        Dim negate = IsObviationSOD(sod)
        Dim dsMap = _dSpace(sod.Owner)
        For Each sdt In sod.SuboptionTerms
            intoNode.AddChild(MakeTermNode(sdt, dsMap, negate))
        Next
    End Sub

    ''' <summary>
    ''' One suboption gives a single operand, and several give an Or of them. Each is negated
    ''' for an obviation, so {A, B} becomes Or(Not A, Not B). A term with no suboptions returns
    ''' Nothing.
    ''' </summary>
    Private Function MakeTermNode(forTerm As SuboptionDependencyTerm,
                                  dsMap As DesignSpaceMap,
                                  negate As Boolean) As ExpressionNode
        If forTerm.Suboptions.Count = 1 Then
            If negate Then
                Return ExpressionTreeUtils.[Not](forTerm.Suboptions(0), dsMap)
            Else
                Return New OperandNode(forTerm.Suboptions(0), dsMap, Nothing)
            End If
        ElseIf forTerm.Suboptions.Count > 1 Then
            Dim orn = ExpressionTreeUtils.[Or]()
            'Assumption: If it is an obviation SOD, we handled that back in the very beginning when the SODs were neg'd to make ORs for non-obviations
            For Each so In forTerm.Suboptions
                Dim newND As ExpressionNode = Nothing
                If negate Then
                    newND = ExpressionTreeUtils.[Not](so, dsMap)
                Else
                    newND = New OperandNode(so, dsMap, Nothing)
                End If
                orn.AddChild(newND)
            Next
            Return orn
        End If
        Return Nothing
    End Function

    Private Shared ReadOnly Property IsObviationSOD(sod As SuboptionDependency) As Boolean
        Get
            Return (TypeOf sod Is ObviationSOSSuboptionDependency) OrElse (TypeOf sod Is ObviationModelSuboptionDependency)
        End Get
    End Property
#End Region 'Build Dependency Trees

#Region "Grouping Dependencies"
    ''' <summary>
    ''' Builds one set per period of the dependencies that are selected and applicable there.
    ''' numSODs is only an initial capacity.
    ''' </summary>
    Private Function GroupDependenciesByApplicability() As DateRangeMap(Of HashSet(Of SuboptionDependency))
        ' HashSetComparer compares sets by members, so periods with the same active
        ' dependencies compare equal.
        Dim actSODs As New DateRangeMap(Of HashSet(Of SuboptionDependency))(_sos.NumTimeIntervals, New HashSetComparer)
        Dim numSODs As Int32 = 0
        numSODs += _sos.NecessitationSuboptionDependencies.Count
        numSODs += _sos.ObviationSuboptionDependencies.Count
        For Each mdl In _sos.SelectedModels
            numSODs += mdl.NecessitationSuboptionDependencies.Count
            numSODs += mdl.ObviationSuboptionDependencies.Count
        Next

        For Each drPack In _sos.EnumerateTimeframeRanges
            Dim tfSODs As New UIDHashSet(Of SuboptionDependency)(numSODs)
            For Each sodPack In _sos.NecessitationSuboptionDependencies
                If sodPack.IsSelected AndAlso sodPack.IsApplicable(drPack) Then
                    tfSODs.Add(sodPack)
                End If
            Next
            For Each sodPack In _sos.ObviationSuboptionDependencies
                If sodPack.IsSelected AndAlso sodPack.IsApplicable(drPack) Then
                    tfSODs.Add(sodPack)
                End If
            Next
            For Each mdl In _sos.SelectedModels
                For Each sodPack In mdl.NecessitationSuboptionDependencies
                    If sodPack.IsSelected AndAlso sodPack.IsApplicable(drPack) Then
                        tfSODs.Add(sodPack)
                    End If
                Next
                For Each sodPack In mdl.ObviationSuboptionDependencies
                    If sodPack.IsSelected AndAlso sodPack.IsApplicable(drPack) Then
                        tfSODs.Add(sodPack)
                    End If
                Next
            Next
            actSODs.AddLastNoConflict(drPack, tfSODs, False)
        Next

        Return actSODs
    End Function

    Private Function GroupDependenciesByTarget() As Dictionary(Of TechnologySuboption, IList(Of SuboptionDependency))
        Dim allSODs As Int32 = 0
        allSODs += _sos.NecessitationSuboptionDependencies.Count
        allSODs += _sos.ObviationSuboptionDependencies.Count
        For Each mdl In _sos.SelectedModels
            allSODs += mdl.NecessitationSuboptionDependencies.Count
            allSODs += mdl.ObviationSuboptionDependencies.Count
        Next
        Dim sodsByTarget As New UIDDictionary(Of TechnologySuboption, IList(Of SuboptionDependency))(allSODs)

        For Each necSOD In _sos.NecessitationSuboptionDependencies
            If Not necSOD.IsSelected Then Continue For
            FindSODList(necSOD.TargetSuboption, sodsByTarget).Add(necSOD)
        Next

        For Each obSOD In _sos.ObviationSuboptionDependencies
            If Not obSOD.IsSelected Then Continue For
            FindSODList(obSOD.TargetSuboption, sodsByTarget).Add(obSOD)
        Next

        For Each mdl In _sos.SelectedModels
            For Each necSOD In mdl.NecessitationSuboptionDependencies
                If Not necSOD.IsSelected Then Continue For
                FindSODList(necSOD.TargetSuboption, sodsByTarget).Add(necSOD)
            Next

            For Each obSOD In mdl.ObviationSuboptionDependencies
                If Not obSOD.IsSelected Then Continue For
                FindSODList(obSOD.TargetSuboption, sodsByTarget).Add(obSOD)
            Next
        Next

        Return sodsByTarget
    End Function

    Private Function GroupDependenciesByTarget(totalSODList As IEnumerable(Of SuboptionDependency)) As Dictionary(Of TechnologySuboption, IList(Of SuboptionDependency))
        Dim sodsByTarget As New UIDDictionary(Of TechnologySuboption, IList(Of SuboptionDependency))(totalSODList.Count)

        For Each nsod In totalSODList
            If Not nsod.IsSelected Then Continue For
            FindSODList(nsod.TargetSuboption, sodsByTarget).Add(nsod)
        Next

        Return sodsByTarget
    End Function

    ''' <summary>
    ''' Gets the target's list, creating and registering an empty one on first use.
    ''' </summary>
    Private Shared Function FindSODList(target As TechnologySuboption, master As IDictionary(Of TechnologySuboption, IList(Of SuboptionDependency))) As IList(Of SuboptionDependency)
        Dim newList As IList(Of SuboptionDependency) = Nothing
        If Not master.TryGetValue(target, newList) Then
            newList = New List(Of SuboptionDependency)(10)
            master.Add(target, newList)
        End If

        Return newList
    End Function
#End Region 'Group Dependencies

#Region "Misc private stuff"
    Private Shared Function WriteEquation(fromTree As ITreeNode(Of Object)) As String
        Return DirectCast(fromTree.First, ExpressionNode)(Nothing).ToString
    End Function

    Private Shared ReadOnly Property IsSelected(subOpt As TechnologySuboption) As Boolean
        Get
            Return subOpt.IsSelected AndAlso subOpt.Option.IsSelected
        End Get
    End Property
#End Region 'Misc private stuff

#Region "Seeing how sensitive things are to specific vars"
    Private Sub StudyDependencySensitivities()
        Dim _sensitivityStuffPerDR As New DateRangeMap(Of SensitivityData)(_sos.NumTimeIntervals, True)

        For Each dr In _sos.EnumerateTimeframeRanges
            Dim expTree = _exprTrees(dr)
            Dim sensitivityData As New SensitivityData
            ' Only SOS-level options are studied; model-local options are not included.
            For Each opt In _sos.SelectedTechnologyOptions
                For Each subOpt In opt.Suboptions
                    sensitivityData.Add(ComputeSensitivityData(subOpt, expTree, dr))
                Next
            Next
            _sensitivityStuffPerDR.AddLastNoConflict(dr, sensitivityData, False)
        Next
    End Sub

    ''' <summary>
    ''' Computes the same triple as ComputeSODSensitivity for the whole period tree, plus one
    ''' triple per selected dependency applicable in inDR. If subOpt does not occur in the tree,
    ''' all three overall values equal the current one.
    ''' </summary>
    Private Function ComputeSensitivityData(subOpt As TechnologySuboption, overallTree As ExpressionTree, inDR As DateRange) As SuboptionSensitivity
        Dim rankStuff As New SuboptionSensitivity(subOpt)
        ' Replacements go into clones, so overallTree keeps giving the current probability.
        Dim subExpTree = DirectCast(overallTree.Clone, ExpressionTree)
        Dim replCount = ReplaceAllSuboptions(subExpTree, subOpt, True)
        Dim overallCurrent = overallTree.ComputeProbabilityOfTrue(inDR)
        If replCount = 0 Then
            rankStuff.OverallProbabilities = MakeTuple(overallCurrent, overallCurrent, overallCurrent)
        Else
            Dim overallTruePart = subExpTree.ComputeProbabilityOfTrue(inDR)
            Dim overallFalsePart = DirectCast(overallTree.Clone, ExpressionTree)
            ReplaceAllSuboptions(overallFalsePart, subOpt, False)
            rankStuff.OverallProbabilities = MakeTuple(overallCurrent, overallTruePart, overallFalsePart.ComputeProbabilityOfTrue(inDR))
        End If
        For Each nsod In _sos.NecessitationSuboptionDependencies
            If nsod.IsSelected AndAlso nsod.IsApplicable(inDR) Then
                Dim sodSensitivityInfo = ComputeSODSensitivity(nsod, subOpt, inDR)
                rankStuff(nsod) = sodSensitivityInfo
            End If
        Next
        For Each nsod In _sos.ObviationSuboptionDependencies
            If nsod.IsSelected AndAlso nsod.IsApplicable(inDR) Then
                Dim sodSensitivityInfo = ComputeSODSensitivity(nsod, subOpt, inDR)
                rankStuff(nsod) = sodSensitivityInfo
            End If
        Next
        For Each mdl In _sos.SelectedModels
            For Each nsod In mdl.NecessitationSuboptionDependencies
                If nsod.IsSelected AndAlso nsod.IsApplicable(inDR) Then
                    Dim sodSensitivityInfo = ComputeSODSensitivity(nsod, subOpt, inDR)
                    rankStuff(nsod) = sodSensitivityInfo
                End If
            Next
            For Each nsod In mdl.ObviationSuboptionDependencies
                If nsod.IsSelected AndAlso nsod.IsApplicable(inDR) Then
                    Dim sodSensitivityInfo = ComputeSODSensitivity(nsod, subOpt, inDR)
                    rankStuff(nsod) = sodSensitivityInfo
                End If
            Next
        Next

        Return rankStuff
    End Function

    ''' <summary>
    ''' Returns three probabilities for the dependency: as is, with subOpt forced True, and with
    ''' subOpt forced False. If subOpt does not occur, all three are the same value.
    ''' </summary>
    Private Function ComputeSODSensitivity(sod As SuboptionDependency, subOpt As TechnologySuboption, inDR As DateRange) As Tuple(Of Double, Double, Double)
        Dim tree As ExpressionNode = BuildSODTreeNode(sod)
        Dim sodProb As Double = tree.ComputeProbabilityOfTrue(inDR)
        ' Cloned before the True replacement, because ReplaceAllSuboptions edits tree in place
        ' and the False variant needs the untouched copy.
        Dim withFalse As ExpressionNode = DirectCast(tree.Clone, ExpressionNode)
        Dim replCount As Int32 = ReplaceAllSuboptions(tree, subOpt, True)
        Dim tempSODProb = tree.ComputeProbabilityOfTrue(inDR)
        If replCount > 0 Then
            ReplaceAllSuboptions(withFalse, subOpt, False)
            Return MakeTuple(sodProb, tempSODProb, withFalse.ComputeProbabilityOfTrue(inDR))
        End If

        Return MakeTuple(sodProb, tempSODProb, tempSODProb)
    End Function

    ''' <summary>
    ''' An And of the dependency's terms only, without the Not(target) of the period tree. That
    ''' equals the tree's Or evaluated with the target chosen, since Or(Not True, X) reduces to
    ''' X.
    ''' </summary>
    Private Function BuildSODTreeNode(sod As SuboptionDependency) As ExpressionNode
        Dim sodNode As AndNode = ExpressionTreeUtils.[And]()
        MakeTermNodes(sod, sodNode)
        Return sodNode
    End Function

    Private Function ComputeProbabilityOfTrueGivenTarget(sod As SuboptionDependency,
                                                         inDR As DateRange) As Double

        Dim tree = BuildSODTreeNode(sod)
        ComputeProbabilityOfTrueGivenTarget = tree.ComputeProbabilityOfTrue(inDR)
    End Function

    ''' <summary>
    ''' Multiplies the probabilities of every selected dependency applicable in inDR, treating
    ''' them as independent: 0.5 and 0.8 give 0.4. With none applicable the result stays 1.0.
    ''' </summary>
    Private Function ComputeProbabilityOfTrueGivenTargets(inDR As DateRange) As Double
        'See what our base sod probability is; If the necessitating variable is 100% true  -- like, a higher code or increment 2 is already baked in from the previous time period -- then 
        'the "necessitate suboption" is given 100% probability.
        ComputeProbabilityOfTrueGivenTargets = 1.0
        For Each nSOD In _sos.NecessitationSuboptionDependencies
            If nSOD.IsSelected AndAlso nSOD.IsApplicable(inDR) Then
                ComputeProbabilityOfTrueGivenTargets *= ComputeProbabilityOfTrueGivenTarget(nSOD, inDR)
            End If
        Next
        For Each oSOD In _sos.ObviationSuboptionDependencies
            If oSOD.IsSelected AndAlso oSOD.IsApplicable(inDR) Then
                ComputeProbabilityOfTrueGivenTargets *= ComputeProbabilityOfTrueGivenTarget(oSOD, inDR)
            End If
        Next
        For Each mdl In _sos.SelectedModels
            For Each nSOD In mdl.NecessitationSuboptionDependencies
                If nSOD.IsSelected AndAlso nSOD.IsApplicable(inDR) Then
                    ComputeProbabilityOfTrueGivenTargets *= ComputeProbabilityOfTrueGivenTarget(nSOD, inDR)
                End If
            Next
            For Each oSOD In mdl.ObviationSuboptionDependencies
                If oSOD.IsSelected AndAlso oSOD.IsApplicable(inDR) Then
                    ComputeProbabilityOfTrueGivenTargets *= ComputeProbabilityOfTrueGivenTarget(oSOD, inDR)
                End If
            Next
        Next
    End Function

#End Region 'Here we care about how sensitive the given probabilities are to the given technology suboption

#Region "Construction"
    Public Sub New(rSeed As UInt32, activeSOS As SystemOfSystems, dSpace As DesignSpace)
        _randomSeed = rSeed
        ' A seed of 0 gives a time-seeded Random, so runs do not repeat; any other seed
        ' repeats the same search. The seed's bits are reinterpreted as a signed value,
        ' so every UInt32 seed is accepted.
        _rng = If(_randomSeed = 0, New Random, New Random(BitConverter.ToInt32(BitConverter.GetBytes(_randomSeed), 0)))
        _sos = activeSOS
        _dSpace = dSpace

        ' The trees must exist before the sensitivity study, which reads _exprTrees.
        BuildInitialDependencyTrees()
        StudyDependencySensitivities()
    End Sub
#End Region 'Construction

#Region "Utility classes"
    Private Class SensitivityData
        Inherits KeyedCollection(Of TechnologySuboption, SuboptionSensitivity)

        Protected Overrides Function GetKeyForItem(item As SuboptionSensitivity) As TechnologySuboption
            Return item.Suboption
        End Function

        Public Sub New()
            ' Keyed by suboption. A threshold of 0 makes KeyedCollection build its lookup
            ' dictionary at the first Add, and adding the same suboption twice throws
            ' ArgumentException.
            MyBase.New(UniquelyIdentifiedComparer(Of TechnologySuboption).INSTANCE, 0)
        End Sub
    End Class

    ''' <summary>
    ''' Holds probability triples for one suboption (current, forced True, forced False), both
    ''' overall and per dependency. The indexer returns Nothing for a dependency with no entry.
    ''' </summary>
    Private Class SuboptionSensitivity
        Private _subOpt As TechnologySuboption
        Private _overall As Tuple(Of Double, Double, Double)
        Private _perSOD As Dictionary(Of SuboptionDependency, Tuple(Of Double, Double, Double))

        Public Property Suboption As TechnologySuboption
            Get
                Return _subOpt
            End Get
            Set(value As TechnologySuboption)
                _subOpt = value
            End Set
        End Property

        Public Property OverallProbabilities As Tuple(Of Double, Double, Double)
            Get
                Return _overall
            End Get
            Set(value As Tuple(Of Double, Double, Double))
                _overall = value
            End Set
        End Property

        Default Public Property Probabilities(forSod As SuboptionDependency) As Tuple(Of Double, Double, Double)
            Get
                Dim retVal As Tuple(Of Double, Double, Double) = Nothing
                _perSOD.TryGetValue(forSod, retVal)
                Return retVal
            End Get
            Set(value As Tuple(Of Double, Double, Double))
                _perSOD(forSod) = value
            End Set
        End Property

        Public Sub New(subOpt As TechnologySuboption)
            _subOpt = subOpt
            _overall = New Tuple(Of Double, Double, Double)(0.0, 0.0, 0.0)
            _perSOD = New UIDDictionary(Of SuboptionDependency, Tuple(Of Double, Double, Double))(64)
        End Sub
    End Class

    Private Class SuboptionFinderPred
        Private _subOpt As TechnologySuboption
        Public Function Test(expNode As ExpressionNode) As Boolean
            Dim opCheck = TryCast(expNode, OperandNode)
            If opCheck Is Nothing Then Return False
            ' Matches by reference. Nodes other than OperandNode never match.
            Return (opCheck.Suboption Is _subOpt)
        End Function

        Public Sub New(toFind As TechnologySuboption)
            _subOpt = toFind
        End Sub
    End Class

    Private Class HashSetComparer
        Implements IEqualityComparer(Of HashSet(Of SuboptionDependency))

        Public Overloads Function Equals(x As HashSet(Of SuboptionDependency), y As HashSet(Of SuboptionDependency)) As Boolean Implements IEqualityComparer(Of HashSet(Of SuboptionDependency)).Equals
            Return ItemHashSetEquality(x, y)
        End Function

        Public Overloads Function GetHashCode(obj As HashSet(Of SuboptionDependency)) As Integer Implements IEqualityComparer(Of HashSet(Of SuboptionDependency)).GetHashCode
            Return obj.GetHashCode
        End Function

        ''' <summary>
        ''' Compares members regardless of order. Two Nothing sets are equal and a single
        ''' Nothing is not. Sets of different size fail before any lookup.
        ''' </summary>
        Public Shared Function ItemHashSetEquality(Of T)(d1 As HashSet(Of T), d2 As HashSet(Of T)) As Boolean
            If d1 Is d2 Then Return True
            If d1 Is Nothing Then
                If Not d2 Is Nothing Then Return False
            ElseIf d2 Is Nothing Then
                Return False
            End If

            If Not d1.Count = d2.Count Then Return False
            If d1.Count = 0 Then Return True

            For Each key In d1
                If Not d2.Contains(key) Then Return False
            Next

            Return True
        End Function
    End Class
#End Region 'Utility classes
End Class
