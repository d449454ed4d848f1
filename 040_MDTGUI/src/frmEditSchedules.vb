' Hosts a schedule editor in a resizable form for manually editing one view manager's solutions.
' OnLoad passes the stored view manager, design space and starting solution to the editor and
' resets PRM from the current run's settings. Closing is refused while the editor cannot shut
' down, and after closing its session ends. The title tracks the view manager's StringID.
Imports Common
Imports Common.Collections
Imports Common.Controls
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.Controls

Public Class frmEditSchedules
    Inherits TMOForm

#Region "Public Construction"

    Protected Sub New()

        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        InitializeComponent()

    End Sub

    Public Sub New(parent As Form, viewMgr As ResultViewManager, dSpace As DesignSpace, initConfig As ResultViewManager.SolutionInfo)

        ' An undo stack paired with a null change detector and saver gives the form its own undo
        ' history while no change detection or saving is wired up.
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        InitializeComponent()

        Me.myViewMgr = viewMgr
        Me._dSpace = dSpace
        Me._initConfig = initConfig

    End Sub

#End Region

#Region "Protected Properties"

    Protected WithEvents myViewMgr As ResultViewManager

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        If Not Me.DesignMode Then

            Me.panFormBtns.Visible = False

            'Allow user to resize
            Me.FormBorderStyle = FormBorderStyle.Sizable

            Me.ucSchedEditor.ViewManager = Me.myViewMgr

            Me.ucSchedEditor.DesignSpace = _dSpace

            Me.ucSchedEditor.OriginalSolution = _initConfig

            ' CType throws unless the current solution's RunInfo is a SolverRunInfo; the shared
            ' PRM evaluator is then reset to that run's PRM settings.
            Dim runInfo As SolverRunInfo = CType(myViewMgr.CurrentSolutionInfo.RunInfo, SolverRunInfo)
            PRM.PRMEvaluator.INSTANCE.ResetNativePRM(runInfo.PRMSettings)

            Me.ManageFormTitle()

        End If

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)

        MyBase.OnFormClosing(e)

        ' Base closing logic runs first; the editor then gets a veto, so a session it cannot end
        ' keeps the form open.
        If Not Me.ucSchedEditor.CanShutDown Then
            e.Cancel = True
        End If

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        MyBase.OnFormClosed(e)

        Me.ucSchedEditor.ShutDownCurrentSession()

        ' Clearing the WithEvents field unsubscribes this form from the view manager.
        Me.myViewMgr = Nothing

    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ManuallyEditingSolutions.html"
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()

        Me.Text = "Manually Edit Solutions"

        If Me.myViewMgr IsNot Nothing Then
            Me.Text &= " to """ & Me.myViewMgr.StringID & """"
        End If

    End Sub

    Private Sub myViewMgr_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID

        Me.ManageFormTitle()

    End Sub

#End Region
    Private _dSpace As DesignSpace
    Private _initConfig As ResultViewManager.SolutionInfo


End Class
