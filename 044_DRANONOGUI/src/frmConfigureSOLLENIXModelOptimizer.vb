' A configuration dialog, derived from frmConfigureSOLLENIX, that works on one Model and offers
' one evaluator choice. Both create methods return Nothing. The display methods look up a form
' type from the runtime type of the given evaluator or assessor and build that form by reflection.
' The Model given to the public constructor feeds the assessor form, the unused response-function
' reload and the binding set in OnLoad. It is cleared when the form closes.
Imports Common.Collections
Imports Common.Reflection

Public Class frmConfigureSOLLENIXModelOptimizer
    Inherits frmConfigureSOLLENIX

#Region " Class Data "

    ''' <summary>
    ''' Filled once by the shared constructor, and the same list is returned to every instance
    ''' through Evaluators.
    ''' </summary>
    Private Shared ReadOnly EVALERS As List(Of EvaluatorEntry)

    Protected WithEvents myModel As Model

#End Region

#Region " Evaluator Methods "

    Protected Overrides ReadOnly Property Evaluators() As IReadOnlyList(Of frmConfigureSolver.EvaluatorEntry)
        Get
            Return EVALERS
        End Get
    End Property

    Protected Overrides Function CreateEvaluator(ByVal evalEntry As frmConfigureSolver.EvaluatorEntry) As Evaluator
        Return Nothing
    End Function

    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As DialogResult
        ' The array is matched against a constructor of the looked-up form type, so its order
        ' matters; the evaluator form gets Nothing in the second slot, where the assessor form
        ' gets myModel.
        Using f As frmConfigureEvaluator = _
               CreateObjectInstance(Of frmConfigureEvaluator)( _
                  EvaluationFormManager.FormType(evaler.GetType), _
                  New Object() {evaler, Nothing, Me.MyUtilities})
            Return f.ShowDialog
        End Using
    End Function

#End Region

#Region " Assessor Methods "

    Protected Overrides Function CreateFitnessAssessor(ByVal evalEntry As frmConfigureSolver.FitnessAssessorEntry) As FitnessAssessor
        Return Nothing
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        Using f As frmConfigureFitnessAssessor = _
               CreateObjectInstance(Of frmConfigureFitnessAssessor)( _
                  FitnessAssessmentFormManager.FormType(assessor.GetType), _
                  New Object() {assessor, myModel, Nothing, Me.MyUtilities})
            Return f.ShowDialog
        End Using
    End Function

#End Region

#Region " Response Function Group Methods "

    Protected Overrides Sub ReloadUnusedRFGrid()

        LoadUnusedRespFuncs(Of ModelConstraint)(Me.myModel.Constraints)
        LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(Me.myModel.NecessitationSuboptionDependencies)
        LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(Me.myModel.ObviationSuboptionDependencies)

    End Sub

#End Region

#Region " Construction "

    Shared Sub New()

        EVALERS = New List(Of EvaluatorEntry)(2)
        EVALERS.Add(New EvaluatorEntry("Basic", GetType(BasicModelEvaluator)))

    End Sub

    ''' <summary>
    ''' myModel stays Nothing here, which is why OnLoad does its model work only outside design
    ''' mode.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()

    End Sub

    Public Sub New(ByVal m As Model, ByVal jInterface As SOLLENIXInterface, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(jInterface, parent, utils)
        InitializeComponent()
        Me.myModel = m

    End Sub

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        If Not Me.DesignMode Then

            ' The cast throws InvalidCastException if the interface passed in is not a
            ' SolverInterface.
            Me.rtbDesSpace.Text = CType(Me.mySOLLENIXInterface, SolverInterface).GetDesignSpace.Summarize()

            ' Do not databind the following with checks.
            Me.ModelBindingSource.DataSource = Me.myModel

        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Setting a WithEvents field to Nothing also detaches any handlers bound to the old Model.
        Me.myModel = Nothing
    End Sub

#End Region

End Class
