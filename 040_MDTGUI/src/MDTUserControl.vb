Imports MDT.Math.UtilFuncs
Imports MDT.GUI.UtilFuncs
Imports MDT.Math.Probability
Imports Common
Imports Common.GUI
Imports Common.Application.GUI
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Logging
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Application
Imports Common.Events.UtilFuncs
Imports Common.Distributions
Imports Common.Collections
Imports MDT.ManagedUnits

Partial Public Class MDTUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared managers serve every instance of this control and its subclasses.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider
    Protected Shared ReadOnly MMPasteErrors As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                                                         New Size(500, 400), Nothing, "The following messages were reported while pasting into the form:",
                                                                                         "", -1, True, False, "Paste Messages")
    Protected Shared ReadOnly MMPropChangeCanceled As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125), Nothing,
        "", "", -1, True, False, "Property Change Canceled")

    ''' <summary>
    ''' Question style, used by DisplayChangeVerification to ask before a change proceeds.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCheck As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New System.Drawing.Size(500, 125), Nothing,
        "", "Would you like to continue with the change?", -1, True, False, "Property Change Verification Needed")

    ''' <summary>
    ''' Public so that grids can size their cell error icons to match.
    ''' </summary>
    Public Const GRID_ERROR_ICON_HEIGHT As Integer = 13
    Public Const GRID_ERROR_ICON_WIDTH As Integer = 13

    Protected WithEvents myUndoStack As UndoStack = Nothing
    Protected WithEvents myUIConfig As CustomSavedData = Nothing

    ''' <summary>
    ''' All flags start True, so the first idle pass after load checks errors and tasks once.
    ''' </summary>
    Private _needsErrorCheck As Boolean = True
    Private _needsTaskCheck As Boolean = True
    Private _needsSaveCheck As Boolean = True

    <System.ComponentModel.Browsable(False)>
    Public Property NeedsErrorCheck As Boolean
        Get
            Return _needsErrorCheck
        End Get
        Set(value As Boolean)
            _needsErrorCheck = value
            ' Only True is pushed to the parent form. Clearing the local flag, as the idle pass
            ' does, leaves the form's flag for the form to clear itself.
            If value Then
                Dim aFrm As frmSubForm = Me.FindParentSubform
                If aFrm IsNot Nothing Then aFrm.NeedsErrorCheck = value
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property NeedsTaskCheck As Boolean
        Get
            Return _needsTaskCheck
        End Get
        Set(value As Boolean)
            _needsTaskCheck = value
            If value Then
                ' The task flag is forwarded only when the top-level form is an MDTForm. Other
                ' frmSubForm hosts never see it, unlike the error and save flags.
                Dim aFrm As MDTForm = TryCast(Me.FindParentSubform, MDTForm)
                If aFrm IsNot Nothing Then aFrm.NeedsTaskCheck = value
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property NeedsSaveCheck As Boolean
        Get
            Return _needsSaveCheck
        End Get
        Set(value As Boolean)
            _needsSaveCheck = value
            If value Then
                Dim aFrm As frmSubForm = Me.FindParentSubform
                If aFrm IsNot Nothing Then aFrm.NeedsSaveCheck = value
            End If
        End Set
    End Property

    'Support Function Performed After Custom GridSortOperations
    Public Sub AfterGridSort(Of T)(grid As C1.Win.C1FlexGrid.C1FlexGrid, undoable As UndoableSort(Of T))
        ' Passes the cached UndoStack, which may be Nothing when no undo form hosts this control.
        UtilFuncs.AfterGridSort(grid, undoable, UndoStack)
    End Sub

    ''' <summary>
    ''' Provides a means by which subclasses may indicate ability to check their own state for errors.
    ''' </summary>
    ''' <param name="errLog">An optional result log to which error log entries may be appended.</param>
    ''' <returns>A Log containing any errors found.  If errLog was passed in,
    ''' it will have been appended with the new errors.</returns>
    Public Overridable Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The base class finds no errors; it only returns the validated log for subclasses to
        ' extend.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Provides a means by which subclasses may indicate ability to check their own state for tasks.
    ''' </summary>
    ''' <param name="errLog">An optional result log to which error log entries may be appended.</param>
    ''' <returns>A Log containing any errors found.  If errLog was passed in,
    ''' it will have been appended with the new errors.</returns>
    Public Overridable Function UpdateAllTaskIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Same as the error version: subclasses add task entries.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Provides a means by which subclasses may indicate ability to clear their error indicators.
    ''' </summary>
    Public Overridable Sub ClearErrorIndicators()
    End Sub

    ''' <remarks>If this form is embeded within a subform, embedding parent forms are not considered;
    ''' The actual Form (subform or main form) hosting this form is returned. 
    ''' To access the 'embedding parent', use FindEmbedHostForm instead.</remarks>
    Protected ReadOnly Property TopLevelForm As Form
        Get
            Dim f As Form = Me.FindForm
            If f Is Nothing Then
                Return Nothing
            ElseIf f.IsMdiChild Then
                Return f.MdiParent
            Else
                Return f
            End If
        End Get
    End Property


    Protected ReadOnly Property FindParentSubform As frmSubForm
        Get
            Return TryCast(TopLevelForm, frmSubForm)
        End Get
    End Property

    Protected Overridable Sub AddUnreliableHandlers(unrel As IUnreliable(Of FailureMode))
        If unrel Is Nothing Then Return
        AddHandler unrel.AddedFailureMode, AddressOf Me.unrel_AddedFailureMode
        AddHandler unrel.RemovedFailureMode, AddressOf Me.unrel_RemovedFailureMode
        ' Removal mirrors these four steps with the same "FailureMode" name. A mismatch would
        ' leave list-change handlers attached to the entity.
        AddAllFailureModeHandlers(unrel)
        AddAllListChangeEvents(unrel, Me, {"FailureMode"})
    End Sub

    Protected Overridable Sub RemoveAllFailureModeHandlers(unrel As IUnreliable(Of FailureMode))
        If unrel Is Nothing Then Return
        For Each fm As FailureMode In unrel.FailureModes
            RemoveFailureModeHandlers(fm)
        Next
    End Sub

    Protected Overridable Sub RemoveUnreliableHandlers(unrel As IUnreliable(Of FailureMode))
        If unrel Is Nothing Then Return
        RemoveHandler unrel.AddedFailureMode, AddressOf Me.unrel_AddedFailureMode
        RemoveHandler unrel.RemovedFailureMode, AddressOf Me.unrel_RemovedFailureMode
        RemoveAllFailureModeHandlers(unrel)
        RemoveAllListChangeEvents(unrel, Me, {"FailureMode"})
    End Sub

    Protected Overridable Sub AddAllFailureModeHandlers(unrel As IUnreliable(Of FailureMode))
        If unrel Is Nothing Then Return
        For Each fm As FailureMode In unrel.FailureModes
            AddFailureModeHandlers(fm)
        Next
    End Sub

    Protected Overridable Sub AddFailureModeHandlers(fm As FailureMode)

        If fm Is Nothing Then Return
        AddAllAffiliatedValueEvents(fm, Me)
        ' ChangedMTTR takes sender As Object because failure modes and fragility curves share it;
        ' ChangedMTBF is typed to FailureMode alone.
        AddHandler fm.ChangedMTTR, AddressOf ChangedMTTR
        AddHandler fm.ChangedMTBF, AddressOf ChangedMTBF
        Me.AddAllDistributionHandlers(fm.MTBF)
        Me.AddAllDistributionHandlers(fm.MTTR)
    End Sub

    Protected Overridable Sub RemoveFailureModeHandlers(fm As FailureMode)
        If fm Is Nothing Then Return
        RemoveAllAffiliatedValueEvents(fm, Me)
        RemoveHandler fm.ChangedMTTR, AddressOf ChangedMTTR
        RemoveHandler fm.ChangedMTBF, AddressOf ChangedMTBF
        Me.RemoveAllDistributionHandlers(fm.MTBF)
        Me.RemoveAllDistributionHandlers(fm.MTTR)
    End Sub

    Protected Overridable Sub AddAllDistributionHandlers(dist As Distributions.IDistribution)
        If dist Is Nothing Then Return
        ' The handler is the (Of Object) instantiation so that RemoveAllDistributionHandlers
        ' builds an equal delegate. RemoveHandler only detaches a delegate with the same method,
        ' type argument and target.
        AddHandler dist.PropertyChanged, AddressOf Me.entity_ChangedProp_ForAll(Of Object)
    End Sub

    Protected Overridable Sub RemoveAllDistributionHandlers(dist As Distributions.IDistribution)
        If dist Is Nothing Then Return
        RemoveHandler dist.PropertyChanged, AddressOf Me.entity_ChangedProp_ForAll(Of Object)
    End Sub

    Protected Overridable Sub ChangedMTTR(sender As Object, args As ModifiedValueWithUndoEventArgs(Of Distributions.IDistribution))
        ' The old distribution is detached before the new one is attached, so a replaced MTTR
        ' stops raising change events here. Either value may be Nothing; both helpers return early
        ' on Nothing.
        Me.RemoveAllDistributionHandlers(args.OldValue)
        Me.AddAllDistributionHandlers(args.NewValue)
    End Sub

    Protected Overridable Sub ChangedMTBF(fm As FailureMode, args As ModifiedValueWithUndoEventArgs(Of Distributions.IDistribution))
        Me.RemoveAllDistributionHandlers(args.OldValue)
        Me.AddAllDistributionHandlers(args.NewValue)
    End Sub

    Protected Overridable Sub unrel_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(sender, args)
        ' Flags are raised before the new item is wired, so the change itself counts even though
        ' the item's own events were not yet hooked.
        AddFailureModeHandlers(args.Item)
    End Sub

    Protected Overridable Sub unrel_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(sender, args)
        RemoveFailureModeHandlers(args.Item)
    End Sub

    Protected Overridable Sub AddFragileHandlers(unrel As IFragile)
        If unrel Is Nothing Then Return
        AddHandler unrel.AddedFragilityCurve, AddressOf Me.fragile_AddedFragilityCurve
        AddHandler unrel.RemovedFragilityCurve, AddressOf Me.fragile_RemovedFragilityCurve
        AddAllFragilityCurveHandlers(unrel)
        ' RemoveFragileHandlers must pass this exact flag list so that it detaches the same set of
        ' events.
        AddListChangeEvents(unrel, Me, "FragilityCurve", True, True, True, False, False, False, True, True, True)
    End Sub

    Protected Overridable Sub RemoveAllFragilityCurveHandlers(unrel As IFragile)
        If (unrel Is Nothing) Then Return

        For Each fc As FragilityCurve In unrel.FragilityCurves.Values
            RemoveFragilityCurveHandlers(fc)
        Next
    End Sub

    Protected Overridable Sub RemoveFragileHandlers(unrel As IFragile)
        If unrel Is Nothing Then Return
        RemoveHandler unrel.AddedFragilityCurve, AddressOf Me.fragile_AddedFragilityCurve
        RemoveHandler unrel.RemovedFragilityCurve, AddressOf Me.fragile_RemovedFragilityCurve
        RemoveAllFragilityCurveHandlers(unrel)
        RemoveListChangeEvents(unrel, Me, "FragilityCurve", True, True, True, False, False, False, True, True, True)
    End Sub

    Protected Overridable Sub AddAllFragilityCurveHandlers(unrel As IFragile)
        If unrel Is Nothing Then Return

        For Each fc As FragilityCurve In unrel.FragilityCurves.Values
            AddFragilityCurveHandlers(fc)
        Next
    End Sub

    Protected Overridable Sub AddFragilityCurveHandlers(fc As FragilityCurve)
        If fc Is Nothing Then Return
        AddAllAffiliatedValueEvents(fc, Me)
        AddHandler fc.ChangedMTTR, AddressOf Me.ChangedMTTR
        AddHandler fc.ChangedProbabilityGenerator, AddressOf Me.ChangedProbabilityGenerator
        AddAllDistributionHandlers(fc.ProbabilityGenerator)
        AddAllDistributionHandlers(fc.MTTR)
    End Sub

    Protected Overridable Sub RemoveFragilityCurveHandlers(fc As FragilityCurve)
        If fc Is Nothing Then Return
        RemoveAllAffiliatedValueEvents(fc, Me)
        RemoveHandler fc.ChangedMTTR, AddressOf Me.ChangedMTTR
        RemoveHandler fc.ChangedProbabilityGenerator, AddressOf Me.ChangedProbabilityGenerator
        RemoveAllDistributionHandlers(fc.ProbabilityGenerator)
        RemoveAllDistributionHandlers(fc.MTTR)
    End Sub

    Protected Overridable Sub ChangedProbabilityGenerator(fc As FragilityCurve, args As ModifiedValueWithUndoEventArgs(Of Distributions.IDistribution))
        entity_ChangedProp_ForAll(fc, args)
        RemoveAllDistributionHandlers(args.OldValue)
        AddAllDistributionHandlers(args.NewValue)
    End Sub

    Protected Overridable Sub fragile_AddedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
        entity_ChangedProp_ForAll(sender, args)
        AddFragilityCurveHandlers(args.NewValue)
    End Sub

    Protected Overridable Sub fragile_RemovedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
        entity_ChangedProp_ForAll(sender, args)
        RemoveFragilityCurveHandlers(args.OldValue)
    End Sub

    Protected Overridable Sub list_SortApplied(Of T)(who As ISortable(Of T), args As System.EventArgs)
        ' A sort only raises the error flag. Its undo entry comes through AfterGridSort instead.
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Reading UndoStack here resolves and caches the form's stack, wiring its Changed event early.
    ''' The Idle handler registered here is removed again in Dispose.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        'Make sure we have a reference to the form's undo stack.
        Dim dummy = UndoStack

        'register with application to receive its Idle event
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle

        ' Icons are installed one pixel smaller than the grid constants, e.g. 12 x 12 for the 13 x
        ' 13 cell icon.
        C1Common.UtilFuncs.InstallErrorIcons(toolTip, MDTUserControl.GRID_ERROR_ICON_WIDTH - 1, MDTUserControl.GRID_ERROR_ICON_HEIGHT - 1)
    End Sub

    Protected Overridable Sub entity_ChangePropCanceled(Of T)(who As T, args As ReasonedCancelEventArgs)
        DisplayCancellationReasons(args)
    End Sub

    Protected Overridable Sub entity_AfterChangingProp(Of T)(who As T, args As ReasonedCancelEventArgs)
        Me.DisplayChangeVerification(args)
    End Sub


    Protected Overridable Sub entity_ChangedProp_ForTasks(Of T)(who As T, args As EventArgs)
        'Subclasses should adjust these criteria as appropriate
        Me.NeedsTaskCheck = True
    End Sub

    Protected Overridable Sub entity_ChangedProp_ForUndo(Of T)(who As T, args As UndoPackEventArgs)
        'Subclasses should adjust these criteria as appropriate
        If Me.UndoStack Is Nothing Then Return
        UndoStack.Push(args.UndoPack)
    End Sub

    Protected Overridable Sub entity_ChangedProp_ForErrors(Of T)(who As T, args As EventArgs)
        'Subclasses should adjust these criteria as appropriate
        Me.NeedsErrorCheck = True
    End Sub

    Protected Overridable Sub entity_ChangedProp_ForSave(Of T)(who As T, args As EventArgs)
        'Subclasses should adjust these criteria as appropriate
        Me.NeedsSaveCheck = True
    End Sub

    ''' <summary>
    ''' Responds to entity change events by triggering the need for responses
    ''' from all the other entity event response routines.
    ''' </summary>
    Protected Sub entity_ChangedProp_ForAll(Of T)(who As T, args As EventArgs)
        Me.entity_ChangedProp_ForErrors(who, args)
        Me.entity_ChangedProp_ForSave(who, args)
        Me.entity_ChangedProp_ForTasks(who, args)
    End Sub

    ''' <summary>
    ''' Responds to entity change events by triggering the need for responses
    ''' from all the other entity event response routines.
    ''' </summary>
    Protected Sub entity_ChangedProp_ForAll(Of T)(who As T, args As UndoPackEventArgs)
        ' An UndoPackEventArgs argument binds to this overload, which also pushes the undo pack.
        ' An argument typed only as EventArgs binds to the overload above and skips undo.
        Me.entity_ChangedProp_ForErrors(who, args)
        Me.entity_ChangedProp_ForUndo(who, args)
        Me.entity_ChangedProp_ForSave(who, args)
        Me.entity_ChangedProp_ForTasks(who, args)
    End Sub

    Protected Overridable Sub DisplayCancellationReasons(reason As ReasonedCancelEventArgs)
        DisplayCancellationReasons(reason, Me.MMPropChangeCanceled)
    End Sub

    Protected Overridable Sub DisplayCancellationReasons(reason As ReasonedCancelEventArgs, mgr As LogMessageManager)
        UtilFuncs.DisplayCancellationReasons(reason, mgr, True)
    End Sub

    Protected Overridable Function DisplayChangeVerification(reason As ReasonedCancelEventArgs) As Boolean
        Return UtilFuncs.DisplayChangeVerification(reason, Me.MMPropChangeCheck)
    End Function

    ''' <summary>
    ''' The lookup result is cached. When no undo form is found, the field stays Nothing and the
    ''' search repeats on every access. Callers must accept Nothing.
    ''' </summary>
    Protected ReadOnly Property UndoStack As UndoStack
        Get
            If Me.myUndoStack IsNot Nothing Then
                Return Me.myUndoStack
            Else
                Dim form As frmBase = UtilFuncs.FindFirstUndoForm(Me)
                myUndoStack = form?.UndoStack
                Return myUndoStack
            End If
        End Get
    End Property

    ''' <summary>
    ''' Cached like UndoStack but not reset on ParentChanged. Returns Nothing when no
    ''' SubformUtilities is found.
    ''' </summary>
    Protected ReadOnly Property UIConfiguration As CustomSavedData
        Get
            If Me.myUIConfig IsNot Nothing Then
                Return Me.myUIConfig
            Else
                Dim sfu As SubformUtilities = UtilFuncs.FindSubformUtilities(Me)
                If sfu Is Nothing Then Return Nothing
                myUIConfig = sfu.UIConfiguration
                Return myUIConfig
            End If
        End Get
    End Property


    Protected Overridable Sub OnApplicationIdle()
        ' Skipped in the designer so that no checks run against design-time state.
        If Me.DesignMode Then Return

        ' Both flags are cleared even when RealTimeErrorCheck is off, so that check is skipped for
        ' this change rather than deferred. NeedsSaveCheck is not consumed here; it stays True
        ' until something else clears it.
        If Me.NeedsErrorCheck Then
            If My.Settings.RealTimeErrorCheck Then Me.UpdateAllErrorIndicators()
            Me.NeedsErrorCheck = False
        End If

        If Me.NeedsTaskCheck Then
            Me.UpdateAllTaskIndicators()
            Me.NeedsTaskCheck = False
        End If
    End Sub

    Protected Overridable Sub OnUndoStackChanged()
    End Sub

    ''' <summary>
    ''' Sets the ErrorProvider for the given control to the given msg
    ''' </summary>
    ''' <param name="control">The control into which the error will be set</param>
    ''' <param name="msg">The error message to display</param>
    ''' <param name="showTags">True to indicate if msg should show tags, if any are present.</param>
    ''' <param name="showCats">True to indicate if the category of msg should be shown. The subform's ShowLogEntryCategories overrides this.</param>
    ''' <param name="alignment">Where the error icon should be placed relative to the cell.</param>
    ''' <param name="htmlIfyMsg">True to translate plain text tags to html using the default patterns.
    ''' False to leave as is.</param>
    ''' <remarks>This is a 'gotcha' version.  That is, it sets the error, but does not check them otherwise.</remarks>
    Protected Overridable Function SetError(control As Control, msg As LogEntry, showTags As Boolean,
                                            Optional showCats As Boolean = True,
                                            Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight,
                                            Optional htmlIfyMsg As Boolean = True) As LogEntry
        Return Common.Application.GUI.UtilFuncs.SetError(control, msg, Me.epMain, showTags, showCats, alignment, htmlIfyMsg)
    End Function

    ''' <summary>
    ''' Sets the ErrorProvider for the given control to the given msgs, np
    ''' </summary>
    ''' <param name="control">The control into which the error will be set</param>
    ''' <param name="msg">The list of error information to display</param>
    ''' <param name="showTags">True to indicate if msgs should show tags, if any are present.</param>
    ''' <param name="maxEntries">The maximum number of entries allowed in msgs.  
    ''' More than this, and a final catchall entry is provided.
    ''' Use the 'DisplayAllErrors' propery to force this routine to display every message.</param>
    ''' <param name="htmlIfyMsg">True to translate plain text tags to html using the default patterns.
    ''' False to leave as is.</param>
    ''' <remarks>This is a 'gotcha' version.  That is, it sets the error, but does not check them otherwise.</remarks>
    Protected Overridable Function SetError(control As Control, msg As Log,
                                            showTags As Boolean,
                                            Optional showCats As Boolean = True,
                                            Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight,
                                            Optional maxEntries As Integer = 12,
                                            Optional htmlIfyMsg As Boolean = True) As Log
        Return Common.Application.GUI.UtilFuncs.SetError(control, msg, Me.epMain, showTags, showCats,
                                  alignment, maxEntries, htmlIfyMsg)
    End Function

    Protected Overridable Function SetError(control As Control, msg As LogEntry,
                                            Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight) As LogEntry
        Dim aFrm = Me.FindParentSubform
        ' Tags are shown when there is no parent subform; otherwise the subform's ShowLogEntryTags
        ' decides. Categories are always requested as True.
        Dim showTags As Boolean = (aFrm Is Nothing) OrElse (aFrm.ShowLogEntryTags)
        Return SetError(control, msg, showTags, True, alignment)
    End Function

    Protected Overridable Function SetError(control As Control, msg As Log,
                                            Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight,
                                            Optional maxEntries As Integer = 12) As Log
        Dim aFrm = Me.FindParentSubform
        Dim showTags As Boolean = (aFrm Is Nothing) OrElse (aFrm.ShowLogEntryTags)
        ' At most 12 entries by default before a catch-all entry is used.
        Return SetError(control, msg, showTags, True, alignment, maxEntries)
    End Function

    ''' <summary>
    ''' Fixes the undo-pack overload as the target, whatever the static type of the arguments.
    ''' </summary>
    Private Sub EntityChangePropEventForAll(Of T)(sender As T, args As UndoPackEventArgs)
        entity_ChangedProp_ForAll(Of T)(sender, args)
    End Sub

    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        OnUndoStackChanged()
    End Sub
    Private Sub application_Idle(sender As Object, args As EventArgs)
        OnApplicationIdle()
    End Sub

    Private Sub ucDiagram_ParentChanged(sender As Object, e As EventArgs) Handles MyBase.ParentChanged
        ' Clearing the cache and reading UndoStack again makes the control pick up the stack of
        ' whichever form now hosts it. Because myUndoStack is WithEvents, the assignment also
        ' moves the Changed handler, so OnUndoStackChanged follows the new stack instead of the
        ' old form's.
        Me.myUndoStack = Nothing
        Dim dummy = Me.UndoStack
    End Sub


#Region " Constructors "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

End Class 'MDTUserControl
