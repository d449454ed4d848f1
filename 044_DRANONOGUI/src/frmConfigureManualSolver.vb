' Configures a manual solver, but only to display the evaluator and fitness assessor the solver
' already holds. The constructor copies both from the solver into single-entry lists, which are
' exposed through Evaluators and FitnessAssessors, and it disables both selection combo boxes. The
' creation overrides throw instead of building new objects. Validation runs the base algorithm-tab
' checks only when a solver is present, then merges their results into the caller's log.
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports DRANONO

Public Class frmConfigureManualSolver
    Inherits frmConfigureSolver


#Region " Properties "

    Protected WithEvents myManSolver As ManualSolver

    Public ReadOnly Property Solver() As ManualSolver
        Get
            Return myManSolver
        End Get
    End Property

#End Region

#Region " Methods "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        myManSolver = Nothing

    End Sub

    ''' <summary>
    ''' Always throws ApplicationError, because this form never builds a new evaluator from an
    ''' entry; the disabled combo box keeps the user from asking for one.
    ''' </summary>
    Protected Overrides Function CreateEvaluator(ByVal evalEntry As EvaluatorEntry) As Evaluator
        Throw New ApplicationError("The input forms for manual solvers cannot create evaluators or fitness assessors.  " & _
                "They are constrained to only display the evaluators and fitness assessors that were used by the original that " & _
                "generated the original solution.")
    End Function

    Protected Overrides Function CreateFitnessAssessor(ftnsEntry As FitnessAssessorEntry) As FitnessAssessor
        Throw New ApplicationError("The input forms for manual solvers cannot create evaluators or fitness assessors.  " & _
                "They are constrained to only display the evaluators and fitness assessors that were used by the original that " & _
                "generated the original solution.")
    End Function

    ''' <summary>
    ''' Capacity 1 matches the single entry the public constructor adds; the designer constructor
    ''' leaves it empty.
    ''' </summary>
    Private _evalers As New Common.Collections.List(Of EvaluatorEntry)(1)
    Protected Overrides ReadOnly Property Evaluators As Common.Collections.IReadOnlyList(Of frmConfigureSolver.EvaluatorEntry)
        Get
            Return _evalers
        End Get
    End Property

    Private _ftnsAssessors As New Common.Collections.List(Of FitnessAssessorEntry)(1)
    Protected Overrides ReadOnly Property FitnessAssessors As Common.Collections.IReadOnlyList(Of frmConfigureSolver.FitnessAssessorEntry)
        Get
            Return _ftnsAssessors
        End Get
    End Property

    ''' <summary>
    ''' With no solver, errLog comes back unchanged. Otherwise the base checks write into a fresh
    ''' log, which is merged into errLog, and the merged log is returned.
    ''' </summary>
    Protected Overrides Function UpdateAlgorithmTabErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'validate members that are unique to this form
        If (myManSolver Is Nothing) Then Return errLog

        'validate members whose validation is shared with other non-manual solver forms
        Dim baseLog As New Log()
        MyBase.UpdateAlgorithmTabErrorIndicators(baseLog)
        Return errLog.Merge(baseLog)

    End Function

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "Manual Solver Configuration.html"
        End Get
    End Property

    ''' <summary>
    ''' Designer-only constructor; the solver, the evaluator, the fitness assessor and both entry
    ''' lists stay unset or empty.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal manSolver As ManualSolver, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(manSolver, parent, utils)

        Call Me.InitializeComponent()

        Me.myManSolver = manSolver
        ' myEvaluator and myFitnessAssessor are inherited fields, taken from the solver so the
        ' form shows exactly what it uses. If either is Nothing, the StringID reads below throw.
        Me.myEvaluator = Me.myManSolver.Evaluator
        Me.myFitnessAssessor = Me.myManSolver.FitnessAssessor

        Me._evalers.Add(New EvaluatorEntry(Me.myEvaluator.StringID, Me.myEvaluator.GetType()))
        ' Disabled so no other evaluator can be chosen, since CreateEvaluator would refuse to
        ' build one.
        Me.comboEvaler.Enabled = False

        Me._ftnsAssessors.Add(New FitnessAssessorEntry(Me.myFitnessAssessor.StringID, Me.myFitnessAssessor.GetType()))
        Me.comboFtnsAssess.Enabled = False

    End Sub

#End Region

End Class
