' Configures a multi-objective optimizer for system-of-systems solving. It offers its own fixed
' lists of evaluator and fitness assessor choices, which the shared constructor fills once. It
' opens each choice's settings dialog through a form type looked up from the object's runtime
' type. The unused response function grid is rebuilt by walking the system of systems, then its
' subechelon tree, then its selected models. The system is held in mySOS, which the public
' constructor sets, OnLoad binds, and closing clears.
Option Explicit On

Imports DRANONO
Imports Common
Imports Common.Collections


''' <summary>Provides a form for configuring SOLLENIX MO Algorithms for use with System Of Systems solving.</summary>
''' <remarks></remarks>
Partial Public Class frmConfigureJEGAMOSOSOptimizer
    Inherits frmConfigureJEGAMOOptmizer

#Region "Static Members"

    ''' <summary>
    ''' Shared by every instance and filled in Shared Sub New; the capacity of 2 is only an initial
    ''' size.
    ''' </summary>
    Private Shared ReadOnly EVALERS As New Collections.List(Of EvaluatorEntry)(2)

    Private Shared ReadOnly ASSESSORS As New Collections.List(Of FitnessAssessorEntry)(2)

#End Region

    Protected Overrides ReadOnly Property Evaluators() As Collections.IReadOnlyList(Of EvaluatorEntry)
        Get
            Return EVALERS
        End Get
    End Property

    Protected Overrides ReadOnly Property FitnessAssessors() As Collections.IReadOnlyList(Of FitnessAssessorEntry)
        Get
            Return ASSESSORS
        End Get
    End Property

    Protected Overrides Function CreateEvaluator(ByVal evalEntry As EvaluatorEntry) As Evaluator
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the dialog by reflection, passing the evaluator, Nothing and the utilities to its
    ''' constructor; Using disposes it once ShowDialog returns.
    ''' </summary>
    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As System.Windows.Forms.DialogResult
        ' Create the form.
        Using frm As frmConfigureEvaluator = _
              Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureEvaluator)( _
                 EvaluationFormManager.FormType(evaler.GetType), _
                 evaler, Nothing, Me.MyUtilities)
            Return frm.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Takes the same path as the evaluator dialog, but also passes mySOS to the assessor form's
    ''' constructor.
    ''' </summary>
    Protected Overloads Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As System.Windows.Forms.DialogResult
        ' Create the form.
        Using frm As frmConfigureFitnessAssessor = _
              Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureFitnessAssessor)(FitnessAssessmentFormManager.FormType(assessor.GetType), _
                 assessor, Me.mySOS, Nothing, Me.MyUtilities)
            Return frm.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Loads the system-level constraints and both dependency kinds first, then each subechelon
    ''' tree, then each selected model.
    ''' </summary>
    Protected Overrides Sub ReloadUnusedRFGrid()
        'The unused ones now can only be whatever is left in the model and the such.
        'Add the stuff from the SOS
        Me.LoadUnusedRespFuncs(Of SOSConstraint)(Me.mySOS.Constraints)
        Me.LoadUnusedRespFuncs(Of NecessitationSOSSuboptionDependency)(Me.mySOS.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Of ObviationSOSSuboptionDependency)(Me.mySOS.ObviationSuboptionDependencies)

        'Add the funcs from the subechelons
        For Each ec As Echelon In Me.mySOS.Subechelons
            Me.ReloadUnusedRFGrid(ec)
        Next

        'Now add the funcs from selected models
        For Each m As Model In Me.mySOS.SelectedModels
            Me.ReloadUnusedRFGrid(m)
        Next
    End Sub

    ''' <summary>
    ''' Recurses depth-first, loading only echelon constraints at each level, and stops at echelons
    ''' with no subechelons.
    ''' </summary>
    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forEch As Echelon)
        Me.LoadUnusedRespFuncs(Of EchelonConstraint)(forEch.Constraints)
        'Now add the funcs from subechelons.
        For Each ec As Echelon In forEch.Subechelons
            ReloadUnusedRFGrid(ec)
        Next
    End Sub

    ''' <summary>
    ''' A model contributes its constraints plus both suboption dependency kinds, mirroring the
    ''' system level.
    ''' </summary>
    Protected Overridable Overloads Sub ReloadUnusedRFGrid(ByVal forMod As Model)
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(forMod.Constraints)
        Me.LoadUnusedRespFuncs(Of NecessitationModelSuboptionDependency)(forMod.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Of ObviationModelSuboptionDependency)(forMod.ObviationSuboptionDependencies)
    End Sub

    ''' <summary>
    ''' Searches from the model's own SystemOfSystems rather than mySOS, returning the first owning
    ''' echelon in depth-first order, or Nothing if no echelon owns the model.
    ''' </summary>
    Private Function FindEchelon(ByVal forMod As Model) As Echelon
        'First, see if it's first found on a subechelon.
        For Each ec As Echelon In forMod.SystemOfSystems.Subechelons
            Dim ret As Echelon = Me.FindEchelon(forMod, ec)
            If ret IsNot Nothing Then Return ret
        Next
        Return Nothing
    End Function

    Private Function FindEchelon(ByVal forMod As Model, _
                                 ByVal withinEch As Echelon) As Echelon

        ' This echelon is checked before its children, so a model owned at two levels resolves to
        ' the outer echelon.
        If withinEch.OwnedModels.Contains(forMod) Then
            'Found it. return this one.
            Return withinEch
        End If

        For Each ec As Echelon In withinEch.Subechelons
            Dim ret As Echelon = Me.FindEchelon(forMod, ec)
            If ret IsNot Nothing Then Return ret
        Next

        Return Nothing
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Skipped in design mode, where the parameterless constructor has left mySOS unset.
        If Not Me.DesignMode Then
            'setup the design space summary.
            Me.rtbDesSpace.Text = Me.mySOLLENIXInterface.GetDesignSpace.Summarize
            Me.SOSBindingSource.DataSource = Me.mySOS
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The base handler runs while mySOS is still set; the reference is dropped only
        ' afterwards.
        MyBase.OnFormClosed(e)
        Me.mySOS = Nothing
    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Runs once before the class is first used, so each shared list holds exactly one entry for
    ''' the life of the program.
    ''' </summary>
    Shared Sub New()
        EVALERS.Add(New EvaluatorEntry("Basic", _
                                       GetType(BasicSOSEvaluator)))

        ASSESSORS.Add(New FitnessAssessorEntry("Summing Flat", GetType(SummingFlatSOSFitnessAssessor)))
    End Sub

    ''' <summary>
    ''' Leaves mySOS as Nothing and skips the base constructor's interface and parent arguments.
    ''' </summary>
    Protected Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal m As SystemOfSystems, _
                   ByVal jInterface As JEGAMOOptimizer, _
                   ByVal parent As Form, _
                   ByVal utils As TMOForm.Utilities)
        ' Only stores the system here; the design-space summary and the data binding wait for
        ' OnLoad.
        MyBase.New(jInterface, parent, utils)
        Me.InitializeComponent()

        'For loading later.
        Me.mySOS = m
    End Sub

#End Region

#Region "Properties"

#Region "SOS"

    Protected WithEvents mySOS As SystemOfSystems

#End Region

#End Region
End Class
