Imports Common
Imports Common.Logging

' ***********************************************************************************************
''' <summary>
''' Contains methods to assist in using ProOpta for top-level simulations (i.e. not necessarily
''' opimization).
''' </summary>
''' <remarks>
''' These methods facilitate the creation of data structures via which results of the top-level
''' simulation can be passed to the <see cref="IReliabilityEvaluator"/> interface.  They serve
''' to support classes outside ProOpta and therefore aren't used internally to Opta.
''' </remarks>
Public Class ProOptaHelper

  ' *********************************************************************************************
  ''' <summary>
  ''' This delegate type serves to define the method that should be used to evaluate the cut sets
  ''' </summary>
  ''' <param name="solver">
  ''' The solver that was initialized with the appropriate model and cut sets and has been compiled
  ''' (which must have occured before calling the delegate).
  ''' </param>
  ''' <param name="fmID">
  ''' The ID of the failure mode for which the criterion value is to be evaluated.
  ''' </param>
  ''' <param name="errNo">
  ''' The error number that was encountered or zero if none.
  ''' </param>
  ''' <param name="errMsg">
  ''' If errNo is non-zero, the message that was generated.  Otherwise, an empty string.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to SYSTEM for the given FAILURE MODE.
  ''' </returns>
  Private Delegate Function SolverFMContribFunc(solver As FaultTreeSolver.FaultTreeSolver,
                                                fmID As String,
                                                ByRef errNo As Short,
                                                ByRef errMsg As String) As Single

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns a dictionary whose keys are <see cref="IEquationTerm"/>s and values are
  ''' the percent contributions to system for <i>unavailability</i> that each term makes.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A dictionary whose keys are terms in the cut set set and whose values are the
  ''' percent contribution to system for unavailability that they contribute.
  ''' </returns>
  Public Shared Function ComputeUnavailabilityContributions(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                          Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                          Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                            Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                            Optional atDate As Date = Nothing,
                                                            Optional errLog As Log = Nothing) _
  As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)

    ' The three list-returning criteria share ComputeContributions and differ only in the solver
    ' wrapper passed in. A new criterion needs only another wrapper with the SolverFMContribFunc
    ' signature.
    Return ComputeContributions(trueCS,
                                forUpgrades,
                                AddressOf RepFMContribToSysUnAvail,
                                atDate,
                                errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns the percent contribution to system for <i>unavailability</i> the
  ''' given term.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forTerm">
  ''' The term for which the percent contribution is to be computed.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for unavailability of the given term.
  ''' </returns>
  Public Shared Function ComputeUnavailabilityContribution(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                         Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                         Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                           forTerm As IEquationTerm,
                                                           Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                           Optional atDate As Date = Nothing,
                                                           Optional errLog As Log = Nothing) _
  As Double

    ' Returns 0.0 when the term is absent from the cut sets and also when compiling or solving
    ' fails. A zero here does not by itself show that the term contributes nothing.
    Return ComputeContribution(trueCS,
                               forTerm,
                               forUpgrades,
                               AddressOf RepFMContribToSysUnAvail,
                               atDate,
                               errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns a dictionary whose keys are <see cref="IEquationTerm"/>s and values are
  ''' the percent contributions to system for <i>downtime</i> that each term makes.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A dictionary whose keys are terms in the cut set set and whose values are the
  ''' percent contribution to system for downtime that they contribute.
  ''' </returns>
  Public Shared Function ComputeDowntimeContributions(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                    Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                    Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                      Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                      Optional atDate As Date = Nothing,
                                                      Optional errLog As Log = Nothing) _
  As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)

    ' Same path as the unavailability list; only the downtime wrapper differs.
    Return ComputeContributions(trueCS,
                                forUpgrades,
                                AddressOf RepFMContribToSysDT,
                                atDate,
                                errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns the percent contribution to system for <i>downtime</i> the
  ''' given term.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forTerm">
  ''' The term for which the percent contribution is to be computed.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for downtime of the given term.
  ''' </returns>
  Public Shared Function ComputeDowntimeContribution(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                   Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                   Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                     forTerm As IEquationTerm,
                                                     Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                     Optional atDate As Date = Nothing,
                                                     Optional errLog As Log = Nothing) _
  As Double

    ' Same 0.0 rule for absence and for solver errors as the other single-term variants.
    Return ComputeContribution(trueCS,
                               forTerm,
                               forUpgrades,
                               AddressOf RepFMContribToSysDT,
                               atDate,
                               errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns a dictionary whose keys are <see cref="IEquationTerm"/>s and values are
  ''' the percent contributions to system for <i>failure rate</i> that each term makes.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A dictionary whose keys are terms in the cut set set and whose values are the
  ''' percent contribution to system for failure rate that they contribute.
  ''' </returns>
  Public Shared Function ComputeFailureRateContributions(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                       Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                       Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                         Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                         Optional atDate As Date = Nothing,
                                                         Optional errLog As Log = Nothing) _
  As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)

    ' A solver error gives Nothing rather than a dictionary. An empty dictionary means all three
    ' cut set lists were empty.
    Return ComputeContributions(trueCS,
                                forUpgrades,
                                AddressOf RepFMContribToSysRate,
                                atDate,
                                errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes and returns the percent contribution to system for <i>failure rate</i> the
  ''' given term.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forTerm">
  ''' The term for which the percent contribution is to be computed.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/> .
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for failure rate of the given term.
  ''' </returns>
  Public Shared Function ComputeFailureRateContribution(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                      Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                      Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                        forTerm As IEquationTerm,
                                                        Optional forUpgrades As SOSUpgradeConfiguration = Nothing,
                                                        Optional atDate As Date = Nothing,
                                                        Optional errLog As Log = Nothing) _
  As Double

    ' Same 0.0 rule for absence and for solver errors as the other single-term variants.
    Return ComputeContribution(trueCS,
                               forTerm,
                               forUpgrades,
                               AddressOf RepFMContribToSysRate,
                               atDate,
                               errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Initializes and returns a pair consisting of a solver and a dictionary whose keys are
  ''' <see cref="TermBase"/>s and values the number of instances of that term in the PE model.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A collection of true cut sets in the form expected for the <see cref="FaultTreeSolver.CutSets"/> 
  ''' and <see cref="SySeries.Model"/> constructors.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A pair containing a FaultTreeSolver (first) and the term/count dictionary (second).
  ''' The solver has been initialized with the cut sets and models but not compiled.
  ''' </returns>
  Public Shared Function InitializeSolver(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                     Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                     Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                   Optional atDate As Date = Nothing,
                                   Optional errLog As Log = Nothing) _
  As Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))

    ' Nothing for the upgrade scenario, so the model is built for the baseline.
    Return InitializeSolver(trueCS, Nothing, atDate, errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Initializes and returns a pair consisting of a solver and a dictionary whose keys are
  ''' <see cref="TermBase"/>s and values the number of instances of that term in the PE model.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A collection of true cut sets in the form expected for the <see cref="FaultTreeSolver.CutSets"/> 
  ''' and <see cref="SySeries.Model"/> constructors.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The SOS upgrades for which the model will be defined.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A pair containing a FaultTreeSolver (first) and the term/count dictionary (second).
  ''' The solver has been initialized with the cut sets and models but not compiled.
  ''' </returns>
  Public Shared Function InitializeSolver(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                            Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                            Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                          forUpgrades As SOSUpgradeConfiguration,
                                          Optional atDate As Date = Nothing,
                                          Optional errLog As Log = Nothing) _
  As Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))

    ' Called before the log is passed to the builders below.
    ValidateLog(errLog)

    ' This is what eventually must be returned
    Dim returnVal As Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))

    ' Cut sets are made first so that 'used' holds the simple and parallel instance counts,
    ' which the M-of-N tree numbering continues from.
    Dim used As New Databinding.UIDDictionary(Of IEquationTerm, Integer)(500)
    Dim cutSetCol = MakeCutsets(trueCS, used, errLog)

    ' Initialize the solver - should always succeed
    Dim solver As New FaultTreeSolver.FaultTreeSolver() With {.FTree = MakeFaultTree(trueCS.Third, used, errLog)}
    ' The fault tree assigned just above is built from the M-of-N sets (Third) only. Simple and
    ' parallel sets reach the solver through MakeCutsets.
    Dim modelAndCount = MakePrimaryElementModel(trueCS, forUpgrades, atDate, errLog)
    ' The term counts returned come from this same call. The instance numbers later used to look
    ' up contributions therefore follow the model's cumulative numbering.
    solver.PEModel = modelAndCount.First
    ' Assigned last, and the solver is left uncompiled. Callers must run CompileCutsets before
    ' querying contributions.
    solver.CutSetCollection = cutSetCol

    ' Now create the dictionary of terms
    Dim termCount = modelAndCount.Second

    ' First is the solver; Second holds each term's total instance count across all three cut
    ' set lists.
    returnVal = New Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))(solver, termCount)

    Return returnVal

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates and returns a fault tree suitable for analyzing contributions to the 
  ''' default (i.e. system) basic event from 'ofMeas'.
  ''' </summary>
  ''' <param name="mOfNCS">
  ''' A collection of M-of-N cut sets.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to be used to record errors if any occur.  Defaults to <see cref="Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' The fault tree object suitable for use in a <see cref="FaultTreeSolver.FaultTreeSolver.FTree"/>
  ''' property or Nothing if an error occured creating the fault tree.
  ''' </returns>
  Public Shared Function MakeFaultTree(mOfNCS As Common.Collections.IReadOnlyCollection(Of MofNCutset),
                                       Optional errLog As Log = Nothing) _
  As SyFTC.FaultTree

    Return MakeFaultTree(mOfNCS, New Databinding.UIDDictionary(Of IEquationTerm, Integer)(500), errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' As MakeFaultTree above, numbering each term's instances on from its count in 'used', which
  ''' is updated as the M-of-N sets are walked.
  ''' </summary>
  Private Shared Function MakeFaultTree(mOfNCS As Common.Collections.IReadOnlyCollection(Of MofNCutset),
                                        used As Databinding.UIDDictionary(Of IEquationTerm, Integer),
                                        errLog As Log) _
  As SyFTC.FaultTree

    ValidateLog(errLog)

    ' If no set has both M and N above zero, this object is returned with no TreeNodes
    ' assigned. Otherwise only the usable sets get a node.
    Dim returnVal As New SyFTC.FaultTree() With {.Repairable = True, .Utilization = 1.0!}

    ' If the number of cut sets is zero, there's nothing to analyze
    If Not HasUsableMofNCutsets(mOfNCS) _
    Then Return returnVal

    ' OK - make a tree
    ' The AND node
    returnVal.TreeNodes = New SyFTC.TNodes()

    ' One cutset node per usable M-of-N set, with the set's StringID upper-cased as both ID and key.
    ' MakeMofNCutset puts the same upper-cased ID into SpecialListID, so the two must stay in
    ' step for the solver to tie them together.
    For Each cs In mOfNCS
      ' RoN carries the set's M.
      Dim cutND As New SyFTC.TNode() With {.EventType = SyFTC.TNode.eEventType.cutset,
                                           .ID = cs.StringID.ToUpper(),
                                           .RoN = cs.M,
                                           .Children = New SyFTC.Children()}

      ' Each term adds one child per instance. A term with count 3 adds three children, numbered
      ' on from the term's earlier instances.
      For Each term In cs.Terms
        Dim instanceCount As Integer = cs(term)
        ' Numbering continues the running totals in 'used', as MakePrimaryElementModel does.
        Dim instNum = 0
        If used.ContainsKey(term) Then instNum = used(term)
        used(term) = instNum + instanceCount
        For instanceNum As Integer = instNum + 1 To instNum + instanceCount
          Dim child As New SyFTC.Child() With {.ID = MakeElementID(term, instanceNum)}
          ' The child ID is also its key. Distinct term and instance pairs give distinct keys
          ' within one node.
          cutND.Children.Add(child, child.ID, -1, -1)
        Next
      Next

      ' Add usable cut sets to our tree; the others only advance the counts.
      If IsUsableMofNCutset(cs) _
      Then returnVal.TreeNodes.Add(cutND, cutND.ID)
    Next

    Return returnVal

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates and returns a primary element model that consists of 'cutsets'.
  ''' </summary>
  ''' <param name="cutsets">
  ''' The set of cut sets as would be returned from a call to 
  ''' 'ReliabilityMeasure.GetTrueCutSets' that are to be used for
  ''' calculating contributions.
  ''' </param>
  ''' <param name="forConfig">
  ''' The upgrade scenario (may be null for baseline).
  ''' </param>
  ''' <param name="atDate">
  ''' The date to be used in the evaluation of the model - defaults to <see cref="DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors if any occur.  Defaults to Log.Instance.
  ''' </param>
  ''' <returns>
  ''' A pair whose first element is the primary element model and whose second element is a dictionary
  ''' whose keys are terms (i.e. objects referred to by the equations) and whose values are the number
  ''' of instances of that term in the model.
  ''' </returns>
  ''' <remarks>
  ''' A term appearing in the model can be either an event (in negative form) or be unavailable (in 
  ''' positive form).  The instances of a given term are numbered from 1 to N and the name used in
  ''' the primary element model for that term is a concatenation of the term's GUID and the instance number.
  ''' Since cut set entries are either name/instance/connector triples or a 'special' (i.e. mofN cut set)
  ''' ID, the cut set entries that refer to elements can be transformed to the element name by appending
  ''' the instance number to the cut set entry (the connector should be "*").
  ''' <para>
  ''' This method doesn't consider repetition counts for cut sets since in the discussion above, repeated
  ''' instances of an element are already accounted for in the instance number.
  ''' </para>
  ''' </remarks>
  Public Shared Function MakePrimaryElementModel(cutsets As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                   Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                   Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                                 Optional forConfig As SOSUpgradeConfiguration = Nothing,
                                                 Optional atDate As Date = Nothing,
                                                 Optional errLog As Log = Nothing) _
  As Util.Pair(Of SySeries.Model, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))

    ValidateLog(errLog)

    ' Get each of the terms in the critsets os that we can build the model
    Dim termCount As New Databinding.UIDDictionary(Of IEquationTerm, Integer)(500)
    ' LoadFailureModes loads failure mode records for every counted instance into this model.
    Dim returnVal As New SySeries.Model()

    ' The lists are walked in a fixed order: simple, parallel, then M-of-N. A term's instance
    ' numbers run on from one occurrence to the next, so reordering these loops renumbers the
    ' elements.
    For Each scs In cutsets.First
      Dim term As IEquationTerm = scs.Term
      ' Sets with no term are skipped and counted nowhere.
      If term Is Nothing Then Continue For
      Dim instanceCount As Integer = scs.TermCount

      ' How many instances have already been accounted for?
      Dim instNum = 0

      ' Keep track of how many instances we have of this term
      If termCount.ContainsKey(term) Then
        ' instNum is read before the total grows, so it is the last number already used. For
        ' example, a term with count 2 in a simple set and count 3 in a parallel set loads
        ' instances 1-2 (start 1), then 3-5 (start 3), and ends with termCount 5.
        instNum = termCount(term)
        termCount(term) += instanceCount
      Else
        ' First sighting: instNum stays 0, so numbering starts at 1.
        termCount(term) = instanceCount
      End If

      ' Load all failure modes for this term onto the primary element model
      LoadFailureModes(term, instanceCount, instNum + 1, returnVal, forConfig, atDate)

    Next

    ' Parallel-set terms are numbered against the same running totals as the simple sets.
    For Each pcs In cutsets.Second
      For Each term In pcs.Terms
        ' Nothing entries are skipped and leave the counts unchanged.
        If term Is Nothing Then Continue For
        ' The term's multiplicity within this set.
        Dim instanceCount As Integer = pcs(term)

        ' How many instances have already been accounted for?
        Dim instNum = 0

        ' Keep track of how many instances we have of this term
        If termCount.ContainsKey(term) Then
          instNum = termCount(term)
          termCount(term) += instanceCount
        Else
          termCount(term) = instanceCount
        End If

        ' Load all failure modes for this term onto the primary element model
        LoadFailureModes(term, instanceCount, instNum + 1, returnVal, forConfig, atDate)
      Next
    Next

    ' M-of-N terms are numbered last, after every simple and parallel occurrence.
    For Each mcs In cutsets.Third
      For Each term In mcs.Terms
        ' Nothing entries are skipped and leave the counts unchanged.
        If term Is Nothing Then Continue For
        Dim instanceCount As Integer = mcs(term)

        ' How many instances have already been accounted for?
        Dim instNum = 0

        ' Keep track of how many instances we have of this term
        If termCount.ContainsKey(term) Then
          instNum = termCount(term)
          termCount(term) += instanceCount
        Else
          termCount(term) = instanceCount
        End If

        ' Load all failure modes for this term onto the primary element model
        LoadFailureModes(term, instanceCount, instNum + 1, returnVal, forConfig, atDate)
      Next
    Next

    ' Return our result
    Return New Util.Pair(Of SySeries.Model, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer))(returnVal, termCount)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Loads 'into' with primary element records for the failure modes of 'term'.
  ''' </summary>
  ''' <param name="forTerm">
  ''' The term for which failure modes are to be loaded.
  ''' </param>
  ''' <param name="mult">
  ''' The multiplicity of 'forTerm' in the basic event.
  ''' </param>
  ''' <param name="start">
  ''' The instance number of this occurance of 'forTerm'.
  ''' </param>
  ''' <param name="into">
  ''' The model to be loaded.
  ''' </param>
  ''' <param name="forConfig">
  ''' The upgrade scenario to consider or null for the baseline.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to be used in the evaluation of the model - defaults to <see cref="DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  Public Shared Sub LoadFailureModes(forTerm As IEquationTerm,
                                     mult As Integer,
                                     start As Integer,
                                     into As SySeries.Model,
                                     Optional forConfig As SOSUpgradeConfiguration = Nothing,
                                     Optional atDate As Date = Nothing)

  End Sub

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates and returns a collection of cut sets that can be used in a 'FaultTreeSolver.CutSetCollection'
  ''' property from a collection of 'cutsets'.
  ''' </summary>
  ''' <param name="trueCS">
  ''' The set of cut sets to be used to fill the model.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors if any occur.  Defaults to Log.Instance.
  ''' </param>
  ''' <returns>
  ''' The collection of cut sets ready to be assigned to a <see cref="FaultTreeSolver.FaultTreeSolver"/>'s
  ''' CutSetCollection property.
  ''' </returns>
  Public Shared Function MakeCutsets(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                     Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                     Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                     Optional errLog As Log = Nothing) _
  As FaultTreeSolver.CutSets

    Return MakeCutsets(trueCS, New Databinding.UIDDictionary(Of IEquationTerm, Integer)(500), errLog)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' As MakeCutsets above, recording in 'used' the instance count of each term in the simple and
  ''' parallel sets.
  ''' </summary>
  Private Shared Function MakeCutsets(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                      Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                      Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                      used As Databinding.UIDDictionary(Of IEquationTerm, Integer),
                                      errLog As Log) _
  As FaultTreeSolver.CutSets

    Dim returnVal As New FaultTreeSolver.CutSets()

    ' Each simple set adds one single-element cut set per instance of its term.
    For Each scs In trueCS.First
      LoadCutsets(scs, returnVal, used)
    Next

    ' Each parallel set with at least one instance adds one cut set holding every instance of
    ' every term.
    For Each pcs In trueCS.Second
      LoadCutsets(pcs, returnVal, used)
    Next

    ' All usable M-of-N sets are folded into one designator that refers to the tree nodes by ID.
    ' When none is usable it is Nothing and nothing is added.
    Dim fmDesignator = MakeMofNCutset(trueCS.Third)
    If fmDesignator IsNot Nothing Then
      returnVal.Add(fmDesignator, "")
    End If

    Return returnVal

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Loads 'into' with an element designation that becomes an element for the cut set 'forCS'.
  ''' </summary>
  ''' <param name="forCS">
  ''' A cut set describing possible failures.
  ''' </param>
  ''' <param name="into">
  ''' The collection that will ultimately be used to define cutsets.
  ''' </param>
  Public Shared Sub LoadCutsets(forCS As SimpleCutset, into As FaultTreeSolver.CutSets)

    LoadCutsets(forCS, into, New Databinding.UIDDictionary(Of IEquationTerm, Integer)(1))

  End Sub

  ' *********************************************************************************************
  ''' <summary>
  ''' As LoadCutsets above, numbering the term's instances on from its count in 'used', which is
  ''' then updated.
  ''' </summary>
  Private Shared Sub LoadCutsets(forCS As SimpleCutset, into As FaultTreeSolver.CutSets,
                                 used As Databinding.UIDDictionary(Of IEquationTerm, Integer))

    ' A simple set without a term adds nothing.
    If forCS.Term Is Nothing Then Return
    Dim instanceCount As Integer = forCS.TermCount
    Dim instNum = 0
    If used.ContainsKey(forCS.Term) Then instNum = used(forCS.Term)
    used(forCS.Term) = instNum + instanceCount

    ' Write records for each instance
    For instanceNum As Integer = instNum + 1 To instNum + instanceCount
      ' Make an element name for the instance and add a connector for basic event
      Dim de As New FaultTreeSolver.CutSet()
      ' Only slot 1 is used, so each instance is its own cut set. A term with count 3 gives
      ' three separate one-element cut sets, numbered on from the term's earlier instances.
      de.FailModeID(1S) = MakeElementID(forCS.Term, instanceNum)
      into.Add(de, "")
    Next

  End Sub

  ' *********************************************************************************************
  ''' <summary>
  ''' Loads 'into' with an element designation that becomes an element for the cut set 'forCS'.
  ''' </summary>
  ''' <param name="forCS">
  ''' A cut set describing possible failures.
  ''' </param>
  ''' <param name="into">
  ''' The collection that will ultimately be used to define cutsets.
  ''' </param>
  Public Shared Sub LoadCutsets(forCS As ParallelCutset, into As FaultTreeSolver.CutSets)

    LoadCutsets(forCS, into, New Databinding.UIDDictionary(Of IEquationTerm, Integer)(1))

  End Sub

  ' *********************************************************************************************
  ''' <summary>
  ''' As LoadCutsets above, numbering each term's instances on from its count in 'used', which is
  ''' then updated.
  ''' </summary>
  Private Shared Sub LoadCutsets(forCS As ParallelCutset, into As FaultTreeSolver.CutSets,
                                 used As Databinding.UIDDictionary(Of IEquationTerm, Integer))

    ' A set with no terms adds nothing.
    If forCS.Terms.Count = 0 Then Return

    Dim cs As New FaultTreeSolver.CutSet()
    ' Slots are 1-based and Short. The increment after filling slot 32767 throws
    ' OverflowException, so a set with 32767 or more entries fails.
    Dim idNum As Short = 1
    ' Terms with multiplicity zero or less fill no slot. A set made only of such terms is not
    ' added.
    Dim added = False

    For Each T In forCS.Terms

      ' Get the term's multiplicity
      Dim termCount As Integer = forCS(T)
      Dim instNum = 0
      If used.ContainsKey(T) Then instNum = used(T)
      used(T) = instNum + termCount

      ' Write records for each instance of the term
      For instanceNum As Integer = instNum + 1 To instNum + termCount
        added = True
        ' For example, with no earlier instances, term A with multiplicity 2 and term B with 1
        ' fill slots 1, 2 and 3 as A instance 1, A instance 2 and B instance 1.
        cs.FailModeID(idNum) = MakeElementID(T, instanceNum)
        idNum += 1S
      Next
    Next

    If added _
    Then into.Add(cs, "")

  End Sub

  ' *********************************************************************************************
  ''' <summary>
  ''' Places in the returned cutset designation for mofn cutsets fromCS. Nothing if either no cut
  ''' sets are of interest or the lists are empty.
  ''' </summary>
  ''' <param name="fromCS">
  ''' The list of cut sets to be used to create the cut set designation to be returned.
  ''' </param>
  ''' <returns>
  ''' The cutset object or Nothing if fromCS is empty.
  ''' </returns>
  Public Shared Function MakeMofNCutset(fromCS As Common.Collections.IReadOnlyCollection(Of MofNCutset)) As FaultTreeSolver.CutSet

    Dim returnVal As New FaultTreeSolver.CutSet()
    ' Same 1-based Short slot numbering as the parallel case, here in SpecialListID.
    Dim idNum As Short = 1
    Dim added = False

    ' Now cycle through the mofn sets and add them to the mix.
    For Each mofn In fromCS
      ' Sets with M or N not above zero are skipped one at a time.
      If Not IsUsableMofNCutset(mofn) Then Continue For
      added = True
      ' Upper-cased so it matches the node ID that MakeFaultTree gives the same set.
      Dim cutsetID As String = mofn.StringID.ToUpper()
      returnVal.SpecialListID(idNum) = cutsetID
      idNum += 1S
    Next

    ' Nothing when no set was usable, including an empty collection.
    Return If(added, returnVal, Nothing)

  End Function

#Region "Program logic"

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates and returns the ID that should be used for an instance of a term in the primary element model.
  ''' </summary>
  ''' <param name="term">
  ''' The term for which an ID is to be created.
  ''' </param>
  ''' <param name="instanceNum">
  ''' The number designating which instance of term is of interest.
  ''' </param>
  ''' <returns>
  ''' The ID of instance 'instanceNum' of 'term'.
  ''' </returns>
  Public Shared Function MakeElementID(term As IEquationTerm, instanceNum As Integer) As String

    ' Model elements, tree children, cut set entries and contribution lookups all take their
    ' names from here, so any format change affects all of them at once. For example, instance 2
    ' of a term gives the term's upper-case GUID followed by ": Instance 2".
    Return term.GUID.ToString().ToUpper() & ": Instance " & instanceNum

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns true if 'termID' is an instance ID of 'ofTerm'.
  ''' </summary>
  ''' <param name="termID">
  ''' A string that may or may not be an ID of an instance of 'ofTerm'.
  ''' </param>
  ''' <param name="ofTerm">
  ''' The term to be tested.
  ''' </param>
  ''' <returns>
  ''' True if 'termID' is an ID of an instance of 'ofTerm'.
  ''' </returns>
  Public Shared Function IsATermID(termID As String, ofTerm As IEquationTerm) As Boolean

    ' This is a prefix test on the GUID alone, so it matches every instance of the term. Nothing
    ' for either argument throws NullReferenceException.
    Return termID.StartsWith(ofTerm.GUID.ToString().ToUpper())

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes the contributions on the terms of 'trueCS' for the criterion implemented via
  ''' 'contribFunc'.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="contribFunc">
  ''' The function to be used to compute the contributions to the results.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' A dictionary whose keys are terms in the cut set set and whose values are the
  ''' percent contribution to system that they contribute for the criterion implemented by
  ''' 'contribFunc'
  ''' </returns>
  Private Shared Function ComputeContributions(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                                Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                                Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                               forUpgrades As SOSUpgradeConfiguration,
                                               contribFunc As SolverFMContribFunc,
                                               Optional atDate As Date = Nothing,
                                               Optional errLog As Log = Nothing) _
  As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)

    ' If we don't have any cut sets references to the first thing we're trying to solve, then there's
    ' nothing to solve.
    If trueCS.First.Count = 0 _
    AndAlso trueCS.Second.Count = 0 _
    AndAlso trueCS.Third.Count = 0 _
    Then Return New Common.Collections.Dictionary(Of IEquationTerm, Double)()

    ' Load the primary element model
    Dim errMsg = String.Empty
    ' errNo and errMsg are shared by the compile step and every contribution call.
    Dim errNo As Short = 0

    ' Make the solver
    ValidateLog(errLog)
    Dim solverTermPair As Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer)) = InitializeSolver(trueCS, forUpgrades, atDate, errLog)
    ' The solver is built fresh on each call and dropped on return; nothing is cached.
    Dim solver As FaultTreeSolver.FaultTreeSolver = solverTermPair.First

    ' Compile the logic
    errNo = solver.CompileCutsets(0S, errMsg)
    ' A compile failure is logged and gives Nothing instead of a dictionary.
    If errNo <> 0 Then
      If errLog IsNot Nothing _
      Then errLog.AddEntry(LogCategories.Error, errMsg, Nothing)
      Return Nothing
    End If

    ' Now build the dictionary of term costs.
    Dim returnVal = New Databinding.UIDDictionary(Of IEquationTerm, Double)(solverTermPair.Second.Count)

    ' Each term's instances run from 1 to its total count, matching the model's cumulative
    ' numbering. Their contributions are summed, so instances reporting 12.5 and 7.5 give 20 for
    ' the term.
    For Each termPair In solverTermPair.Second

      ' Get the total contribution for all instances of the term.
      Dim total As Double = 0.0

      ' Get the number of times the term appears in the cut set
      Dim count As Integer = termPair.Value

      ' Cycle through all instances
      For instance = 1 To count

        ' Compute the ID for the element corresponding to the instance
        Dim ID As String = MakeElementID(termPair.Key, instance)

        ' Use the contribution function to compute the contribution
        Dim c = contribFunc(solver, ID, errNo, errMsg)
        ' The first failing instance aborts everything: the partial dictionary is dropped and
        ' Nothing is returned.
        If errNo <> 0 Then
          If errLog IsNot Nothing _
          Then errLog.AddEntry(LogCategories.Error, errMsg, Nothing)
          Return Nothing
        End If

        ' Add it in to our total
        total += c

      Next

      ' Store the contribution to the initial effect for the term
      returnVal.Add(termPair.Key, total)
    Next

    ' The keys are exactly the non-null terms seen in the cut sets, each once.
    Return returnVal

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Computes the contribution of 'forTerm' on 'trueCS' using the criterion implemented in 'contribFunc'
  ''' under 'forUpgrades'.
  ''' </summary>
  ''' <param name="trueCS">
  ''' A set of cut sets in which <see cref="IEquationTerm"/>s are represented either in positive
  ''' or negative form.  These cut sets represent the logic of a reliability measure - typically
  ''' as returned by a call to '<see cref="IReliabilityMeasureImpl.GetTrueCutSets"/>'.
  ''' </param>
  ''' <param name="forTerm">
  ''' The term for which the percent contribution is to be computed.
  ''' </param>
  ''' <param name="forUpgrades">
  ''' The upgrade scenario to be considered or null for the baseline.
  ''' </param>
  ''' <param name="contribFunc">
  ''' The function to be used to compute the contributions to the results.
  ''' </param>
  ''' <param name="atDate">
  ''' The date to consider - defaults to <see cref="Common.DEFAULT_TIMELINE_DATE"/>.
  ''' </param>
  ''' <param name="errLog">
  ''' The log to use to record errors - defaults to <see cref="Common.Log.Instance"/>.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system of 'forTerm' for the criterion implemented by
  ''' 'contribFunc' on 'trueCS'.
  ''' </returns>
  Private Shared Function ComputeContribution(trueCS As Common.Tuples.Tuple(Of Common.Collections.IReadOnlyCollection(Of SimpleCutset),
                                                                               Common.Collections.IReadOnlyCollection(Of ParallelCutset),
                                                                               Common.Collections.IReadOnlyCollection(Of MofNCutset)),
                                              forTerm As IEquationTerm,
                                              forUpgrades As SOSUpgradeConfiguration,
                                              contribFunc As SolverFMContribFunc,
                                              Optional atDate As Date = Nothing,
                                              Optional errLog As Log = Nothing) _
  As Double

    ' If we don't have any cut sets references to the first thing we're trying to solve, then there's
    ' nothing to solve.
    If trueCS.First.Count = 0 _
    AndAlso trueCS.Second.Count = 0 _
    AndAlso trueCS.Third.Count = 0 _
    Then Return 0.0

    ' Load the primary element model
    Dim errMsg = String.Empty
    Dim errNo As Short = 0

    ' Make the solver
    ValidateLog(errLog)
    Dim solverTermPair As Util.Pair(Of FaultTreeSolver.FaultTreeSolver, Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Integer)) = InitializeSolver(trueCS, forUpgrades, atDate, errLog)
    Dim solver As FaultTreeSolver.FaultTreeSolver = solverTermPair.First

    ' Compile the logic
    errNo = solver.CompileCutsets(0S, errMsg)
    ' A compile failure returns 0.0, the same value as a real zero contribution.
    If errNo <> 0 Then
      If errLog IsNot Nothing _
      Then errLog.AddEntry(LogCategories.Error, errMsg, Nothing)
      Return 0.0
    End If

    ' Get the number of times the term appears in the cut set
    Dim count As Integer = 0
    ' A term in no cut set gives 0.0 without the solver being queried.
    If Not solverTermPair.Second.TryGetValue(forTerm, count) Then
      Return 0.0
    End If

    ' Get the total contribution for all instances of the term.
    Dim total As Double = 0.0

    ' Cycle through all instances
    For instance = 1 To count

      ' Compute the ID for the element corresponding to the instance
      Dim ID As String = MakeElementID(forTerm, instance)

      ' Use the contribution function to compute the contribution
      Dim c = contribFunc(solver, ID, errNo, errMsg)
      ' The first failing instance ends the sum and returns 0.0, dropping anything already
      ' added.
      If errNo <> 0 Then
        If errLog IsNot Nothing _
        Then errLog.AddEntry(LogCategories.Error, errMsg, Nothing)
        Return 0.0
      End If

      ' Add it in to our total
      total += c

    Next

    ' Store the contribution to the initial effect for the term
    Return total

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns the percent contribution to system from the given <see cref="FaultTreeSolver.FaultTreeSolver"/>
  ''' for the given failure mode unavailability.
  ''' </summary>
  ''' <param name="solver">
  ''' The solver on which to evaluate the cutsets for CS.
  ''' </param>
  ''' <param name="fmID">
  ''' The ID of the failure mode for which the criterion value is to be evaluated.
  ''' </param>
  ''' <param name="errNo">
  ''' The error number that was encountered or zero if none.
  ''' </param>
  ''' <param name="errMsg">
  ''' If errNo is non-zero, the message that was generated.  Otherwise, an empty string.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for failure mode ID
  ''' </returns>
  Private Shared Function RepFMContribToSysUnAvail(solver As FaultTreeSolver.FaultTreeSolver,
                                                   fmID As String,
                                                   ByRef errNo As Short,
                                                   ByRef errMsg As String) As Single

    ' Adapts the solver's instance method to SolverFMContribFunc so the criterion can be passed
    ' as a parameter. errNo and errMsg pass straight through ByRef.
    Return solver.RepFMContribToSysUnAvail(fmID, errNo, errMsg)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns the percent contribution to system from the given <see cref="FaultTreeSolver.FaultTreeSolver"/>
  ''' for the given failure mode downtime.
  ''' </summary>
  ''' <param name="solver">
  ''' The solver on which to evaluate the cutsets for CS.
  ''' </param>
  ''' <param name="fmID">
  ''' The ID of the failure mode for which the criterion value is to be evaluated.
  ''' </param>
  ''' <param name="errNo">
  ''' The error number that was encountered or zero if none.
  ''' </param>
  ''' <param name="errMsg">
  ''' If errNo is non-zero, the message that was generated.  Otherwise, an empty string.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for failure mode ID
  ''' </returns>
  Private Shared Function RepFMContribToSysDT(solver As FaultTreeSolver.FaultTreeSolver,
                                              fmID As String,
                                              ByRef errNo As Short,
                                              ByRef errMsg As String) As Single

    ' Downtime counterpart of the unavailability wrapper.
    Return solver.RepFMContribToSysDT(fmID, errNo, errMsg)

  End Function

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns the percent contribution to system from the given <see cref="FaultTreeSolver.FaultTreeSolver"/>
  ''' for the given failure mode "failure rate".
  ''' </summary>
  ''' <param name="solver">
  ''' The solver on which to evaluate the cutsets for CS.
  ''' </param>
  ''' <param name="fmID">
  ''' The ID of the failure mode for which the criterion value is to be evaluated.
  ''' </param>
  ''' <param name="errNo">
  ''' The error number that was encountered or zero if none.
  ''' </param>
  ''' <param name="errMsg">
  ''' If errNo is non-zero, the message that was generated.  Otherwise, an empty string.
  ''' </param>
  ''' <returns>
  ''' The percent contribution to system for failure mode ID
  ''' </returns>
  Private Shared Function RepFMContribToSysRate(solver As FaultTreeSolver.FaultTreeSolver,
                                                fmID As String,
                                                ByRef errNo As Short,
                                                ByRef errMsg As String) As Single

    ' Failure rate counterpart of the unavailability wrapper.
    Return solver.RepFMContribToSysRate(fmID, errNo, errMsg)

  End Function

#End Region

#Region "Support functions"

  ''' <summary>
  ''' Returns True if mnc is a mofn cut set that is useful for generating a model or cut sets
  ''' for ProOpta.
  ''' </summary>
  ''' <param name="mnc"></param>
  ''' <returns></returns>
  Private Shared Function IsUsableMofNCutset(mnc As MofNCutset) As Boolean

    ' M and N must both be positive; zero or negative values exclude the set.
    Return mnc.M > 0 AndAlso mnc.N > 0

  End Function

  ''' <summary>
  ''' Returns true if col has one or more cut sets that are usable for the analysis.
  ''' </summary>
  ''' <param name="col"></param>
  ''' <returns></returns>
  Private Shared Function HasUsableMofNCutsets(col As Common.Collections.IReadOnlyCollection(Of MofNCutset)) As Boolean

    ' If the collection has none, it's not usable
    If col.Count = 0 _
    Then Return False

    ' If any is usable, return true
    For Each mnc In col
      ' One usable set makes the collection usable; an empty collection is unusable.
      If IsUsableMofNCutset(mnc) _
      Then Return True
    Next

    ' If we get here, then none is usable
    Return False

  End Function

#End Region

#Region "Constructor"

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates a new instance of this class
  ''' </summary>
  Private Sub New()
  End Sub

#End Region

End Class
