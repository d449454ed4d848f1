' Plots one echelon function. When the form loads, and whenever the combo box selection changes,
' the selected EchelonFunction is pushed to the unavailability, downtime and failure-rate plots. A
' nested tester provides this form's EchelonDataTester; its checks only pass a log through
' ValidateLog. On close, the combo's data source is cleared before base cleanup runs.
Imports Common.Logging
Imports GALBERIX.Common.MaintenanceModeling.StructureNodes

Public Class frmVisEchelonFunctionContribs

    Public Shared Function CreateEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    Public Overrides Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return CreateEchelonDataTester(ech)
    End Function

    Private Class MyEchelonDataTester
        Inherits EchelonDataTester
        ''' <summary>
        ''' Callers without a log get a fresh Log.
        ''' </summary>
        Public Shared Function Test(echFunc As EchelonFunction) As Log
            Return Test(echFunc, New Log())
        End Function
        Public Shared Function Test(echFunc As EchelonFunction, errLog As Log) As Log
            Return Common.Logging.UtilFuncs.ValidateLog(errLog)
        End Function
        ''' <summary>
        ''' No checks on the echelon itself; the given log, Nothing by default, goes through
        ''' ValidateLog.
        ''' </summary>
        Public Shared Function Test(ech As Echelon, Optional ByVal errLog As Log = Nothing) As Log
            Return Common.Logging.UtilFuncs.ValidateLog(errLog)
        End Function

        ''' <summary>
        ''' Tests the tester's whole echelon and ignores the entry and manager.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return Test(Me.Echelon)
        End Function

        Public Sub New(ByVal ech As Echelon)
            MyBase.New(ech)
        End Sub
    End Class

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        ' Unbinding first keeps the combo from holding the bound list past closing.
        Me.comboFunctions.DataSource = Nothing
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Runs after base loading, so the plots start from the initial selection.
        ResetAllFunctions()
    End Sub

    ' Helper method to return the currently selected function
    Private Function GetSelectedFunction() As EchelonFunction
        ' DirectCast yields Nothing when nothing is selected, and throws if the item is not an
        ' EchelonFunction.
        Return DirectCast(Me.comboFunctions.SelectedItem, EchelonFunction)
    End Function

    Private Sub comboFunctions_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles comboFunctions.SelectedValueChanged
        ResetAllFunctions()
    End Sub

    Private Sub ResetAllFunctions()
        Dim func As EchelonFunction = GetSelectedFunction()
        ' All three plots always share one function, including Nothing.
        Me.plotUnavail.Function = func
        Me.plotDowntime.Function = func
        Me.plotFailureRate.Function = func
    End Sub

    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ech As Echelon, ByVal parent As System.Windows.Forms.Form, ByVal utils As Utilities)
        MyBase.New(ech, parent, utils)
        InitializeComponent()
    End Sub

End Class
