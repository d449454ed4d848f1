Imports System.Reflection
Imports System.Windows.Forms
Imports DRANONO
Imports DRANONO.GUI

' The GUI tests share Application.OpenForms; run the tests one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DranonoGuiTests
    Friend Shared Function M(o As Object, n As String) As Object ' a designer control of a form
        Dim t As Type = o.GetType() : Const F As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Do Until t.GetProperty(n, F Or BindingFlags.DeclaredOnly) IsNot Nothing : t = t.BaseType : Loop
        Return t.GetProperty(n, F Or BindingFlags.DeclaredOnly).GetValue(o)
    End Function
    Friend Shared Sub OnStaThread(body As Action) ' WinForms wants an STA thread; its failure is the test's
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Try : body() : Catch ex As Exception : failure = ex : End Try
                                       End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA) : th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub
    ' Response views, Controls tab: Show Limits and Allow Multiple toggle on their own and leave Raw Values chosen.
    <Fact> Public Sub ResponseViewOptionsToggleBesideTheDisplayMode()
        OnStaThread(Sub()
            Using f As New Form(), uc As New DRANONO.GUI.Controls.ucAllResponseViewer()
                f.Controls.Add(uc) : f.Show()
                Dim raw = DirectCast(M(uc, "rbRaw"), RadioButton), opt = DirectCast(M(uc, "ckbShowLimObj"), Control)
                Dim click = opt.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic)
                Dim isChecked = Function() CBool(opt.GetType().GetProperty("Checked").GetValue(opt))
                click.Invoke(opt, {EventArgs.Empty})
                Assert.True(isChecked()) : Assert.True(raw.Checked)
                click.Invoke(opt, {EventArgs.Empty})
                Assert.False(isChecked()) : Assert.True(raw.Checked)
            End Using
        End Sub)
    End Sub
    <Fact> Public Sub CancelledSolverSettingsRollBackAndLeaveTheSolver()
        OnStaThread(Sub()
            Dim sos As New SystemOfSystems() : sos.Models.Add(New Model(sos, "Alpha"))
            Dim solver As New SOLLENIXFlatMOSOSOptimizer(sos), added As Integer = -1
            Dim utils As New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver())
            Using f As New frmConfigureJEGAMOSOSOptimizer(sos, solver, Nothing, utils)
                Dim tmr As New System.Windows.Forms.Timer With {.Interval = 200} ' adds a group in the modal form, then cancels
                AddHandler tmr.Tick, Sub()
                    If Not f.Visible Then Return
                    tmr.Stop()
                    Dim add = DirectCast(M(f, "btnAddRFGroup"), Button), page = add.Parent
                    Do Until TypeOf page Is TabPage : page = page.Parent : Loop
                    DirectCast(page.Parent, TabControl).SelectedTab = DirectCast(page, TabPage)
                    add.PerformClick() : added = solver.ResponseFunctionGroups.Count
                    DirectCast(M(f, "btnCancel"), Button).PerformClick()
                End Sub
                tmr.Start() : f.ShowDialog()
            End Using
            Assert.Equal(1, added)
            Assert.Empty(solver.ResponseFunctionGroups)
            solver.ResponseFunctionGroups.Add(New ResponseFunctionGroup("After")) ' reaches no closed form
        End Sub)
    End Sub
    ' Response Groups tab: Remove takes the selected groups from the solver as one step of the form's undo stack.
    <Fact> Public Sub RemoveGroupTakesTheSelectedGroupsAsOneUndoStep()
        OnStaThread(Sub()
            Dim sos As New SystemOfSystems() : sos.Models.Add(New Model(sos, "Alpha"))
            Dim solver As New SOLLENIXFlatMOSOSOptimizer(sos), g1 As New ResponseFunctionGroup("G1"), us As New Common.Undoing.UndoStack()
            solver.ResponseFunctionGroups.Add(g1) : solver.ResponseFunctionGroups.Add(New ResponseFunctionGroup("G2"))
            g1.ResponseFunctions.Add(sos.Constraints(0))
            Using f As New frmConfigureJEGAMOSOSOptimizer(sos, solver, Nothing, New TMOForm.Utilities(us, New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
                f.Show() : DirectCast(M(f, "tcAlgorithmMain"), TabControl).SelectedTab = DirectCast(M(f, "tpResponseGroups"), TabPage)
                Dim grid = DirectCast(M(f, "gridRFGroups"), C1.Win.C1FlexGrid.C1FlexGrid)
                grid.Rows(1).Selected = True : grid.Rows(2).Selected = True
                DirectCast(M(f, "btnRemRFGroup"), Button).PerformClick()
                Assert.Empty(solver.ResponseFunctionGroups)
                Assert.True(us.Undo())
                Assert.Equal(2, solver.ResponseFunctionGroups.Count)
                Assert.Same(sos.Constraints(0), g1.ResponseFunctions(0))
                f.Close()
            End Using
        End Sub)
    End Sub
    ' Edit Manually of a model solver's solution, on a model with a shared option, as the view manager opens it: Reset
    ' rebuilds the shared roadmaps (the session had no shared configuration before its first change), and each Evaluate &
    ' Record is kept in the set that closing the window records.
    <Fact> Public Sub ManualEditOfAModelSolutionResetsAndRecordsEachEvaluation()
        OnStaThread(Sub()
            Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Jeep") : sos.Models.Add(mdl)
            Dim radio As New ModelTechnologyOption(mdl, "Radio") : mdl.LocalTechnologyOptions.Add(radio)
            radio.ModelSuboptions.Add(New ModelTechnologySuboption(radio, mdl, "HF"))
            Dim wheels As New SOSTechnologyOption(sos, "Wheels") : sos.TechnologyOptions.Add(wheels)
            wheels.SOSSuboptions.Add(New SOSTechnologySuboption(wheels, "Tracks")) : mdl.AddSharedTechnologyOption(wheels)
            Dim solver As New JEGASOModelOnlyOptimizer(mdl) With {.PopulationSize = 2, .MaxGenerations = 1, .RandomSeed = 7}
            Dim g As New ResponseFunctionGroup("Probability") : g.ResponseFunctions.Add(mdl.ProbabilityConstraint) : solver.ResponseFunctionGroups.Add(g)
            Dim ri As New SolverRunInfo(solver), log = solver.Setup(Nothing) : solver.Run(log) : solver.TakeDown(log)
            Dim vm As New ResultViewManager() : vm.SolverRunInfos.Add(ri)
            Dim proxy As New ManualEditingPlotProxy("Edit", vm) With {.DesignSpace = solver.GetDesignSpace(),
                .InitialConfiguration = New ResultViewManager.SolutionInfo(solver.AllData.HighestIterationData(0).Configurations.First(), ri, 0)}
            Dim f = proxy.ShowChart(Nothing), ed = M(f, "ucSchedEditor")
            DirectCast(M(ed, "btnReset"), Button).PerformClick()
            DirectCast(M(ed, "btnEvaluate"), Button).PerformClick() : DirectCast(M(ed, "btnEvaluate"), Button).PerformClick()
            Dim answer As New System.Windows.Forms.Timer With {.Interval = 200} ' OK to the set's name prompt
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList().ForEach(Sub(x) x.DialogResult = DialogResult.OK)
            answer.Start() : f.Close() : answer.Stop()
            Assert.Equal(2, vm.SolverRunInfos.Last().Solver.AllData.HighestIterationData(0).Configurations.Count)
        End Sub)
    End Sub
    <Fact> Public Sub SteepestDescentSettingsOpenAsTheMainFormMakesThem()
        OnStaThread(Sub()
            Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Alpha") : sos.Models.Add(mdl)
            Dim utils As New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver())
            ' EditSolver's arguments: the model, the solver, no parent, the utilities.
            Using f = Common.Reflection.UtilFuncs.CreateObjectInstance(Of TMOForm)(GetType(frmConfigureSteepestDescent), mdl, New SteepestDescentModelOptimizer(mdl), Nothing, utils)
                f.Show()
                Assert.Equal(GetType(BasicModelEvaluator), DirectCast(M(f, "comboEvaler"), ComboBox).SelectedItem.EvaluatorType)
                Assert.Equal(mdl.Constraints.Count, DirectCast(CallByName(M(f, "gridUnusedRespFuncs"), "DataSource", CallType.Get), ICollection).Count)
                f.Close()
            End Using
        End Sub)
    End Sub
    <Fact> Public Sub MainFormAddsModelThroughSOSWizardAndUndoesItsEdits()
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
            Try
                Dim main As New frmTMOMain() : main.Show() : Application.DoEvents()
                Dim sos As SystemOfSystems = TMODriver.INSTANCE.SystemOfSystems, before As Integer = sos.Models.Count, name As String = sos.StringID
                Dim tmr As New System.Windows.Forms.Timer With {.Interval = 200} ' drives the modal wizard
                AddHandler tmr.Tick, Sub()
                    Dim wiz = Application.OpenForms.OfType(Of frmSOSWizardMain)().FirstOrDefault()
                    If wiz Is Nothing Then Return
                    tmr.Stop()
                    Dim txt = DirectCast(M(wiz.MdiChildren.OfType(Of frmEditSOS)().Single(), "txtSOSName"), TextBox) ' renamed on the first page
                    txt.Text = "Column" : txt.DataBindings("Text").WriteValue()
                    Dim wg = DirectCast(M(wiz, "wgInput"), Common.Wizard.GUI.WizardGrid)
                    wg.CurrentEntry = wg.Entries.First(Function(en) If(en.Content, "").StartsWith("DRANONO.GUI.frmEditSOSModels;"))
                    Application.DoEvents()
                    DirectCast(M(Application.OpenForms.OfType(Of frmEditSOSModels)().Single(), "btnAddNew"), Button).PerformClick()
                    DirectCast(M(wiz, "btnFinish"), Button).PerformClick()
                End Sub
                tmr.Start()
                DirectCast(M(main, "btnEditSOS"), Button).PerformClick() ' returns when the wizard closes
                Assert.Equal(before + 1, sos.Models.Count)
                ' Edit > Undo reverts the wizard's edits one by one (the rename's step was an empty pack) and Redo puts them back.
                Assert.True(main.UndoStack.Undo()) : Assert.Equal(before, sos.Models.Count)
                Assert.True(main.UndoStack.Undo()) : Assert.Equal(name, sos.StringID)
                Assert.True(main.UndoStack.TryRedoAll()) : Assert.Equal("Column", sos.StringID) : Assert.Equal(before + 1, sos.Models.Count)
                ' Closed as the user closes it (so it leaves Application.Idle), answering Yes to closing without saving.
                Dim answer As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler answer.Tick, Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToArray()
                        f.DialogResult = DialogResult.Yes
                    Next
                End Sub
                answer.Start() : main.Close() : answer.Stop()
                Assert.True(main.IsDisposed)
            Catch ex As Exception
                failure = ex
            End Try
        End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA) : th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    <Fact> Public Sub SuboptionEditorShowsDatesAndEffectsOfTheSelectedConstraint()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim opt As New ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt)
        Dim upA As New ModelTechnologySuboption(opt, mdl, "A") : opt.ModelSuboptions.Add(upA)
        Dim first As Date = sos.EnumerateTimeframe().First()
        upA.ConstraintImplementationValueModifier(mdl.CostConstraint, first, first) = 40
        Using f As New frmEditModelTechnologySuboption(upA, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim cons = DirectCast(M(f, "gridCons"), C1.Win.C1FlexGrid.C1FlexGrid), effs = DirectCast(M(f, "gridConImplEffs"), C1.Win.C1FlexGrid.C1FlexGrid)
            cons.Select(cons.Rows.Fixed, 1) : Application.DoEvents()
            Assert.Equal("Effects on Constraint ""Cost""", DirectCast(M(f, "gbSelCon"), GroupBox).Text)
            Assert.Equal(0, effs.Cols("DateNoBind").Index) ' the fixed date column; effects start in column 1
            Assert.Equal("40", effs.GetDataDisplay(effs.Rows.Fixed, 1))
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub ContributorsPageOpensOnTheFirstConstraintsContributions()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl) : sos.OwnedModels.Add(mdl)
        sos.Constraints(0).ContributingModelConstraints.Add(mdl.CostConstraint)
        Using f As New frmEditSOSConstraintContributions(sos, Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim mods = DirectCast(M(f, "gridModCons"), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim costRow As Integer = mods.Rows.Cast(Of C1.Win.C1FlexGrid.Row)().First(Function(r) r.DataSource Is mdl.CostConstraint).Index
            Assert.Equal(C1.Win.C1FlexGrid.CheckEnum.Checked, mods.GetCellCheck(costRow, mods.Cols("StringID").Index))
            Assert.True(mods.Cols("StringID").AllowEditing) ' one SOS constraint is selected, so its checks can be changed
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub WizardPageShowsTheSystemsBoundSettings()
        Dim sos As New SystemOfSystems()
        Using f As New frmSOSWizardMain(sos, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
            f.Show() : Application.DoEvents()
            Dim page = f.MdiChildren.OfType(Of frmEditSOS)().Single()
            Assert.Equal(sos.StringID, DirectCast(M(page, "txtSOSName"), TextBox).Text)
            Assert.Equal(CStr(sos.NumTimeIntervals), DirectCast(M(page, "txtDuration"), TextBox).Text)
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub SolutionTextFitsItsColumnsToThePanelWidth()
        Using uc As New DRANONO.GUI.Controls.ucSolutionText() With {.Width = 1200}
            Dim cols = CInt(GetType(DRANONO.GUI.Controls.ucSolutionText).GetMethod("CalculateTextWdth", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(uc, Nothing))
            Assert.InRange(cols, 100, 300) ' values are padded to this column; a monospace column is several pixels
        End Using
    End Sub

    ' Data Extraction hosts each solution's annotation box over its cell: painting the grid hides a box whose row is
    ' below the view and leaves the grid where it was (it scrolled to each box's cell in turn, painting without end).
    <Fact> Public Sub HostedBoxBelowTheViewLeavesTheGridUnscrolled()
        Using f As New Form With {.Height = 200}, grid As New C1.Win.C1FlexGrid.C1FlexGrid With {.Dock = DockStyle.Fill}
            grid.Rows.Count = 50 : grid.Cols.Count = 3
            Dim box As New TextBox(), hcm As New C1Common.FlexGrid.HostedControlManager(Of TextBox)(grid, box, 40, 1, 1, 1, -1)
            f.Controls.Add(grid) : f.Show() : grid.Refresh() : Application.DoEvents()
            Assert.Equal(Drawing.Point.Empty, grid.ScrollPosition)
            Assert.False(box.Visible)
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub SOSSuboptionEditorStepsToTheNextSuboption()
        Dim sos As New SystemOfSystems(), opt As New SOSTechnologyOption(sos, "Comms") : sos.TechnologyOptions.Add(opt)
        opt.SOSSuboptions.Add(New SOSTechnologySuboption(opt, "Radio")) : opt.SOSSuboptions.Add(New SOSTechnologySuboption(opt, "Satellite"))
        Using f As New frmEditSOSTechnologySuboption(opt.SOSSuboptions(1), New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
            f.Show() : Application.DoEvents() ' Edit Suboption on the options page opens it so; it threw on its lookups
            DirectCast(M(f, "btnNextSubopt"), Button).PerformClick()
            Assert.Equal("Satellite", DirectCast(M(f, "txtName"), TextBox).Text)
            Assert.False(DirectCast(M(f, "btnNextSubopt"), Button).Enabled)
            f.Close()
        End Using
    End Sub

    ' A view-managed control made with a manager but not yet shown: a change of the viewed iteration schedules its
    ' refresh (it called Invoke, which needs a window handle, and threw).
    <Fact> Public Sub UnshownViewManagedControlTakesAViewedIterationChange()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Alpha") : sos.Models.Add(mdl)
        Dim vm As New ResultViewManager(), ri As New SolverRunInfo(New SteepestDescentModelOptimizer(mdl)) : vm.SolverRunInfos.Add(ri)
        Using uc As New DRANONO.GUI.Controls.ucSuboptFilterChecks(vm)
            vm.ViewedIterationIndex(ri) = 1
            Assert.False(uc.IsHandleCreated)
        End Using
    End Sub

    ' Raw/DOF on the responses view gives each viewer a new plot: the old one leaves the viewer and is disposed.
    <Fact> Public Sub ResponseViewerSwapsItsPlot()
        Using v As New DRANONO.GUI.Controls.ucResponseViewer()
            Dim raw As New DRANONO.GUI.Controls.ucResponseRawPlot() : v.ViewerPlot = raw
            v.ViewerPlot = New DRANONO.GUI.Controls.ucResponseMOFPlot()
            Assert.Single(v.Controls.OfType(Of DRANONO.GUI.Controls.ucResponseViewPlot)())
            Assert.True(raw.IsDisposed)
        End Using
    End Sub

    ' Clearing the notes of a bulk selection: every item is cleared and the change is raised once (it threw on Nothing).
    <Fact> Public Sub ProxyClearsTheNotesOfItsItems()
        Dim sos As New SystemOfSystems(), a As New Model(sos, "A"), b As New Model(sos, "B"), changed As Integer = 0
        a.Notes = "old" : b.Notes = "old"
        Dim p As New EntityProxy(Of Model)("Models") : p.Entities.Add(a) : p.Entities.Add(b)
        AddHandler p.ChangedNotes, Sub(s, args) changed += 1
        p.Notes = Nothing
        Assert.Equal(1, changed) : Assert.Equal("", a.Notes & b.Notes)
    End Sub

    ' Moving the unsupportability date later drops a buy that no longer fits, as one undoable step.
    <Fact> Public Sub BridgeDateMovedLaterDropsTheOverlongBuyAndACopyKeepsItsSnapshots()
        Dim sos As New SystemOfSystems(), m As New Model(sos, "Site") : sos.Models.Add(m)
        Dim opt As New ModelTechnologyOption(m, "Radar") : m.LocalTechnologyOptions.Add(opt)
        Dim up As New ModelTechnologySuboption(opt, m, "A") : opt.ModelSuboptions.Add(up)
        Dim dates = up.InnerTimeProvider.EnumerateTimeframe(), removed As String = Nothing
        Dim mgr As New BridgeSuboptionManager(up, m.CostConstraint) With {.UnsupportabilityDate = dates(0)}
        mgr.BuyOptions.Add(mgr.MaxBridgePeriods)
        AddHandler mgr.RemovedDesiredBridgeBuy, Sub(s, args) removed = args.UndoPack.Description
        mgr.UnsupportabilityDate = dates(1)
        Assert.Equal(dates(1), mgr.UnsupportabilityDate) : Assert.Empty(mgr.BuyOptions) : Assert.NotNull(removed)
        Dim copy = DirectCast(mgr.Clone(), BridgeSuboptionManager) ' a copy keeps the cost constraint and the original probabilities
        Assert.Same(m.CostConstraint, copy.CostConstraint) : Assert.Equal(mgr(dates(0)), copy(dates(0)))
    End Sub

    <Fact> Public Sub CompoundOptionsSortByTheClickedColumnAsOneUndoStep()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        mdl.CompoundOptions.Add(New ModelCompoundOption(mdl, "B")) : mdl.CompoundOptions.Add(New ModelCompoundOption(mdl, "A"))
        Dim undos As New Common.Undoing.UndoStack()
        Using f As New frmEditModelCompoundOptions(mdl, Nothing, New TMOForm.Utilities(undos, New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(f, "gridCompOpts"), C1.Win.C1FlexGrid.C1FlexGrid)
            grid.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, grid.Cols("StringID").Index) ' as a header click does; it was suppressed
            Assert.Equal("A", mdl.CompoundOptions.First().StringID)
            Assert.True(undos.Undo())
            Assert.Equal("B", mdl.CompoundOptions.First().StringID)
            f.Close()
        End Using
    End Sub

    ' Compound options page: a click on a column header sorts the options, as one undo step (it pushed a sort that sorted nothing).
    <Fact> Public Sub CompoundOptionHeaderClickSortsTheOptionsAsOneUndoStep()
        Dim sos As New SystemOfSystems(), us As New Common.Undoing.UndoStack()
        sos.CompoundOptions.Add(New SOSCompoundOption(sos, "Beta")) : sos.CompoundOptions.Add(New SOSCompoundOption(sos, "Alpha"))
        Using f As New frmEditSOSCompoundOptions(sos, Nothing, New TMOForm.Utilities(us, New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(f, "gridCompOpts"), C1.Win.C1FlexGrid.C1FlexGrid)
            grid.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, grid.Cols("StringID").Index)
            Assert.Equal("Alpha", sos.CompoundOptions(0).StringID)
            Assert.Equal(1, us.Undos.Count)
            f.Close()
        End Using
    End Sub

    ' Option assignments page: a model added while the page is open has its option ticks recorded for undo.
    <Fact> Public Sub OptionTickOfAModelAddedWhileOpenIsOneUndoStep()
        Dim sos As New SystemOfSystems(), us As New Common.Undoing.UndoStack(), wheels As New SOSTechnologyOption(sos, "Wheels")
        sos.TechnologyOptions.Add(wheels)
        Using f As New frmEditSOSTechnologyOptionAssignments(sos, Nothing, New TMOForm.Utilities(us, New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim mdl As New Model(sos, "Jeep") : sos.Models.Add(mdl)
            Dim before As Integer = us.Undos.Count
            mdl.AddSharedTechnologyOption(wheels)
            Assert.Equal(before + 1, us.Undos.Count)
            f.Close()
        End Using
    End Sub

    ' Dependencies page: the Elements button of a term opens the suboption chooser also while its dependency has no target.
    <Fact> Public Sub TermElementsOfADependencyWithoutTargetOpenTheChooser()
        Dim sos As New SystemOfSystems(), dep As New NecessitationSOSSuboptionDependency(sos, "Needs")
        sos.NecessitationSuboptionDependencies.Add(dep) : dep.SuboptionTerms.Add(New SuboptionDependencyTerm(dep, "T1"))
        Using f As New frmEditSOSSuboptionDependencies(sos, Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim deps = M(f, "gridNecSuboptDep"), terms = DirectCast(M(f, "gridNecTerms"), C1.Win.C1FlexGrid.C1FlexGrid), shown As Boolean
            terms.Select(terms.Rows.Fixed, terms.Cols("StringID").Index)
            Dim tmr As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     Dim ch = Application.OpenForms.OfType(Of frmChooseSuboptions)().FirstOrDefault()
                                     If ch Is Nothing Then Return
                                     tmr.Stop() : shown = True : ch.Close()
                                 End Sub
            tmr.Start()
            f.GetType().GetMethod("EditSuboptDepTerms", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {deps, terms})
            tmr.Stop()
            Assert.True(shown)
            f.Close()
        End Using
    End Sub

    ' Recover Percentage of a suboption's effects: a value above 100 (or below 0) is refused as the box is left, and the
    ' last accepted percentage stays (it was taken, and recovered more than was spent).
    <Fact> Public Sub PercentageOutsideZeroToHundredIsRefused()
        Dim mm = DirectCast(GetType(frmGetPercentage).GetField("MMInvalidInput", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Common.Logging.GUI.LogMessageManager)
        mm.WillShow = False ' the refusal's message is modal
        Try
            Using f As New frmGetPercentage()
                f.Show() : Application.DoEvents()
                Dim txt = DirectCast(M(f, "txtPct"), TextBox)
                txt.Text = "150" : Assert.False(f.ValidateChildren())
                txt.Text = "-5" : Assert.False(f.ValidateChildren())
                Assert.Equal(100.0, f.Percentage)
                txt.Text = "40" : Assert.True(f.ValidateChildren())
                Assert.Equal(40.0, f.Percentage)
                f.Close()
            End Using
        Finally
            mm.WillShow = True
        End Try
    End Sub

    ' The progress window of a rollback is closed before the rollback reports that it is done: that report reaches no
    ' closed window.
    <Fact> Public Sub ProgressWindowClosedBeforeTheWorkEndsLetsItEnd()
        OnStaThread(Sub()
            Dim work As New Work(), f As New frmLabeledProgressBar("Reverting All Changes", 1, 0, 0)
            f.Show() : f.BindMonitorable(work) : f.Close()
            work.Done()
            Assert.True(f.IsDisposed)
        End Sub)
    End Sub
    Private Class Work : Inherits Common.Progress.BasicProgressMonitorable
        Public Sub Done()
            SetCurrent(Max)
        End Sub
    End Class

    ' A constraint added to the model while its suboption editor is open gets one row, unchecked (the editor added it a
    ' second time to the model's own list, which threw).
    <Fact> Public Sub SuboptionEditorTakesAConstraintAddedToItsModel()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim opt As New ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt)
        Dim upA As New ModelTechnologySuboption(opt, mdl, "A") : opt.ModelSuboptions.Add(upA)
        Using f As New frmEditModelTechnologySuboption(upA, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim c As New ModelConstraint(mdl, "Range") : mdl.Constraints.Add(c) : Application.DoEvents()
            Dim cons = DirectCast(M(f, "gridCons"), C1.Win.C1FlexGrid.C1FlexGrid), last As Integer = cons.Rows.Count - 1
            Assert.Equal(cons.Rows.Fixed + 2, cons.Rows.Count)
            Assert.Same(c, cons.Rows(last).DataSource)
            Assert.Equal(C1.Win.C1FlexGrid.CheckEnum.Unchecked, cons.GetCellCheck(last, cons.Cols("StringID").Index))
            f.Close()
        End Using
    End Sub
End Class
