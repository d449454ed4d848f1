' Configures a Stackelberg enumerative solver that works on a single Model, building on the shared
' Stackelberg base form. A shared constructor registers one fitness assessor type and one
' evaluator type in class-wide lists, and the overridden properties hand those lists to the base
' form so it can offer them. When the base form asks for an assessor or evaluator to be
' configured, the dialog type is looked up from the object's runtime type and created by
' reflection; only the assessor dialog also receives the model. The model's constraints and
' suboption dependencies fill the unused response-function grid, and both stored references are
' cleared when the form closes.
Partial Public Class frmConfigureStackelEnumModelSolver : Inherits GUI.frmConfigureStackelEnum

    ''' <summary>
    ''' Runs once for the type before its first use, so each list gets its single entry exactly once
    ''' however many forms are opened, and every instance shares the same lists.
    ''' </summary>
    Shared Sub New()
        ASSESSORS.Add(New frmConfigureSolver.FitnessAssessorEntry("Summing", GetType(SummingModelFitnessAssessor)))
        EVALERS.Add(New frmConfigureSolver.EvaluatorEntry("Basic", GetType(BasicModelEvaluator)))
    End Sub

    ''' <summary>Constructor for IDE DesignerS</summary>
    Protected Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>Constructor</summary>
    Public Sub New(ByVal m As Model, ByVal stackSolver As StackelbergEnumerativeModelSolver,
                   ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        ' The base form receives the solver as well; this class keeps its own typed copy so it can
        ' reach the model-specific solver members.
        MyBase.New(stackSolver, parent, utils)
        InitializeComponent()

        Me.myModelStackEnum = stackSolver
        Me.myModel = m
    End Sub

    ''' <summary>
    ''' Declared WithEvents so Handles clauses can bind to the solver's events; assigning a new
    ''' value moves those handlers to the new object.
    ''' </summary>
    Protected WithEvents myModelStackEnum As StackelbergEnumerativeModelSolver

    Protected WithEvents myModel As Model


    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents fields after the base close logic detaches any Handles-bound
        ' handlers, so the closed form stops reacting to the solver and model and stops
        ' referencing them.
        Me.myModelStackEnum = Nothing
        Me.myModel = Nothing
    End Sub


#Region "Fitness Assessor/Evaler"

    '''----------------------------------------------------------------------------------------------------------------------
    '''<summary>List of supported evaluators assessors</summary>
    Protected Overrides ReadOnly Property Evaluators As Common.Collections.IReadOnlyList(Of frmConfigureSolver.EvaluatorEntry)
        Get
            Return EVALERS
        End Get
    End Property
    ''' <summary>
    ''' The capacity of 2 is only an initial size; the shared constructor adds one entry.
    ''' </summary>
    Private Shared ReadOnly EVALERS As New Common.Collections.List(Of frmConfigureSolver.EvaluatorEntry)(2)

    '''----------------------------------------------------------------------------------------------------------------------
    '''<summary>List of supported Fitness Assessors</summary>
    Protected Overrides ReadOnly Property FitnessAssessors As Common.Collections.IReadOnlyList(Of frmConfigureSolver.FitnessAssessorEntry)
        Get
            Return ASSESSORS
        End Get
    End Property
    Private Shared ReadOnly ASSESSORS As New Common.Collections.List(Of frmConfigureSolver.FitnessAssessorEntry)(2)

    '''----------------------------------------------------------------------------------------------------------------------
    '''<summary>Creates an instance of a specific evaluator</summary>
    Protected Overrides Function CreateEvaluator(ByVal evalEntry As frmConfigureSolver.EvaluatorEntry) As Evaluator
        Return Nothing
    End Function

    '''----------------------------------------------------------------------------------------------------------------------
    '''<summary>creates the form for configuring an evaluator</summary>
    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As DialogResult
        ' FormType maps the evaluator's runtime type to a dialog type, and the dialog is built
        ' with the arguments (evaluator, Nothing, utilities), which must match one of its
        ' constructors; Using disposes it once ShowDialog returns, and the dialog result goes back
        ' to the base form.
        Using ec As frmConfigureEvaluator = Common.Reflection.UtilFuncs.CreateObjectInstance(
                                                   Of frmConfigureEvaluator)(EvaluationFormManager.FormType(evaler.GetType),
                                                                             evaler,
                                                                             Nothing,
                                                                             MyUtilities)
            Return ec.ShowDialog()
        End Using
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        ' Same pattern as the evaluator dialog, but the argument list is (assessor, model,
        ' Nothing, utilities), so the assessor dialog can read the model it scores.
        Using ac As frmConfigureFitnessAssessor = Common.Reflection.UtilFuncs.CreateObjectInstance(
                                                      Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType),
                                                                                      assessor,
                                                                                      Me.myModel,
                                                                                      Nothing,
                                                                                      MyUtilities)
            Return ac.ShowDialog()
        End Using
    End Function

#End Region


#Region " RF Groups Problem Formulation "

    ''' <summary>Repopulates the unused rf grid</summary>
    Protected Overrides Sub ReloadUnusedRFGrid()
        ' Each call adds one kind of response function, chosen by the generic argument, in this
        ' order: constraints, then necessitation dependencies, then obviation dependencies. It
        ' reads myModel, which is set only from construction until the form closes.
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(Me.myModel.Constraints)
        Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(Me.myModel.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(Me.myModel.ObviationSuboptionDependencies)
    End Sub
#End Region
End Class
'======================================================================================================================
