' Configures a Stackelberg enumerative solver for a system of systems, following the same pattern
' as the single-model form. A shared constructor registers one SOS fitness assessor and one SOS
' evaluator in class-wide lists, which the base form reads through the overridden properties.
' Configuration dialogs are looked up from the runtime type of the assessor or evaluator and
' created by reflection; only the assessor dialog receives the system. The unused
' response-function grid is filled by walking the system depth first: its own items, then each
' echelon subtree, then each selected model.
Imports System.ComponentModel


''' <summary>Form for configuring <see cref="StackelbergEnumerativeSOSSolver"/>s</summary>
Public Class frmConfigureStackelEnumSOSSolver : Inherits GUI.frmConfigureStackelEnum

    ''' <summary>
    ''' Runs once for the type, so these shared lists hold a single entry each no matter how many
    ''' forms exist.
    ''' </summary>
    Shared Sub New()
        ASSESSORS.Add(New frmConfigureSolver.FitnessAssessorEntry("Summing", GetType(SummingFlatSOSFitnessAssessor)))
        EVALERS.Add(New frmConfigureSolver.EvaluatorEntry("Basic", GetType(BasicSOSEvaluator)))
    End Sub

    ''' <summary>Constructor only for IDE designer</summary>
    Protected Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>Constructor</summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal stackSolver As StackelbergEnumerativeSOSSolver,
                   ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        ' The base form also gets the solver; the typed field below keeps the SOS-specific solver
        ' type.
        MyBase.New(stackSolver, parent, utils)
        InitializeComponent()

        Me.mySOSStackEnum = stackSolver
        Me.mySOS = sos
    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this solver's events, and those bindings follow
    ''' whatever object the field holds.
    ''' </summary>
    Protected WithEvents mySOSStackEnum As StackelbergEnumerativeSOSSolver

    Protected WithEvents mySOS As SystemOfSystems


    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Setting both WithEvents fields to Nothing after the base close logic unhooks
        ' Handles-bound handlers and drops the references to the solver and the system.
        Me.mySOSStackEnum = Nothing
        mySOS = Nothing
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
    ''' An initial capacity only; the shared constructor adds a single entry.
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
        ' The dialog type comes from the evaluator's runtime type; the arguments (evaluator,
        ' Nothing, utilities) must fit one of that form's constructors, and Using disposes the
        ' dialog after ShowDialog returns its result.
        Using ec As frmConfigureEvaluator = Common.Reflection.UtilFuncs.CreateObjectInstance(
                                                   Of frmConfigureEvaluator)(EvaluationFormManager.FormType(evaler.GetType),
                                                                             evaler,
                                                                             Nothing,
                                                                             MyUtilities)
            Return ec.ShowDialog()
        End Using
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        ' Unlike the evaluator dialog, this one is given the system as its second argument, in the
        ' order (assessor, system, Nothing, utilities).
        Using ac As frmConfigureFitnessAssessor = Common.Reflection.UtilFuncs.CreateObjectInstance(
                                                      Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType),
                                                                                      assessor,
                                                                                      Me.mySOS,
                                                                                      Nothing,
                                                                                      MyUtilities)
            Return ac.ShowDialog()
        End Using
    End Function

#End Region

#Region " RF Groups Problem Formulation "

    ''' <summary>Repopulates the unused rf grid</summary>
    Protected Overrides Sub ReloadUnusedRFGrid()

        ' The system's own constraints and two dependency kinds are added first, before anything
        ' from its echelons or models.
        Me.LoadUnusedRespFuncs(Of SOSConstraint)(Me.mySOS.Constraints)
        Me.LoadUnusedRespFuncs(Of NecessitationSOSSuboptionDependency)(Me.mySOS.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Of ObviationSOSSuboptionDependency)(Me.mySOS.ObviationSuboptionDependencies)

        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'recurse into all echelons
        For Each ec As Echelon In Me.mySOS.Subechelons
            ' Each top-level echelon adds its constraints and then recurses into its children, so
            ' for echelon A with child B the order is A then B, and all of it comes before any
            ' selected model.
            Me.ReloadUnusedRFGrid(ec)
        Next

        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'recurse into selected model
        For Each [mod] As Model In Me.mySOS.SelectedModels
            ' Only models in SelectedModels are added, each through the Model overload, after
            ' every echelon subtree; a model outside that collection adds nothing.
            Me.ReloadUnusedRFGrid([mod])
        Next

    End Sub

    ''' <summary>Repopulates the unused rf grid</summary>
    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forEch As Echelon)

        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'add all of this system's questions
        Me.LoadUnusedRespFuncs(Of EchelonConstraint)(forEch.Constraints)

        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'recurse into all echelons
        For Each ec As Echelon In forEch.Subechelons
            ' Recursion ends at an echelon whose Subechelons collection is empty, and each echelon
            ' adds its items before those of its children.
            Me.ReloadUnusedRFGrid(ec)
        Next

    End Sub

    ''' <summary>Repopulates the unused rf grid</summary>
    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forMod As Model)

        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'add all of this system's questions
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(forMod.Constraints)
        ' The same three kinds as for the system itself, in the same order: constraints, then
        ' necessitation dependencies, then obviation dependencies.
        Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(forMod.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(forMod.ObviationSuboptionDependencies)
    End Sub
#End Region

End Class
'======================================================================================================================
