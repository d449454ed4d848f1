Imports Common.Logging
Imports DRANONO

<Collection("DRANONO runs")>
Public Class DranonoTests
    ''' <summary>
    ''' Builds a system with one model, "Site". Its cost constraint has a period limit of 100 and a
    ''' cumulative limit of 1000 over the whole date range. With withOption, the model gets a
    ''' "Radar" option with suboptions A and B. The result is a flat multi-objective optimizer with
    ''' one group for cost and one for probability. The model comes back through m because the
    ''' return value is the solver.
    ''' </summary>
    Private Shared Function Build(withOption As Boolean, ByRef m As Model) As SOLLENIXFlatMOSOSOptimizer
        Dim sos As New SystemOfSystems() : m = New Model(sos, "Site") : sos.Models.Add(m)
        m.CostConstraint.PeriodLimit(sos.DateRange) = 100 : m.CostConstraint.PeriodObjective(sos.DateRange) = 0
        m.CostConstraint.CumulativeLimit(sos.DateRange) = 1000 : m.CostConstraint.CumulativeObjective(sos.DateRange) = 0
        If withOption Then
            Dim opt As New ModelTechnologyOption(m, "Radar") : m.LocalTechnologyOptions.Add(opt)
            Dim upA As New ModelTechnologySuboption(opt, m, "A"), upB As New ModelTechnologySuboption(opt, m, "B")
            opt.ModelSuboptions.Add(upA) : opt.ModelSuboptions.Add(upB)
            For Each dt In sos.EnumerateTimeframe()
                ' Index 0 is the suboption that Radar already holds before A and B are added, so A
                ' is at 1 and B at 2, as later tests index them. In every period it gets 0.8, A
                ' gets 0.9 and B gets 0.99, for both implementability and usability.
                For Each p In {Tuple.Create(opt.ModelSuboptions(0), 0.8), Tuple.Create(upA, 0.9), Tuple.Create(upB, 0.99)}
                    p.Item1.ImplementabilityProbability(dt) = p.Item2 : p.Item1.UsabilityProbability(dt) = p.Item2
                Next
                ' A's cost modifier is 40 and B's is 80 in each period; both are under the period
                ' limit of 100 set above.
                upA.ConstraintImplementationValueModifier(m.CostConstraint, dt, dt) = 40
                upB.ConstraintImplementationValueModifier(m.CostConstraint, dt, dt) = 80
            Next
        End If
        ' A small population, five generations and a fixed seed keep the run short and its random
        ' draws the same on every run.
        Dim solver As New SOLLENIXFlatMOSOSOptimizer(sos) With {.PopulationSize = 12, .MaxGenerations = 5, .RandomSeed = 7}
        ' One group per response function gives the optimizer two objectives: cost and
        ' probability.
        For Each rf As ResponseFunction In {m.CostConstraint, m.ProbabilityConstraint}
            Dim g As New ResponseFunctionGroup(rf.StringID) : g.ResponseFunctions.Add(rf) : solver.ResponseFunctionGroups.Add(g)
        Next
        Return solver
    End Function

    <Fact>
    Public Sub SmallSystemEvaluatesAndTheGAFindsAParetoSet()
        Dim m As Model = Nothing : Dim solver = Build(True, m)
        ' Both the system and the solver must verify without errors before a run;
        ' AModelWithNoOptionsIsReported shows the opposite case.
        Assert.False(solver.SystemOfSystems.VerifyUsability(Nothing).HasErrors)
        Assert.False(solver.VerifyUsability(Nothing).HasErrors)
        ' Setup returns the log that Run and TakeDown then write to, so the calls go in that
        ' order.
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        ' The step count ends equal to MaxGenerations.
        Assert.Equal(5, solver.CurrentStep)
        ' The first data item of the highest iteration holds the final set of configurations.
        Dim front = solver.AllData.HighestIterationData(0).Configurations
        Assert.NotEmpty(front)
        For Each c As SOSUpgradeConfiguration In front
            ' Each configuration must carry responses, with at least one per-period cost value for
            ' the model.
            Assert.True(c.HasResponses() AndAlso c.ModelUpgradeConfig(m).Response(m.CostConstraint).PeriodValues.Count > 0)
            ' A configuration is indexed by a group's type-and-ID key to read that objective's
            ' value.
            Assert.False(Double.IsNaN(c(solver.ResponseFunctionGroups(0).GetTypeAndIDString())))
        Next
    End Sub

    <Fact>
    Public Sub TwoModelsWithSameNamedOptionsAreSolved()
        Dim m As Model = Nothing : Dim solver = Build(True, m)
        ' The twin copies m, Radar option included, and is renamed "Site 2", so the two models
        ' differ in name while their options share names.
        Dim twin As New Model(m, solver.SystemOfSystems, False) With {.StringID = "Site 2"} : solver.SystemOfSystems.Models.Add(twin)
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        Assert.NotEmpty(solver.AllData.HighestIterationData(0).Configurations)
    End Sub

    <Fact>
    Public Sub SavedModelsOpenAgain()
        ' Uses the shared driver singleton, so the models added here stay in its system after the
        ' test.
        Dim app As TMODriver = TMODriver.INSTANCE, sos As SystemOfSystems = app.SystemOfSystems
        sos.Models.Add(New Model(sos, "Alpha")) : sos.Models.Add(New Model(sos, "Bravo"))
        ' A fresh GUID file name in the temp folder keeps runs from colliding.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tbf")
        ' The .tbf serializer TMODriver registers (taken by type: the MDT driver's start clears the registry).
        Dim binT = GetType(TMODriver).GetNestedType("BinaryDispatcher", Reflection.BindingFlags.NonPublic)
        ' BinaryDispatcher is a private nested type of the driver, so it is created by reflection
        ' with the file path.
        Assert.False(DirectCast(Activator.CreateInstance(binT, path), Common.Serialization.ISerializer).Save("INPUT", app, Nothing).HasErrors)
        ' Emptying the model list makes the assertions see only what the load restores.
        sos.Models.Clear()
        Dim loadLog As Log = DirectCast(Activator.CreateInstance(binT, path), Common.Serialization.ISerializer).Load("INPUT", app, Nothing)
        ' The file is deleted before the assertions, so a failing assertion does not leave it
        ' behind.
        IO.File.Delete(path)
        Assert.False(loadLog.HasErrors, loadLog.ToString())
        ' Both the model order and the selection of both models must come back from the file.
        Assert.Equal({"Alpha", "Bravo"}, app.SystemOfSystems.Models.Select(Function(x) x.StringID).ToArray())
        Assert.Equal({"Alpha", "Bravo"}, app.SystemOfSystems.SelectedModels.Select(Function(x) x.StringID).ToArray())
    End Sub

    <Fact>
    Public Sub AModelWithNoOptionsIsReported()
        Dim m As Model = Nothing : Dim solver = Build(False, m)
        ' With no option, the baseline is the only design, and the verify log holds an error that
        ' says the solution space size is 1.
        Assert.Contains(solver.VerifyUsability(Nothing).Entries(LogCategories.Error), Function(e) e.ToString().Contains("solution space size is 1"))
        Dim log As Log = solver.Setup(Nothing)
        ' Setup over that space cancels the run rather than starting it.
        Assert.True(solver.IsCanceled)
    End Sub
    <Fact>
    Public Sub SteepestDescentClimbsUntilNoNeighbourIsBetter()
        ' Build's optimizer is not used here; only the model it fills in is.
        Dim m As Model = Nothing : Build(True, m)
        m.SystemOfSystems.Models.Add(New Model(m, m.SystemOfSystems, False) With {.StringID = "Site 2"})
        Dim sd As New SteepestDescentModelOptimizer(m)
        ' One group, so the climb follows the probability constraint alone.
        Dim g As New ResponseFunctionGroup("Probability") : g.ResponseFunctions.Add(m.ProbabilityConstraint) : sd.ResponseFunctionGroups.Add(g)
        ' A run solves a clone against a copy of the system, as TMODriver.GetCurrentRunInfo makes it.
        Dim sos As SystemOfSystems = DirectCast(m.SystemOfSystems.Clone(False), SystemOfSystems) : sos.ResolveAllReferences()
        ' The solver is cloned against the copied system, and its references are then resolved so
        ' that they point into that copy.
        Dim solver = DirectCast(sd.Clone(sos, False), SteepestDescentModelOptimizer) : solver.ResolveAllReferences()
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        Assert.True(solver.IsFinishedStepping)
        ' Takes each iteration's last data item's UserData as that step's fitness, in iteration
        ' order.
        Dim fitness = solver.AllData.Iterations.Select(Function(i) solver.AllData.DataItems(i).Last.UserData).Cast(Of Double).ToList()
        ' The climb must take more than one step and end higher than it began; on failure the
        ' message lists every fitness.
        Assert.True(fitness.Count > 1 AndAlso fitness.Last > fitness.First, String.Join(", ", fitness))
    End Sub

    <Fact>
    Public Sub ModelOptimizersLocalSearchFindsTheModelsBestChoice()
        Dim m As Model = Nothing : Build(True, m)
        ' Wheels is a system-level option with one suboption, Tracks, that the model shares.
        Dim sos As SystemOfSystems = m.SystemOfSystems, radar = m.LocalTechnologyOptions(0), wheels As New SOSTechnologyOption(sos, "Wheels")
        radar.IsSingleUpdate = True : sos.TechnologyOptions.Add(wheels)
        wheels.SOSSuboptions.Add(New SOSTechnologySuboption(wheels, "Tracks")) : m.AddSharedTechnologyOption(wheels)
        sos.Models.Add(New Model(m, sos, False) With {.StringID = "Site 2"})
        ' The system's option takes the design's first variables, and a design's configuration holds the solved model alone;
        ' the local search from any design tries each choice of the model's one variable and keeps the best.
        Dim solver As New JEGASOModelOnlyOptimizer(m) With {.PopulationSize = 2, .MaxGenerations = 1, .RandomSeed = 7, .LocalSearchProbability = 1, .LocalSearchStartIteration = 0}
        Dim g As New ResponseFunctionGroup("Probability") : g.ResponseFunctions.Add(m.ProbabilityConstraint) : solver.ResponseFunctionGroups.Add(g)
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        Dim best = solver.AllData.HighestIterationData(0).Configurations.First().ModelUpgradeConfig(m)
        ' B carries Build's highest probabilities (0.99 against 0.9 and 0.8), and the best
        ' design's Radar map must hold one entry, B.
        Assert.Equal({"B"}, best.GetUpgradeMap(radar).Select(Function(x) x.Value.StringID).ToArray())
    End Sub

    <Fact>
    Public Sub ModelOptimizerJudgesADependencyOnASharedSuboptionOutsideItsModel()
        Dim m As Model = Nothing : Build(True, m)
        Dim sos As SystemOfSystems = m.SystemOfSystems, radar = m.LocalTechnologyOptions(0), armor As New SOSTechnologyOption(sos, "Armor")
        radar.IsSingleUpdate = True : sos.TechnologyOptions.Add(armor)
        Dim plating As New SOSTechnologySuboption(armor, "Plating") : armor.SOSSuboptions.Add(plating)
        ' Armor is shared only with "Site 2", so no design of m alone holds a Plating upgrade.
        Dim other As New Model(sos, "Site 2") : sos.Models.Add(other) : other.AddSharedTechnologyOption(armor)
        ' B needs Plating, whose option is the other model's only: a design of this model alone holds no upgrade of it.
        Dim dep As New NecessitationModelSuboptionDependency(m, "B needs Plating") With {.TargetSuboption = radar.ModelSuboptions(2)}
        ' The term names Plating as the suboption that B needs.
        Dim term As New SuboptionDependencyTerm(dep) : term.Suboptions.Add(plating) : dep.SuboptionTerms.Add(term)
        m.NecessitationSuboptionDependencies.Add(dep)
        Dim solver As New SteepestDescentModelOptimizer(m)
        Dim g As New ResponseFunctionGroup("Probability") : g.ResponseFunctions.Add(m.ProbabilityConstraint) : solver.ResponseFunctionGroups.Add(g)
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        ' The climb ends on B, and each period that has B and no Plating breaks the dependency once.
        Dim best = solver.AllData.HighestIterationData(0).Configurations.First().ModelUpgradeConfig(m)
        Dim upg = best.GetUpgradeMap(radar), resp = best.Response(dep).PeriodValues
        Assert.Contains(upg, Function(x) x.Value.StringID = "B")
        ' For each of m's timeframe ranges, the dependency's response is 1 where the chosen
        ' suboption is B and 0 otherwise.
        Assert.All(m.EnumerateTimeframeRanges(), Sub(dr) Assert.Equal(If(upg(dr).StringID = "B", 1.0, 0.0), resp(dr)))
    End Sub

    <Fact>
    Public Sub ModelOnlyOptimizerRecordsABatchEvaluatedRun()
        Dim m As Model = Nothing : Build(True, m)
        Dim solver As New JEGAMOModelOnlyOptimizer(m) With {.PopulationSize = 12, .MaxGenerations = 2, .RandomSeed = 7}
        ' Switches the evaluator to batch mode; the test checks only that the run still yields a
        ' non-empty final set.
        solver.Evaluator.IsBatchEvaluator = True
        For Each rf As ResponseFunction In {m.CostConstraint, m.ProbabilityConstraint}
            Dim g As New ResponseFunctionGroup(rf.StringID) : g.ResponseFunctions.Add(rf) : solver.ResponseFunctionGroups.Add(g)
        Next
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.NotEmpty(solver.AllData.HighestIterationData(0).Configurations)
    End Sub

    <Fact>
    Public Sub SavedStackelbergRunsLoadBackTheirIterations()
        ' Results > Save Selected, then Load Previous, of Stackelberg enumerative runs (saved as the GUI's version).
        Dim m As Model = Nothing, sos = Build(True, m).SystemOfSystems, app As TMODriver = TMODriver.INSTANCE
        ' Runs the same round trip for the system-level and the model-level enumerative solver.
        For Each stk As StackelbergEnumerativeSolver In {New StackelbergEnumerativeSOSSolver(sos), New StackelbergEnumerativeModelSolver(m)}
            stk.RandomSeed = 3
            Dim g As New ResponseFunctionGroup("Cost") : g.ResponseFunctions.Add(m.CostConstraint) : stk.ResponseFunctionGroups.Add(g)
            ' The run info wraps the solver before Setup; its GUID later finds the loaded run.
            Dim ri As New SolverRunInfo(stk), log As Log = stk.Setup(Nothing)
            ' Each Run call advances one step, so the loop drives the solver until it reports it
            ' is finished.
            While Not stk.IsFinishedStepping : stk.Run(log) : End While
            stk.TakeDown(log)
            Dim vm As New ResultViewManager() : vm.SolverRunInfos.Add(ri)
            ' The view manager holding this run is the only output queued for saving.
            app.OutputDataToSave.Clear() : app.OutputDataToSave.Add(vm)
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tbf")
            Dim binT = GetType(TMODriver).GetNestedType("BinaryDispatcher", Reflection.BindingFlags.NonPublic)
            ' The GUI assembly's version is passed to Save as the version the output is saved
            ' under.
            Assert.False(DirectCast(Activator.CreateInstance(binT, path), Common.Serialization.ISerializer).Save("OUTPUT", app, GetType(GUI.frmTMOMain).Assembly.GetName().Version).HasErrors)
            log = DirectCast(Activator.CreateInstance(binT, path), Common.Serialization.ISerializer).Load("OUTPUT", app, Nothing)
            IO.File.Delete(path)
            Assert.False(log.HasErrors, log.ToString())
            ' The load registers the run in the driver's SolverRunInfos under the same GUID.
            Dim loaded = app.SolverRunInfos(ri.GUID).Solver.AllData
            ' Count above 1 makes sure there are several iterations to compare; the type name in
            ' the message tells which solver failed.
            Assert.True(stk.AllData.Count > 1 AndAlso stk.AllData.Iterations.SequenceEqual(loaded.Iterations) AndAlso stk.AllData.Count = loaded.Count, stk.TypeName)
        Next
        ' Clearing the shared driver keeps these runs out of later tests.
        app.ResultViewManagers.Clear() : app.SolverRunInfos.Clear() : app.OutputDataToSave.Clear() ' the loaded runs
    End Sub

    <Fact>
    Public Sub ModelSolverKeepsASharedOptionAtItsBaseline()
        Dim m As Model = Nothing : Build(True, m)
        Dim sos As SystemOfSystems = m.SystemOfSystems, wheels As New SOSTechnologyOption(sos, "Wheels") : sos.TechnologyOptions.Add(wheels)
        wheels.SOSSuboptions.Add(New SOSTechnologySuboption(wheels, "Tracks")) : m.AddSharedTechnologyOption(wheels)
        ' The system's option takes the design space's first variables; the solver's list holds the model's own.
        Dim solver As New StackelbergEnumerativeModelSolver(m) With {.RandomSeed = 3}
        Dim g As New ResponseFunctionGroup("Cost") : g.ResponseFunctions.Add(m.CostConstraint) : solver.ResponseFunctionGroups.Add(g)
        Dim log As Log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
        Assert.False(log.HasErrors, String.Join(vbLf, log.Entries(LogCategories.Error)))
        Dim shOpt = m.GetSharedTechnologyOption(wheels), cfg = solver.AllData.HighestIterationData(0).Configurations.First().ModelUpgradeConfig(m)
        ' The model's shared Wheels option must map only to its MaintainBaselineSuboption in the
        ' solved design.
        Assert.Equal({shOpt.MaintainBaselineSuboption}, cfg.GetUpgradeMap(shOpt).Select(Function(x) x.Value).ToArray())
    End Sub

    <Fact>
    Public Sub DateRangeMapRemovesOnlyTheGivenDatesAndMergesEqualNeighbours()
        Dim d = Function(day As Integer) New Date(2020, 1, day), r = Function(a As Date, b As Date) New DateRange(a, b, True)
        ' Two entries: days 1 to 10 hold 0, and days 11 to 20 hold 5.
        Dim m As New DateRangeMap(Of Double)(True) : m.Add(r(d(1), d(10)), 0) : m.Add(r(d(11), d(20)), 5)
        Assert.True(m.Remove(r(d(8), d(12)))) ' trims both entries; the zeros before the 8th stay
        ' After the first removal, the first entry ends one MARGIN before day 8 and the second
        ' still ends at day 20.
        Assert.Equal({d(8) - DateRange.MARGIN, d(20)}, m.Select(Function(x) x.Key.Upper))
        m.Remove(r(d(3), d(5)))
        ' Cutting days 3 to 5 out of the first entry splits it in two, so the map holds three
        ' entries.
        Assert.Equal(3, m.Count)
        m.AddNoConflict(r(d(10), d(12)), 5) ' ends one margin before the 5s, so it joins them
        ' Without the join the count would be 4.
        Assert.Equal(3, m.Count)
        ' Built with False, the map holds two touching entries of value 1, the second starting one
        ' MARGIN after the first ends.
        Dim src As New DateRangeMap(Of Double)(False) : src.Add(r(d(1), d(5)), 1) : src.Add(r(d(5) + DateRange.MARGIN, d(9)), 1)
        ' The map built with True from src, and a copy of it.
        Dim reduced As New DateRangeMap(Of Double)(DirectCast(src, IReadOnlyDateRangeMap(Of Double)), True), copy As New DateRangeMap(Of Double)(reduced)
        ' Appending to the copy must leave the map it was copied from unchanged.
        copy.AddLastNoConflict(r(d(9) + DateRange.MARGIN, d(12)), 1)
        Assert.Equal({d(5), d(9)}, src.Select(Function(x) x.Key.Upper))
        ' Over the same entries, the map built with True holds one entry, ending at day 9, while
        ' src keeps its two.
        Assert.Equal({d(9)}, reduced.Select(Function(x) x.Key.Upper))
    End Sub

    <Fact>
    Public Sub ADesiredPresenceChangeIsMadeAndUndone()
        Dim m As Model = Nothing : Build(True, m)
        ' upA is suboption A, at index 1 of Radar's list.
        Dim term As New CompoundOptionTerm(New SOSCompoundOption(m.SystemOfSystems, "Combo")), upA = m.LocalTechnologyOptions(0).ModelSuboptions(1)
        Dim undos As New Common.Undoing.UndoPack("")
        ' Setting A's presence to False records the change in the undo pack.
        term(upA, undos) = False
        ' Undo returns True, and the term reads True again for A.
        Assert.True(undos.Undo() AndAlso term(upA))
    End Sub

    <Fact>
    Public Sub ResponsesMergeEveryEntryPastTheShorterMap()
        ' The first three periods of the timeframe.
        Dim sos As New SystemOfSystems(), rs = sos.EnumerateTimeframeRanges().Take(3).ToArray()
        Dim one As New DateRangeMap(Of Double)(True), three As New DateRangeMap(Of Double)(True)
        one.AddLastNoConflict(rs(0), 10, False)
        ' The map named three holds 1, 2 and 3 in those periods; the map named one holds 10 in the
        ' first period only.
        For i = 0 To 2 : three.AddLastNoConflict(rs(i), i + 1, False) : Next
        ' Adding gives 10 + 1 = 11 in the first period, and the longer map's 2 and 3 pass through
        ' unchanged.
        Assert.Equal({11.0, 2, 3}, Response.MergeByAdd(one, three, sos).Select(Function(x) x.Value).ToArray())
        ' Multiplying gives 10 × 1 = 10, then 2 and 3 from the longer map.
        Assert.Equal({10.0, 2, 3}, Response.MergeByMultiply(one, three, sos).Select(Function(x) x.Value).ToArray())
        ' Singular values 2 and 3 multiply to 6, and the trailing -1 turns the result into -6.
        Assert.Equal(-6.0, Response.MergeByMultiply(New Response(2.0), New Response(3.0), sos, -1).SingularValue)
        Dim perPeriod As New Response(Nothing, three)
        Response.MergeInPlaceByMultiply(perPeriod, New Response(3.0), sos)
        Assert.Equal(3.0, perPeriod.SingularValue)
    End Sub

    <Fact>
    Public Sub LimitQueriesFollowTheResponsesSetLater()
        ' The dependency is built on m but not added to its dependency list.
        Dim m As Model = Nothing, sos = Build(False, m).SystemOfSystems, dep As New NecessitationModelSuboptionDependency(m, "Dep")
        ' Builds a response with one value over the system's whole date range.
        Dim resp = Function(v As Double) New Response(Nothing, New DateRangeMap(Of Double)(1, True) From {{sos.DateRange, v}})
        ' The model configuration shares the system configuration's SharedUpgrades and is then
        ' stored in it.
        Dim sosCfg As New SOSUpgradeConfiguration(sos), mc As New ModelUpgradeConfiguration(m, sosCfg.SharedUpgrades)
        sosCfg.ModelUpgradeConfig(m) = mc
        ' A cost within its limit of 100, then one beyond it.
        mc.Response(m.CostConstraint) = resp(50) : Assert.False(mc.HasAnyLimitViolations())
        ' 500 is above the period limit of 100 (though within the cumulative 1000), so a violation
        ' is reported.
        mc.Response(m.CostConstraint) = resp(500) : Assert.True(mc.HasAnyLimitViolations())
        ' A check of constraints alone, none broken, says nothing of the broken dependency.
        mc.Response(m.CostConstraint) = resp(50) : mc.Response(dep) = resp(1)
        ' The dependency's response of 1 is caught only by the check of all limits.
        Assert.False(sosCfg.HasConstraintLimitViolations()) : Assert.True(sosCfg.HasAnyLimitViolations())
    End Sub

    <Fact>
    Public Sub StackelbergSetupAgainRecordsTheNewStartAsStepZero()
        Dim m As Model = Nothing, sos = Build(True, m).SystemOfSystems
        For Each stk As StackelbergEnumerativeSolver In {New StackelbergEnumerativeSOSSolver(sos), New StackelbergEnumerativeModelSolver(m)}
            Dim g As New ResponseFunctionGroup("Cost") : g.ResponseFunctions.Add(m.CostConstraint) : stk.ResponseFunctionGroups.Add(g)
            ' A full run, then Setup again with the same log.
            Dim log As Log = stk.Setup(Nothing) : stk.Run(log) : stk.TakeDown(log)
            stk.Setup(log)
            ' The new Setup leaves only iteration 0 in the data.
            Assert.Equal({0}, stk.AllData.Iterations.ToArray())
        Next
    End Sub

    <Fact>
    Public Sub AnEmptyWarmStartFileFallsBackToARandomStart()
        Dim m As Model = Nothing : Build(True, m)
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        ' An empty warm-start file in the solver's data directory.
        IO.File.WriteAllText(IO.Path.Combine(dir, "warm_start_stackelberg.dat"), "")
        Dim solver As New StackelbergEnumerativeModelSolver(m) With {.RandomSeed = 3, .DataDirectory = dir}
        Dim g As New ResponseFunctionGroup("Cost") : g.ResponseFunctions.Add(m.CostConstraint) : solver.ResponseFunctionGroups.Add(g)
        Dim log As Log = solver.Setup(Nothing)
        ' The folder is removed before the assertion, so a failure does not leave it behind.
        IO.Directory.Delete(dir, True)
        Assert.False(log.HasErrors OrElse solver.IsCanceled, log.ToString())
    End Sub

    <Fact>
    Public Sub ACopyKeepsTheSystemContributorsOfAnUnselectedModel()
        Dim m As Model = Nothing, sos = Build(False, m).SystemOfSystems
        ' The model's cost constraint becomes a contributor to the system's, and the model is then
        ' deselected.
        sos.CostConstraint.ContributingModelConstraints.Add(m.CostConstraint)
        m.IsSelected = False
        ' A copy of the system, as a run makes, keeps the contributor that the unselected model still holds.
        Dim copy As SystemOfSystems = DirectCast(sos.Clone(False), SystemOfSystems) : copy.ResolveAllReferences()
        ' The copy's only contributor is the copied model's constraint, not the original's.
        Assert.Same(copy.Models(0).CostConstraint, copy.CostConstraint.ContributingModelConstraints.Single())
    End Sub

    ''' <summary>
    ''' Exposes IterationDataSet's write lock so that a test can hold it.
    ''' </summary>
    Private Class HeldDataSet : Inherits IterationDataSet
        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
        Public Sub Hold()
            LockForWriting()
        End Sub
        Public Sub Release()
            ReleaseWritingLock()
        End Sub
    End Class

    <Fact>
    Public Sub AResultLookupWaitsWhileTheRunWritesItsIterations()
        Dim sos As New SystemOfSystems(), data As New HeldDataSet(sos)
        ' The run's thread is adding or trimming iterations (it holds the write lock) when the results screen asks.
        data.Hold()
        ' The lookup runs on another thread, so it can block on the lock held above.
        Dim lookup = Threading.Tasks.Task.Run(Function() data.Contains(New SOSUpgradeConfiguration(sos)))
        Try
            ' The lookup must not finish within one second while the write lock is held.
            Assert.False(lookup.Wait(1000))
        Finally
            ' Releasing in Finally lets the waiting task end even when the assertion fails.
            data.Release()
        End Try
        ' Once released, the empty data set reports that it does not contain a fresh
        ' configuration.
        Assert.False(lookup.Result)
    End Sub

    ''' <summary>
    ''' Exposes CreateAlternativeInputFile; the constructor names the "LSC" evaluator, with
    ''' design.txt, input.xml and the job folder.
    ''' </summary>
    Private Class InputFileWriter : Inherits LSCModelEvaluator
        Public Sub New(m As Model, jobFolder As String)
            MyBase.New(m, "LSC", "design.txt", "input.xml", jobFolder, String.Empty)
        End Sub
        Public Function WriteInput() As Log
            Return CreateAlternativeInputFile()
        End Function
    End Class

    ' Registers the driver's XML serializer to open input files, or takes it out (as the MDT program's start leaves it); gives back the restore.
    Private Shared Function OpenInputXml(registered As Boolean) As Action
        ' was records whether an .xml format is already registered to open input.
        Dim fmt = Common.Serialization.SerializerUtils.FindFileFormat("OPEN INPUT", ".xml"), was As Boolean = fmt IsNot Nothing
        ' Keeps the registered serializer type if there is one, otherwise takes the driver's
        ' private XMLDispatcher.
        Dim t = If(was, Common.Serialization.SerializerUtils.GetRegisteredSerializer("OPEN INPUT", fmt), GetType(TMODriver).GetNestedType("XMLDispatcher", Reflection.BindingFlags.NonPublic))
        ' With no registered format, a new .xml format is made so it can be registered or
        ' unregistered below.
        If Not was Then fmt = New Common.Serialization.FileFormat("TMO XML File", ".xml")
        If was AndAlso Not registered Then Common.Serialization.SerializerUtils.UnregisterSerializer("OPEN INPUT", fmt)
        If registered AndAlso Not was Then Common.Serialization.SerializerUtils.RegisterSerializer("OPEN INPUT", fmt, t)
        ' The restore unregisters whatever is registered now and, if an .xml serializer was
        ' registered before, registers it again.
        Return Sub()
                   Common.Serialization.SerializerUtils.UnregisterSerializer("OPEN INPUT", fmt)
                   If was Then Common.Serialization.SerializerUtils.RegisterSerializer("OPEN INPUT", fmt, t)
               End Sub
    End Function

    ' An LSC evaluator, its solver the driver's, writes its input file (input.xml) into its job folder, as before its first evaluation.
    Private Shared Sub WriteLSCInput(xmlRegistered As Boolean, check As Action(Of Func(Of Log), SolverInterface))
        ' The model is added to the shared driver's system and removed again in Finally.
        Dim app As TMODriver = TMODriver.INSTANCE, sos As SystemOfSystems = app.SystemOfSystems, m As New Model(sos, "LSC Site") : sos.Models.Add(m)
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        ' The driver's current solver is kept so that it can be put back afterwards.
        Dim lsc As New InputFileWriter(m, dir), solver As New ManualModelSolver(m) With {.Evaluator = lsc}, before As SolverInterface = app.Solver
        ' The registry is set first, then the driver's solver becomes the test's manual solver
        ' with the LSC evaluator.
        Dim restore = OpenInputXml(xmlRegistered) : app.Solver = solver
        Try
            ' check gets the write as a function so that it can call it, or expect it to throw.
            check(AddressOf lsc.WriteInput, solver)
        Finally
            ' Puts the solver back, removes the model, restores the registry and deletes the job
            ' folder, even when check fails.
            app.Solver = before : sos.Models.Remove(m) : restore() : IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AnLSCInputFileWithNoSerializerLeavesTheDriversSolverInPlace()
        WriteLSCInput(False, Sub(write, solver)
                                 ' With no .xml serializer registered, writing the input file
                                 ' throws.
                                 Assert.ThrowsAny(Of Exception)(Function() write())
                                 ' After the failed write, the driver still holds the solver set
                                 ' for the test.
                                 Assert.Same(solver, TMODriver.INSTANCE.Solver)
                             End Sub)
    End Sub

    <Fact>
    Public Sub AnLSCInputFileGoesToTheSerializerOfItsExtension()
        WriteLSCInput(True, Sub(write, solver)
                                ' With the serializer registered, the write completes, and the
                                ' driver's solver is still the one set for the test.
                                write()
                                Assert.Same(solver, TMODriver.INSTANCE.Solver)
                            End Sub)
    End Sub
End Class
