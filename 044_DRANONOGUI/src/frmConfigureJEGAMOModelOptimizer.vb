Imports Common.Collections
Imports Common.Reflection

Partial Public Class frmConfigureJEGAMOModelOptimizer
    Inherits frmConfigureJEGAMOOptmizer

#Region " Member Variables "

    ''' <summary>
    ''' The model for which the optimizer will be configured when this form is shown.
    ''' </summary>
    Protected WithEvents myModel As Model

#End Region ' Member Variables 

#Region " Methods and Event Handlers "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' In the designer there is no model to bind, so binding and tab reordering are
        ' skipped.
        If (Me.DesignMode) Then
            Return
        End If

        ' The designer binds to the Model type only. This binds the actual instance so
        ' txtModName shows its StringID.
        Me.ModelBindingSource.DataSource = Me.myModel
        ' The design space summary, as the other optimizers' forms give it.
        Me.rtbDesSpace.Text = Me.mySOLLENIXInterface.GetDesignSpace().Summarize()

        ' put our new tab for configuring the model last.
        With Me.tcAlgorithmMain
            'Suspend the layout of the tab control while we reorganize the tabs in the order we want.
            .SuspendLayout()

            With .TabPages
                ' Clearing and re-adding overrides the tab order set in the designer and puts
                ' the Model tab last. Any tab page not listed here is dropped from the dialog.
                .Clear()
                .Add(Me.tpAlgorithm)
                .Add(Me.tpResponseGroups)
                .Add(Me.tpInitialization)
                .Add(Me.tpCrossover)
                .Add(Me.tpMutation)
                .Add(Me.tpSelection)
                .Add(Me.tpNiching)
                .Add(Me.tpConvergence)
                .Add(Me.tpLogging)
                .Add(Me.tpModel)
            End With

            .ResumeLayout()
        End With
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' The model reference is released here. ReloadUnusedRFGrid and
        ' DisplayFitnessAssessorForm dereference myModel, so they must not run after the form
        ' closes.
        Me.myModel = Nothing
    End Sub

#End Region ' Methods and Event Handlers 

#Region " FrmConfigureJEGAMOOptimizer Member Implementations "

    Protected Overrides ReadOnly Property Evaluators() As Common.Collections.IReadOnlyList(Of frmConfigureSolver.EvaluatorEntry)
        Get
            ' This is one shared list for every instance of this form, so changing it affects
            ' all of them.
            Return EVALERS
        End Get
    End Property

    Protected Overrides Function CreateEvaluator(ByVal evalEntry As DRANONO.GUI.frmConfigureSolver.EvaluatorEntry) As Evaluator
        Return Nothing
    End Function

    Protected Overrides Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As System.Windows.Forms.DialogResult
        ' The form type is looked up from the evaluator's runtime type, so evaler must not be
        ' Nothing.
        Using evConfig As frmConfigureEvaluator = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureEvaluator)( _
            EvaluationFormManager.FormType(evaler.GetType), evaler, Nothing, Me.MyUtilities)
            Return evConfig.ShowDialog()
        End Using
    End Function

    Protected Overrides Function CreateFitnessAssessor(ByVal evalEntry As DRANONO.GUI.frmConfigureSolver.FitnessAssessorEntry) As FitnessAssessor
        Return Nothing
    End Function

    Protected Overrides Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        ' Unlike the evaluator form, this form is given the model.
        Using evConfig As frmConfigureFitnessAssessor = Common.Reflection.UtilFuncs.CreateObjectInstance(Of frmConfigureFitnessAssessor)( _
            FitnessAssessmentFormManager.FormType(assessor.GetType), assessor, Me.myModel, Nothing, Me.MyUtilities)
            Return evConfig.ShowDialog()
        End Using
    End Function

    Protected Overrides Sub ReloadUnusedRFGrid()
        ' Constraints are listed first, then necessitation dependencies, then obviation
        ' dependencies. myModel must not be Nothing here.
        Me.LoadUnusedRespFuncs(Me.myModel.Constraints)
        Me.LoadUnusedRespFuncs(Me.myModel.NecessitationSuboptionDependencies)
        Me.LoadUnusedRespFuncs(Me.myModel.ObviationSuboptionDependencies)
    End Sub

#End Region ' FrmConfigureJEGAMOOptimizer Member Implementations 

    'Note: The reason that we removed most of the style common deleter evaluators as options
    '      in the JEGAMO wizard is due to errors reported through the usage of SOLLENIX with
    '      models (particularly with StyleCompare). The JEGAMO SOLLENIX solver does not function properly
    '      (or in some manner that is acceptable) with them.

    Private Shared ReadOnly EVALERS As New Common.Collections.List(Of DRANONO.GUI.frmConfigureSolver.EvaluatorEntry)(2)

    Shared Sub New()

        ' The basic model evaluator is the only evaluator offered.
        EVALERS.Add(New frmConfigureSolver.EvaluatorEntry("Basic", GetType(BasicModelEvaluator)))

    End Sub

#Region " Construction / Destruction "

    ''' <summary>
    ''' Protected form constructor for manual use without designer by higher order classes, do not call this.
    ''' </summary>
    ''' <remarks>
    ''' This form is intended for use entirely within the show dialog method and/or the frmConfigureSolver
    ''' designer form.  If this constructor if used in such a way that the form is shown modeless, it is liable to
    ''' fail.
    ''' </remarks>
    Protected Sub New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Full constructor for manual use without designer by higher order classes.
    ''' </summary>
    ''' <param name="m">The model for which the optimizer will be configured.</param>
    ''' <param name="jInterface">The optimization interface used to configure the solver to be configured using the created form.</param>
    ''' <param name="parent">The parent form.</param>
    ''' <param name="utils">The DRANONO utilities class.</param>
    ''' <remarks>
    ''' This form is intended for use entirely within the show dialog method and/or the frmConfigureSolver
    ''' designer form.  If this constructor if used in such a way that the form is shown modeless, it is liable to
    ''' fail.
    ''' </remarks>
    Public Sub New(ByVal m As Model, ByVal jInterface As JEGAMOOptimizer, ByVal parent As Form, ByVal utils As TMOForm.Utilities)

        ' myModel is still Nothing while the base constructor runs, so any override called
        ' from there cannot use the model.
        MyBase.New(jInterface, parent, utils)

        Me.InitializeComponent()

        Me.myModel = m

    End Sub

#End Region ' Construction / Destruction 

End Class
