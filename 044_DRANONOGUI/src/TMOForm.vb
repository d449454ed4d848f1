' Provides a base window for editing sub forms, wiring Finish and Cancel to a rollback-or-keep
' decision, change detection, saving, help, a status progress bar and entity change events. The
' second constructor takes a Utilities bundle: its undo stack goes to the base form, its change
' saver goes into a WithEvents field, and its change detector is read each time the Save button is
' refreshed. Entity events are attached by building event names from property names, and those
' events lead to entity_ChangedProp_ForAll, which raises the task check flag on the MDI parent. On
' close, a Cancel result rolls back UndoOnCancelStack and reports any operations that could not be
' reverted. Any other result detaches the stack. A successful save resets the detector and clears
' that stack, so a later Cancel only reverts edits made after the save.
#Region " Imports "

Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.GUI.Util
Imports Common.GUI.Controls
Imports Common.Application
Imports Common.Application.GUI
Imports Common.Application.GUI.Controls
Imports Common.Logging.GUI
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid

#End Region
''' <summary>
''' Subclasses choose how changes are detected and saved by passing a Utilities bundle. They also
''' override UpdateAllErrorIndicators and HelpTopic and place btnFinish and btnCancel. The dialog
''' buttons panel is hidden when the form is an MDI child.
''' </summary>
Public Class TMOForm
    Inherits Common.Application.GUI.frmSubForm

#Region " Fields "
#Region " Form "
    ''' <summary>
    ''' The pane control that holds the buttons to finalize activities in sub forms and the event to raise when these buttons are pressed.
    ''' </summary>
    ''' <remarks>
    ''' The 'Finish' and 'Cancel' buttons have been pulled up to this level here so as convert all dialogs to forms.
    ''' Although these buttons are used in many forms, this was not done with inheritance because the location and 
    ''' appearance of buttons have always been inconsistent between dialogs.  This inconsistency will be eliminated as 
    ''' forms receive the 'TMOForm' as their parent.  This implies that the buttons on the GUI will be changed to 
    ''' 'protected' so as to allow child forms full control over the location and appearance of these buttons.
    ''' </remarks>
    Public Event FormCloseCanceled(ByVal frm As TMOForm)
#End Region
#Region " Grid "
    ''' <summary>
    ''' Contains the length and with of the error icons used in associated grids
    ''' </summary>
    ''' <remarks></remarks>
    Protected Const GRID_ERROR_ICON_HEIGHT As Integer = 13, GRID_ERROR_ICON_WIDTH As Integer = 13
#End Region
#Region " Managers "

    ''' <summary>
    ''' A <see cref="utilities">utilities set</see> for this form.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Property MyUtilities As Utilities

    ''' <summary>
    '''  The <see cref="LogMessageManager">log message manager</see> that displays the input check failed message.
    ''' </summary>
    Protected Shared ReadOnly MMInputCheckFailed As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.YES_NO, _
                              New Size(500, 400), _
                              Nothing, _
                              "The following issues were reported when testing the " & _
                              "form input:", _
                              "Do you wish to continue and ignore these issues?", _
                              250, True, False, _
                              "Input Check Failed")
    ''' <summary>
    '''  The <see cref="LogMessageManager">log message manager</see> that displays undo and redo failure messages.
    ''' </summary>
    Protected Shared ReadOnly MMUndoRedoFailed As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.YES_NO, _
                                                                                           New Size(500, 125), Nothing, _
                                                                                           String.Empty, _
                                                                                           "Would you like to remove this operation from the stack?", _
                                                                                           250, True, False, "Undo/Redo Failed")
    ''' <summary>
    '''  The <see cref="LogMessageManager">log message manager</see> that displays messages reporting failures to undo
    '''  changes when the form is canceled.
    ''' </summary>
    Protected Shared ReadOnly MMFailedUndos As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                                         New Size(500, 400), Nothing, _
                                                                                         "Failed to revert (undo or redo) the following operations when canceling:", _
                                                                                         "The changes indicated will remain in the modified object.", _
                                                                                         250, True, False, "Revert All Changes Failed")
    ''' <summary>
    ''' Informational manager with OK style, shared by every instance of the form like the other
    ''' message managers.
    ''' </summary>
    Protected Shared ReadOnly MMShowAllMessages As _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, _
                              "The following are all reported messages", _
                              "", -1, False, False, "All Messages")
    ''' <summary>
    ''' Shared by every instance; shows the log gathered during a paste with an OK button only.
    ''' </summary>
    Protected Shared ReadOnly MMPasteErrors As _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, _
                              "The following messages were reported while " & _
                              "pasting into the form:", "", -1, False, False, _
                              "Paste Messages")

#End Region
#Region " Utility Classes "
    ''' <summary>
    ''' Bundles the three collaborators the form needs. UndoStack is passed to the base constructor,
    ''' ChangeDetector is read again on each use through MyChangeDetector, and ChangeSaver is copied
    ''' once into the form's WithEvents field.
    ''' </summary>
    Public Class Utilities

#Region " Fields "
        ''' <summary>
        ''' The undo stack to be used by this form
        ''' </summary>
        Private _undoStack As UndoStack
        ''' <summary>
        ''' Change detection for the form.
        ''' </summary>
        Private _chngDetector As IChangeDetector
        ''' <summary>
        ''' Used to save any changes created by this form.
        ''' </summary>
        Private _chngSaver As IChangeSaver
#End Region
#Region " Properties "
        Public Property UndoStack() As UndoStack
            Get
                UndoStack = Me._undoStack
            End Get
            Set(ByVal value As UndoStack)
                Me._undoStack = value
            End Set
        End Property

        ''' <summary>
        ''' Because the form reads this through MyChangeDetector on every check, replacing it takes
        ''' effect at the next Save button refresh.
        ''' </summary>
        Public Property ChangeDetector() As IChangeDetector
            Get
                ChangeDetector = Me._chngDetector
            End Get
            Set(ByVal value As IChangeDetector)
                Me._chngDetector = value
            End Set
        End Property

        ''' <summary>
        ''' The form copies this into myChangeSaver only in its constructor, so assigning a new
        ''' saver here later does not change which saver the form calls or listens to.
        ''' </summary>
        Public Property ChangeSaver() As IChangeSaver
            Get
                ChangeSaver = Me._chngSaver
            End Get
            Set(ByVal value As IChangeSaver)
                Me._chngSaver = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Arguments are stored as given, including Nothing. ApplicationHasChanges raises an
        ''' ApplicationError for a Nothing detector, so pass NullChangeDetector when no detection is
        ''' wanted.
        ''' </summary>
        Public Sub New(ByVal uStack As UndoStack, ByVal chngDet As IChangeDetector, ByVal chngSvr As IChangeSaver)
            Me._undoStack = uStack
            Me._chngDetector = chngDet
            Me._chngSaver = chngSvr
        End Sub
    End Class
#End Region
#Region " IChangeDetector "
    ''' <summary>
    ''' HasChanges decides whether the toolbar Save button is enabled, and Reset is called after a
    ''' save whose log reports no errors.
    ''' </summary>
    Public Interface IChangeDetector
        Function HasChanges() As Boolean
        Sub Reset()
    End Interface
#End Region
''' <summary>
''' Always reports no changes, so a form using it keeps its Save button disabled.
''' </summary>
Public Class NullChangeDetector
        Implements IChangeDetector
        Public Function HasChanges() As Boolean Implements IChangeDetector.HasChanges
            Return False
        End Function

        Public Sub Reset() Implements IChangeDetector.Reset
            '...Nothing to do
        End Sub
    End Class
#Region " IChangeSaver "
    ''' <summary>
    ''' SaveChanges is invoked by the toolbar Save button and by OnFileSave. The form listens only
    ''' to ChangesSaved and treats a log without errors as a successful save.
    ''' </summary>
    Public Interface IChangeSaver
        Event BeforeSave As EventHandler(Of EventArgs)
        Sub SaveChanges()
        Event ChangesSaved As EventHandler(Of SingleValueEventArgs(Of Log))
    End Interface
#End Region


    Partial Public Class SimpleEqualityChangeDetector(Of T)
        Implements IChangeDetector

#Region " Fields "
        ''' <summary>
        ''' A copy of the original object indicating its original state.
        ''' </summary>
        Private _original As T
        ''' <summary>
        ''' The object that has been modified since the <see cref="Original">original</see> was saved.
        ''' </summary>
        Private _modified As T
        ''' <summary>
        ''' The reset operation.
        ''' </summary>
        ''' <remarks></remarks>
        Private _resetOp As UnarySub(Of SimpleEqualityChangeDetector(Of T))
#End Region
#Region " Properties "
        ''' <summary>
        ''' The reference state that the detector compares against. A reset operation passed to the
        ''' constructor may reassign it.
        ''' </summary>
        Public Property Original() As T
            Get
                Original = Me._original
            End Get
            Set(ByVal value As T)
                Me._original = value
            End Set
        End Property

        ''' <summary>
        ''' The working instance that edits are applied to.
        ''' </summary>
        Public Property Modified() As T
            Get
                Modified = Me._modified
            End Get
            Set(ByVal value As T)
                Me._modified = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Hands this detector to the optional reset operation so that the operation can
        ''' re-baseline Original and Modified. Without one, Reset does nothing.
        ''' </summary>
        Public Sub Reset() Implements IChangeDetector.Reset
            If Not Me._resetOp Is Nothing Then Call Me._resetOp(Me)
        End Sub

        ''' <summary>
        ''' The reset operation is optional; leaving it Nothing makes Reset a no-op.
        ''' </summary>
        Public Sub New(ByVal primary As T, ByVal duplicate As T, Optional ByVal resetOperation As UnarySub(Of SimpleEqualityChangeDetector(Of T)) = Nothing)
            Me._original = primary
            Me._modified = duplicate
            Me._resetOp = resetOperation
        End Sub
    End Class

    ''' <summary>
    ''' Treats any entry on the given undo stack as an unsaved change, so undoing every operation
    ''' makes the form appear unchanged again.
    ''' </summary>
    Public Class UndoStackChangeDetector
        Implements IChangeDetector
        Private _undoStack As UndoStack
        Public Function HasChanges() As Boolean Implements IChangeDetector.HasChanges
            ' A Nothing stack counts as no changes. For example, after two edits Undos.Count is 2
            ' and Save is enabled, and after two undos it is 0 and Save is disabled.
            HasChanges = Not Me._undoStack Is Nothing AndAlso Me._undoStack.Undos.Count > 0
        End Function

        ''' <summary>
        ''' The stack itself is the state, so Reset leaves it alone. This detector keeps reporting
        ''' changes after a save until the undo entries are removed elsewhere.
        ''' </summary>
        Public Sub Reset() Implements IChangeDetector.Reset
            '...Nothing to do
        End Sub

        Public Sub New(ByVal stack As UndoStack)
            Me._undoStack = stack
        End Sub
    End Class

    ''' <summary>
    ''' Never raises ChangesSaved, so the form's post-save reset and stack clearing never run with
    ''' this saver.
    ''' </summary>
    Public Class NullChangeSaver
        Implements IChangeSaver

        Public Event BeforeSave As EventHandler(Of EventArgs) Implements IChangeSaver.BeforeSave
        Public Event ChangesSaved As EventHandler(Of SingleValueEventArgs(Of Common.Logging.Log)) Implements IChangeSaver.ChangesSaved
        Public Sub SaveChanges() Implements IChangeSaver.SaveChanges
            '...Do nothing
        End Sub
    End Class
    ''' <summary>
    ''' Base for detectors that ask the application driver whether its data differs from what was
    ''' last serialized. Reset does nothing because that state is kept by the driver, not the
    ''' detector.
    ''' </summary>
    Public MustInherit Class SerializedDataChangeDetector
        Implements IChangeDetector
        Private _app As TMODriver
        Public MustOverride Function HasChanges() As Boolean Implements IChangeDetector.HasChanges
        Public Sub Reset() Implements IChangeDetector.Reset
            '...Do nothing
        End Sub
        Protected Sub New(ByVal app As TMODriver)
            Me._app = app
        End Sub
        Protected ReadOnly Property Application() As TMODriver
            Get
                Application = Me._app
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Reports the driver's HasUnserializedSOSChanges flag.
    ''' </summary>
    Public Class SerializedSOSChangeDetector
        Inherits SerializedDataChangeDetector

        Public Overrides Function HasChanges() As Boolean
            HasChanges = Application.HasUnserializedSOSChanges
        End Function
        Public Sub New(ByVal app As TMODriver)
            MyBase.New(app)
        End Sub
    End Class

    ''' <summary>
    ''' Reports the driver's HasUnserializedSolverChanges flag.
    ''' </summary>
    Public Class SerializedSolverChangeDetector
        Inherits SerializedDataChangeDetector

        Public Overrides Function HasChanges() As Boolean
            HasChanges = Application.HasUnserializedSolverChanges
        End Function
        Public Sub New(ByVal app As TMODriver)
            MyBase.New(app)
        End Sub
    End Class
#End Region
#Region " Form "

#Region " Properties "
    ''' <summary>
    ''' In the designer it returns False without touching the detector. At run time it requires a
    ''' change detector, which only the constructor taking Utilities provides.
    ''' </summary>
    Public Overridable ReadOnly Property ApplicationHasChanges() As Boolean
        Get
            If Me.DesignMode Then
                ApplicationHasChanges = False
            Else
                If Me.MyChangeDetector Is Nothing Then
                    Throw New ApplicationError("An attempt was made to check for application changes in " & _
                                               "a form for which there is no change detector.")
                End If
                ApplicationHasChanges = Me.MyChangeDetector.HasChanges()
            End If
        End Get
    End Property
    ''' <summary>
    ''' Not stored on this form: the value lives on the MDI parent when that parent is a frmTMOBase.
    ''' Without such a parent the getter returns False and the setter discards the value.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property NeedsTaskCheck() As Boolean
        Get
            Dim parentForm As frmTMOBase = Me.ParentAppForm()
            Return parentForm IsNot Nothing AndAlso parentForm.NeedsTaskCheck
        End Get
        Set(ByVal value As Boolean)
            Dim parentForm As frmTMOBase = Me.ParentAppForm()
            If parentForm IsNot Nothing Then parentForm.NeedsTaskCheck = value
        End Set
    End Property
    ''' <summary>
    ''' Counts only edits recorded on the undo-on-cancel stack, meaning edits since the form opened
    ''' or since the last error-free save cleared it. This differs from ApplicationHasChanges, which
    ''' asks the change detector.
    ''' </summary>
    Public Overridable ReadOnly Property FormHasChanges() As Boolean
        Get
            Return Me.UndoOnCancelStack.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on myChangeSaver_SavedChanges attaches to
    ''' whichever saver is assigned here.
    ''' </summary>
    Protected WithEvents myChangeSaver As IChangeSaver
#End Region
#Region " Methods "
    ''' <summary>
    ''' Called by the buttons using the bound button values.  Dismisses the dialog and sets its dialog result.
    ''' </summary>
    ''' <param name="res">The result to be set for the dialog</param>
    ''' <remarks></remarks>
    Public Sub Dismiss(ByVal res As System.Windows.Forms.DialogResult)
        ' DialogResult is set before Close because OnFormClosed reads it to choose between rolling
        ' back and keeping the edits.
        Me.DialogResult = res
        Me.Close()
    End Sub
    ''' <summary>
    ''' Binds the Finish button on the form with the pressing of the enter key and the cancel button with the pressing
    ''' of the escape key.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub BindDismissButtons()
        ' Uses the form's own btnFinish and btnCancel. Call the other overload when a subclass
        ' supplies different buttons.
        Me.BindDismissButtons(Me.btnFinish, Me.btnCancel)
    End Sub
    ''' <summary>
    ''' Binds the input buttons to dismiss the dialog.
    ''' </summary>
    ''' <param name="acceptBtn">The button to bind to the pressing of the enter key.</param>
    ''' <param name="cancelBtn">The button to bind to the pressing of the escape key.</param>
    ''' <remarks></remarks>
    Public Overloads Sub BindDismissButtons(ByVal acceptBtn As System.Windows.Forms.Button, _
                                           ByVal cancelBtn As System.Windows.Forms.Button)
        ' Enter presses acceptBtn.
        Me.AcceptButton = acceptBtn
        ' Written through MyBase because this class shadows CancelButton with a read-only
        ' property, and the Escape binding must go to the Form property.
        MyBase.CancelButton = cancelBtn
    End Sub

#Region " Error "
#Region " Form Input Testing "
    ''' <summary>
    ''' The base collects input problems into the log first. UpdateAllErrorIndicators then gets that
    ''' log so subclasses can flag the offending controls, and the log it returns is the result.
    ''' </summary>
    Public Overloads Overrides Function CheckAllInput(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return Me.UpdateAllErrorIndicators(MyBase.CheckAllInput(errLog))
    End Function
#End Region
#Region " Form Error Flagging "
    ''' <summary>
    ''' The status strip items are added on every load, including in the designer. The rest is
    ''' skipped in design mode, where resources, settings and layout decisions do not apply.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        'otherwise make form bottom menu visible
        Me.ssMain.Items.AddRange(New ToolStripItem() _
                                    {Me.sslStatus, Me.sslStatusDat, Me.sspbProgress})
        If Not Me.DesignMode Then
            Me.Icon = My.Resources.icon
            ' An MDI child hides its Finish and Cancel panel and shows no toolbar. A standalone
            ' window shows the panel and the toolbar.
            Me.panFormBtns.Visible = Not Me.UnderParentControl
            Me.hpMain.HelpNamespace = My.Settings.HelpFile
            Me.hpMain.SetShowHelp(Me, True)
            Me.hpMain.SetHelpNavigator(Me, HelpNavigator.Topic)
            ' Places the error icon to the left of Finish, so it sits inside the panel rather than
            ' past the button's right edge.
            Me.epMain.IconAlignment(Me.btnFinish) = ErrorIconAlignment.MiddleLeft
            Me.ShowToolBar = Me.MdiParent Is Nothing

            'Center finish and cancel buttons on form
            Me.CenterFinishAndCancelButtons()

            'Update the error checking to match the settings in the application settings
            Me.RealTimeErrorCheck = My.Settings.RealTimeErrorCheck
        End If
    End Sub
    ''' <summary>
    ''' Moves the two buttons as a group to the centre of panFormBtns, keeping roughly the gap
    ''' between them. The halves are Double values that VB converts to Integer with
    ''' round-half-to-even. For example, with a panel width of 300, Finish at 10–85 and Cancel at
    ''' 100–175, btnsWidth is 165 and btnsLeft is 67.5, which becomes 68. btnsRight is 232.5, which
    ''' becomes 232, so Cancel.Left is 232 − 75 = 157 and the gap shrinks from 15 to 14.
    ''' </summary>
    Protected Sub CenterFinishAndCancelButtons()
        Dim leftMostBtn As Button = If(Me.btnFinish.Left < Me.btnCancel.Left, Me.btnFinish, Me.btnCancel)
        Dim rightMostBtn As Button = If(Me.btnFinish.Right > Me.btnCancel.Right, Me.btnFinish, Me.btnCancel)
        Dim btnsWidth As Integer = rightMostBtn.Right - leftMostBtn.Left
        Dim pnlWidth As Integer = Me.panFormBtns.Width
        Dim btnsLeft As Integer = (pnlWidth / 2) - (btnsWidth / 2)
        Dim btnsRight As Integer = (pnlWidth / 2) + (btnsWidth / 2)
        leftMostBtn.Left = btnsLeft
        rightMostBtn.Left = btnsRight - rightMostBtn.Width
    End Sub
#End Region

    ''' <summary>
    ''' Common.Events.UtilFuncs supplies the property names for the instance, and each name gets all
    ''' three value change handlers through AddValueChangeEvents.
    ''' </summary>
    Public Sub AddAllAffiliatedValueEvents(Of IT)(ByVal inst As IT)
        Common.Events.UtilFuncs.VisitAllAffiliatedValueEvents(Of IT)(inst, Sub(name As String) Me.AddValueChangeEvents(inst, name))
    End Sub
    ''' <summary>
    ''' Mirror of AddAllAffiliatedValueEvents. The same names are visited and the same three
    ''' handlers detached.
    ''' </summary>
    Public Sub RemoveAllAffiliatedValueEvents(Of IT)(ByVal inst As IT)
        Common.Events.UtilFuncs.VisitAllAffiliatedValueEvents(Of IT)(inst, Sub(name As String) Me.RemoveValueChangeEvents(inst, name))
    End Sub

    ''' <summary>
    ''' Applies one set of flags to every listed property. Remove them later with the same flags, or
    ''' some handlers stay attached.
    ''' </summary>
    Protected Overridable Sub AddAllListChangeEvents(Of T)(ByVal inst As T, ByVal propNames() As String, _
                                            Optional ByVal afterAdding As Boolean = True, _
                                            Optional ByVal added As Boolean = True, _
                                            Optional ByVal addCanceled As Boolean = True, _
                                            Optional ByVal afterMoving As Boolean = True, _
                                            Optional ByVal moved As Boolean = True, _
                                            Optional ByVal moveCanceled As Boolean = True, _
                                            Optional ByVal afterRemoving As Boolean = True, _
                                            Optional ByVal removed As Boolean = True, _
                                            Optional ByVal removeCanceled As Boolean = True)
        For Each propName As String In propNames
            Me.AddListChangeEvents(inst, propName, afterAdding, added, addCanceled, afterMoving, moved, _
                                   moveCanceled, afterRemoving, removed, removeCanceled)
        Next
    End Sub
    Protected Overridable Sub RemoveAllListChangeEvents(Of T)(ByVal inst As T, ByVal propNames() As String, _
                                            Optional ByVal afterAdding As Boolean = True, _
                                            Optional ByVal added As Boolean = True, _
                                            Optional ByVal addCanceled As Boolean = True, _
                                            Optional ByVal afterMoving As Boolean = True, _
                                            Optional ByVal moved As Boolean = True, _
                                            Optional ByVal moveCanceled As Boolean = True, _
                                            Optional ByVal afterRemoving As Boolean = True, _
                                            Optional ByVal removed As Boolean = True, _
                                            Optional ByVal removeCanceled As Boolean = True)
        For Each propName As String In propNames
            Me.RemoveListChangeEvents(inst, propName, afterAdding, added, addCanceled, afterMoving, moved, _
                                      moveCanceled, afterRemoving, removed, removeCanceled)
        Next
    End Sub
    ''' <summary>
    ''' ParamArray form: every listed property gets all nine list handlers, using
    ''' AddListChangeEvents' defaults.
    ''' </summary>
    Protected Overridable Sub AddAllListChangeEvents(Of T)(ByVal inst As T, ByVal ParamArray propNames() As String)
        For Each propName As String In propNames
            Me.AddListChangeEvents(inst, propName)
        Next
    End Sub
    Protected Overridable Sub RemoveAllListChangeEvents(Of T)(ByVal inst As T, _
                                                            ByVal ParamArray propNames() As String)
        For Each propName As String In propNames
            Me.RemoveListChangeEvents(inst, propName)
        Next
    End Sub
    ''' <summary>
    ''' Applies the same three flags to every property name in the array.
    ''' </summary>
    Protected Overridable Sub AddAllValueChangeEvents(Of T)(ByVal inst As T, ByVal propNames() As String, _
                                            Optional ByVal afterChanging As Boolean = True, _
                                            Optional ByVal changed As Boolean = True, _
                                            Optional ByVal changeCanceled As Boolean = True)
        For Each propName As String In propNames
            Me.AddValueChangeEvents(inst, propName, afterChanging, changed, changeCanceled)
        Next
    End Sub
    Protected Overridable Sub RemoveAllValueChangeEvents(Of T)(ByVal inst As T, ByVal propNames() As String, _
                                            Optional ByVal afterChanging As Boolean = True, _
                                            Optional ByVal changed As Boolean = True, _
                                            Optional ByVal changeCanceled As Boolean = True)
        For Each propName As String In propNames
            Me.RemoveValueChangeEvents(inst, propName, afterChanging, changed, changeCanceled)
        Next
    End Sub
    ''' <summary>
    ''' ParamArray form: every listed property gets all three value handlers.
    ''' </summary>
    Protected Overridable Sub AddAllValueChangeEvents(Of T)(ByVal inst As T, ByVal ParamArray propNames() As String)
        For Each propName As String In propNames
            Me.AddValueChangeEvents(inst, propName)
        Next
    End Sub
    Protected Overridable Sub RemoveAllValueChangeEvents(Of T)(ByVal inst As T, _
                                                            ByVal ParamArray propNames() As String)
        For Each propName As String In propNames
            Me.RemoveValueChangeEvents(inst, propName)
        Next
    End Sub

    ''' <summary>
    ''' Event and handler names are built by convention and passed as strings. For propName "Items",
    ''' AfterAddingItems, AfterMovingItems and AfterRemovingItems go to entity_AfterChangingProp.
    ''' AddedItems, MovedItems and RemovedItems go to EntityChangePropEventForAll. AddItemsCanceled,
    ''' MoveItemsCanceled and RemoveItemsCanceled go to entity_ChangePropCanceled. A misspelled
    ''' property name is therefore not caught at compile time.
    ''' </summary>
    Protected Overridable Sub AddListChangeEvents(Of T)(ByVal inst As T, ByVal propName As String, _
                                                       Optional ByVal afterAdding As Boolean = True, _
                                                       Optional ByVal added As Boolean = True, _
                                                       Optional ByVal addCanceled As Boolean = True, _
                                                       Optional ByVal afterMoving As Boolean = True, _
                                                       Optional ByVal moved As Boolean = True, _
                                                       Optional ByVal moveCanceled As Boolean = True, _
                                                       Optional ByVal afterRemoving As Boolean = True, _
                                                       Optional ByVal removed As Boolean = True, _
                                                       Optional ByVal removeCanceled As Boolean = True)
        If afterAdding Then AddEventHandler(inst, Me, "AfterAdding" & propName, "entity_AfterChangingProp", True, Nothing)
        If added Then AddEventHandler(inst, Me, "Added" & propName, "EntityChangePropEventForAll", True, Nothing)
        If addCanceled Then AddEventHandler(inst, Me, "Add" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterMoving Then AddEventHandler(inst, Me, "AfterMoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If moved Then AddEventHandler(inst, Me, "Moved" & propName, "EntityChangePropEventForAll", True, Nothing)
        If moveCanceled Then AddEventHandler(inst, Me, "Move" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterRemoving Then AddEventHandler(inst, Me, "AfterRemoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If removed Then AddEventHandler(inst, Me, "Removed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If removeCanceled Then AddEventHandler(inst, Me, "Remove" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub
    ''' <summary>
    ''' Builds the same event and handler names as AddListChangeEvents. Pass matching flags so that
    ''' exactly the handlers that were added are detached.
    ''' </summary>
    Protected Overridable Sub RemoveListChangeEvents(Of T)(ByVal inst As T, ByVal propName As String, _
                                                       Optional ByVal afterAdding As Boolean = True, _
                                                       Optional ByVal added As Boolean = True, _
                                                       Optional ByVal addCanceled As Boolean = True, _
                                                       Optional ByVal afterMoving As Boolean = True, _
                                                       Optional ByVal moved As Boolean = True, _
                                                       Optional ByVal moveCanceled As Boolean = True, _
                                                       Optional ByVal afterRemoving As Boolean = True, _
                                                       Optional ByVal removed As Boolean = True, _
                                                       Optional ByVal removeCanceled As Boolean = True)
        If afterAdding Then RemoveEventHandler(inst, Me, "AfterAdding" & propName, "entity_AfterChangingProp", True, Nothing)
        If added Then RemoveEventHandler(inst, Me, "Added" & propName, "EntityChangePropEventForAll", True, Nothing)
        If addCanceled Then RemoveEventHandler(inst, Me, "Add" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterMoving Then RemoveEventHandler(inst, Me, "AfterMoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If moved Then RemoveEventHandler(inst, Me, "Moved" & propName, "EntityChangePropEventForAll", True, Nothing)
        If moveCanceled Then RemoveEventHandler(inst, Me, "Move" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterRemoving Then RemoveEventHandler(inst, Me, "AfterRemoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If removed Then RemoveEventHandler(inst, Me, "Removed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If removeCanceled Then RemoveEventHandler(inst, Me, "Remove" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub
    ''' <summary>
    ''' For propName "Name" the events are AfterChangingName, ChangedName and ChangeNameCanceled.
    ''' They go to the same three handler names used for list events, so value and list changes are
    ''' processed alike.
    ''' </summary>
    Protected Overridable Sub AddValueChangeEvents(Of T)(ByVal inst As T, ByVal propName As String, _
                                                        Optional ByVal afterChanging As Boolean = True, _
                                                        Optional ByVal changed As Boolean = True, _
                                                        Optional ByVal changeCanceled As Boolean = True)
        If afterChanging Then AddEventHandler(inst, Me, "AfterChanging" & propName, "entity_AfterChangingProp", True, Nothing)
        If changed Then AddEventHandler(inst, Me, "Changed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If changeCanceled Then AddEventHandler(inst, Me, "Change" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub
    ''' <summary>
    ''' Detaches the handlers AddValueChangeEvents attached for the same name and flags.
    ''' </summary>
    Protected Overridable Sub RemoveValueChangeEvents(Of T)(ByVal inst As T, ByVal propName As String, _
                                                           Optional ByVal afterChanging As Boolean = True, _
                                                           Optional ByVal changed As Boolean = True, _
                                                           Optional ByVal changeCanceled As Boolean = True)
        If afterChanging Then RemoveEventHandler(inst, Me, "AfterChanging" & propName, "entity_AfterChangingProp", True, Nothing)
        If changed Then RemoveEventHandler(inst, Me, "Changed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If changeCanceled Then RemoveEventHandler(inst, Me, "Change" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub

#Region " Property Change "
    ''' <summary>
    ''' After the base processing, any property change marks the parent application window as
    ''' needing a task check.
    ''' </summary>
    Protected Overrides Sub entity_ChangedProp_ForAll(Of T)(ByVal who As T, ByVal args As System.EventArgs)
        MyBase.entity_ChangedProp_ForAll(Of T)(who, args)
        Me.NeedsTaskCheck = True
    End Sub
    ''' <summary>
    ''' Same as the EventArgs overload, for changes that carry undo information.
    ''' EntityChangePropEventForAll arrives here.
    ''' </summary>
    Protected Overrides Sub entity_ChangedProp_ForAll(Of T)(ByVal who As T, ByVal args As UndoPackEventArgs)
        MyBase.entity_ChangedProp_ForAll(Of T)(who, args)
        Me.NeedsTaskCheck = True
    End Sub
    ''' <summary>
    ''' Extends the base NeedsChecks with a tasks flag that goes to the MDI parent. For example,
    ''' NeedsChecks() = True asks the base for error and save checks but not an undo check, and also
    ''' sets NeedsTaskCheck on the parent.
    ''' </summary>
    Protected Overloads WriteOnly Property NeedsChecks _
    (Optional ByVal undo As Boolean = False, Optional ByVal [error] As Boolean = True, _
     Optional ByVal save As Boolean = True, Optional ByVal tasks As Boolean = True) As Boolean
        Set(ByVal value As Boolean)
            MyBase.NeedsChecks(undo, [error], save) = value
            If tasks Then Me.NeedsTaskCheck = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' TryCast yields Nothing when the form has no MDI parent or the parent is not a frmTMOBase.
    ''' Callers such as NeedsTaskCheck test for that.
    ''' </summary>
    Protected Function ParentAppForm() As frmTMOBase
        ParentAppForm = TryCast(Me.MdiParent, frmTMOBase)
    End Function

    ''' <summary>
    ''' Replaces the base save handling entirely: MyBase.OnFileSave is not called, and the work goes
    ''' to the configured change saver.
    ''' </summary>
    Protected Overrides Sub OnFileSave(ByVal e As System.EventArgs)
        Me.myChangeSaver.SaveChanges()
    End Sub

    ''' <summary>
    ''' Hook for subclasses that set control error icons from the log. The default only passes the
    ''' log through Common.Logging.UtilFuncs.ValidateLog and returns the result.
    ''' </summary>
    Protected Overridable Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        UpdateAllErrorIndicators = Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function
#Region " FormClosed "

    ''' <summary>
    ''' Overrides the on close listener to determine if the edits should be accepted or reverted.
    ''' </summary>
    ''' <param name="e">Event args.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The base runs first, then the edits are either reverted or kept.
        MyBase.OnFormClosed(e)
        ' On Cancel, Rollback reverts the recorded edits and returns those it could not revert.
        ' They are reported only when there are some and the failed-undos manager is willing to
        ' show. Any other result, including None on a modeless form closed from its title bar,
        ' keeps the edits and detaches the stack. The form is re-enabled on the Cancel path, since
        ' the progress timer may have disabled it.
        If Me.DialogResult = DialogResult.Cancel Then
            'Rolls back any changes
            Dim failedUndos As IReadOnlyCollection(Of IUndoable) = Me.UndoOnCancelStack.Rollback()
            If MMFailedUndos.WillShow AndAlso failedUndos.Count > 0 Then
                Dim lg As New Log
                'Display a message about any changes that could not be undone
                For Each failedUndo As IUndoable In failedUndos
                    Call lg.AddEntry(LogCategories.Information, failedUndo.Description, Nothing)
                Next
                Call MMFailedUndos.Show(lg)
            End If
            Me.Enabled = True
        Else
            'Wasn't canceled - detach undo stack
            Call Me.UndoOnCancelStack.Detach()
        End If
    End Sub
#End Region

#End Region
#End Region
#Region " Minor Elements "
#Region " Properties "
    ''' <summary>
    ''' Read through MyUtilities on each access, so it is unavailable on forms built with the
    ''' parameterless constructor.
    ''' </summary>
    Protected ReadOnly Property MyChangeDetector() As IChangeDetector
        Get
            MyChangeDetector = Me.MyUtilities.ChangeDetector
        End Get
    End Property
    ''' <summary>
    ''' True whenever the form is an MDI child. It is used to hide the Finish and Cancel panel.
    ''' </summary>
    Protected ReadOnly Property UnderParentControl() As Boolean
        Get
            UnderParentControl = Not Me.MdiParent Is Nothing
        End Get
    End Property
#End Region
#Region " Methods "
    ''' <summary>
    ''' Disables the MDI parent as well, so the user cannot switch to other child windows while a
    ''' long operation runs on this form.
    ''' </summary>
    Protected Sub SetEnabled(Optional ByVal enabled As Boolean = True)
        If Not Me.MdiParent Is Nothing Then Me.MdiParent.Enabled = enabled
        Me.Enabled = enabled
    End Sub

    Protected Sub ResetGeneralProgressBar(Optional ByVal max As Integer = 0, _
                                         Optional ByVal min As Integer = 0, _
                                         Optional ByVal current As Integer = 0, _
                                         Optional ByVal makeVisible As Boolean = True, _
                                         Optional ByVal visibilityDelay As Integer = 0, _
                                         Optional ByVal statLabelTxt As String = "")
        ' Minimum and Maximum are set before Value so that current is checked against the new
        ' range. The defaults, min 0, max 0 and current 0, always fit.
        With Me.sspbProgress
            .Minimum = min
            .Maximum = max
            .Value = current
            'Only turn on the progress bar if more than one item is being updated and 
            're-enable the containing form once all items are updated.
            makeVisible = makeVisible AndAlso (.Maximum - .Minimum) > 1
            ' The bar appears only when the range spans more than one step. For example, max 1
            ' with min 0 gives a range of 1 and stays hidden, while max 5 shows it. With a
            ' positive visibilityDelay the bar appears only when the timer fires, so an operation
            ' that finishes and calls this again with defaults before then stops the timer and
            ' never shows the bar.
            If makeVisible Then
                If visibilityDelay > 0 Then
                    Me.tmrStatusVisible.Interval = visibilityDelay
                    Me.tmrStatusVisible.Start()
                Else
                    Me.ssMain.Visible = makeVisible
                    .Visible = makeVisible
                End If
            Else
                Me.ssMain.Visible = makeVisible
                .Visible = makeVisible
                ' Stops a pending delayed show, so the bar does not pop up after the work has
                ' ended.
                Me.tmrStatusVisible.Stop()
            End If
        End With
        ' Text is replaced on every call, so the default call also clears the status label.
        Me.sslStatus.Text = statLabelTxt
        ' Lets the status strip repaint while the caller keeps working on the UI thread. It also
        ' processes other queued input, which is why callers such as DeleteSelectedItems disable
        ' the form first.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Fires after the delay set in ResetGeneralProgressBar. The timer is not stopped here, so it
    ''' keeps showing the bar and disabling the form on each interval until ResetGeneralProgressBar
    ''' hides it. Re-enabling the form is left to SetEnabled or OnFormClosed.
    ''' </summary>
    Private Sub tmrStatusVisible_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrStatusVisible.Tick
        Me.ssMain.Visible = True
        Me.sspbProgress.Visible = True
        Me.Enabled = False

    End Sub
    ''' <summary>
    ''' Deletes the rows or cells which are selected.
    ''' </summary>    
    ''' <param name="fromLst">The source from which items should be deleted.  
    ''' </param>    
    Protected Overridable Function DeleteSelectedItems(Of ItemT)(ByVal grid As C1FlexGrid, ByVal fromLst As IList(Of ItemT), _
                                                           Optional ByVal wholeRowsOnly As Boolean = False) As Integer
        'Get all of the selected items.  This is done up front to deal with the situation in which there are multiple
        'cells in a spanned row selected.  In that case, while iterating the selected cells, the bound item would be removed
        'after the first cell is removed.  The second cell would have no item to remove and would produce an exception.
        Dim selectedItms As IReadOnlyCollection(Of ItemT) = GetSelectedBoundRowItems(Of ItemT)(grid, Nothing, wholeRowsOnly)
        ' With nothing selected the form, the progress bar and the grid are left untouched.
        If selectedItms.Count = 0 Then
            Return 0
        Else
            'Keep a running tally of deleted items thus far
            Dim deleted As Integer = 0
            'Disable this form while the deletion is taking place as updating could be slow
            Call Me.SetEnabled(False)
            'Track progress of the deletion
            Call Me.ResetGeneralProgressBar(selectedItms.Count)
            'Prevent any calculations from occurring while items are being removed
            Call grid.BeginUpdate()
            ' The Finally block restores the progress bar, grid updates and enabled state even
            ' when a Remove throws, but the exception then propagates and the count is lost. With
            ' three selected items, one of which had already left the list, Remove returns False
            ' once and 2 is returned. The bar is shown only for more than one item.
            Try
                'Reset progress of deletion to 0
                Me.sspbProgress.Value = 0
                'Delete each selected item
                For Each itm As ItemT In selectedItms
                    'Attempt to remove the current item - only increment counter of deleted items when successful 
                    '(unsuccessful deletions may be due to items already being deleted in another row by the MSHFlexGrid)
                    If fromLst.Remove(itm) Then deleted += 1
                    'Advance the status progress bar before moving on to the next deletion
                    Me.sspbProgress.Value += 1
                Next
            Finally
                'Make status progress bar invisible
                Call Me.ResetGeneralProgressBar()
                'Allow calculations and flex grid (two different ones) to be updated to reflect
                'the newly added column(s) and/or row(s)
                Call grid.EndUpdate()
                'Re-enable form
                Call Me.SetEnabled(True)
            End Try
            'Return the number of items deleted
            Return deleted
        End If
    End Function

#End Region
#Region " Controls "
#Region " Common "
#Region " All chained forms "
    ''' <summary>
    ''' With reasonCt 0, header "Name" and item "Pump", the text is: Name change was canceled for
    ''' "Pump" but no reason was supplied. Otherwise the closing quote is the first character handed
    ''' to PluralizeIf, which receives reasonCt so that the wording of "for the following reason"
    ''' can follow the count before the final colon.
    ''' </summary>
    Protected Shared Function CreateCancelationLeadIn(ByVal headerText As String, _
                                                      ByVal itemName As String, _
                                                     Optional ByVal reasonCt As Integer = 2) As String

        If reasonCt = 0 Then
            CreateCancelationLeadIn = headerText & " change was canceled for """ & _
                                  itemName & """ but no reason was supplied."
        Else
            CreateCancelationLeadIn = headerText & " change was canceled for """ & _
                                  itemName & _
                                  PluralizeIf(""" for the following reason", _
                                              reasonCt, False, True) & _
                                  ":"
        End If

    End Function
    ''' <summary>
    ''' Returns an empty string when the error is not tied to a cell, meaning a negative row or
    ''' column. Otherwise it uses the column caption and the row's bound object's ToString as the
    ''' item name.
    ''' </summary>
    Protected Shared Function CreateCancelationLeadIn(ByVal grid As C1FlexGrid, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs, _
                                                     Optional ByVal reasonCt As Integer = 2) As String
        If e.Row < 0 OrElse e.Col < 0 Then Return String.Empty
        Return CreateCancelationLeadIn(grid.Cols(e.Col).Caption, _
                                       grid.Rows(e.Row).DataSource.ToString, reasonCt)
    End Function
    ''' <summary>
    ''' Uses a reason count of 1 because exactly one exception is reported. The single log entry is
    ''' the exception's full type name followed by its extracted message.
    ''' </summary>
    Protected Sub DisplayGridErrorReasons(ByVal grid As C1FlexGrid, _
                                       ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs, _
                                       ByVal manager As LogMessageManager)
        If manager.WillShow Then
            manager.HeaderText = CreateCancelationLeadIn(grid, e, 1)
            Call manager.Show(New Log(LogCategories.Information, e.Exception.GetType.FullName & _
                                      ": " & Common.Exceptions.UtilFuncs.ExtractFullMessage(e.Exception, True, False)))
        End If
    End Sub
    ''' <summary>
    ''' Checks run in order: not parsed, below 1, above max. For example, with max 50 an unparsed
    ''' entry reports the integral rule, 0 reports the greater-than-0 rule, and 75 reports the limit
    ''' of 50. Call it only for rejected input: an accepted value leaves the manager's previous Log
    ''' in place before Show.
    ''' </summary>
    Protected Sub DisplayAddCountFieldErrorReasons(ByVal value As Integer, ByVal parsed As Boolean, ByVal max As Integer, _
                                                   ByVal manager As LogMessageManager)
        If manager.WillShow Then
            manager.HeaderText = "Add count field change was canceled for the following reason:"
            If Not parsed Then
                manager.Log = New Log(LogCategories.Information, "The input to the add count field " & _
                                                            "must be integral.")
            ElseIf value < 1 Then
                manager.Log = New Log(LogCategories.Information, "The input to the add count field " & _
                                                            "must be greater than 0.")
            ElseIf value > max Then
                manager.Log = New Log(LogCategories.Information, "The input to the add count field " & _
                                                            "must be less than or equal to " & _
                                                            max & ".")
            End If
            Call manager.Show()
        End If
    End Sub
#End Region
#Region " Button "
    ''' <summary>
    ''' Lets subclasses position or restyle btnFinish, whose Click dismisses the form with OK.
    ''' </summary>
    Protected ReadOnly Property FinishButton() As Button
        Get
            FinishButton = Me.btnFinish
        End Get
    End Property
    ''' <summary>
    ''' Shadows Form.CancelButton, so subclass code reading CancelButton gets btnCancel whether or
    ''' not it is bound to Escape. The binding itself is set through MyBase in BindDismissButtons.
    ''' </summary>
    Protected Shadows ReadOnly Property CancelButton() As Button
        Get
            CancelButton = Me.btnCancel
        End Get
    End Property
#Region " Methods "
#End Region
#End Region
#Region " Toolbar "
#Region " Properties "
#End Region
#Region " Methods "
    ''' <summary>
    ''' The Save button's enabled state mirrors the change detector, and that state is returned.
    ''' OnApplicationIdle calls it when a save check was pending.
    ''' </summary>
    Protected Overridable Function ManageSaveButton() As Boolean
        Me.tsbFileSave.Enabled = Me.MyChangeDetector.HasChanges()
        ManageSaveButton = Me.tsbFileSave.Enabled
    End Function

#End Region
#End Region
#End Region
#Region " Help "
#Region " Methods "

    ''' <summary>
    ''' Overridable in child forms with the desired topic as the value to return.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The search topic to query the help file that is the value of the 'My Settings.HelpFile'.</returns>
    ''' <remarks>My settings are set in this case in the project properties under the 'Settings' tab.</remarks>
    Protected Overridable ReadOnly Property HelpTopic() As String
        Get
            ' Empty by default; subclasses override it to name their topic. Both F1 and the
            ' toolbar help button query the help file with this value.
            HelpTopic = String.Empty
        End Get
    End Property
#End Region
#End Region
#End Region
#End Region
#End Region
#Region " Printing "
#Region " Methods "
#End Region
#End Region
#Region " Redundant "
    ''' <summary>
    ''' Passes each selected bound item to the callback with DragDropEffects.Copy, so duplication
    ''' goes through the same handling as a copy drop.
    ''' </summary>
    Protected Shared Sub DuplicateItems(Of T)(ByVal fromGrid As C1FlexGrid, _
                                                ByVal callBack As BinarySub(Of T, DragDropEffects))
        Dim lst As IReadOnlyCollection(Of T) = GetSelectedBoundRowItems(Of T)(fromGrid, False)
        For Each bnd As T In lst
            Call callBack(bnd, DragDropEffects.Copy)
        Next
    End Sub

#End Region
#Region " Events "
#Region " Form "
    ''' <summary>
    ''' NeedsSaveCheck is read before the base call, so the value that held on entry decides whether
    ''' the Save button is refreshed, whatever the base idle processing does to the flag.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)
        Dim checkSave As Boolean = Me.NeedsSaveCheck
        Call MyBase.OnApplicationIdle(e)
        If checkSave Then Me.ManageSaveButton()
    End Sub
#Region " Form Change Handling "

#Region " Entities "
    ''' <summary>
    ''' Handler target named by string in AddListChangeEvents and AddValueChangeEvents for the
    ''' Added, Moved, Removed and Changed events. It forwards to the overridable
    ''' entity_ChangedProp_ForAll so that subclasses and the task check flag see every completed
    ''' change.
    ''' </summary>
    Private Sub EntityChangePropEventForAll(Of T)(ByVal sender As T, ByVal args As UndoPackEventArgs)
        Call Me.entity_ChangedProp_ForAll(sender, args)
    End Sub
#End Region
#End Region
    ''' <summary>
    ''' Opens the form's HelpTopic in the help file set on hpMain during load. Handled is set so the
    ''' request is not passed on to parent controls.
    ''' </summary>
    Private Sub me_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) _
                    Handles MyClass.HelpRequested
        Help.ShowHelp(Me, Me.hpMain.HelpNamespace, HelpNavigator.Topic, Me.HelpTopic)
        hlpevent.Handled = True
    End Sub
#Region " Change Saver "
    ''' <summary>
    ''' Saving goes through the configured saver. The form reacts only when ChangesSaved reports
    ''' back.
    ''' </summary>
    Private Sub tsbFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFileSave.Click
        Call Me.myChangeSaver.SaveChanges()
    End Sub
    ''' <summary>
    ''' Only a log without errors counts as a successful save. The detector is then reset and the
    ''' undo-on-cancel stack cleared, so a later Cancel does not roll back saved data.
    ''' NeedsSaveCheck makes the next idle pass refresh the Save button.
    ''' </summary>
    Private Sub myChangeSaver_SavedChanges(ByVal sender As Object, ByVal e As SingleValueEventArgs(Of Log)) _
        Handles myChangeSaver.ChangesSaved
        If Not e.Value.HasErrors Then
            Call Me.MyChangeDetector.Reset()
            Call Me.UndoOnCancelStack.Clear()
            Me.NeedsSaveCheck = True
        End If
    End Sub
#End Region
#Region " Dialog Finish and Cancel "
    ''' <summary>
    ''' OK keeps the edits when OnFormClosed runs.
    ''' </summary>
    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnFinish.Click
        Me.Dismiss(DialogResult.OK)
    End Sub
    ''' <summary>
    ''' Cancel makes OnFormClosed roll back the edits recorded since opening or since the last
    ''' successful save.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnCancel.Click
        Me.Dismiss(DialogResult.Cancel)
    End Sub
#End Region
#Region " Toolbar "
    ''' <summary>
    ''' Same lookup as F1: the topic comes from HelpTopic and the file from hpMain's HelpNamespace.
    ''' </summary>
    Private Sub tsbHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tsbHelp.Click
        Help.ShowHelp(Me, Me.hpMain.HelpNamespace, HelpNavigator.Topic, HelpTopic)
    End Sub
#End Region
#End Region
#End Region
#Region " Constructors "
    ''' <summary>
    ''' Gives the base its own new UndoStack but leaves MyUtilities and myChangeSaver unset, so the
    ''' change detector, the Save button refresh and saving need the other constructor.
    ''' </summary>
    Protected Sub New()
        MyBase.New(New UndoStack)
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' utils must be non-Nothing, since its UndoStack is read before the base constructor runs. The
    ''' saver is copied into the WithEvents field so that ChangesSaved reaches
    ''' myChangeSaver_SavedChanges.
    ''' </summary>
    Protected Sub New(ByVal parent As Form, ByVal utils As Utilities)
        MyBase.New(parent, utils.UndoStack)
        Me.InitializeComponent()
        Me.MyUtilities = utils
        Me.myChangeSaver = utils.ChangeSaver
    End Sub
#End Region
End Class
