Imports Common.GUI.Util
Imports Common.Logging

Public Class frmConfigureSteepestDescent
    Inherits frmConfigureSolver

    Protected WithEvents mySteepDescInterface As SteepestDescentModelOptimizer

    Public ReadOnly Property Solver As SteepestDescentModelOptimizer
        Get
            Return mySteepDescInterface
        End Get
    End Property

    ''' <summary>
    ''' Handlers come off first and the binding source is pointed back at the type, so no bound
    ''' control or event still refers to the solver once the references are cleared.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        Me.RemoveSolverHandlers()
        SteepestDescentModelOptimizerBindingSource.DataSource = GetType(SteepestDescentModelOptimizer)
        mySteepDescInterface = Nothing
        myEvaluator = Nothing
        MyBase.OnFormClosed(e)
    End Sub

#Region "Algorithm Tab"

#Region "Error Indiciators"

    Protected Overrides Function UpdateAlgorithmTabErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' With no solver, the caller's log is returned unchanged and no indicator is set.
        If mySteepDescInterface Is Nothing Then Return errLog

        Dim myErrorLog As New Log

        myErrorLog.AddEntry(SetError(txtAlgName, mySteepDescInterface.CheckStringID()))

        ' The base adds its entries to the same fresh log, so all entries reach the caller in one
        ' merge.
        Call MyBase.UpdateAlgorithmTabErrorIndicators(myErrorLog)

        Return errLog.Merge(myErrorLog)

    End Function

#End Region

#End Region

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SteepestDescentModelOptimizerBindingSource.DataSource = mySteepDescInterface

        AddHandler txtAlgName.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtAlgName.Validated, AddressOf boundTextBox_Validated_Revert
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "GeneralConfiguration.html"
        End Get
    End Property

#Region "Constructors"

    Protected Sub New()
        InitializeComponent()
        mySteepDescInterface = New SteepestDescentModelOptimizer(New Model(TMODriver.INSTANCE.SystemOfSystems, "Model"))
        myEvaluator = mySteepDescInterface.Evaluator
    End Sub

    Public Sub New(stackSolver As SteepestDescentModelOptimizer, parent As System.Windows.Forms.Form, utils As TMOForm.Utilities)
        MyBase.New(stackSolver, parent, utils)

        InitializeComponent()
        mySteepDescInterface = stackSolver
        myEvaluator = mySteepDescInterface.Evaluator


    End Sub

#End Region

End Class
