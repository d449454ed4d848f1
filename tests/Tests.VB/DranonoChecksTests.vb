Imports System.Windows.Forms
Imports Common.Logging
Imports DRANONO
Imports DRANONO.GUI

''' <summary>
''' Checks of DRANONO's input validation: each test builds a small system of systems and reads the
''' errors or warnings a check logs, and one test edits a normalizer grid.
''' </summary>
Public Class DranonoChecksTests
    <Fact> Public Sub MainPanelCountsTheSystemsOwnErrors()
        DranonoGuiTests.OnStaThread(Sub()
            ' The model goes into the shared driver's system, so it is removed again after the
            ' errors are read and before the main form closes.
            Dim sos As SystemOfSystems = TMODriver.INSTANCE.SystemOfSystems, mdl As New Model(sos, "Checked")
            sos.Models.Add(mdl)
            mdl.NecessitationSuboptionDependencies.Add(New NecessitationModelSuboptionDependency(mdl, "No Target"))
            Dim main As New frmTMOMain() : main.Show() : Application.DoEvents()
            ' The check runs while the faulty model is still in the system.
            Dim errs = main.CheckAllInput().Entries(LogCategories.Error)
            sos.Models.Remove(mdl)
            Dim answer As New Timer With {.Interval = 200} ' closes as the user does, answering Yes to closing unsaved
            ' Close waits in its confirmation dialog; the timer's ticks still run there and set
            ' Yes on every modal form.
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList().ForEach(Sub(x) x.DialogResult = DialogResult.Yes)
            answer.Start() : main.Close() : answer.Stop()
            Assert.Contains(errs, Function(en) en.Message.Contains("""No Target"" of model ""Checked"" has no target suboption"))
        End Sub)
    End Sub

    <Fact> Public Sub TypedLowValueLandsInItsLowColumn()
        Dim sos As New SystemOfSystems(), norm As New QuadQuadQuadNormalizer()
        Using f As New Form() ' closing it disposes the control
            ' The control type comes from the normalizer's type through NormalizerControlManager,
            ' and the control is made by reflection with the normalizer and the system as
            ' arguments.
            Dim uc = Common.Reflection.UtilFuncs.CreateObjectInstance(Of ucConfigureNormalizer)(NormalizerControlManager.ControlType(GetType(QuadQuadQuadNormalizer), sos), norm, sos)
            f.Controls.Add(uc) : f.Show() : Application.DoEvents()
            Dim g = DirectCast(DranonoGuiTests.M(uc, "gridByType"), C1.Win.C1FlexGrid.C1FlexGrid)
            ' This is the first data row whose name column mentions Cost.
            Dim r As Integer = Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).First(Function(i) CStr(g(i, g.Cols.Fixed)).Contains("Cost"))
            Dim softLowA As Integer = g.Cols.Fixed + 1 ' the captions run Soft, Medium, Hard, each Low, Medium, High, each A, B, C, G
            ' StartEditing and FinishEditing commit the text as a typed cell edit does.
            g.StartEditing(r, softLowA) : g.Editor.Text = "3.5" : g.FinishEditing()
            Assert.Equal(3.5, CDbl(g(r, softLowA)))
            ' Each level has four columns, A, B, C and G, so Soft High A lies 8 columns after Soft
            ' Low A. The value must reach only the Low column.
            Assert.NotEqual(3.5, CDbl(g(r, softLowA + 8))) ' Soft, High, A
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub GammaOfShapeOneSamplesAgreeWithItsProbabilitiesAndKeepsItsName()
        Dim d As New Distribution() With {.DistType = Distribution.eDistType.seGamma}
        d(1) = 1 : d(2) = 2 ' shape 1 is the exponential of rate 2
        ' DistVal turns the probability 0.5 into a value x. ProbVal of x must give 0.5 back to
        ' three decimals.
        Dim msg As String = "", x As Single = d.DistVal(msg, 0.5F)
        Assert.Equal(0.5, CDbl(d.ProbVal(msg, x)), 3)
        ' Converting the type to its name and back must return the gamma type.
        Assert.Equal(Distribution.eDistType.seGamma, Distribution.DistributionType(Distribution.DistributionType(Distribution.eDistType.seGamma)))
    End Sub

    <Fact> Public Sub TwoOfThreeNodeIsTrueWhenTwoOfItsChildrenAre()
        Dim n As New MofNNode(2)
        For Each v In {True, False, True} : n.AddChild(New ExpressionLiteral(v)) : Next
        ' Two of the three literals are true, which meets the threshold of 2, so the probability
        ' is exactly 1.
        Assert.Equal(1.0, n.ComputeProbabilityOfTrue(Nothing))
    End Sub

    <Fact> Public Sub ASingleValueClearedWhileInUseIsChecked()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        ' With only the single-value response in use, clearing its data must leave the check
        ' something to return.
        Dim con = mdl.CostConstraint : con.UseCumulativeResponses = False : con.UseSingleValueResponse = True
        con.ClearSingleValueResponseData()
        Assert.NotNull(con.CheckAllResponseData(Nothing))
    End Sub

    <Fact> Public Sub ObviatingEverySuboptionOfAnOptionIsReported()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim opt As New ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt)
        opt.ModelSuboptions.Add(New ModelTechnologySuboption(opt, mdl, "A"))
        Dim dep As New ObviationModelSuboptionDependency(mdl, "No Radar")
        ' One term per suboption makes the dependency obviate every suboption of the option.
        ' ToList iterates over a snapshot of the list.
        For Each so In opt.ModelSuboptions.ToList()
            Dim term As New SuboptionDependencyTerm(dep) : term.Suboptions.Add(so) : dep.SuboptionTerms.Add(term)
        Next
        Assert.Contains(dep.CheckNotObviatingAllOfAnOption(Nothing).Entries(LogCategories.Error), Function(en) en.Message.Contains("""No Radar"" of model ""Site"" obviates all suboptions of"))
    End Sub

    <Fact> Public Sub TwoHardNecessitationsOfOneSuboptionAreNoConflict()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim radar As New ModelTechnologyOption(mdl, "Radar"), power As New ModelTechnologyOption(mdl, "Power")
        mdl.LocalTechnologyOptions.Add(radar) : mdl.LocalTechnologyOptions.Add(power)
        Dim wheels As New SOSTechnologyOption(sos, "Wheels"), motor As New SOSTechnologyOption(sos, "Motor")
        sos.TechnologyOptions.Add(wheels) : sos.TechnologyOptions.Add(motor)
        ' Makes d a hard necessitation of target through one term that holds only the term
        ' suboption.
        Dim need = Sub(d As SuboptionDependency, target As TechnologySuboption, term As TechnologySuboption)
                       d.TargetSuboption = target : d.Stiffness = ResponseFunction.StiffnessLevel.Hard
                       Dim t As New SuboptionDependencyTerm(d) : t.Suboptions.Add(term) : d.SuboptionTerms.Add(t)
                   End Sub
        ' Each pass adds an identical pair, in the model and in the system, so the same suboption
        ' is necessitated twice.
        For i = 1 To 2 ' both say: the first suboption of one option needs the first of the other
            Dim md As New NecessitationModelSuboptionDependency(mdl, "M" & i) : mdl.NecessitationSuboptionDependencies.Add(md)
            ' No suboptions are added before indexing at 0, so each new option already has a first
            ' suboption.
            need(md, power.ModelSuboptions(0), radar.ModelSuboptions(0))
            Dim sd As New NecessitationSOSSuboptionDependency(sos, "S" & i) : sos.NecessitationSuboptionDependencies.Add(sd)
            need(sd, motor.SOSSuboptions(0), wheels.SOSSuboptions(0))
        Next
        ' Duplicates that need the same suboption must log no error in either the model check or
        ' the system check.
        Assert.Empty(mdl.CheckNotNecessitatingMultipleSuboptionsOfOption(New Log()).Entries(LogCategories.Error))
        Assert.Empty(sos.CheckNotNecessitatingMultipleSuboptionsOfOption(New Log()).Entries(LogCategories.Error))
    End Sub

    <Fact> Public Sub AvailabilitysDefaultSingleValueLimitSitsBelowItsObjective()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim sosMeas As New AvailabilitySOSReliabilityMeasure(New SOSFunction(sos, "Mission"))
        ' The system-level measure must raise no warning about how its limit and objective relate.
        Assert.Empty(sosMeas.CheckAllLimitObjectiveTypeRelationships(Nothing).Entries(LogCategories.Warning))
        For Each m As ResponseFunction In {New AvailabilityEchelonReliabilityMeasure(New EchelonFunction(New Echelon(sos), "Mission")),
                                           New AvailabilityModelReliabilityMeasure(New ModelFunction(mdl, "Mission"))}
            m.EvaluationMode = ResponseFunction.EvaluationModeEnum.Indirect : m.UseSingleValueResponse = True
            ' TypeName names the measure in a failure message.
            Assert.True(m.SingleValueResponseData.Limit < m.SingleValueResponseData.Objective, m.TypeName)
        Next
    End Sub

    <Fact> Public Sub AModelWithNoOptionOrNoneSelectedIsReported()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        ' First there is no option at all, then one option left unselected; each case must log its
        ' own error.
        Assert.Contains(mdl.VerifyUsability(Nothing).Entries(LogCategories.Error), Function(en) en.Message.Contains("must have at least 1 local or shared technology option"))
        Dim opt As New ModelTechnologyOption(mdl, "Radar") : mdl.LocalTechnologyOptions.Add(opt) : opt.IsSelected = False
        Assert.Contains(mdl.VerifyUsability(Nothing).Entries(LogCategories.Error), Function(en) en.Message.Contains("must have at least 1 technology option or variable selected"))
    End Sub

    <Fact> Public Sub ACompoundCutsetCopiedForAnotherFunctionBelongsToIt()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim mission As New ModelFunction(mdl, "Mission"), patrol As New ModelFunction(mdl, "Patrol")
        ' The cutset belongs to mission and holds two components; its clone for patrol must point
        ' at patrol.
        Dim cs As New ParallelCutset(mission, "P") : cs.Terms.Add(New ModelComponent(mdl, "A")) : cs.Terms.Add(New ModelComponent(mdl, "B"))
        Assert.Same(patrol, cs.Clone(patrol).Function)
    End Sub
End Class
