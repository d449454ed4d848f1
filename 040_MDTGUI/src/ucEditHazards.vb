' Edits the hazard list of one DesignBasisThreat in a FlexGrid hosted inside a drop-down form.
' Setting the DesignBasisThreat property first detaches event handlers from the old threat's
' hazards and their intensity distributions, then attaches them to the new ones, then rebinds the
' grid. Hazard, distribution and list events lead to one of two things: the per-row error
' indicators are rebuilt through MyDataTester, or a shared log message manager shows why a change
' was canceled or asks the user to confirm it. The intensity-generator column is edited through a
' drop-down ucEditDistribution. BeforeEdit loads the row's distribution, BeforeDropDownOpen sets
' the units and the allowed types, and DropDownClosed writes the result back to the hazard.
' Ctrl+C, Ctrl+V and Delete are routed through shared grid utilities that act on the threat's
' hazard list.
Imports Common
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Util

Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports Entities = Common.Entities
Imports FlexGridUtil = C1Common.FlexGrid.UtilFuncs

''' <summary>
''' Form to edit <see cref="DesignBasisThreat.Hazards">hazards stored in a <see cref="DesignBasisThreat"/></see>.
''' </summary>
Public Class ucEditHazards
  Inherits C1.Win.C1Input.DropDownForm

  ''' <summary>
  ''' Only row indicators exist on this form, so this forwards to UpdateRowErrorIndicators and
  ''' returns the log it builds from errLog plus the row results.
  ''' </summary>
  Public Overloads Function UpdateAllErrorIndicators(Optional errLog As Logging.Log = Nothing) As Logging.Log
    Return UpdateRowErrorIndicators(errLog:=errLog)
  End Function

  Public Sub ClearErrorIndicators()
    ' The two flags match the ones UpdateRowErrorIndicators passes to UpdateRowErrors, so clearing
    ' undoes exactly what that call marks.
    FlexGridUtil.ClearRowErrors(gridHazards, True, False)
  End Sub

#Region " DBT bindings "

  ''' <summary>
  ''' Declared WithEvents so the myDBT_* list handlers follow whichever threat this field holds;
  ''' assigning the field rewires them.
  ''' </summary>
  Private WithEvents myDBT As DesignBasisThreat
  ''' <summary>
  ''' Get/sets the <see cref="DesignBasisThreat"/> to edit.
  ''' </summary>
  Public Property DesignBasisThreat() As DesignBasisThreat
    Get
      Return myDBT
    End Get
    Set(value As DesignBasisThreat)
      ' Reassigning the same instance would only remove and re-add the same handlers and rebind
      ' the grid, so it is skipped.
      If (value Is myDBT) Then Exit Property
      ' RemoveAllHazardHandlers walks myDBT.Hazards, so it must run before the field changes;
      ' otherwise the old threat's hazards would keep calling into this form.
      RemoveAllHazardHandlers()
      myDBT = value
      AddAllHazardHandlers()
      ' Rebinding comes after the handlers are attached, and its error refresh tests the newly
      ' held threat.
      RebindHazardGrid()
    End Set
  End Property

#End Region

#Region " Winform Control replacements "

  ''' <summary>
  ''' Have this tab grab focus.
  ''' </summary>
  Public Sub GrabFocus()
    gridHazards.Focus()
  End Sub

#End Region

#Region " Loading and Closing "

  ''' <summary>
  ''' Form setup.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)
    ' Runs the base load before the grid is initialized and bound.
    MyBase.OnLoad(e)
    ' initialize the flexgrid
    DRANONO.GUI.Controls.DefaultInitializeGrid(gridHazards, True, True)

    ' update the data sources lists that don't change.
    RebindHazardGrid()

    ' ucDistEdit becomes the drop-down content of cddcDistEdit, which is then set as the
    ' intensity-generator column's editor, so editing that cell opens the distribution editor.
    cddcDistEdit.DropDownForm = ucDistEdit

    With gridHazards
      .Cols(IntensityGeneratorCol).Editor = cddcDistEdit
    End With

    ' add note watchers
    _notesBinder = New FlexGridNoteEditorTie(gridHazards, "Notes")
  End Sub

  ''' <summary>
  ''' Form cleanup.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    ' break all bindings

    ' break all simple bindings
    gridHazards.DataSource = EMPTY_HAZ_SRC
    ' Binding to the shared empty list detaches the grid from the threat's list; list_SortApplied
    ' is only a no-op sort callback.
    gridHazards.RebindGrid(EMPTY_HAZ_SRC, EMPTY_HAZ_SRC, AddressOf list_SortApplied)

    ' remove other handlers
    RemoveAllHazardHandlers()
    ' Cleared after the handlers are removed; because the field is WithEvents, this also unhooks
    ' the threat-level list handlers.
    myDBT = Nothing

    ' close note watchers
    _notesBinder.Close()
    ' The note tie created in OnLoad is closed first and then disposed.
    _notesBinder.Dispose()
  End Sub

  ''' <summary>
  ''' Updates hazard grid contents.
  ''' </summary>
  Protected Sub RebindHazardGrid()
    ' Binding the empty list first means a Nothing threat leaves an empty grid instead of the
    ' previous threat's rows.
    gridHazards.DataSource = EMPTY_HAZ_SRC

    If myDBT Is Nothing Then Exit Sub
    gridHazards.DataSource = myDBT.Hazards

    ' update error indicators
    UpdateAllErrorIndicators()
  End Sub

#End Region

#Region " Individual handler Add/Removal "

  ''' <summary>
  ''' Adds handlers to all currently held hazards in the <see cref="myDBT"/>.
  ''' </summary>
  Protected Overridable Sub AddAllHazardHandlers()
    ' With no threat held there are no hazards to wire.
    If myDBT Is Nothing Then Exit Sub

    For Each haz In myDBT.Hazards
      AddHazardHandlers(haz)
    Next
  End Sub
  ''' <summary>
  ''' Adds handlers to a held hazard.
  ''' </summary>
  Protected Overridable Sub AddHazardHandlers(haz As Hazard)
    ' Nothing entries in the hazard list are skipped.
    If haz Is Nothing Then Exit Sub

    ' The Canceled events show their reasons through MMPropChangeCanceled. The AfterChanging
    ' events go through the yes/no confirmation, which can cancel the change.
    AddHandler haz.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled
    AddHandler haz.AfterChangingNotes, AddressOf entity_AfterChangingProp
    AddHandler haz.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled
    AddHandler haz.AfterChangingStringID, AddressOf entity_AfterChangingProp
    AddHandler haz.ChangeIntensityGeneratorCanceled, AddressOf entity_ChangePropCanceled
    ' Only the intensity generator gets a Changed handler, because replacing it means moving the
    ' PropertyChanged handler to the new distribution object.
    AddHandler haz.ChangedIntensityGenerator, AddressOf ChangedIntensityGenerator
    AddHandler haz.AfterChangingIntensityGenerator, AddressOf entity_AfterChangingProp

    ' Edits inside the current distribution also refresh the error indicators.
    AddAllDistributionHandlers(haz.IntensityGenerator)
  End Sub
  ''' <summary>
  ''' Shifts the handlers when the <see cref="Hazard.IntensityGenerator">distribution</see> gets changed.
  ''' </summary>
  Protected Overridable Sub ChangedIntensityGenerator( _
              haz As Hazard, _
              args As Events.ModifiedValueWithUndoEventArgs(Of Distributions.IDistribution))

    ' Errors are refreshed first. The handler then moves from OldValue to NewValue; a Nothing on
    ' either side is skipped by the helpers.
    entity_ChangedProp_ForErrors(haz, args)

    RemoveAllDistributionHandlers(args.OldValue)
    AddAllDistributionHandlers(args.NewValue)
  End Sub
  ''' <summary>
  ''' Adds all the handlers for a distribution.
  ''' </summary>
  Protected Overridable Sub AddAllDistributionHandlers(dist As Distributions.IDistribution)
    If dist Is Nothing Then Exit Sub

    ' Any property change on the distribution triggers a full row error refresh.
    AddHandler dist.PropertyChanged, AddressOf entity_ChangedProp_ForErrors
  End Sub
  ''' <summary>
  ''' Removes all the handlers for a distribution.
  ''' </summary>
  Protected Overridable Sub RemoveAllDistributionHandlers(dist As Distributions.IDistribution)
    If dist Is Nothing Then Exit Sub

    RemoveHandler dist.PropertyChanged, AddressOf entity_ChangedProp_ForErrors
  End Sub

  ''' <summary>
  ''' Removes handlers from all currently held hazards in the <see cref="myDBT"/>.
  ''' </summary>
  Protected Overridable Sub RemoveAllHazardHandlers()
    ' Mirrors AddAllHazardHandlers; with no threat there is nothing to detach.
    If myDBT Is Nothing Then Exit Sub

    For Each haz In myDBT.Hazards
      RemoveHazardHandlers(haz)
    Next
  End Sub
  ''' <summary>
  ''' Removes handlers to a held hazard.
  ''' </summary>
  Protected Overridable Sub RemoveHazardHandlers(haz As Hazard)
    If haz Is Nothing Then Exit Sub

    ' Every AddHandler in AddHazardHandlers needs a matching RemoveHandler here, or a removed
    ' hazard keeps a reference to this form.
    RemoveHandler haz.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled
    RemoveHandler haz.AfterChangingNotes, AddressOf entity_AfterChangingProp
    RemoveHandler haz.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled
    RemoveHandler haz.AfterChangingStringID, AddressOf entity_AfterChangingProp
    RemoveHandler haz.ChangeIntensityGeneratorCanceled, AddressOf entity_ChangePropCanceled
    RemoveHandler haz.ChangedIntensityGenerator, AddressOf ChangedIntensityGenerator
    RemoveHandler haz.AfterChangingIntensityGenerator, AddressOf entity_AfterChangingProp

    ' Uses the hazard's current generator, which is the one the handlers were last moved to by
    ' ChangedIntensityGenerator.
    RemoveAllDistributionHandlers(haz.IntensityGenerator)
  End Sub

#End Region

#Region " Control Events "

  ''' <summary>
  ''' Handles when list sorts are detected.
  ''' </summary>
  Protected Overridable Sub list_SortApplied(Of T)(who As Common.Collections.ISortable(Of T), args As EventArgs)
    ' does nothing.
  End Sub

  Private Sub me_Dispose(sender As Object, e As EventArgs) Handles Me.Disposed
    ' Repeats the cleanup from OnFormClosed; if that already ran, myDBT is Nothing and this exits
    ' at once.
    RemoveAllHazardHandlers()
    myDBT = Nothing
  End Sub

  Private Overloads Function GetEntityNameString() As String
    If myDBT Is Nothing Then Return String.Empty
    Return Common.Entities.UtilFuncs.GetTypeAndIDString(myDBT)
  End Function

  Private Sub entity_AfterChangingProp(Of T)(
        who As T,
        args As Events.ReasonedCancelEventArgs)

    ' The return value is ignored; any cancellation reaches the hazard through args.Cancel.
    DisplayChangeVerification(args, MMPropChangeCheck)
  End Sub
  ''' <summary>
  ''' Returns True only when this call is what canceled the change. Example: args arrive with Cancel
  ''' False and a non-empty log, the user answers No, Cancel becomes True, and the result is True.
  ''' If Cancel was already True, the method returns False without showing anything.
  ''' </summary>
  Private Function DisplayChangeVerification(
        reason As Events.ReasonedCancelEventArgs,
        mgr As Logging.GUI.LogMessageManager) As Boolean

    Dim beforeCancel = reason.Cancel
    ' Captured before Show, so the branch below can tell a No given in the panel just shown from
    ' one reused from an earlier response.
    Dim mgrWillShow = mgr.WillShow

    ' A change that is already canceled, or has nothing to confirm, is neither shown nor altered.
    If reason.Cancel OrElse reason.Log.IsEmpty Then Return False

    mgr.Show(reason.Log)

    If mgr.LastResponse = GraphicalMessageManager.OperationResult.No Then
      ' User canceled
      If mgrWillShow Then
        ' user canceled in the message panel
        reason.Log.Clear()
        ' The log is cleared first so that only the cancel reason remains on args.
        reason.CancelWithReason("User canceled.", CType(9, Logging.LogCategories))
      Else
        ' user canceled by prior response
        reason.CancelWithReason("Canceled based on prior user response.", CType(9, Logging.LogCategories))
      End If
    End If

    ' if we cancelled at this step report that.
    Return reason.Cancel AndAlso reason.Cancel <> beforeCancel
  End Function
  ''' <summary>
  ''' Generic so one method can serve as the handler for hazard, distribution and threat events
  ''' alike; the sender and args are ignored.
  ''' </summary>
  Private Sub entity_ChangedProp_ForErrors(Of T)(who As T, args As EventArgs)
    UpdateAllErrorIndicators()
  End Sub
  Private Sub entity_ChangePropCanceled(Of T)(
        who As T,
        args As Events.ReasonedCancelEventArgs)

    DisplayCancellationReasons(args, MMPropChangeCanceled)
  End Sub
  Private Sub DisplayCancellationReasons(
        reason As Events.ReasonedCancelEventArgs,
        mgr As Logging.GUI.LogMessageManager)

    ' When the manager is set not to show, the header is not built either.
    If Not mgr.WillShow Then Exit Sub

    mgr.HeaderText = reason.CreateReasonHeader

    mgr.Show(reason.Log)
  End Sub

  ''' <summary>
  ''' Handles tracking what cells to initialize when edited.
  ''' </summary>
  Private Sub gridHazards_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridHazards.BeforeEdit
    ' The column is looked up by name on every edit, so moving columns in the grid does not break
    ' this check.
    Dim iColI = gridHazards.Cols(IntensityGeneratorCol).Index

    Dim haz = gridHazards.GetBoundRowItem(Of MDT.Hazard)(e.Row)
    If haz Is Nothing Then
      ' shouldn't be the case.
      e.Cancel = (e.Col = iColI)
      Exit Sub
    End If

    If e.Col = iColI Then
      ' Preloads the row's current distribution, so the drop-down opens on the existing value.
      ucDistEdit.Distribution = haz.IntensityGenerator
    End If
  End Sub

  Private Sub cddcDistEdit_BeforeDropDownOpen(sender As Object, e As EventArgs) Handles cddcDistEdit.BeforeDropDownOpen
    With gridHazards
      ' Other columns keep whatever editor setup they already have.
      If .Col <> .Cols(IntensityGeneratorCol).Index Then Exit Sub

      Dim haz = .GetBoundRowItem(Of MDT.Hazard)(.Row)

      ' Units come from the row's hazard, the types on offer are limited to Hazard.IG_DISTS, and
      ' the curve is shown as a PDF.
      ucDistEdit.ParamUnits = haz.Units

      ucDistEdit.AllowedDistributions = Hazard.IG_DISTS
      ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
    End With
  End Sub
  Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
    Dim iRow = gridHazards.Row
    Dim iCol = gridHazards.Col
    Dim haz = gridHazards.GetBoundRowItem(Of Hazard)(iRow)

    ' Commits pending editor input into ucDistEdit.Distribution before it is read.
    ucDistEdit.StoreInput()
    ' Assigning the property raises the hazard's change events, so confirmation, the handler move
    ' and the error refresh all run from here.
    If iCol = gridHazards.Cols(IntensityGeneratorCol).Index Then haz.IntensityGenerator = ucDistEdit.Distribution

    ' repopulate the displayed text
    Dim bue As New UnboundValueEventArgs(iRow, iCol, Nothing)
    ' The unbound-value handler is called directly to get what the cell should show. That value is
    ' copied into the drop-down control so the cell text reflects the new distribution.
    gridHazards_GetUnboundValue(gridHazards, bue)
    Me.cddcDistEdit.Value = bue.Value
  End Sub

  Private Sub gridHazards_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridHazards.BeforeDragRow
    ' The grid's own drag is canceled and the reorder is made on the threat's list instead, which
    ' raises MovedHazard or MoveHazardCanceled.
    e.Cancel = True

    ' Grid row numbers include the fixed header rows. With one fixed row, dragging grid row 3 to
    ' position 1 moves list item 2 to index 0.
    Dim iRowFix = gridHazards.Rows.Fixed
    myDBT.Hazards.Move(e.Row - iRowFix, e.Position - iRowFix)
  End Sub

  ''' <summary>
  ''' Handles when the form visibility changes.
  ''' </summary>
  Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    ' Showing or hiding the form commits any cell edit in progress.
    gridHazards.FinishEditing()
  End Sub

  Private Function UpdateRowErrorIndicators(Optional errLog As Logging.Log = Nothing) As Logging.Log
    Logging.UtilFuncs.ValidateLog(errLog)

    ' A fresh tester each call binds the currently held threat, whose type-and-ID string labels
    ' each message.
    Dim dtx = New MyDataTester(myDBT)

    ' UpdateRowErrors calls dtx.Test for each bound hazard row and marks the rows; the resulting
    ' log is merged into errLog.
    Return errLog.Merge(FlexGridUtil.UpdateRowErrors(Of Hazard)(gridHazards, Function(f) dtx.Test(f), True, False))
  End Function
  Private Sub myDBT_AddedHazard(
        sender As DesignBasisThreat, args As Events.ModifiedListWithUndoEventArgs(Of Hazard)
      ) Handles myDBT.AddedHazard

    ' A new hazard gets the same handlers as the existing ones, then all rows are retested.
    AddHazardHandlers(args.Item)
    UpdateAllErrorIndicators()
  End Sub
  Private Sub myDBT_AddHazardCanceled(
        sender As DesignBasisThreat, args As Events.ModifyListCanceledEventArgs(Of Hazard)
      ) Handles myDBT.AddHazardCanceled

    DisplayCancellationReasons(args, MMAddFailed)
  End Sub
  Private Sub myDBT_MovedHazard(
        sender As DesignBasisThreat, args As MovedListItemWithUndoEventArgs(Of Hazard)
      ) Handles myDBT.MovedHazard

    ' A move leaves the hazards unchanged but reorders the rows, so the indicators are rebuilt to
    ' match.
    entity_ChangedProp_ForErrors(Of DesignBasisThreat)(sender, args)
  End Sub
  Private Sub myDBT_MoveHazardCanceled(
        sender As DesignBasisThreat, args As MoveListItemCanceledEventArgs(Of Hazard)
      ) Handles myDBT.MoveHazardCanceled

    entity_ChangePropCanceled(Of DesignBasisThreat)(sender, args)
  End Sub
  Private Sub myDBT_RemovedHazard(
        sender As DesignBasisThreat, args As Events.ModifiedListWithUndoEventArgs(Of Hazard)
      ) Handles myDBT.RemovedHazard

    ' Handlers come off the removed hazard before the rows are retested.
    RemoveHazardHandlers(args.Item)
    UpdateAllErrorIndicators()
  End Sub
  Private Sub myDBT_RemoveHazardCanceled(
        sender As DesignBasisThreat, args As Events.ModifyListCanceledEventArgs(Of Hazard)
      ) Handles myDBT.RemoveHazardCanceled

    DisplayCancellationReasons(args, MMRemoveFailed)
  End Sub

#End Region

#Region " Entries and cell display "

  Private Sub gridHazards_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridHazards.GetUnboundValue
    Dim f = gridHazards.GetBoundRowItem(Of MDT.Hazard)(e.Row)

    ' Only the intensity column is unbound here; it shows the hazard's distribution object.
    If e.Col = gridHazards.Cols(IntensityGeneratorCol).Index Then
      e.Value = f.IntensityGenerator
    End If
  End Sub

#End Region

#Region " Tooltips "

  Private Sub gridHazards_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridHazards.MouseMove
    ' Tooltip text is looked up in HAZ_PROP_DESC by column name, which includes the entries added
    ' by the shared constructor.
    C1Common.UtilFuncs.HandleAllToolTip(gridHazards, HAZ_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
  End Sub

#End Region

#Region " Copy, Delete, Paste "

  ''' <summary>
  ''' Handles form-wide keypresses, and deletes any selected items on Delete.
  ''' </summary>
  Private Sub gridHazards_KeyDown(sender As Object, e As KeyEventArgs) Handles gridHazards.KeyDown
    ' Other keys are left unhandled for the grid.
    Dim bCtrlDown = e.Control
    If bCtrlDown AndAlso e.KeyCode = Keys.C Then
      CopySelectedItemsToClipboard(e)
    ElseIf bCtrlDown AndAlso e.KeyCode = Keys.V Then
      PasteSelectedItemsFromClipboard(e)
    ElseIf e.KeyCode = Keys.Delete Then
      DeleteSelectedItems(e)
    End If
  End Sub

  Private Sub DeleteSelectedItems(e As KeyEventArgs, Optional undos As Undoing.IUndoPack = Nothing, Optional wholeRowsOnly As Boolean = False)
    Dim dbtPtrn = Common.Entities.UtilFuncs.GetTypeAndIDString(myDBT)
    ' Handled is set only when at least one item was deleted, so a Delete that removes nothing
    ' stays unhandled.
    e.Handled = (UtilFuncs.DeleteSelectedItems(gridHazards, myDBT.Hazards, EachWordUpper(GetTypeName(Of Hazard)("Name")), _
                                               dbtPtrn, undos, wholeRowsOnly) > 0)
  End Sub
  Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
    Dim dbtPtrn = Common.Entities.UtilFuncs.GetTypeAndIDString(myDBT)
    ' Pasted items go into the threat's hazard list, and any messages appear through
    ' MMPasteErrors; unlike Delete, the key is marked handled regardless of the outcome.
    UtilFuncs.PasteItemsFromClipboard(myDBT.Hazards, gridHazards, True, EachWordUpper(GetTypeName(Of Hazard)("Name")),
                                      dbtPtrn, MMPasteErrors)
    e.Handled = True
  End Sub
  Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
    ' get just the items selected
    Dim selItems = gridHazards.GetSelectedBoundRowItems(Of Hazard)(True)

    ' exit if no items were selected.
    If selItems.Count = 0 Then Exit Sub

    ' add the selected items to the clipboard
    UtilFuncs.CopyItemsToClipboard(selItems, "Archive", Nothing, Nothing)

    ' Reached only when something was copied; an empty selection returns early and leaves the key
    ' unhandled.
    e.Handled = True
  End Sub

#End Region

#Region " Flexgrid binding and editing assistance "

  Private Sub gridHazards_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridHazards.SetUnboundValue
    ' Handles typed text in the intensity cell, as opposed to the drop-down path.
    Dim iColI = gridHazards.Cols(IntensityGeneratorCol).Index
    Dim f = gridHazards.GetBoundRowItem(Of MDT.Hazard)(e.Row)

    If e.Col = iColI Then
      ' Text that does not parse gives Nothing, and empty cells are never parsed.
      Dim dist As Distributions.IDistribution = If(e.Value Is Nothing, Nothing, ParseDistributionString(e.Value.ToString, False))
      ' A Nothing or equal distribution leaves the hazard untouched, so bad input never clears the
      ' generator and re-entering the same text raises no change events.
      If dist IsNot Nothing AndAlso Not dist.Equals(f.IntensityGenerator) Then f.IntensityGenerator = dist
    End If
  End Sub

#End Region

#Region " Logs "

  ''' <summary>
  ''' Shared by all instances; every message manager below draws its entries from this one provider.
  ''' </summary>
  Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider

  Protected Shared ReadOnly MMPasteErrors As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Drawing.Size(500, 400), Nothing, _
                                                                               "The following messages were reported while pasting into the form:", "", -1, False, False, _
                                                                               "Paste Messages")

  Protected Shared ReadOnly MMPropChangeCanceled As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Drawing.Size(500, 125), Nothing, _
                                                                                      "", "", -1, True, False, _
                                                                                      "Property Change Canceled")
  ''' <summary>
  ''' This is the only YES_NO manager; DisplayChangeVerification treats its No answer as a
  ''' cancellation.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCheck As _
    New Logging.GUI.LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Drawing.Size(500, 125), Nothing, _
                                      "", _
                                      "Would you like to continue with the change?", _
                                      -1, True, False, _
                                      "Property Change Verification Needed")

  Protected Shared ReadOnly MMRemoveFailed As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Drawing.Size(500, 125), Nothing, _
                                                                                "", "", -1, True, False, _
                                                                                "Deletion Failed")
  Protected Shared ReadOnly MMAddFailed As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Drawing.Size(500, 125), Nothing, _
                                                                             "", "", -1, True, False, _
                                                                             "Addition Failed")

#End Region

#Region " Column indexes "

  ' these will be utilized in the grid as well to make it easier to find and switch around columns as needed
  Private Const IntensityGeneratorCol As String = "IntensityGeneratorCol"

  ''' <summary>
  ''' Shared placeholder data source, used whenever no threat is bound and when the form closes.
  ''' </summary>
  Private Shared ReadOnly EMPTY_HAZ_SRC As New UIDObservableKeyedBindingList(Of Hazard)

  ''' <summary>
  ''' Describes the columns of <see cref="Hazard"/> presented in the form.
  ''' </summary>
  Private Shared ReadOnly HAZ_PROP_DESC As Common.Collections.IDictionary(Of String, String) = _
    New Common.Collections.Dictionary(Of String, String) From {
        {IntensityGeneratorCol, "A distribution used to determine the intensity of the " &
                                    "hazard upon any occurrence of the DBT."}
      }

  ''' <summary>
  ''' Runs once per type and appends general entity column descriptions to the hazard-specific entry
  ''' above.
  ''' </summary>
  Shared Sub New()
    AddEntityColumnDescriptions(HAZ_PROP_DESC, "hazard")
  End Sub

#End Region

#Region " Distribution Fields "

  ''' <summary>
  ''' One editor instance per form, reused for every row; BeforeEdit reloads it for each edit.
  ''' </summary>
  Private WithEvents ucDistEdit As New ucEditDistribution
  ''' <summary>
  ''' Created in OnLoad and closed and disposed in OnFormClosed.
  ''' </summary>
  Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region " Data testing "

  ''' <summary>
  ''' Binds the checks to one threat, whose type-and-ID string labels every message.
  ''' </summary>
  Private Class MyDataTester
    Inherits DataTester

    Private ReadOnly _dbt As DesignBasisThreat

    Public Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry, mgr As Wizard.GUI.WizardTreeManager) As Logging.Log
      ' The wizard entry and manager are passed through but not used by ErrorTest.
      Return ErrorTest(entry, _dbt)
    End Function

    Public Shared Function ErrorTest(entry As Wizard.GUI.WizardTreeEntry, dbt As DesignBasisThreat) As Logging.Log
      Dim errLog As New Logging.Log
      ' Every hazard is verified into one shared log, so the result covers the whole threat.
      For i = 0 To dbt.Hazards.Count - 1
        dbt.Hazards(i).VerifyUsability(Common.Entities.UtilFuncs.GetTypeAndIDString(dbt), errLog)
      Next
      Return errLog
    End Function

    Public Function Test(haz As Hazard) As Logging.Log
      ' Passes Nothing as the log and returns what VerifyUsability produces for this one hazard;
      ' this is the per-row check used by UpdateRowErrorIndicators.
      Return haz.VerifyUsability(Common.Entities.UtilFuncs.GetTypeAndIDString(_dbt), Nothing)
    End Function

    Public Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry) As Logging.Log
      Return TaskTest(entry, _dbt)
    End Function

    Public Shared Function TaskTest(entry As Wizard.GUI.WizardTreeEntry, dbt As DesignBasisThreat) As Logging.Log
      Dim taskLog As New Logging.Log
      For i = 0 To dbt.Hazards.Count - 1
        ' Collects to-do markers from each hazard's notes into one task log.
        dbt.Hazards(i).CheckHazardNotesForToDos(taskLog, True)
      Next
      Return taskLog
    End Function

    Public Shared Function TaskTest(haz As Hazard) As Logging.Log
      ' Single-hazard form of the notes check, returning its own log.
      Return haz.CheckHazardNotesForToDos(Nothing, True)
    End Function

    Public Sub New(dbt As DesignBasisThreat)
      _dbt = dbt
    End Sub
  End Class

#End Region

End Class
