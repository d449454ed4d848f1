' Hosts a control for editing a microgrid's constraints, and supplies a wizard data tester that
' checks those constraints. The form passes its microgrid, error-indicator updates, navigation
' requests and tooltip on to that control, calling the base form first. The nested tester walks
' the microgrid's model constraints and then its site constraints. It runs a check on each one,
' tags each resulting log with a navigation to that constraint and its index, and merges the logs
' into one.
Imports System.Windows.Forms
Imports System.Drawing
Imports DRANONO
Imports Common.Logging
Imports Common.Wizard.GUI
Imports Common.Util

Public Class frmConstraints
    Inherits MDTMicrogridForm

#Region "Data Tester"

    ''' <summary>
    ''' Keeps the microgrid given at construction; both TestEntry overloads delegate to shared
    ''' routines, so the same checks can also run without an instance.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _mg As Microgrid

        Public Overloads Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Both collections are walked in order, model constraints first; empty collections add
        ''' nothing, so with no constraints the result is an empty Log. Index i restarts for each
        ''' collection, so a model constraint and a site constraint can both carry index 0.
        ''' </summary>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal mg As Microgrid) As Log
            Dim result As New Log
            For i As Int32 = 0 To mg.Constraints.Count - 1
                Dim constraint As ModelConstraint = mg.Constraints(i)
                Dim testLog = Test(constraint)
                'Add the navigation to the objects.
                Dim nav As New UtilFuncs.ObjectNavigation(constraint, i)

                ' Attaches the entry and a navigation to constraint i to this log before merging,
                ' so its messages can lead back to that constraint.
                UpdateUserData(testLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
                result.Merge(testLog)
            Next
            For i As Int32 = 0 To mg.Site.Constraints.Count - 1
                Dim constraint As SOSConstraint = mg.Site.Constraints(i)
                Dim testLog = Test(constraint)
                'Add the navigation to the objects.
                Dim nav As New UtilFuncs.ObjectNavigation(constraint, i)

                UpdateUserData(testLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
                result.Merge(testLog)
            Next
            Return result
        End Function

        ''' <summary>
        ''' This overload, without a manager, runs the to-do note check rather than the usability
        ''' check.
        ''' </summary>
        Public Overloads Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Serves both loops in ErrorTest, because model and site constraints are both passed here
        ''' as Constraint.
        ''' </summary>
        Public Shared Function Test(ByVal c As Constraint) As Log
            Return c.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Follows the same order, indexing and navigation tagging as ErrorTest, but collects to-do
        ''' findings from notes.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal mg As Microgrid) As Log
            Dim result As New Log
            For i As Int32 = 0 To mg.Constraints.Count - 1
                Dim constraint As ModelConstraint = mg.Constraints(i)
                Dim testLog = TaskTest(constraint)
                Dim nav As New UtilFuncs.ObjectNavigation(constraint, i)
                UpdateUserData(testLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))

                result.Merge(testLog)
            Next
            For i As Int32 = 0 To mg.Site.Constraints.Count - 1
                Dim constraint As SOSConstraint = mg.Site.Constraints(i)
                Dim testLog = TaskTest(constraint)
                Dim nav As New UtilFuncs.ObjectNavigation(constraint, i)
                UpdateUserData(testLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
                result.Merge(testLog)
            Next
            Return result
        End Function

        Public Shared Function TaskTest(ByVal c As Constraint) As Log
            Return c.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal mg As Microgrid)
            _mg = mg
        End Sub

    End Class

    ''' <summary>
    ''' Returns the tester only through the interface, so callers never see the private class.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal mg As Microgrid) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

#End Region

    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(ByVal value As Microgrid)
            ' Assigning the same microgrid again returns early, so neither the base form nor the
            ' editing control is updated a second time.
            If value Is myMicrogrid Then Return
            MyBase.Microgrid = value
            ucEditMGCons.Microgrid = value
        End Set
    End Property

    ''' <summary>
    ''' The log returned by the base form is passed on to the control, and the control's result is
    ''' what this returns.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return Me.ucEditMGCons.UpdateAllErrorIndicators(errLog)
    End Function
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        Me.ucEditMGCons.ClearErrorIndicators()
    End Sub

    Public Overrides Function NavigateTo(ByVal pData As Object) As Boolean

        ' The base form gets the first chance; the editing control is tried only when the base
        ' does not handle the data, and its result is returned.
        If MyBase.NavigateTo(pData) Then
            Return True
        End If

        Return Me.ucEditMGCons.NavigateTo(pData)

    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Hands the form's tooltip to the editing control once the base load has run.
        ucEditMGCons.ResetToolTip(Me.toolTip)
    End Sub

    Public Sub New(ByVal mg As Microgrid)

        ' Chains to the full constructor with no parent or utilities; the control's microgrid is
        ' then assigned again, which that constructor already did.
        MyClass.New(mg, Nothing, Nothing)

        Me.ucEditMGCons.Microgrid = mg

    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ucEditMGCons.Microgrid = mg

    End Sub

    ''' <summary>
    ''' Parameterless constructor; no microgrid is given to the editing control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
End Class
