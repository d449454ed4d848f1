' Form that plots how the selected system-of-systems function contributes to unavailability,
' downtime and failure rate. On load, and whenever the combo selection changes, the selected
' function is pushed into all three plots. The form also supplies its base with a data tester
' through GetSOSDataTester; that tester runs the shared Test overload against the system of
' systems it was built with.
Imports C1.Win.C1Chart
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

Imports DRANONO

Public Class frmVisSOSFunctionContribs

  Private Class MySOSDataTester
    Inherits SOSDataTester

    Public Sub New(ByVal sos As SystemOfSystems)
      MyBase.New(sos)
    End Sub

    ''' <summary>
    ''' The entry and manager arguments are ignored, so each wizard entry gets the same result for
    ''' the system of systems given at construction.
    ''' </summary>
    Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
      Return Test(Me.SystemOfSystems)
    End Function

    Public Function TestModel(ByVal sos As SystemOfSystems) As Common.Logging.Log
      Return Test(sos)
    End Function

    Public Shared Function Test(ByVal sosFunc As SOSFunction) As Common.Logging.Log
      Return Test(sosFunc, New Common.Logging.Log)
    End Function

    Public Shared Function Test(ByVal sosFunc As SOSFunction, ByVal errLog As Common.Logging.Log) As Common.Logging.Log

      Return Common.Logging.UtilFuncs.ValidateLog(errLog)

    End Function

    Public Shared Function Test(ByVal sos As SystemOfSystems) As Common.Logging.Log

      Dim errLog As New Common.Logging.Log()

      Return errLog

    End Function

  End Class

  ''' <summary>
  ''' Shared, so a tester can be created without a form instance; GetSOSDataTester delegates here.
  ''' </summary>
  Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
    Return New MySOSDataTester(sos)
  End Function

  Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
    Return CreateSOSDataTester(sos)
  End Function

  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    ' Drops the combo's binding to its function list before the base close handling runs.
    comboFunctions.DataSource = Nothing
    MyBase.OnFormClosed(e)
  End Sub

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    ResetAllFunctions()
  End Sub

  Private Function GetSelectedFunction() As SOSFunction
    ' SelectedItem is an Object, so the return relies on an implicit conversion; with no selection
    ' the result is Nothing.
    Return comboFunctions.SelectedItem
  End Function

  Private Sub comboFunctions_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboFunctions.SelectedValueChanged
    ResetAllFunctions()
  End Sub

  ''' <summary>
  ''' All three plots always get the same function, Nothing included, so they never show different
  ''' selections.
  ''' </summary>
  Private Sub ResetAllFunctions()

    Dim fctn = GetSelectedFunction()

    plotUnavail.Function = fctn
    plotDowntime.Function = fctn
    plotFailureRate.Function = fctn

  End Sub

  Protected Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
    MyBase.New(sos, parent, utils)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

End Class
