' Provides a base wizard form that edits data through a SubformUtilities object and rolls its
' undoable changes back when it closes with an Ignore result. The constructor that takes utilities
' wraps the form's undo stack in an UndoOnCancelStack, and the UndoStack setter keeps that wrapper
' pointed at any replacement stack. Finish closes with OK, which keeps the edits, while Cancel
' closes with CloseButtonDialogResult, which is Ignore by default. On an Ignore close,
' OnFormClosed rolls back and reports any operations that could not be reverted. Save buttons
' follow the change detector, and the footer Next and Previous buttons mirror the toolbar's.
Imports Common.Databinding
Imports Common.Databinding.GUI

Imports Common.Logging

Imports Common.Logging.GUI

Imports Common.Undoing
Imports Common.Undoing.GUI

Imports DRANONO.GUI

Partial Public Class frmWizardBase
    Inherits MDT.GUI.frmNavBaseWithTasks

    ''' <summary>
    ''' Shared by every instance, so all wizard forms report failed rollbacks through one message
    ''' manager.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As LogEntryPrototypeProvider = New LogEntryPrototypeProvider
    ''' <summary>
    ''' Lists failed reverts in an OK-only dialog of 500 by 400 pixels, titled "Revert All Changes
    ''' Failed".
    ''' </summary>
    Protected Shared ReadOnly MMFailedUndos As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, _
                                                                                         Common.GUI.Util.GraphicalMessageManager.Style.OK, _
                                                                                         New Size(500, 400), _
                                                                                         Nothing, _
                                                                                         "Failed to revert (undo or redo) the following operations when canceling:", _
                                                                                         "The changes indicated will remain in the modified object.", _
                                                                                         250, _
                                                                                         True, _
                                                                                         False, _
                                                                                         "Revert All Changes Failed")

#Region " Properties/Fields "

    ''' <summary>
    ''' Only the constructor that takes utilities creates this; the parameterless constructor leaves
    ''' it Nothing.
    ''' </summary>
    Private ReadOnly _cancelStack As UndoOnCancelStack
    Private _Utilities As SubformUtilities
    ''' <summary>
    ''' Defaults to Ignore, the one result that makes OnFormClosed roll back the recorded changes.
    ''' </summary>
    Private _CloseButtonDialogResult As DialogResult = Windows.Forms.DialogResult.Ignore

    ''' <summary>
    ''' Returns the <see cref="SubformUtilities"/> used by this form to manipulate data
    ''' </summary>
    ''' <value>the value to use</value>
    ''' <returns>the value currently being used</returns>
    <System.ComponentModel.Browsable(False)> _
    Public Property Utilities() As SubformUtilities
        Get
            Return _Utilities
        End Get
        Set(ByVal value As SubformUtilities)
            _Utilities = value
        End Set
    End Property

    Public Property CloseButtonDialogResult() As DialogResult
        Get
            Return _CloseButtonDialogResult
        End Get
        Set(ByVal value As DialogResult)
            _CloseButtonDialogResult = value
        End Set
    End Property

    Public Overrides Function CheckAllInput(Optional errLog As Log = Nothing) As Log
        ' Each microgrid's path cache is reset before validation, and the first element of the
        ' reset result is kept as a flag; the dictionary is sized to the microgrid count.
        Dim dicCachePathsCleared As UIDDictionary(Of Microgrid, Boolean) = New UIDDictionary(Of Microgrid, Boolean)(Driver.INSTANCE.Site.Microgrids.Count)
        For Each microgrid As Microgrid In Driver.INSTANCE.Site.Microgrids
            dicCachePathsCleared.Add(microgrid, microgrid.ResetDefaultPathCache(True).First)
        Next
        errLog = MyBase.CheckAllInput(errLog)
        Dim errLogToReturn As Log = UpdateAllErrorIndicators(errLog)
        For Each microgrid As Microgrid In Driver.INSTANCE.Site.Microgrids
            ' Only microgrids whose flag was True get their cache cleared again once validation
            ' and indicator updates are done.
            If dicCachePathsCleared(microgrid) Then
                microgrid.ClearDefaultPathCache()
            End If
        Next
        Return errLogToReturn
    End Function

    ''' <summary>
    '''  Gets the <see cref="UndoStack"/> used to track undoable actions
    '''  in this form
    ''' </summary>
    ''' <value>the value to use</value>
    ''' <returns>the value currently being used</returns>
    Public Overrides Property UndoStack As Common.Undoing.UndoStack
        Get
            Return MyBase.UndoStack
        End Get
        Protected Set(ByVal value As Common.Undoing.UndoStack)
            ' Assigning the current stack again does nothing; a new stack goes to both the base
            ' form and the cancel stack, so rollback follows the stack actually in use.
            If value IsNot UndoStack Then
                MyBase.UndoStack = value
                _cancelStack.UndoStack = value
            End If
        End Set
    End Property

    ''' <summary>
    '''  <c>True</c> if there are unsaved changes, <c>False</c> otherwise.
    '''  If additional information about what has changed is needed, consider
    '''  overriding <see cref="TMO.GUI.TMOForm.ChangeDetector"/>
    ''' </summary>
    ''' <value> <c>True</c> if there are unsaved changes, <c>False</c> otherwise.</value>
    ''' <returns> <c>True</c> if there are unsaved changes, <c>False</c> otherwise.</returns>
    Public ReadOnly Property NeedsFileSave() As Boolean
        Get
            Dim detector As DRANONO.GUI.TMOForm.IChangeDetector = Utilities.ChangeDetector
            ' With no detector the form assumes there are changes, so saving stays enabled.
            Return detector Is Nothing OrElse detector.HasChanges
        End Get
    End Property

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Me.DesignMode Then Return
        LoadInputGridItems()
        Me.msMain.Items.Remove(Me.tsMenuFile)
        Me.msMain.Items.Remove(Me.tsMenuEdit)
        Me.msMain.Items.Remove(Me.tsMenuTools)
        Me.itemHelpAbout.Visible = False
        Me.tssAboveAbout.Visible = False
        CType(Me.legMain.Cols("IconImage"), C1.Win.C1FlexGrid.Column).DataType = GetType(System.Drawing.Bitmap)
        Me.tsbFileNew.Visible = False
        Me.tsbFileOpen.Visible = False
        Me.tsbFilePrint.Visible = False
        ' Under Mono the top tool strip panel keeps the height of one row, which hid the toolbar
        ' (its Save, Undo and Redo) in the second row; the panel is given the height of its rows.
        tspTop.AutoSize = False
        ' The panel takes the lowest Bottom of its child controls; Max throws on an empty
        ' sequence, so the panel needs at least one control.
        tspTop.Height = tspTop.Controls.Cast(Of Control)().Max(Function(c) c.Bottom)

        nbMain.ShowOptionsMenu = False
        nbMain.Panels.Remove(nbpProgMon)
        nbMain.Panels.Remove(nbpResults)
        DirectCast(tsbSplitUndo, UndoRedoSplitButton).UndoRedoList.ShowTooltipOnUndoPacks = True
        DirectCast(tsbSplitRedo, UndoRedoSplitButton).UndoRedoList.ShowTooltipOnUndoPacks = True
        ' With fewer than two navigation buttons, no buttons are stacked.
        If nbMain.Buttons.Count < 2 Then
            nbMain.StackButtonCount = 0
        End If
        ' Runs last, after the panels and buttons above are settled, so the button and save states
        ' reflect the trimmed form.
        ManageNextAndPreviousButtons()
        OnManageSaveItems()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Ignore comes from Cancel while CloseButtonDialogResult keeps its default; Finish sets
        ' OK, so its edits are kept. If CloseButtonDialogResult were Cancel, Cancel would also
        ' keep the edits.
        If DialogResult = DialogResult.Ignore Then
            Dim undosOrRedosThatFailed As Common.Collections.IReadOnlyCollection(Of IUndoable) = _cancelStack.Rollback()
            ' The dialog appears only when the manager is set to show and at least one revert
            ' failed; each failure becomes an Error entry carrying its description.
            If MMFailedUndos.WillShow AndAlso undosOrRedosThatFailed.Count > 0 Then
                Dim log As New Log
                For Each failedUndoOrRedo As IUndoable In undosOrRedosThatFailed
                    log.AddEntry(LogCategories.Error, failedUndoOrRedo.Description, Nothing)
                Next
                MMFailedUndos.Show(log)
            End If
        End If
        ' Detaches on every close, whether or not a rollback ran.
        _cancelStack.Detach()
    End Sub

    Protected Overrides Sub OnUndoStackChanged(e As EventArgs)
        MyBase.OnUndoStackChanged(e)
        ' Sets the form's default indexed property with four True arguments whenever the undo
        ' stack changes.
        Me(True, True, True, True) = True
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Passes the log through ValidateLog, and CheckAllInput returns the result; subclasses
    ''' override this to refresh their own indicators.
    ''' </summary>
    Protected Overridable Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Empty hook, called from OnLoad only outside design mode and before the menus are trimmed.
    ''' </summary>
    Protected Overridable Sub LoadInputGridItems()

    End Sub

#End Region

#Region " ManageNextAndPreviousButtons override "

    Protected Overrides Sub ManageNextAndPreviousButtons()
        MyBase.ManageNextAndPreviousButtons()
        ' Runs after the base recomputes the toolbar states, so the footer buttons copy current
        ' values.
        btnNextForm.Enabled = tsbNextInput.Enabled
        btnPrevForm.Enabled = tsbPrevInput.Enabled
    End Sub

#End Region

#Region " OnFileSave and OnManageSaveItems Overrides "

    Protected Overrides Sub OnFileSave(e As EventArgs)
        MyBase.OnFileSave(e)
        ' The base handling runs first; the actual write goes through the utilities' change saver.
        Utilities.ChangeSaver.SaveChanges()
    End Sub

    Protected Overrides Sub OnManageSaveItems()
        MyBase.OnManageSaveItems()
        ' Drives both the toolbar and the menu save items from one change check, so they always
        ' agree.
        Dim saveNeeded As Boolean = NeedsFileSave()
        tsbFileSave.Enabled = saveNeeded
        itemFileSave.Enabled = saveNeeded
    End Sub

#End Region

#Region " Extra Button Handlers "

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        DialogResult = CloseButtonDialogResult
        Close()
    End Sub

    Private Sub btnPrevForm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevForm.Click
        ' Routes through the toolbar button so navigation logic is shared; PerformClick does
        ' nothing while that button is disabled.
        tsbPrevInput.PerformClick()
    End Sub

    Private Sub btnNextForm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNextForm.Click
        tsbNextInput.PerformClick()
    End Sub

#End Region

#Region " Form "

    ''' <summary>
    '''  Initializes a new instance of <see cref="frmWizardBase"/>.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    '''  Creates and initializes a new instance of <see cref="frmWizardBase"/>
    ''' </summary>
    ''' <param name="utils">the utilies object used to interact with data</param>
    Public Sub New(ByVal utils As SubformUtilities)
        ' The order matters: the base receives the utilities, the components are built, and only
        ' then does the cancel stack wrap the undo stack currently in use.
        MyBase.New(utils)
        InitializeComponent()
        Me.Utilities = utils
        _cancelStack = New UndoOnCancelStack(UndoStack)
    End Sub

#End Region

End Class
