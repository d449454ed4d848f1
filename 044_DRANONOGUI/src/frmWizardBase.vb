' Provides a wizard-style base form on top of the navigable-subform form. It lays out Finish,
' Cancel, Previous and Next buttons, hides menu and toolbar items a wizard does not use, and keeps
' a task log that derived forms fill through FindAllToDos. Changes recorded on the undo stack are
' tracked by a cancel stack, so closing with Cancel rolls them back and reports any operation that
' could not be reverted. Event handlers only raise flags (save, error, task), and the
' application-idle override does the refresh work. Handlers attached in OnLoad are detached in
' OnFormClosed.
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions
Imports Common.Filesystem
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard
Imports C1Common.FlexGrid

''' <summary>Base class for wizard forms.</summary>
Public Class frmWizardBase
    Inherits Common.Application.GUI.frmNavSubforms

    ''' <summary>
    ''' The utilities' undo stack goes to the base constructor, and the cancel stack is then built
    ''' on that same UndoStack so a later rollback reverses what was recorded there.
    ''' </summary>
    Sub New(ByVal utils As TMOForm.Utilities)
        MyBase.New(utils.UndoStack)
        InitializeComponent()
        Utilities = utils
        _cancelStack = New UndoOnCancelStack(UndoStack)
    End Sub

    Private ReadOnly _cancelStack As UndoOnCancelStack

    Protected Property Utilities As TMOForm.Utilities

    ''' <summary>
    ''' Shared by every wizard form; OnFormClosed checks WillShow before building the failure log,
    ''' so no log is built when the message would not be shown.
    ''' </summary>
    Protected Shared ReadOnly MMFailedUndos As New LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, _
        "Failed to revert (undo or redo) the following operations when canceling:", _
        "The changes indicated will remain in the modified object.", 250, True, False, "Revert All Changes Failed")

    ''' <summary>
    ''' Base checks run first, and their accumulated log is then handed to UpdateAllErrorIndicators
    ''' so derived forms can add to the same log.
    ''' </summary>
    Public Overrides Function CheckAllInput(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.CheckAllInput(errLog)
        Return UpdateAllErrorIndicators(errLog)
    End Function

    Private _finishOnlyOnFinal As Boolean = False

    <System.ComponentModel.Bindable(True), System.ComponentModel.Category("Behavior")> _
    Public Property FinishOnlyOnLastEntry() As Boolean
        Get
            Return _finishOnlyOnFinal
        End Get
        Set(ByVal value As Boolean)
            ' The Finish button is re-evaluated at once, so the change shows without waiting for
            ' the next wizard entry change.
            _finishOnlyOnFinal = value
            ManageFinishButton()
        End Set
    End Property

    Public Overrides Property UndoStack() As UndoStack
        Get
            Return MyBase.UndoStack
        End Get
        Protected Set(ByVal value As UndoStack)
            ' The stack is reassigned only when it really changes, and the cancel stack is moved
            ' along with it so rollback always targets the stack the base form records into.
            If (value IsNot UndoStack) Then
                MyBase.UndoStack = value
                _cancelStack.UndoStack = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so its AddedEntry and RemovedEntry events keep labToDo in step with the
    ''' count.
    ''' </summary>
    Private WithEvents myTaskLog As New Log
    Private _needTaskCheck As Boolean = False

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property NeedsTaskCheck() As Boolean
        Get
            Return _needTaskCheck
        End Get
        Set(ByVal value As Boolean)
            _needTaskCheck = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.msMain.Visible = False
        ' Centres Finish and Cancel on the panel's midpoint with a 4-pixel gap: for a width of 400
        ' and button width 75, Finish.Left = 200 - 75 - 2 = 123 (right edge 198), and Cancel.Left
        ' = 198 + 4 = 202.
        btnFinish.Left = (panControls.Width / 2) - Me.btnFinish.Width - 2
        btnCancel.Left = Me.btnFinish.Right + 4
        btnFinish.Top = 7
        btnCancel.Top = 7
        btnPrevForm.Top = btnFinish.Top
        btnNextForm.Top = btnFinish.Top
        ' Next sits 8 pixels from the panel's right edge, and Previous sits 8 pixels to the left
        ' of Next.
        btnNextForm.Left = panControls.Right - Me.btnNextForm.Width - 8
        btnPrevForm.Left = btnNextForm.Left - Me.btnPrevForm.Width - 8
        Me.nbMain.Panels.Remove(Me.nbpProgMon)
        Me.nbMain.Panels.Remove(Me.nbpResults)
        ManageFinishButton()
        LoadInputGridItems()
        Me.tsbFileNew.Visible = False
        Me.tsbFileOpen.Visible = False
        Me.tsbFilePrint.Visible = False
        Me.tsbEditCopy.Visible = False
        Me.tsbEditCut.Visible = False
        Me.tsbEditPaste.Visible = False
        Me.tssEditItems.Visible = False
        wgInput.MoveToNextWizardEntry()
        Me.legMain.Cols("IconImage").DataType = GetType(Drawing.Bitmap)
        NeedsSaveCheck = True
        ' The parameterless designer constructor never assigns Utilities, so outside design mode
        ' is the only time this subscription can be made.
        If Not Me.DesignMode Then AddHandler Utilities.ChangeSaver.ChangesSaved, AddressOf changeSaver_ChangesSaved
        Me.legMain.Cols("IconImage").DataType = GetType(Drawing.Bitmap)
        legTasks.Cols("IconImage").DataType = GetType(Drawing.Bitmap)
        legTasks.Cols("Category").Visible = False
        legTasks.Log = myTaskLog
        Me.nbMain.ShowOptionsMenu = False
        cdtpTasks.Image = LogEntry.IconImage(LogCategories.Task, 16, 16)
        cdtpMain.Image = Me.nbpInput.Button.SmallImage
        ' In design mode FindAllToDos would hit the base implementation, which throws.
        If Not Me.DesignMode Then ManageTaskLog()
        ccdBottom.BringToFront()
        If Not Me.DesignMode Then
            AddHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
            AddHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
        End If
        RealTimeErrorCheck = My.Settings.RealTimeErrorCheck
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If DialogResult = Windows.Forms.DialogResult.Cancel Then
            ' A progress window is shown and the form disabled only when there is something to
            ' revert; the form is re-enabled afterwards in every Cancel case.
            If _cancelStack.Count > 0 Then
                Dim rdfpb As New frmLabeledProgressBar("Reverting All Changes", 1, 0, 0) With {.ControlBox = False}
                rdfpb.Show()
                rdfpb.BindMonitorable(_cancelStack)
                Me.Enabled = False
            End If
            ' Rollback returns the operations it could not revert, and each of them becomes one
            ' error entry in the report.
            Dim failed As Common.Collections.IReadOnlyCollection(Of IUndoable) = _cancelStack.Rollback
            If MMFailedUndos.WillShow AndAlso failed.Count > 0 Then
                Dim fLog As New Log
                For Each undo As IUndoable In failed
                    fLog.AddEntry(LogCategories.Error, undo.Description, Nothing)
                Next
                MMFailedUndos.Show(fLog)
            End If
            Me.Enabled = True
        End If
        ' Detaching these handlers stops the closed form from receiving save notifications from
        ' the Utilities object passed to its constructor.
        RemoveHandler Utilities.ChangeSaver.ChangesSaved, AddressOf changeSaver_ChangesSaved
        ' The registry taboo handlers added in OnLoad are removed for the same reason.
        RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
    End Sub

    Protected Sub ManageTaskLog()
        ' The log is cleared and rebuilt from scratch inside BeginUpdate/EndUpdate, and the
        ' Finally block ends the update even if FindAllToDos throws. Because the return value is
        ' ignored, overrides must add their entries to the passed log. With three tasks the tab
        ' text becomes "Tasks (3)", and it is assigned only when it differs.
        legTasks.BeginUpdate()
        Try
            myTaskLog.Clear()
            FindAllToDos(myTaskLog)
            Dim tText As String = "Tasks (" & myTaskLog.Count & ")"
            If tText <> cdtpTasks.Text Then cdtpTasks.Text = tText
        Finally
            legTasks.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Manages an additional info category, the TaskLog.
    ''' </summary>
    Protected WriteOnly Property NeedsChecks(Optional ByVal undo As Boolean = False, Optional ByVal [error] As Boolean = True, _
                                         Optional ByVal save As Boolean = True, Optional ByVal tasks As Boolean = False) As Boolean
        Set(ByVal value As Boolean)
            ' The first three flags go to the base property, and the task flag is handled here;
            ' setting False with tasks:=True clears the task check as well.
            MyBase.NeedsChecks(undo, [error], save) = value
            If tasks Then NeedsTaskCheck = value
        End Set
    End Property

    Protected Overrides Sub OnApplicationIdle(ByVal e As System.EventArgs)
        ' The save flag is captured before the base idle handler runs, so ManageSaveItems follows
        ' the value that was pending when this idle pass began.
        Dim nStatus As Boolean = NeedsSaveCheck
        MyBase.OnApplicationIdle(e)
        If nStatus Then ManageSaveItems()
        ' The flag is cleared only after the rebuild finishes, so a throwing FindAllToDos leaves
        ' the check pending.
        If _needTaskCheck Then
            ManageTaskLog()
            _needTaskCheck = False
        End If
    End Sub

    Protected Overrides Sub OnFileSave(ByVal e As System.EventArgs)
        MyBase.OnFileSave(e)
        ' A successful save raises ChangesSaved, whose handler sets NeedsSaveCheck so the next
        ' idle pass disables the save items.
        Me.Utilities.ChangeSaver.SaveChanges()
    End Sub

    Protected Overridable Sub ManageSaveItems()
        ' Save is enabled only while the change detector reports unsaved changes.
        Dim hasChanges As Boolean = Utilities.ChangeDetector.HasChanges
        Me.tsbFileSave.Enabled = hasChanges
        Me.itemFileSave.Enabled = hasChanges
    End Sub

    Protected Overrides Sub OnUndoStackChanged(ByVal e As System.EventArgs)
        MyBase.OnUndoStackChanged(e)
        ' Because error and save default to True, this sets all four flags: undo, error, save and
        ' tasks.
        NeedsChecks(undo:=True, tasks:=True) = True
    End Sub

    Protected Overridable Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = ValidateLog(errLog)
        Return errLog
    End Function

    Protected Function ManageFinishButton() As Boolean
        ' For example, with FinishOnlyOnLastEntry False the button is always enabled; with it
        ' True, the button is enabled only when the current entry is the grid's last entry.
        btnFinish.Enabled = (Not _finishOnlyOnFinal OrElse wgInput.CurrentEntry Is wgInput.LastEntry)
        Return btnFinish.Enabled
    End Function

    ''' <summary>
    ''' Hook for derived forms to fill the wizard grid; it is called from OnLoad after the first
    ''' Finish check and before moving to the first entry.
    ''' </summary>
    Protected Overridable Sub LoadInputGridItems()

    End Sub

    Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As Common.Wizard.GUI.WizardGrid, _
                                                      ByVal e As Common.Events.ModifiedValueEventArgs(Of Common.Wizard.GUI.WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)
        ManageFinishButton()
    End Sub

    Protected Overrides Sub ManageNextAndPreviousButtons()
        ' The bottom Next and Previous buttons mirror the toolbar buttons' enabled state, and
        ' their clicks are forwarded to those toolbar buttons.
        MyBase.ManageNextAndPreviousButtons()
        btnNextForm.Enabled = Me.tsbNextInput.Enabled
        btnPrevForm.Enabled = Me.tsbPrevInput.Enabled
    End Sub

    ''' <summary>
    ''' Must be overriden in derived class to identify any list of tasks in hand.
    ''' </summary>
    ''' <param name="toDoLog">An existing Log object to add new entries to, or Nothing (the default) to create a new one.</param>
    ''' <returns>A Log object with zero or more task entries.</returns>
    Protected Overridable Function FindAllToDos(Optional ByVal toDoLog As Log = Nothing) As Log
        ' Derived wizards must override this, because ManageTaskLog calls it on load and on idle
        ' task checks.
        Throw New ApplicationError("Form " & Me.GetType.Name & " does not override the FindAllToDos method which is required by the frmWizardBase base class.")
    End Function

    Private Sub legTasks_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles legTasks.KeyUp
        If e.KeyCode = Keys.Delete Then RemoveSelectedTasks()
    End Sub

    Private Sub legTasks_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles legTasks.MouseMove
        ' The tooltip shows the type and ID of the entity tagged on the hovered task entry.
        ' Outside data cells, or when the tag is not an Entity, it is set to Nothing, and it is
        ' set only when its text changes.
        Dim ht As C1.Win.C1FlexGrid.HitTestInfo = legTasks.HitTest(e.X, e.Y)
        Dim entDesc As String = Nothing
        If (ht.Row >= legTasks.Rows.Fixed AndAlso ht.Row < legTasks.Rows.Count AndAlso _
            ht.Column >= legTasks.Cols.Fixed AndAlso ht.Column < legTasks.Cols.Count) Then
            Dim ent As Common.Entities.Entity = TryCast(GetBoundRowItem(Of LogEntry)(legTasks, ht.Row).Tag, Common.Entities.Entity)
            If ent IsNot Nothing Then entDesc = ent.GetTypeAndIDString
        End If
        If Me.toolTip.GetToolTip(Me.legTasks) <> entDesc Then Me.toolTip.SetToolTip(Me.legTasks, entDesc)
    End Sub

    Private Sub cmdTasks_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsTasks.Opening
        ' The menu is suppressed when no task rows are selected, and the item text is pluralized
        ' by the selected count.
        Dim numTasks As Integer = SelectedRowCount(legTasks, False)
        cmsItemRemoveTask.Text = PluralizeIf("Remove Task", numTasks, False, True)
        e.Cancel = (numTasks = 0)
    End Sub

    Private Sub cmsItemRemoveTask_Click(ByVal sender As Object, ByVal args As System.EventArgs) Handles cmsItemRemoveTask.Click
        RemoveSelectedTasks()
    End Sub

    Private Sub myTaskLog_ChangedEntries(ByVal arg1 As Log, ByVal arg2 As LogEntryEventArgs) Handles myTaskLog.AddedEntry, myTaskLog.RemovedEntry
        Dim nTasks As Integer = myTaskLog.Count
        ' Gives "1 Task" but "0 Tasks" or "2 Tasks".
        labToDo.Text = nTasks & " Task"
        If nTasks <> 1 Then labToDo.Text &= "s"
    End Sub

    Private Sub registry_TabooChanged(ByVal who As LogEntryRegistry(Of Integer, String), ByVal args As TabooEventArgs(Of String))
        ' A taboo change can alter which log entries count as errors, so error checking is
        ' deferred to the next idle pass.
        NeedsErrorCheck = True
    End Sub

    Private Sub changeSaver_ChangesSaved(ByVal sender As Object, ByVal args As SingleValueEventArgs(Of Log))
        NeedsSaveCheck = True
    End Sub

    Private Sub btnPrevForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevForm.Click
        Me.tsbPrevInput.PerformClick()
    End Sub

    Private Sub btnNextForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextForm.Click
        Me.tsbNextInput.PerformClick()
    End Sub

    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        ' Closing with OK skips the rollback in OnFormClosed; Cancel triggers it.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Designer-only constructor: Utilities and the cancel stack stay unset, so the form depends on
    ''' the DesignMode guards in OnLoad.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
