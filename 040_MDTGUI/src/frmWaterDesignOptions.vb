' Edits a water network's design options through an embedded editor control, keeping the control's
' network in step with the form's. Error-indicator updates, clearing and navigation run on the
' base form first and then on the control. A nested tester walks the network's design options,
' runs either a usability check or a notes to-do check on each one, tags each log with the option
' and its index, and merges the logs into one. CreateDataTester returns that tester bound to a
' given network.
Imports MDT.GUI.Wizard
Imports Northwoods.Go

Public Class frmWaterDesignOptions
    Inherits MDTWaterNetForm

    Private Class MyDataTester
        Inherits DataTester
        Private ReadOnly _wn As WaterNetwork
        ''' <summary>
        ''' The two-argument overload runs the usability check, while the single-argument overload
        ''' runs the to-do check.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, wnr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return ErrorTest(entry, _wn)
        End Function
        Public Shared Function ErrorTest(entry As Common.Wizard.GUI.WizardTreeEntry, wn As WaterNetwork) As Common.Logging.Log

            Dim log As New Common.Logging.Log

            ' An empty DesignOptions list skips the loop and returns an empty log. Otherwise the
            ' index is kept for navigation, so the third option is tagged with index 2.
            For ii = 0 To wn.DesignOptions.Count - 1
                Dim dOpt = wn.DesignOptions(ii)
                Dim lg = Test(dOpt)
                Dim nav = New UtilFuncs.ObjectNavigation(dOpt, ii)
                ' Every entry from this option gets the label "<unknown>" paired with navigation
                ' back to the option.
                UpdateUserData(lg, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
                log.Merge(lg)
            Next

            Return log
        End Function

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, _wn)
        End Function
        Public Shared Function Test(wdo As WaterNetworkDesignOption) As Common.Logging.Log
            Return wdo.VerifyUsability(Nothing)
        End Function


        Public Shared Function TaskTest(entry As Common.Wizard.GUI.WizardTreeEntry, wn As WaterNetwork) As Common.Logging.Log

            Dim log As New Common.Logging.Log

            For ii = 0 To wn.DesignOptions.Count - 1
                Dim dOpt = wn.DesignOptions(ii)
                ' Because dOpt is a single design option, this call resolves to the per-option
                ' overload rather than recursing into this method.
                Dim lg = TaskTest(dOpt)
                Dim nav = New UtilFuncs.ObjectNavigation(dOpt, ii)
                UpdateUserData(lg, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
                log.Merge(lg)
            Next

            Return log
        End Function
        Public Shared Function TaskTest(wdo As WaterNetworkDesignOption) As Common.Logging.Log
            Return wdo.CheckNotesForToDos(Nothing, True)
        End Function


        Public Sub New(wn As WaterNetwork)
            Me._wn = wn
        End Sub
    End Class

    Public Shared Function CreateDataTester(wn As WaterNetwork) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    Public Overrides Property WaterNetwork As WaterNetwork
        Get
            Return MyBase.WaterNetwork
        End Get
        Set(value As WaterNetwork)
            ' Assigning the network already held returns early, so neither the base form nor the
            ' editor control is reassigned.
            If value Is myWaterNet Then Return
            MyBase.WaterNetwork = value
            Me.ucEditDesOpts.WaterNetwork = value
        End Set
    End Property

    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' The base form's log is passed on, so the control adds its entries to it and the combined
        ' log is returned.
        Return Me.ucEditDesOpts.UpdateAllErrorIndicators(errLog)
    End Function


    Private _initSel As Object = Nothing
    Public WriteOnly Property InitialSelection As Object
        Set(value As Object)
            _initSel = value
        End Set
    End Property


    Public Overrides Function NavigateTo(pData As Object) As Boolean

        ' The base form gets the first chance to navigate, and when it succeeds the editor control
        ' is not asked. Otherwise the editor control's result is returned.
        If MyBase.NavigateTo(pData) Then Return True

        Return ucEditDesOpts.NavigateTo(pData)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The control gets the form's utilities only after the base load has run.
        Me.ucEditDesOpts.SubformUtilities = Me.Utilities

        Dim initSel = Me._initSel

    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' The base form's indicators are cleared before the editor control's.
        Me.ucEditDesOpts.ClearErrorIndicators()
    End Sub

    Public Sub New(wn As WaterNetwork)
        Me.New(wn, Nothing, Nothing)
        Me.ucEditDesOpts.WaterNetwork = wn
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)
        InitializeComponent()
        ' The editor control exists only after InitializeComponent, so its network is set after
        ' that call.
        Me.ucEditDesOpts.WaterNetwork = wn
    End Sub

    'Added to support the form designer:
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
