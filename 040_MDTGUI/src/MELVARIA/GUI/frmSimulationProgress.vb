' Shows one progress control for each configuration being evaluated, fed by three sources: the
' current evaluations at load, the evaluator's begin events, and the view manager's
' simulation-advanced events. Event handlers only queue configurations into _toMake, and _taboo
' keeps a configuration from being queued twice. The form timer drains that queue and builds the
' controls. An evaluation-end event clears the configuration from both sets and from _conts, then
' removes its control through Invoke.
Imports MDT.GUI
Imports DRANONO
Imports DRANONO.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports System.Windows.Forms

Namespace Global.MELVARIA.GUI
Public Class frmSimulationProgress
    Inherits DRANONO.GUI.TMOForm

#Region "Types"
    ''' <summary>
    ''' Keys each progress control by the configuration it displays, compared with
    ''' UniquelyIdentifiedComparer, so one configuration maps to at most one control.
    ''' </summary>
    Private Class ColList
        Inherits KeyedCollection(Of DRANONO.SOSUpgradeConfiguration, ucSimulationProgress)
        Protected Overrides Function GetKeyForItem(ByVal item As ucSimulationProgress) As DRANONO.SOSUpgradeConfiguration
            Return item.Solution
        End Function
        Public Sub New()
            MyBase.New(UniquelyIdentifiedComparer(Of DRANONO.SOSUpgradeConfiguration).INSTANCE, 0)
        End Sub
    End Class
#End Region

#Region "Member Variables"
    Protected WithEvents myViewMgr As Global.MDT.ResultViewManager
    Private WithEvents myEvaluator As Evaluator

    Private ReadOnly _conts As New ColList()
    ''' <summary>
    ''' Configurations waiting for the next timer tick to get a control; the handlers write it and
    ''' the tick empties it.
    ''' </summary>
    Private ReadOnly _toMake As New UIDKeyedCollection(Of DRANONO.SOSUpgradeConfiguration)
    ''' <summary>
    ''' Configurations already queued or shown, so later simulation-advanced events for them are
    ''' ignored; an entry is dropped only when its evaluation ends.
    ''' </summary>
    Private ReadOnly _taboo As New UIDKeyedCollection(Of DRANONO.SOSUpgradeConfiguration)

#End Region

#Region "Form Overrides"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        AddHandler myViewMgr.SimulationAdvanced, AddressOf myViewMgr_SimulationAdvanced

        tmrContMaker.Start()

        UpdateStatusLabel()
        sspbProgress.Visible = False

        ' Locks the shared evaluations collection while iterating it so it cannot change during
        ' the loop; controls are made directly here, not through the queue.
        Dim evals As IReadOnlyKeyedCollection(Of Integer, DRANONO.SOSUpgradeConfiguration) = TMODriver.INSTANCE.CurrentEvaluations
        SyncLock evals
            For Each conf As DRANONO.SOSUpgradeConfiguration In evals
                MakeControl(conf)
            Next
        End SyncLock
        sslStatusDat.Width = 200
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        tmrContMaker.Stop()
        tmrContMaker = Nothing
        If myViewMgr IsNot Nothing Then
            RemoveHandler myViewMgr.SimulationAdvanced, AddressOf myViewMgr_SimulationAdvanced
        End If
        MyBase.OnFormClosed(e)
        If (myEvaluator IsNot Nothing) Then
            RemoveHandler myEvaluator.OnEvaluationEnd, AddressOf myEvaluator_OnEvaluationEnd
            RemoveHandler myEvaluator.OnEvaluationBegin, AddressOf myEvaluator_OnEvaluationBegin
        End If
        myViewMgr = Nothing
        myEvaluator = Nothing
    End Sub
    Private Sub UpdateStatusLabel()
        sslStatusDat.Text = panMain.Controls.Count & " In Progress"
    End Sub

    ''' <summary>
    ''' Copies and clears the queue under lock and marks every copied entry in _taboo, then builds
    ''' controls outside the lock so event handlers are not held up. The early Return inside
    ''' SyncLock still releases the lock.
    ''' </summary>
    Private Sub tmrContMaker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrContMaker.Tick
        If Not IsDisposed Then
            Dim solsToMake As List(Of DRANONO.SOSUpgradeConfiguration)
            SyncLock _toMake
                If _toMake.Count = 0 Then Return
                solsToMake = New List(Of DRANONO.SOSUpgradeConfiguration)(_toMake)
                SyncLock _taboo
                    For Each s In _toMake
                        If Not _taboo.Contains(s) Then _taboo.Add(s)
                    Next
                End SyncLock
                _toMake.Clear()
            End SyncLock

            MakeAllControls(solsToMake)
        End If
    End Sub
    Private Sub MakeAllControls(ByVal inCont As IEnumerable(Of DRANONO.SOSUpgradeConfiguration))
        ' Layout is suspended so several added controls cause a single relayout, and Finally
        ' resumes it even if building one fails.
        panMain.SuspendLayout()
        Try
            For Each s In inCont
                MakeControlIfNeeded(s)
            Next
        Finally
            panMain.ResumeLayout()
        End Try
    End Sub
    Private Sub myEvaluator_OnEvaluationBegin(ByVal sender As Evaluator, ByVal config As DRANONO.SOSUpgradeConfiguration) Handles myEvaluator.OnEvaluationBegin
        If Not Me.IsDisposed Then
            QueueConfigForControlMake(config)
        End If
    End Sub
    ''' <summary>
    ''' Removing the configuration from both sets lets a later evaluation of it be queued again.
    ''' cont stays Nothing if the timer had not yet built its control, and OnEvaluationEnded accepts
    ''' that.
    ''' </summary>
    Private Sub myEvaluator_OnEvaluationEnd(ByVal sender As Evaluator, ByVal config As DRANONO.SOSUpgradeConfiguration) Handles myEvaluator.OnEvaluationEnd
        If Not Me.IsDisposed Then
            Dim cont As ucSimulationProgress = Nothing
            SyncLock _toMake
                _toMake.Remove(config)
            End SyncLock
            SyncLock _taboo
                _taboo.Remove(config)
            End SyncLock

            SyncLock _conts
                If _conts.TryGetItem(config, cont) Then _conts.Remove(config)
            End SyncLock
            Me.Invoke(Sub() Me.OnEvaluationEnded(cont))
            ClearOrphanedControls()
        End If
    End Sub
    ''' <summary>
    ''' Unlike the simulation-advanced path, this adds without checking whether the configuration is
    ''' already present.
    ''' </summary>
    Private Sub QueueConfigForControlMake(ByVal config As DRANONO.SOSUpgradeConfiguration)
        SyncLock _taboo
            _taboo.Add(config)
        End SyncLock
        SyncLock _toMake
            _toMake.Add(config)
        End SyncLock
    End Sub
    Private Sub OnEvaluationEnded(ByVal cont As ucSimulationProgress)
        If Not Me.IsDisposed Then
            If cont IsNot Nothing Then
                RemoveHandler cont.OnDeletePressed, AddressOf ucSimulationProgress_OnDeletePressed
                panMain.Controls.Remove(cont)
            End If
            UpdateStatusLabel()
        End If
    End Sub

    Private Sub MakeControl(ByVal config As DRANONO.SOSUpgradeConfiguration)
        If Not Me.IsDisposed Then
            ' Each control shares the form's tooltip and is docked to the top of the panel.
            Dim cont As New ucSimulationProgress(config, myViewMgr) With {.Dock = DockStyle.Top, .Tooltip = Me.toolTip}
            AddHandler cont.OnDeletePressed, AddressOf ucSimulationProgress_OnDeletePressed
            SyncLock _conts
                _conts.Add(cont)
            End SyncLock
            panMain.Controls.Add(cont)
            cont.BringToFront()
            UpdateStatusLabel()
        End If
    End Sub
    ''' <summary>
    ''' Only takes the control off the panel. It stays in _conts, so MakeControlIfNeeded will not
    ''' recreate it before the evaluation ends.
    ''' </summary>
    Private Sub ucSimulationProgress_OnDeletePressed(ByVal sender As ucSimulationProgress, ByVal args As System.EventArgs)
        RemoveHandler sender.OnDeletePressed, AddressOf ucSimulationProgress_OnDeletePressed
        panMain.Controls.Remove(sender)
    End Sub
    Private Sub MakeControlIfNeeded(ByVal sol As DRANONO.SOSUpgradeConfiguration)
        SyncLock _conts
            If (_conts.ContainsKey(sol)) Then Return
        End SyncLock

        MakeControl(sol)
    End Sub
    ''' <summary>
    ''' Locks _toMake and then _taboo, the same nesting order as the timer tick. A configuration
    ''' already in _taboo returns at once, so repeated advances queue it only once.
    ''' </summary>
    Private Sub myViewMgr_SimulationAdvanced(ByVal sol As DRANONO.SOSUpgradeConfiguration, ByVal simTime As Double)
        SyncLock _toMake
            SyncLock _taboo
                If _taboo.Contains(sol) Then Return
                _taboo.Add(sol)
            End SyncLock
            If (Not _toMake.Contains(sol)) Then
                _toMake.Add(sol)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Removes each panel control whose configuration is still in _conts and already has responses,
    ''' doing the removal on the form's thread through Invoke.
    ''' </summary>
    Private Sub ClearOrphanedControls()
        If Not Me.IsDisposed Then
            For Each c In panMain.Controls
                Dim cont As ucSimulationProgress = TryCast(c, ucSimulationProgress)
                If ((cont IsNot Nothing) AndAlso _conts.Any(Function(x As ucSimulationProgress) x.Solution Is cont.Solution) AndAlso cont.Solution.HasResponses) Then
                    Me.Invoke(Sub() Me.OnEvaluationEnded(cont))
                End If
            Next
        End If
    End Sub
#End Region

#Region "Constructors"
    Public Sub New(ByVal viewMgr As DRANONO.ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub
    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal viewMgr As DRANONO.ResultViewManager)
        MyBase.New(parent, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
        InitializeComponent()

        myViewMgr = viewMgr
        ' Any missing link in the chain leaves the evaluator Nothing, and then no begin or end
        ' events arrive.
        myEvaluator = If(myViewMgr?.MainSolverRunInfo?.Solver?.Evaluator, Nothing)
    End Sub
#End Region

End Class
End Namespace
