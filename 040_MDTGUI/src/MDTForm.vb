Imports C1.Win.C1FlexGrid
Imports MDT.GUI.UtilFuncs
Imports Common
Imports Common.Application.GUI.UtilFuncs
Imports Common.Collections
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Events
Imports Common.Util
Imports Common.Undoing
Imports Common.Distributions

''' <summary>
''' Shared base for sub-screens. It ties the undo stack, change detection, change saving and task
''' list flagging to the MDI parent form.
''' </summary>
Public Class MDTForm
    Inherits global.Common.Application.GUI.frmSubForm
#Region "Properties"
#Region "Message Managers"
  ''' <summary>
  ''' One provider serves both message managers here and, through the shared constructor,
  ''' frmBase's two message managers.
  ''' </summary>
  Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()

  ''' <summary>
  ''' Shows the log given in the args when the application needs to show pasting errors.
  ''' </summary>
  Protected Shared ReadOnly MMPasteErrors As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, _
      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, _
      "The following messages were reported while pasting into the form:", "", -1, False, False, _
      "Paste Messages")

  ''' <summary>
  ''' Shows the log given in the args when the application fails to undo/redo some operations requested by the user.
  ''' </summary>
  Protected Shared ReadOnly MMFailedUndos As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, _
      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, _
      "Failed to revert (undo or redo) the following operations when canceling:", _
      "The changes indicated will remain in the modified object.", 250, True, False, _
      "Revert All Changes Failed")

  ''' <summary>
  ''' This runs once, before the first use of MDTForm. It sets the provider on frmBase's shared
  ''' message managers, so it affects every form that uses them, not just this class.
  ''' </summary>
  Shared Sub New()
      Common.Application.GUI.frmBase.MMPropChangeCanceled.PrototypeProvider = PROTO_PROVIDER
      Common.Application.GUI.frmBase.MMPropChangeCheck.PrototypeProvider = PROTO_PROVIDER
  End Sub

#End Region ' Message Managers
#Region "Constants"
  Public Const GRID_ERROR_ICON_HEIGHT As Integer = 13
  Public Const GRID_ERROR_ICON_WIDTH As Integer = 13
#End Region ' Constants
#Region "Utilities"
  ''' <summary>
  ''' Hidden from the designer's property grid. Every constructor assigns it before anything reads
  ''' it.
  ''' </summary>
  <System.ComponentModel.Browsable(False)> _
  Public Property Utilities As SubformUtilities
#End Region ' Utilities
#End Region
#Region "Undo/Redo"
  ''' <summary>
  ''' Executes actions required after a grid sorting operation is performed.
  ''' </summary>
  ''' <typeparam name="T">The type of the sorted items (corresponds to <paramref name="undoable"/></typeparam>
  ''' <param name="grid">The grid that was sorted</param>
  ''' <param name="undoable">The undoable sort operation used while sorting (needs the old values for the grid)</param>
  Public Sub AfterGridSort(Of T)(ByVal grid As C1FlexGrid, ByVal undoable As UndoableSort(Of T))
      UtilFuncs.AfterGridSort(grid, undoable, UndoStack)
  End Sub

  ''' <summary>
  ''' Navigates through the tree of controls contained in this object to find the first object that matches a given
  ''' string and selects the object.  Overridden to skip grids normally skipped during tab.
  ''' </summary>
  ''' <param name="pData">The data used to navigate (passed in runtime; can be a <seealso cref="Pair(Of String,BasicNavigation)"/> or an enumerable
  ''' of such pairs)</param>
  ''' <returns>True if and only if selection was performed</returns>
  Public Overrides Function NavigateTo(ByVal pData As Object) As Boolean
      ' pData may be an enumerable of pairs or a single pair, which is wrapped in a one-element
      ' array. Any other value leaves pairs as Nothing.
      Dim pairs As IEnumerable(Of Pair(Of String, BasicNavigation)) = TryCast(pData, IEnumerable(Of Pair(Of String, BasicNavigation)))
      If pairs Is Nothing AndAlso TypeOf pData Is Pair(Of String, BasicNavigation) Then _
          pairs = {DirectCast(pData, Pair(Of String, BasicNavigation))}
      Return TryNavigate(Me, pairs)
  End Function
#End Region ' Undo/Redo
#Region "Changes"
  ''' <summary>
  ''' True if the application has changes according to this form's change detector.
  ''' </summary>
  Public Overridable ReadOnly Property ApplicationHasChanges() As Boolean
      Get
          ' In the designer this returns False instead of throwing, because no change detector
          ' exists at design time.
          If DesignMode Then
              Return False
          Else
              ' Outside the designer a missing change detector is treated as an error rather
              ' than as "no changes".
              If MyChangeDetector Is Nothing Then
                  Throw New ApplicationError("An attempt was made to check for application changes in a form for which there is no change detector.")
              End If
              Return MyChangeDetector.HasChanges()
          End If
      End Get
  End Property
#End Region ' Changes
#Region "Tasks"
  ''' <summary>
  ''' True if an event has changed something about this form that requires the application
  ''' to update its list of tasks.
  '''</summary>
  <System.ComponentModel.Browsable(False)> _
  Public Overridable Property NeedsTaskCheck() As Boolean
      Get
          ' ParentAppForm is Nothing unless the MDI parent is a frmNavBaseWithTasks. In that
          ' case the getter returns False and the setter drops the value.
          Dim parent As frmNavBaseWithTasks = ParentAppForm


          Return parent IsNot Nothing AndAlso parent.NeedsTaskCheck
      End Get
      Set(ByVal value As Boolean)
          Dim parent As frmNavBaseWithTasks = ParentAppForm


          If parent IsNot Nothing Then parent.NeedsTaskCheck = value
      End Set
  End Property
#End Region ' Tasks
#Region "Error Checking"
  ''' <summary>
  ''' Checks if all inputs (or at least absolutely necessary ones) are valid; overridden to update error conditions
  ''' </summary>
  ''' <param name="errLog">The log to which to report errors</param>
  ''' <returns>True if and only if no errors or warnings are reported</returns>
  ''' <remarks>This form may report error conditions that are not a problem with user inputs
  ''' if they would not interfere with the solving of the mission (such errors can be ignored
  ''' by subforms as well).</remarks>
  Public Overrides Function CheckAllInput(Optional ByVal errLog As Log = Nothing) As Log
      ' The base check runs first and its log is the one returned. The log returned by
      ' UpdateAllErrorIndicators is discarded, so overrides must add their entries to errLog to
      ' have them reported.
      errLog = MyBase.CheckAllInput(errLog)
      UpdateAllErrorIndicators(errLog)
      Return errLog
  End Function

  ''' <summary>
  ''' Updates all error conditions and/or warnings related to the inputs on the form; if this form contains any subforms, this function should call the
  ''' UpdateAllErrorIndicators function for all of these during execution
  ''' </summary>
  ''' <param name="errLog">The log to which to report errors</param>
  ''' <returns>The same log given in <paramref name="errLog"/> (or a new one if <paramref name="errLog"/> is null)</returns>
  ''' <remarks>This form may report error conditions that are not a problem with user inputs
  ''' if they would not interfere with the solving of the mission (such errors can be ignored
  ''' by subforms as well).  Unlike CheckAllInput, if this form contains subforms that compute
  ''' their input and error conditions during validation, this function should compute the inputs
  ''' and update the error conditions on each subform.</remarks>
  Public Overridable Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
      ' The base version reports nothing.
      Return New Log()
  End Function
#End Region ' Error Checking
#Region "Save/Load"
  Public ReadOnly Property NeedsFileSave() As Boolean
      Get
          ' With no change detector the form cannot tell whether anything changed, so it reports
          ' that a save is needed and keeps the save items enabled.
          Dim det As DRANONO.GUI.TMOForm.IChangeDetector = Utilities.ChangeDetector
          Return det Is Nothing OrElse det.HasChanges
      End Get
  End Property
#End Region ' Save/Load
#Region "GUI"
#Region "Toolbar"
#Region "Standard"
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
      MyBase.OnLoad(e)

      If Not DesignMode Then
          OnManageSaveItems()

          Me.tsbHelp.Enabled = False
          Me.tsbEditCopy.Visible = False
          Me.tsbEditCut.Visible = False
          Me.tsbEditPaste.Visible = False
          Me.tssEditItems.Visible = False
          Me.tsbFilePrint.Visible = False
          Me.tsbFileNew.Visible = False
          Me.tsbFileOpen.Visible = False
          Me.tssAbovePrint.Visible = False
          ' This runs after OnManageSaveItems, so the toolbar save button is always enabled on
          ' load, while the File menu save item keeps the value NeedsFileSave gave it.
          Me.tsbFileSave.Enabled = True
      End If
  End Sub
#End Region ' Standard
#End Region ' Toolbar
#End Region ' GUI
  Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
      MyBase.OnFormClosed(e)

      ' Ignore is the close result that asks for no changes. Rollback returns the undoables it
      ' could not revert; all others have been reverted.
      If Me.DialogResult = System.Windows.Forms.DialogResult.Ignore Then
          Dim failedUndos As Common.Collections.IReadOnlyCollection(Of IUndoable) = UndoOnCancelStack.Rollback   ' The user asked for no changes, so everything from this form needs
          ' to be rolled back

          If MMFailedUndos.WillShow AndAlso failedUndos.Count > 0 Then
              Dim chngLog As New Log()


              For Each undo As IUndoable In failedUndos
                  chngLog.AddEntry(LogCategories.Error, undo.Description, Nothing)
              Next
              MMFailedUndos.Show(chngLog)
          End If
      End If
      ' The cancel stack is detached on every close, not only after a rollback.
      If UndoOnCancelStack IsNot Nothing Then UndoOnCancelStack.Detach()
      ' A change saver, if included, will automatically save undos when the changes are saved, so nothing more is required
      myChngSaver = Nothing
  End Sub


#Region "Mapped Objects"
#Region "Applying Undo Grouping"
  ''' <summary>
  ''' This is the same detector as Utilities.ChangeDetector, so it is Nothing whenever the
  ''' utilities have none.
  ''' </summary>
  Protected ReadOnly Property MyChangeDetector As DRANONO.GUI.TMOForm.IChangeDetector
      Get
          Return Utilities.ChangeDetector
      End Get
  End Property

#End Region
#End Region ' Mapped Objects
#Region "Applying Changes To Form"
  ''' <summary>
  ''' Called through the change saver's BeforeSave event, just before changes are saved. The base
  ''' version does nothing.
  ''' </summary>
  Protected Overridable Sub OnBeforeSaveChanges()

  End Sub
#End Region ' Applying Changes To Form

#Region "Event Handling"
  ''' <summary>
  ''' Flags the form for error and save checks after a list was sorted.
  ''' </summary>
  Protected Overridable Sub list_SortApplied(Of T)(ByVal who As ISortable(Of T), ByVal args As EventArgs)
      ' A sort needs error and save checks but no undo check and no task list update.
      NeedsChecks(False, True, True, False) = True
  End Sub

  ''' <summary>
  ''' Flags the application's task list for an update when a property of a system object moved or changed.
  ''' </summary>
  ''' <param name="who">The object whose property changed</param>
  ''' <param name="args">The information associated with such a change</param>
  Protected Overridable Sub entity_ChangedProp_ForTasks(Of T)(ByVal who As T, ByVal args As EventArgs)
      NeedsTaskCheck = True
  End Sub

  ''' <summary>
  ''' Raises the <see cref="EventHandler(Of T, EntityEventArgs)"/> event that indicates that a property of an object moved or changed.
  ''' </summary>
  ''' <param name="who">The object whose property changed (cannot be <c>null</c>)</param>
  ''' <param name="args">The information associated with such a change</param>
  Protected Overrides Sub entity_ChangedProp_ForAll(Of T)(ByVal who As T, ByVal args As UndoPackEventArgs)
      ' The base handling runs before the task list is flagged.
      MyBase.entity_ChangedProp_ForAll(who, args)
      entity_ChangedProp_ForTasks(who, args)
  End Sub

  ''' <summary>
  ''' Defaults: error True, save True, tasks True. Setting False with tasks True also clears the
  ''' parent's task flag. It is the form's default property, so the subforms write
  ''' <c>Me(False, True, True, True) = True</c>.
  ''' </summary>
  Default Protected WriteOnly Property NeedsChecks(ByVal undo As Boolean, Optional ByVal [error] As Boolean = True, Optional ByVal save As Boolean = True,
                                           Optional ByVal tasks As Boolean = True) As Boolean
      Set(ByVal value As Boolean)
          MyBase.NeedsChecks(undo, [error], save) = value
          If tasks Then NeedsTaskCheck = value
      End Set
  End Property

  ''' <summary>
  ''' Adds handlers for the events provided by the <see cref="FailureMode"/> objects contained in an unreliable object
  ''' </summary>
  ''' <param name="unrel">The unreliable object for which to add handlers</param>
  Protected Overridable Sub AddAllFailureModeHandlers(Of FMT As FailureMode)(ByVal unrel As IUnreliable(Of FMT))
      ' A Nothing object is ignored. Each failure mode it holds gets its own handlers.
      If unrel IsNot Nothing Then
          For Each fm As FMT In unrel.FailureModes
              AddFailureModeHandlers(fm)
          Next
      End If
  End Sub

  ''' <summary>
  ''' Adds handlers for the events provided by the <see cref="FragilityCurve"/> objects contained in a fragile object
  ''' </summary>
  ''' <param name="frag">The fragile object for which to add handlers</param>
  Protected Overridable Sub AddAllFragilityCurveHandlers(ByVal frag As IFragile)
      If frag IsNot Nothing Then
          ' Only the curves themselves (the values) are hooked, not the keys.
          For Each fc As FragilityCurve In frag.FragilityCurves.Values
              AddFragilityCurveHandlers(fc)
          Next
      End If
  End Sub

  Protected Overridable Sub AddAllDistributionHandlers(ByVal dist As IDistribution)
      If dist IsNot Nothing Then
          ' A parameter change inside a distribution is routed through
          ' entity_ChangedProp_ForAll, so it is treated like any other property change,
          ' including the task flag. Each call adds another subscription, so adds and removes
          ' must stay paired.
          AddHandler dist.ChangedParameter, AddressOf entity_ChangedProp_ForAll
      End If
  End Sub

  Protected Overridable Sub RemoveAllDistributionHandlers(ByVal dist As IDistribution)
      If dist IsNot Nothing Then
          RemoveHandler dist.ChangedParameter, AddressOf entity_ChangedProp_ForAll
      End If
  End Sub
  ''' <summary>
  ''' Removes handlers for the events provided by the <see cref="FailureMode"/> objects contained in an unreliable object
  ''' </summary>
  ''' <param name="unrel">The unreliable object for which to remove handlers</param>
  Protected Overridable Sub RemoveAllFailureModeHandlers(Of FMT As FailureMode)(ByVal unrel As IUnreliable(Of FMT))
      ' A Nothing object is ignored.
      If unrel IsNot Nothing Then
          For Each fm As FMT In unrel.FailureModes
              RemoveFailureModeHandlers(fm)
          Next
      End If
  End Sub

  ''' <summary>
  ''' Removes handlers for the events provided by the <see cref="FragilityCurve"/> objects contained in a fragile object
  ''' </summary>
  ''' <param name="frag">The fragile object for which to remove handlers</param>
  Protected Overridable Sub RemoveAllFragilityCurveHandlers(ByVal frag As IFragile)
      ' A Nothing object is ignored.
      If frag IsNot Nothing Then
          For Each fc As FragilityCurve In frag.FragilityCurves.Values
              RemoveFragilityCurveHandlers(fc)
          Next
      End If
  End Sub

  ''' <summary>
  ''' Raises the <see cref="EventHandler(Of FailureMode, EntityEventArgs)"/> event after changing the failure mode's MTTR distribution.
  ''' </summary>
  ''' <param name="sender">The failure mode that changed</param>
  ''' <param name="args">The parameters associated with the changed property</param>
  Protected Overridable Sub ChangedMTTR(ByVal sender As Object, ByVal args As ModifiedValueWithUndoEventArgs(Of IDistribution))
      ' When a failure mode or curve swaps its distribution, the handler moves from the old
      ' distribution to the new one. Either may be Nothing, which the add and remove helpers
      ' ignore.
      RemoveAllDistributionHandlers(args.OldValue)
      AddAllDistributionHandlers(args.NewValue)
  End Sub

  ''' <summary>
  ''' Raises the <see cref="EventHandler(Of FailureMode, EntityEventArgs)"/> event after changing the failure mode's MTBF distribution.
  ''' </summary>
  ''' <param name="fm">The failure mode that changed</param>
  ''' <param name="args">The parameters associated with the changed property</param>
  Protected Overridable Sub ChangedMTBF(ByVal fm As FailureMode, ByVal args As ModifiedValueWithUndoEventArgs(Of IDistribution))
      RemoveAllDistributionHandlers(args.OldValue)
      AddAllDistributionHandlers(args.NewValue)
  End Sub

  ''' <summary>
  ''' Raises the <see cref="EventHandler(Of FailureMode, EntityEventArgs)"/> event after changing the fragility curve's probability generator distribution.
  ''' </summary>
  ''' <param name="fm">The fragility curve that changed</param>
  ''' <param name="args">The parameters associated with the changed property</param>
  Protected Overridable Sub ChangedProbabilityGenerator(ByVal fm As FragilityCurve, ByVal args As ModifiedValueWithUndoEventArgs(Of IDistribution))
      RemoveAllDistributionHandlers(args.OldValue)
      AddAllDistributionHandlers(args.NewValue)
  End Sub


  ''' <summary>
  ''' Adds handlers for events pertaining to the given failure mode
  ''' </summary>
  ''' <param name="fm">The failure mode for which to add events</param>
  Protected Overridable Sub AddFailureModeHandlers(ByVal fm As FailureMode)
      ' Subscribes to the MTTR and MTBF replacement events and to the distributions currently
      ' assigned. Later replacements are followed through ChangedMTTR and ChangedMTBF.
      If fm IsNot Nothing Then
          AddAllAffiliatedValueEvents(fm, Me)

          AddHandler fm.ChangedMTTR, AddressOf ChangedMTTR
          AddHandler fm.ChangedMTBF, AddressOf ChangedMTBF

          AddAllDistributionHandlers(fm.MTBF)
          AddAllDistributionHandlers(fm.MTTR)
      End If
  End Sub


  ''' <summary>
  ''' Removes handlers for events pertaining to the given failure mode
  ''' </summary>
  ''' <param name="fm">The failure mode for which to remove events</param>
  Protected Overridable Sub RemoveFailureModeHandlers(ByVal fm As FailureMode)
      ' This must remove exactly what AddFailureModeHandlers added.
      If fm IsNot Nothing Then
          RemoveAllAffiliatedValueEvents(fm, Me)

          RemoveHandler fm.ChangedMTTR, AddressOf ChangedMTTR
          RemoveHandler fm.ChangedMTBF, AddressOf ChangedMTBF

          RemoveAllDistributionHandlers(fm.MTBF)
          RemoveAllDistributionHandlers(fm.MTTR)

      End If
  End Sub

  ''' <summary>
  ''' Adds handlers for events pertaining to the given fragility curve
  ''' </summary>
  ''' <param name="fc">The fragility curve for which to add events</param>
  Protected Overridable Sub AddFragilityCurveHandlers(ByVal fc As FragilityCurve)
      ' ChangedMTTR is shared by failure modes and fragility curves, which is why its sender is
      ' typed Object.
      If fc IsNot Nothing Then
          AddAllAffiliatedValueEvents(fc, Me)
          AddHandler fc.ChangedMTTR, AddressOf ChangedMTTR
          AddHandler fc.ChangedProbabilityGenerator, AddressOf ChangedProbabilityGenerator
          AddAllDistributionHandlers(fc.ProbabilityGenerator)
          AddAllDistributionHandlers(fc.MTTR)
      End If
  End Sub


  ''' <summary>
  ''' Removes handlers for events pertaining to the given fragility curve
  ''' </summary>
  ''' <param name="fc">The fragility curve for which to remove events</param>
  Protected Overridable Sub RemoveFragilityCurveHandlers(ByVal fc As FragilityCurve)
      ' This must remove exactly what AddFragilityCurveHandlers added.
      If fc IsNot Nothing Then
          RemoveAllAffiliatedValueEvents(fc, Me)
          RemoveHandler fc.ChangedMTTR, AddressOf ChangedMTTR
          RemoveHandler fc.ChangedProbabilityGenerator, AddressOf ChangedProbabilityGenerator
          RemoveAllDistributionHandlers(fc.ProbabilityGenerator)
          RemoveAllDistributionHandlers(fc.MTTR)
      End If
  End Sub

  ''' <summary>
  ''' Adds handlers for events pertaining to the given unreliable object
  ''' </summary>
  ''' <param name="unrel">The unreliable object for which to add handlers</param>
  Protected Overridable Sub AddUnreliableHandlers(ByVal unrel As IUnreliable(Of FailureMode))
      ' Covers the failure modes present now. Modes added or removed later are handled by the
      ' AddedFailureMode and RemovedFailureMode handlers.
      If unrel IsNot Nothing Then
          AddHandler unrel.AddedFailureMode, AddressOf unrel_AddedFailureMode
          AddHandler unrel.RemovedFailureMode, AddressOf unrel_RemovedFailureMode
          AddAllFailureModeHandlers(unrel)
          AddAllListChangeEvents(unrel, Me, "FailureMode")
      End If
  End Sub

  ''' <summary>
  ''' Removes handlers for events pertaining to the given unreliable object
  ''' </summary>
  ''' <param name="unrel">The unreliable object for which to remove handlers</param>
  Protected Overridable Sub RemoveUnreliableHandlers(ByVal unrel As IUnreliable(Of FailureMode))
      ' This must mirror AddUnreliableHandlers.
      If unrel IsNot Nothing Then
          RemoveHandler unrel.AddedFailureMode, AddressOf unrel_AddedFailureMode
          RemoveHandler unrel.RemovedFailureMode, AddressOf unrel_RemovedFailureMode
          RemoveAllFailureModeHandlers(unrel)
          RemoveAllListChangeEvents(unrel, Me, "FailureMode")
      End If
  End Sub

  ''' <summary>
  ''' Adds handlers for events pertaining to the given Fragile object
  ''' </summary>
  ''' <param name="frag">The fragile object for which to add handlers</param>
  Protected Overridable Sub AddFragileHandlers(ByVal frag As IFragile)
      If frag IsNot Nothing Then
          AddHandler frag.AddedFragilityCurve, AddressOf fragile_AddedFragilityCurve
          AddHandler frag.RemovedFragilityCurve, AddressOf fragile_RemovedFragilityCurve
          AddAllFragilityCurveHandlers(frag)
          ' This flag list must stay identical to the one in RemoveFragileHandlers so the same
          ' set of events is removed.
          AddListChangeEvents(frag, Me, "FragilityCurve", True, True, True, False, False, False, True, True, True)
      End If
  End Sub

  ''' <summary>
  ''' Removes handlers for events pertaining to the given fragile object
  ''' </summary>
  ''' <param name="frag">The fragile object for which to add handlers</param>
  Protected Overridable Sub RemoveFragileHandlers(ByVal frag As IFragile)
      ' This must mirror AddFragileHandlers.
      If frag IsNot Nothing Then
          RemoveHandler frag.AddedFragilityCurve, AddressOf fragile_AddedFragilityCurve
          RemoveHandler frag.RemovedFragilityCurve, AddressOf fragile_RemovedFragilityCurve
          RemoveAllFragilityCurveHandlers(frag)
          RemoveListChangeEvents(frag, Me, "FragilityCurve", True, True, True, False, False, False, True, True, True)
      End If
  End Sub

  ''' <summary>
  ''' The change is reported first, then the new failure mode's events are hooked.
  ''' </summary>
  Protected Overridable Sub unrel_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
      entity_ChangedProp_ForAll(sender, args)
      AddFailureModeHandlers(args.Item)
  End Sub

  ''' <summary>
  ''' The change is reported first, then the removed failure mode's events are unhooked.
  ''' </summary>
  Protected Overridable Sub unrel_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
      entity_ChangedProp_ForAll(sender, args)
      RemoveFailureModeHandlers(args.Item)
  End Sub

  ''' <summary>
  ''' The change is reported first, then the added curve's events are hooked.
  ''' </summary>
  Protected Overridable Sub fragile_AddedFragilityCurve(ByVal sender As IFragile, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
      entity_ChangedProp_ForAll(sender, args)
      AddFragilityCurveHandlers(args.NewValue)
  End Sub

  Protected Overridable Sub fragile_RemovedFragilityCurve(ByVal sender As IFragile, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
      entity_ChangedProp_ForAll(sender, args)
      RemoveFragilityCurveHandlers(args.OldValue)
  End Sub

  Private Sub EntityChangePropEventForAll(Of T)(ByVal sender As T, ByVal args As UndoPackEventArgs)
      entity_ChangedProp_ForAll(sender, args)
  End Sub

#End Region ' Event Handling
#Region "Code Utilities"
#Region "Form Navigation"
  ''' <summary>
  ''' Returns Nothing when the form has no MDI parent or the parent is not a frmNavBaseWithTasks.
  ''' </summary>
  Protected Function ParentAppForm() As frmNavBaseWithTasks
      Return (TryCast(Me.MdiParent, frmNavBaseWithTasks))
  End Function
#End Region ' Form Navigation
#Region "Value/Input Checks"
  ''' <summary>
  ''' These parse helpers all delegate to UtilFuncs and report rejected input through
  ''' frmBase.MMPropChangeCanceled, whose prototype provider is set in the shared constructor. The
  ''' overloads differ only in the type of the reset value.
  ''' </summary>
  Protected Shared Function uIntegerBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As UInteger) As Boolean
      Return Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function uIntegerBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Integer) As Boolean
      Return Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function integerBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Integer) As Boolean
      Return Common.Application.GUI.UtilFuncs.integerBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function uRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.uRealBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function realBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.realBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function positiveRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.positiveRealBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function negativeRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.negativeRealBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  ''' <summary>
  ''' The reset value here is a Double even though the parsed quantity is an integer.
  ''' </summary>
  Protected Shared Function positiveIntegerBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.positiveIntegerBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function negativeIntegerBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.negativeIntegerBinding_Parse(qty, e, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function boundedRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal lower As Double, ByVal upper As Double, ByVal [reset] As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.boundedRealBinding_Parse(qty, e, lower, upper, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function lowerBoundedRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal lower As Double, ByVal reset As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.lowerBoundedRealBinding_Parse(qty, e, lower, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function

  Protected Shared Function upperBoundedRealBinding_Parse(ByVal qty As String, ByVal e As ConvertEventArgs, ByVal upper As Double, ByVal reset As Double) As Boolean
      Return Common.Application.GUI.UtilFuncs.upperBoundedRealBinding_Parse(qty, e, upper, reset, Common.Application.GUI.frmBase.MMPropChangeCanceled)
  End Function
#End Region ' Value/Input Checks
#End Region ' Code Utilities
#Region "GUI"
#Region "Toolbar"
#Region "Standard"
  ''' <summary>
  ''' The base save runs first, then the change saver, if one exists, saves its changes.
  ''' </summary>
  Protected Overrides Sub OnFileSave(ByVal e As EventArgs)
      MyBase.OnFileSave(e)

      Dim chngSaver As DRANONO.GUI.TMOForm.IChangeSaver = Utilities.ChangeSaver
      If chngSaver IsNot Nothing Then chngSaver.SaveChanges()
  End Sub

  ''' <summary>
  ''' The toolbar button and the menu item both follow NeedsFileSave.
  ''' </summary>
  Protected Overrides Sub OnManageSaveItems()
      MyBase.OnManageSaveItems()
      Dim [enable] As Boolean = NeedsFileSave

      Me.tsbFileSave.Enabled = [enable]
      Me.itemFileSave.Enabled = [enable]
  End Sub
#End Region ' Standard
#End Region ' Toolbar
#End Region ' GUI
#Region "Constructors"
  Public Sub New()
      InitializeComponent()
      ' The utilities are built around the undo stack supplied by the base form.
      Utilities = New SubformUtilities(UndoStack)
      ' Utilities must be assigned before this line because the saver is read from it. Assigning
      ' the WithEvents field hooks BeforeSave and ChangesSaved.
      myChngSaver = Utilities.ChangeSaver
      ' 500000 ms keeps a tooltip open for about 8 minutes 20 seconds.
      Me.toolTip.AutoPopDelay = 500000
  End Sub

  Public Sub New(ByVal parent As Form)
      MyBase.New(parent, New Common.Undoing.UndoStack())
      InitializeComponent()
      Utilities = New SubformUtilities(UndoStack)
      myChngSaver = Utilities.ChangeSaver
      Me.toolTip.AutoPopDelay = 500000
  End Sub

  Public Sub New(ByVal utils As SubformUtilities)
      ' The base form and the utilities share utils.UndoStack, so undos recorded by either land
      ' on the same stack. utils must not be Nothing.
      MyBase.New(utils.UndoStack)
      InitializeComponent()
      Utilities = utils
      myChngSaver = Utilities.ChangeSaver
      Me.toolTip.AutoPopDelay = 500000
  End Sub

  Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
      MyBase.New(parent, utils.UndoStack)
      InitializeComponent()
      Utilities = utils
      myChngSaver = Utilities.ChangeSaver
      Me.toolTip.AutoPopDelay = 500000
  End Sub
#End Region ' Constructors
#Region "Types"
  ''' <summary>
  ''' Changes are worked out on demand from the application's unserialized state, so Reset has
  ''' nothing to clear.
  ''' </summary>
  Public MustInherit Class SerializedDataChangeDetector
      Implements DRANONO.GUI.TMOForm.IChangeDetector

#Region "Fields"
      Private _app As Driver
#End Region ' Fields
#Region "Properties"
      Protected ReadOnly Property Application As Driver
          Get
              Return _app
          End Get
      End Property
#End Region ' Properties
#Region "Functions"
      Public MustOverride Function HasChanges() As Boolean Implements DRANONO.GUI.TMOForm.IChangeDetector.HasChanges
      Public Sub Reset() Implements DRANONO.GUI.TMOForm.IChangeDetector.Reset
          ' Nothing to do here - all of this is calculated on demand
      End Sub
#End Region ' Functions
#Region "Constructors"
      Protected Sub New(ByVal app As Driver)
          _app = app
      End Sub
#End Region ' Constructors
  End Class

  ''' <summary>
  ''' Reports changes if any of the five areas has unserialized changes.
  ''' </summary>
  Public Class SerializedApplicationChangeDetector
      Inherits SerializedDataChangeDetector

#Region "Functions"
      Public Overrides Function HasChanges() As Boolean
          With Application
              Return .HasUnserializedSiteChanges() OrElse .HasUnserializedSolverChanges() OrElse .HasUnserializedParamStudyChanges() OrElse
                     .HasUnserializedPRMChanges() OrElse .HasUnserializedMSCChanges()
          End With
      End Function
#End Region ' Functions
#Region "Constructors"
      Public Sub New(ByVal app As Driver)
          MyBase.New(app)
      End Sub
#End Region ' Constructors
  End Class

  Public Class SerializedSiteChangeDetector
      Inherits SerializedDataChangeDetector

#Region "Functions"
      Public Overrides Function HasChanges() As Boolean
          Return Application.HasUnserializedSiteChanges()
      End Function
#End Region ' Functions
#Region "Constructors"
      Public Sub New(ByVal app As Driver)
          MyBase.New(app)
      End Sub
#End Region ' Constructors
  End Class

  Public Class SerializedSolverChangeDetector
      Inherits SerializedDataChangeDetector

#Region "Functions"
      Public Overrides Function HasChanges() As Boolean
          Return Application.HasUnserializedSolverChanges()
      End Function
#End Region ' Functions
#Region "Constructors"
      Public Sub New(ByVal app As Driver)
          MyBase.New(app)
      End Sub
#End Region ' Constructors
  End Class
#End Region ' Types
#Region "Undo/Redo"
#Region "Change Saver"
  Private WithEvents myChngSaver As DRANONO.GUI.TMOForm.IChangeSaver

  Private Sub myChngSaver_BeforeSave(ByVal sender As Object, ByVal e As EventArgs) Handles myChngSaver.BeforeSave
      OnBeforeSaveChanges()
  End Sub

  Private Sub myChngSaver_SavedChanges(ByVal sender As Object, ByVal e As SingleValueEventArgs(Of Log)) Handles myChngSaver.ChangesSaved
      ' Only a save without errors resets the detector and clears the cancel stack. Clearing it
      ' means a later close with DialogResult.Ignore no longer rolls back work that was already
      ' saved. The specifications wizard's utilities have no detector (see MyChangeDetector).
      If Not e.Value.HasErrors Then
          MyChangeDetector?.Reset()
          UndoOnCancelStack.Clear()
          ' Makes the form re-evaluate its save items after the successful save.
          Me.NeedsSaveCheck = True
      End If
  End Sub

#End Region
#End Region ' Undo/Redo
End Class
