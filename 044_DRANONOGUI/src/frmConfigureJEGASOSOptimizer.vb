' Lets the user set up an optimizer for one SystemOfSystems, on top of the base SOLLENIX
' configuration form. The constructor stores the SOS; OnLoad then shows the design-space summary
' and binds the SOS for display, and OnFormClosed releases it. The evaluator and fitness-assessor
' choices come from shared lists filled once by the shared constructor. Their settings dialogs are
' picked by the runtime type of the chosen object and built by reflection. ReloadUnusedRFGrid
' walks the SOS, its echelon tree and its selected models, loading each constraint and dependency
' collection into the unused grid.
Imports Common

Public Class frmConfigureJEGASOSOptimizer
    Inherits Global.DRANONO.GUI.frmConfigureSOLLENIX

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' The parameterless designer constructor never sets mySOS, so without this guard both
        ' lines would dereference Nothing in the designer.
        If Not Me.DesignMode Then

            ' load the alternatives rtb with the summary of the
            ' current alternatives for my SOS.
            Me.rtbDesSpace.Text = Me.mySOLLENIXInterface.GetDesignSpace().Summarize()
            Me.SOSBindingSource.DataSource = Me.mySOS

        End If

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)

        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field after the base handling also unhooks any handlers bound to
        ' the SOS.
        Me.mySOS = Nothing

    End Sub

    Protected Overrides ReadOnly Property Evaluators() As Common.Collections.IReadOnlyList(Of frmConfigureSolver.EvaluatorEntry)
        Get
            Return frmConfigureJEGASOSOptimizer.EVALERS
        End Get
    End Property

    Protected Overrides ReadOnly Property FitnessAssessors() As Common.Collections.IReadOnlyList(Of frmConfigureSolver.FitnessAssessorEntry)
        Get
            Return frmConfigureJEGASOSOptimizer.ASSESSORS
        End Get
    End Property

    Protected Overrides Function CreateEvaluator(ByVal evalEntry As frmConfigureSolver.EvaluatorEntry) As Evaluator
        Return Nothing
    End Function

    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As DialogResult
        ' The argument array (evaluator, Nothing, utilities) must match a constructor of the form
        ' type that the manager returns for the evaluator's runtime type.
        Using evalerForm As frmConfigureEvaluator = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureEvaluator)(EvaluationFormManager.FormType(evaler.GetType), New Object() {evaler, Nothing, Me.MyUtilities})
            Return evalerForm.ShowDialog()
        End Using
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        ' Unlike the evaluator form, the assessor form also receives the SOS as its second
        ' argument.
        Using assessorForm As frmConfigureFitnessAssessor = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType), New Object() {assessor, Me.mySOS, Nothing, Me.MyUtilities})
            Return assessorForm.ShowDialog
        End Using
    End Function

    Protected Overrides Sub ReloadUnusedRFGrid()

        ' add all SOSConstraints
        Me.LoadUnusedRespFuncs(Of SOSConstraint)(Me.mySOS.Constraints)

        ' add all NecessitationSOSSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of NecessitationSOSSuboptionDependency)(Me.mySOS.NecessitationSuboptionDependencies)

        ' add all ObviationSOSSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of ObviationSOSSuboptionDependency)(Me.mySOS.ObviationSuboptionDependencies)

        ' Echelons only contribute their own constraints; models are loaded from SelectedModels
        ' instead, so each selected model is handled once whatever echelon owns it.
        For Each ech As Echelon In Me.mySOS.Subechelons
            Me.ReloadUnusedRFGrid(ech)
        Next ech

        For Each [mod] As Model In Me.mySOS.SelectedModels
            Me.ReloadUnusedRFGrid([mod])
        Next [mod]

    End Sub

    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forEch As Echelon)

        ' add all EchelonConstraints
        Me.LoadUnusedRespFuncs(Of EchelonConstraint)(forEch.Constraints)

        ' The recursion is depth-first and stops at echelons with no subechelons.
        For Each ech As Echelon In forEch.Subechelons
            Me.ReloadUnusedRFGrid(ech)
        Next ech

    End Sub

    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forMod As Model)

        ' add all ModelConstraints
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(forMod.Constraints)

        ' add all NecessitationModelSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(forMod.NecessitationSuboptionDependencies)

        ' add all ObviationModelSuboptionDependencies
        Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(forMod.ObviationSuboptionDependencies)

    End Sub

    ''' <summary>
    ''' Starts from the model's own SystemOfSystems and returns the first top-level branch whose
    ''' search succeeds, or Nothing if no echelon owns the model.
    ''' </summary>
    Private Function FindEchelon(ByVal forMod As Model) As Echelon

        For Each ech As Echelon In forMod.SystemOfSystems.Subechelons

            Dim val As Echelon = FindEchelon(forMod, ech)

            If val IsNot Nothing Then
                Return val
            End If

        Next ech

        Return Nothing

    End Function

    Private Function FindEchelon(ByVal forMod As Model, ByVal withinEch As Echelon) As Echelon

        ' An echelon is checked before its children, so the first owner found in pre-order wins.
        If withinEch.OwnedModels.Contains(forMod) Then
            Return withinEch
        End If

        For Each ech As Echelon In withinEch.Subechelons
            Dim val As Echelon = FindEchelon(forMod, ech)

            If val IsNot Nothing Then
                Return val
            End If
        Next ech

        Return Nothing

    End Function

#Region " Class Interface "

#Region " Shared Interface "

    ''' <summary>
    ''' Each list gets one entry in the shared constructor, below the capacity of 2.
    ''' </summary>
    Private Shared ReadOnly EVALERS As New Common.Collections.List(Of frmConfigureSolver.EvaluatorEntry)(2)
    Private Shared ReadOnly ASSESSORS As New Common.Collections.List(Of frmConfigureSolver.FitnessAssessorEntry)(2)

    ''' <summary>
    ''' Runs once, before the type is first used, so the lists are filled before Evaluators or
    ''' FitnessAssessors return them.
    ''' </summary>
    Shared Sub New()

        EVALERS.Add(New frmConfigureSolver.EvaluatorEntry("Basic", GetType(BasicSOSEvaluator)))
        ASSESSORS.Add(New frmConfigureSolver.FitnessAssessorEntry("Summing Flat", GetType(SummingFlatSOSFitnessAssessor)))

    End Sub

#End Region

#Region " Construction "

    'This method is not allowed to ever be called. It just performs some
    'necessary design time tasks.
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' mySOS is assigned here and must not be Nothing, because OnLoad and ReloadUnusedRFGrid
    ''' dereference it.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal jInterface As SOLLENIXInterface, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(jInterface, parent, utils)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.mySOS = sos

    End Sub

#End Region

#Region " Properties "

    Protected WithEvents mySOS As SystemOfSystems

#End Region

#End Region

End Class
