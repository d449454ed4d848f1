' Configures a manual solver for a system of systems, extending the general manual solver form. It
' keeps the system of systems and its solver, and it opens the evaluator and fitness-assessor
' dialogs by building them through reflection. It fills the unused response-function grid by
' loading the system's own constraints and dependencies, then walking its echelon tree and its
' selected models.
Imports Common.Reflection

Public Class frmConfigureManualSOSSolver
    Inherits frmConfigureManualSolver

#Region " Properties "

    Protected WithEvents myManSOSSolver As ManualSOSSolver
    Protected WithEvents mySOS As SystemOfSystems

#End Region

#Region " Methods "

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        myManSOSSolver = Nothing
        mySOS = Nothing

    End Sub

    Protected Overrides Function DisplayEvaluatorForm(evaler As Evaluator) As System.Windows.Forms.DialogResult
        ' The dialog type is looked up from the evaluator's runtime type and built by reflection
        ' with the evaluator, Nothing and the shared utilities; Using disposes it once ShowDialog
        ' returns its result.
        Using evalerForm = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureEvaluator)(EvaluationFormManager.FormType(evaler.GetType()), New Object() {evaler, Nothing, Me.MyUtilities})
            Return evalerForm.ShowDialog()
        End Using
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(assessor As FitnessAssessor) As System.Windows.Forms.DialogResult
        ' Unlike the evaluator dialog, this form also receives mySOS, so the public constructor
        ' must have set it first.
        Using ftnsAssessorForm = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType()), New Object() {assessor, mySOS, Nothing, Me.MyUtilities})
            Return ftnsAssessorForm.ShowDialog()
        End Using
    End Function

    Protected Overrides Sub ReloadUnusedRFGrid()
        Call Me.LoadUnusedRespFuncs(Of SOSConstraint)(mySOS.Constraints)
        Call Me.LoadUnusedRespFuncs(Of NecessitationSOSSuboptionDependency)(mySOS.NecessitationSuboptionDependencies)
        Call Me.LoadUnusedRespFuncs(Of ObviationSOSSuboptionDependency)(mySOS.ObviationSuboptionDependencies)
        ' Each top-level echelon goes to the Echelon overload, which recurses, so echelon
        ' constraints at every depth are loaded.
        For Each ech As Echelon In mySOS.Subechelons
            Me.ReloadUnusedRFGrid(ech)
        Next
        ' Only selected models are visited, so constraints and dependencies of unselected models
        ' stay out of the grid.
        For Each [mod] As Model In mySOS.SelectedModels
            Me.ReloadUnusedRFGrid([mod])
        Next
    End Sub

    ''' <summary>
    ''' Recursion stops at echelons with no subechelons; a cyclic echelon tree would recurse without
    ''' end.
    ''' </summary>
    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forEch As Echelon)
        Call Me.LoadUnusedRespFuncs(Of EchelonConstraint)(forEch.Constraints)
        For Each subech As Echelon In forEch.Subechelons
            Me.ReloadUnusedRFGrid(subech)
        Next
    End Sub

    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forMod As Model)
        Call Me.LoadUnusedRespFuncs(Of ModelConstraint)(forMod.Constraints)
        Call Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(forMod.NecessitationSuboptionDependencies)
        Call Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(forMod.ObviationSuboptionDependencies)
    End Sub

    ''' <summary>
    ''' Designer-only constructor; it leaves myManSOSSolver and mySOS as Nothing.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' manSolver also goes to the base constructor, which keeps it as the untyped myManSolver; here
    ''' it is kept again as the SOS-specific type.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal manSolver As ManualSOSSolver, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(manSolver, parent, utils)

        Call Me.InitializeComponent()

        Me.myManSOSSolver = manSolver
        Me.mySOS = sos

    End Sub

#End Region

End Class
