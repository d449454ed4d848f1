Public Class frmConfigureManualModelSolver
    Inherits Global.DRANONO.GUI.frmConfigureManualSolver

    ''' <summary>
    ''' Setting the WithEvents fields to Nothing detaches their event handlers once the form is
    ''' closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Me.myManModelSolver = Nothing
        Me.myModel = Nothing
    End Sub

    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As DialogResult
        ' The dialog's type comes from the evaluator's runtime type, and Using disposes it once
        ' ShowDialog returns.
        Using evalerForm As frmConfigureEvaluator = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureEvaluator)(EvaluationFormManager.FormType(evaler.GetType), New Object() {evaler, Nothing, Me.MyUtilities})
            Return evalerForm.ShowDialog()
        End Using
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        ' The model is passed as the assessor form's context.
        Using assessorForm As frmConfigureFitnessAssessor = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType), New Object() {assessor, Me.myModel, Nothing, Me.MyUtilities})
            Return assessorForm.ShowDialog
        End Using
    End Function

    ''' <summary>
    ''' Only the model's own constraints and dependencies are offered for grouping.
    ''' </summary>
    Protected Overrides Sub ReloadUnusedRFGrid()

        ' add all ModelConstraints
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(Me.myModel.Constraints)

        ' add all NecessitationModelSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(Me.myModel.NecessitationSuboptionDependencies)

        ' add all ObviationModelSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(Me.myModel.ObviationSuboptionDependencies)

    End Sub

    'This method is not allowed to ever be called. It just performs some
    'necessary design time tasks.
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' m must not be Nothing, since ReloadUnusedRFGrid reads myModel without checking.
    ''' </summary>
    Public Sub New(ByVal m As Model, ByVal manSolver As ManualModelSolver, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(manSolver, parent, utils)

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        Me.myManSolver = manSolver
        Me.myManModelSolver = manSolver
        Me.myModel = m

    End Sub

#Region " Properties "

    Protected WithEvents myManModelSolver As ManualModelSolver
    Protected WithEvents myModel As Model

#End Region

End Class
