' Edits the failure modes of one IUnreliable in a C1FlexGrid that is bound straight to the owner's
' FailureModes list. Assigning Unreliable detaches handlers from the old owner, attaches them to
' every failure mode and its MTBF and MTTR distributions, then rebinds the grid. Change events
' from modes, distributions and the list trigger a full row revalidation through MyDataTester.
' Cancel and verification events go to the shared message dialogs. MTTR and MTBF cells use one
' drop-down distribution editor: BeforeEdit loads the row's distribution into it, and
' DropDownClosed writes the result back to the model. Handlers must always be removed while
' myUnreliable still refers to the object they were attached to.
Imports System.ComponentModel

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports Common


Imports C1Common
Imports Common.Distributions
Imports Common.Distributions.GUI
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Identified
Imports Common.Collections
Imports Common.Databinding
Imports Common.Databinding.GUI
Imports Common.Logging
Imports System.Drawing
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Wizard.GUI

Partial Public Class ucEditFailureModes

#Region " Class Constants "
  ''' <summary>
  ''' Declared Shared, so every instance of this control, and every message manager below, uses this
  ''' one prototype provider.
  ''' </summary>
  Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider

  ''' <summary>
  ''' Shows the problems collected during a Ctrl+V paste; it is larger than the other dialogs so
  ''' that a list of messages fits.
  ''' </summary>
  Protected Shared ReadOnly MMPasteErrors As New LogMessageManager(PROTO_PROVIDER,
                                                                  GraphicalMessageManager.Style.OK,
                                                                  New Size(500, 400), Nothing,
                                                                  "The following messages were reported while pasting into the form:", "",
                                                                  -1, False, False,
                                                                  "Paste Messages")

  ''' <summary>
  ''' Reports why a property change was canceled; DisplayCancellationReasons sets its header text on
  ''' each call from the event arguments.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCanceled As New LogMessageManager(PROTO_PROVIDER,
                                                                          GraphicalMessageManager.Style.OK,
                                                                          New Size(500, 125), Nothing, "", "",
                                                                          -1, True, False,
                                                                          "Property Change Canceled")

  ''' <summary>
  ''' Yes/No prompt used before a change is applied; DisplayChangeVerification treats a Cancel
  ''' response as the user refusing the change.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCheck As New LogMessageManager(PROTO_PROVIDER,
                                                                          GraphicalMessageManager.Style.YES_NO,
                                                                          New Size(500, 125), Nothing, "", "Would you like to continue with the change?",
                                                                          -1, True, False,
                                                                          "Property Change Verification Needed")
  
  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                    GraphicalMessageManager.Style.OK,
                                                                    New Size(500, 125), Nothing, "", "",
                                                                    -1, True, False,
                                                                    "Deletion Failed")

  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                 GraphicalMessageManager.Style.OK,
                                                                 New Size(500, 125), Nothing, "", "",
                                                                 -1, True, False,
                                                                 "Addition Failed")

  ''' <summary>
  ''' The grid is pointed at this shared empty list whenever it must let go of a real list, so it
  ''' never keeps showing a previous owner's failure modes.
  ''' </summary>
  Private Shared ReadOnly EMPTY_FM_SRC As New UIDObservableKeyedBindingList(Of FailureMode)
  ''' <summary>
  ''' Tooltip text keyed by grid column name; it is filled once in the shared constructor and read
  ''' by gridModes_MouseMove.
  ''' </summary>
  Private Shared ReadOnly FM_PROP_DESC As IDictionary(Of String, String)

  ''' <summary>
  ''' Runs once per process before the class is first used: it adds MTBF and MTTR texts, which carry
  ''' bold markup, and then the shared utility adds the texts for the common entity columns,
  ''' labelled "failure mode".
  ''' </summary>
  Shared Sub New()
    Dim descs As New Dictionary(Of String, String)
    descs.Add("MTBFCol", "A distribution describing the <b>mean time between failures</b> of this failure mode (hrs).")
    descs.Add("MTTRCol", "A distribution describing the <b>mean time to repair</b> of this failure mode (hrs).")
    FM_PROP_DESC = descs
    UtilFuncs.AddEntityColumnDescriptions(FM_PROP_DESC, "failure mode")
  End Sub

#End Region ' Class Constants

#Region " Properties "

  ''' <summary>
  ''' Public entry point that revalidates every bound row and returns the messages merged into
  ''' errLog.
  ''' </summary>
  Public Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    Return Me.UpdateRowErrorIndicators(errLog)
  End Function

  Public Sub ClearErrorIndicators()
    FlexGrid.UtilFuncs.ClearRowErrors(gridModes, True, False)
  End Sub

  ''' <summary>
  ''' The order in the setter matters: old handlers are removed while myUnreliable still points to
  ''' the old owner, and only then are the new owner's handlers attached and the grid rebound.
  ''' Assigning the same instance does nothing, which keeps handlers from being subscribed twice.
  ''' </summary>
  Public Property Unreliable As IUnreliable(Of FailureMode)
    Get
      Return Me.myUnreliable
    End Get
    Set(value As IUnreliable(Of FailureMode))
      If value IsNot Me.myUnreliable Then
        RemoveAllFailureModeHandlers()

        Me.myUnreliable = value

        AddAllFailureModeHandlers()
        RebindFailureModeGrid()
      End If
    End Set
  End Property
  ''' <summary>
  ''' WithEvents hooks up the Handles clauses for the list events (added, removed, moved, canceled)
  ''' each time this field is assigned. Assigning Nothing unhooks them.
  ''' </summary>
  Protected WithEvents myUnreliable As IUnreliable(Of FailureMode)

  ''' <summary>
  ''' One editor is shared by both distribution columns; BeforeDropDownOpen and BeforeEdit reset its
  ''' allowed types and its current distribution for each edit.
  ''' </summary>
  Private WithEvents ucDistEdit As New ucEditDistribution

  ''' <summary>
  ''' Created in OnLoad; closed and disposed in OnFormClosed.
  ''' </summary>
  Private _notesBinder As FlexGridNoteEditorTie

#End Region ' Properties

#Region " Methods and Functions "

  Public Sub GrabFocus()
    gridModes.Focus()
  End Sub

  ''' <summary>
  ''' Initializes and prepares this for showing.
  ''' </summary>
  ''' <param name="e">The event arguments</param>
  ''' <remarks></remarks>
  Protected Overrides Sub OnLoad(e As EventArgs)
    ' Binding happens after the default grid setup and before the column editors and the notes tie
    ' are installed.
    MyBase.OnLoad(e)

    'setup our grid
    Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridModes, True, True)

    ' rebind the grid
    Call RebindFailureModeGrid()

    Call C1Common.UtilFuncs.InstallErrorIcons(toolTip, 12, 12)

    ' GetEntityNameString returns an empty string when no owner is set, so the title then stays
    ' plain "Edit Failure Modes".
    Dim failName As String = Me.GetEntityNameString()

    Me.Text = "Edit Failure Modes"
    If Not String.IsNullOrEmpty(failName) Then Me.Text &= " of " & failName

    ' The distribution editor labels its parameters with the plural form of the hour unit string,
    ' matching the hour-based descriptions in FM_PROP_DESC.
    Me.ucDistEdit.ParamUnits = Util.UtilFuncs.Pluralize(Driver.Units.Hour.ToUnitString(), False, True)

    ' Setup input controls 
    Me.cddcDistEdit.DropDownForm = Me.ucDistEdit
    ' MTTR and MTBF share one drop-down control; which distribution it shows and edits is decided
    ' by the current column at edit time.
    gridModes.Cols("MTTRCol").Editor = Me.cddcDistEdit
    gridModes.Cols("MTBFCol").Editor = Me.cddcDistEdit

    ' now bind the notes column
    _notesBinder = New FlexGridNoteEditorTie(gridModes, "Notes")
  End Sub

  ''' <summary>
  ''' Teardown order: the grid is unbound first, then the model handlers are removed, then the
  ''' reference is dropped. Assigning Nothing also unhooks the WithEvents list handlers, so later
  ''' model events no longer reach the closed form.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    Me.gridModes.DataSource = EMPTY_FM_SRC

    Call RemoveAllFailureModeHandlers()
    Me.myUnreliable = Nothing

    _notesBinder.Close()
    _notesBinder.Dispose()
  End Sub

  ''' <summary>
  ''' The grid is first bound to the empty source, so it drops the old list even when the new owner
  ''' is Nothing. When an owner exists, the grid binds to its live FailureModes list, so grid edits
  ''' act on the model directly, and then every row is revalidated.
  ''' </summary>
  Protected Sub RebindFailureModeGrid()
    Me.gridModes.DataSource = EMPTY_FM_SRC

    If Me.myUnreliable IsNot Nothing Then
      Me.gridModes.DataSource = Me.myUnreliable.FailureModes
      Call Me.UpdateAllErrorIndicators()
    End If
  End Sub

  ''' <summary>
  ''' Relies on myUnreliable already holding the new owner, which is why the Unreliable setter
  ''' assigns the field before calling this.
  ''' </summary>
  Protected Overridable Sub AddAllFailureModeHandlers()
    If Me.myUnreliable IsNot Nothing Then
      For Each fm As FailureMode In Me.myUnreliable.FailureModes
        Me.AddFailureModeHandlers(fm)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Generic handlers are instantiated with the type that matches each event's sender. Cancel
  ''' events show the reasons, AfterChanging events may ask the user to confirm, and Changed events
  ''' revalidate the rows and move the distribution subscriptions. The current distributions are
  ''' also watched, so that edits to their parameters refresh the error indicators as well.
  ''' </summary>
  Protected Overridable Sub AddFailureModeHandlers(fm As FailureMode)
    If fm IsNot Nothing Then
      AddHandler fm.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled(Of IEntity)
      AddHandler fm.AfterChangingNotes, AddressOf entity_AfterChangingProp(Of IEntity)

      AddHandler fm.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled(Of IStringIdentified)
      AddHandler fm.AfterChangingStringID, AddressOf entity_AfterChangingProp(Of IStringIdentified)

      AddHandler fm.ChangeMTTRCanceled, AddressOf entity_ChangePropCanceled(Of FailureMode)
      AddHandler fm.ChangeMTBFCanceled, AddressOf entity_ChangePropCanceled(Of FailureMode)

      AddHandler fm.ChangedMTTR, AddressOf Me.ChangedMTTR
      AddHandler fm.ChangedMTBF, AddressOf Me.ChangedMTBF

      AddHandler fm.AfterChangingMTTR, AddressOf entity_AfterChangingProp(Of FailureMode)
      AddHandler fm.AfterChangingMTBF, AddressOf entity_AfterChangingProp(Of FailureMode)


      Me.AddAllDistributionHandlers(fm.MTBF)
      Me.AddAllDistributionHandlers(fm.MTTR)
    End If
  End Sub

  ''' <summary>
  ''' When the MTTR distribution is replaced, the PropertyChanged subscription moves from the old
  ''' object to the new one. Otherwise the old distribution would keep calling this control, and
  ''' edits to the new one would not revalidate the rows. Either value may be Nothing; the helpers
  ''' skip Nothing.
  ''' </summary>
  Protected Overridable Sub ChangedMTTR(fm As FailureMode, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
    Call Me.entity_ChangedProp_ForErrors(fm, args)

    Me.RemoveAllDistributionHandlers(args.OldValue)
    Me.AddAllDistributionHandlers(args.NewValue)
  End Sub

  ''' <summary>
  ''' Same as ChangedMTTR, but for the MTBF distribution.
  ''' </summary>
  Protected Overridable Sub ChangedMTBF(fm As FailureMode, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
    Call Me.entity_ChangedProp_ForErrors(fm, args)

    Me.RemoveAllDistributionHandlers(args.OldValue)
    Me.AddAllDistributionHandlers(args.NewValue)
  End Sub

  ''' <summary>
  ''' DirectCast throws InvalidCastException if a distribution does not implement
  ''' INotifyPropertyChanged, so every distribution assigned to a mode must implement it.
  ''' </summary>
  Protected Overridable Sub AddAllDistributionHandlers(dist As IDistribution)
    If dist IsNot Nothing Then
      AddHandler DirectCast(dist, INotifyPropertyChanged).PropertyChanged, AddressOf Me.entity_ChangedProp_ForErrors(Of Object)
    End If
  End Sub

  ''' <summary>
  ''' The AddressOf expression is the same one used in AddAllDistributionHandlers, so it matches the
  ''' delegate that was added there.
  ''' </summary>
  Protected Overridable Sub RemoveAllDistributionHandlers(dist As IDistribution)
    If dist IsNot Nothing Then
      RemoveHandler DirectCast(dist, INotifyPropertyChanged).PropertyChanged, AddressOf Me.entity_ChangedProp_ForErrors(Of Object)
    End If
  End Sub

  ''' <summary>
  ''' Must run before myUnreliable is changed or cleared; afterwards the original modes can no
  ''' longer be reached to unsubscribe them.
  ''' </summary>
  Protected Overridable Sub RemoveAllFailureModeHandlers()
    If Me.myUnreliable IsNot Nothing Then
      For Each fm As FailureMode In Me.myUnreliable.FailureModes
        Me.RemoveFailureModeHandlers(fm)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Mirrors AddFailureModeHandlers event for event; any subscription added there needs its removal
  ''' here, or removed modes keep calling this control.
  ''' </summary>
  Protected Overridable Sub RemoveFailureModeHandlers(fm As FailureMode)
    If fm IsNot Nothing Then
      RemoveHandler fm.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled(Of IEntity)
      RemoveHandler fm.AfterChangingNotes, AddressOf entity_AfterChangingProp(Of IEntity)

      RemoveHandler fm.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled(Of IStringIdentified)
      RemoveHandler fm.AfterChangingStringID, AddressOf entity_AfterChangingProp(Of IStringIdentified)

      RemoveHandler fm.ChangeMTTRCanceled, AddressOf entity_ChangePropCanceled(Of FailureMode)
      RemoveHandler fm.ChangeMTBFCanceled, AddressOf entity_ChangePropCanceled(Of FailureMode)

      RemoveHandler fm.ChangedMTTR, AddressOf Me.ChangedMTTR
      RemoveHandler fm.ChangedMTBF, AddressOf Me.ChangedMTBF

      RemoveHandler fm.AfterChangingMTTR, AddressOf entity_AfterChangingProp(Of FailureMode)
      RemoveHandler fm.AfterChangingMTBF, AddressOf entity_AfterChangingProp(Of FailureMode)

      Me.RemoveAllDistributionHandlers(fm.MTBF)
      Me.RemoveAllDistributionHandlers(fm.MTTR)
    End If
  End Sub

  ''' <summary>
  ''' If Disposed follows OnFormClosed, myUnreliable is already Nothing and the removal does
  ''' nothing.
  ''' </summary>
  Private Sub me_Dispose(sender As Object, e As System.EventArgs) Handles Me.Disposed
    Call Me.RemoveAllFailureModeHandlers()
    Me.myUnreliable = Nothing
  End Sub

  ''' <summary>
  ''' Modifies the distributions to be edited.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="e">The event arguments</param>
  Private Sub cddcDistEdit_BeforeDropDownOpen(ByVal sender As Object, ByVal e As System.EventArgs) Handles cddcDistEdit.BeforeDropDownOpen
    ' The current grid column picks the distribution types the editor offers; both columns use the
    ' PDF curve. For any other column, the editor keeps its previous settings.
    Dim colInd As Integer = Me.gridModes.Col

    If colInd = gridModes.Cols("MTTRCol").Index Then
      Me.ucDistEdit.AllowedDistributions = FailureMode.MTTR_DISTS
      Me.ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
    ElseIf colInd = gridModes.Cols("MTBFCOL").Index Then
      Me.ucDistEdit.AllowedDistributions = FailureMode.MTBF_DISTS
      Me.ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
    End If

  End Sub


  ''' <summary>
  ''' Returns the owner's type and ID text, or an empty string when no owner is set.
  ''' </summary>
  Private Function GetEntityNameString() As String
    Dim failName As String

    If (Me.myUnreliable Is Nothing) Then
      failName = String.Empty
    Else
      failName = Entities.UtilFuncs.GetTypeAndIDString(Me.myUnreliable)
    End If

    Return failName
  End Function


  ''' <summary>
  ''' Displays a verification message to the user if one is necessary.
  ''' </summary>
  ''' <typeparam name="T">The type of the object that is changing</typeparam>
  ''' <param name="who">The item that is changing</param>
  ''' <param name="args">The event arguments</param>
  Private Sub entity_AfterChangingProp(Of T)(who As T, args As ReasonedCancelEventArgs)
    ' Any cancel made by DisplayChangeVerification stays on args for the raiser of the event; the
    ' returned Boolean is not used here.
    Me.DisplayChangeVerification(args, ucEditFailureModes.MMPropChangeCheck)
  End Sub

  ''' <summary>
  ''' Displays a verification message to the user if one is necessary. Returns <c>true</c> if
  ''' the user cancelled the change as part of their response, <c>false</c> otherwise.
  ''' </summary>
  ''' <param name="reason">The event arguments raised with the change</param>
  ''' <param name="mgr">The message manager used to ask the user</param>
  ''' <remarks></remarks>
  Private Function DisplayChangeVerification(reason As ReasonedCancelEventArgs, mgr As LogMessageManager) As Boolean
    ' The cancel state and WillShow are captured before Show runs, so the result reports only a
    ' cancel made by this call, and a cancel that comes from a remembered answer gets its own
    ' reason. Example: Cancel is False, the log holds one warning, WillShow is True, and the
    ' response is Cancel. The log is then cleared, the change is canceled with "User canceled.",
    ' and the method returns True. If args were already canceled or the log is empty, nothing is
    ' shown and it returns False.
    Dim cancelBefore As Boolean = reason.Cancel
    Dim mgrWillShow As Boolean = mgr.WillShow

    If (Not reason.Cancel AndAlso Not reason.Log.IsEmpty) Then
      mgr.Show(reason.Log)

      If (mgr.LastResponse = GraphicalMessageManager.OperationResult.Cancel) Then
        If (mgrWillShow) Then
          reason.Log.Clear()
          reason.CancelWithReason("User canceled.", LogCategories.Error)
        Else
          reason.CancelWithReason("Canceled based on prior user response.", LogCategories.Error)
        End If
      End If
      ' True only when Cancel went from False to True inside this call.
      Return (reason.Cancel AndAlso reason.Cancel <> cancelBefore)
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Sender and arguments are ignored; any notification revalidates every row. The generic form
  ''' lets one method serve many event signatures, including PropertyChanged as (Of Object).
  ''' </summary>
  Private Sub entity_ChangedProp_ForErrors(Of T)(who As T, args As EventArgs)
    Call Me.UpdateAllErrorIndicators()
  End Sub

  Private Sub entity_ChangePropCanceled(Of T)(who As T, args As ReasonedCancelEventArgs)
    Call Me.DisplayCancellationReasons(args, ucEditFailureModes.MMPropChangeCanceled)
  End Sub


  ''' <summary>
  ''' Displays the reasons the change was canceled if they exist.
  ''' </summary>
  ''' <param name="reason">The event arguments raised with the cancellation</param>
  ''' <param name="mgr">The message manager used to show the reasons</param>
  ''' <remarks></remarks>
  Private Sub DisplayCancellationReasons(reason As ReasonedCancelEventArgs, mgr As LogMessageManager)
    ' When the manager will not show, the reasons are neither displayed nor cleared.
    If mgr.WillShow Then
      mgr.HeaderText = reason.CreateReasonHeader()
      mgr.Show(reason.Log)
    End If
  End Sub

  ''' <summary>
  ''' Modifies the distributions to be edited.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="e">The event arguments</param>
  Private Sub gridModes_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridModes.BeforeEdit
    ' Loads the row's distribution into the shared editor before the drop-down opens. For rows
    ' with no bound failure mode, editing is canceled only on the two distribution columns; other
    ' columns stay editable.
    Dim mttrColInd As Integer = Me.gridModes.Cols("MTTRCol").Index
    Dim mtbfColInd As Integer = Me.gridModes.Cols("MTBFCol").Index

    Dim fm As FailureMode = FlexGrid.UtilFuncs.GetBoundRowItem(Of FailureMode)(Me.gridModes, e.Row)

    If fm Is Nothing Then
      e.Cancel = (e.Col = mttrColInd OrElse e.Col = mtbfColInd)
    Else
      If e.Col = mttrColInd Then
        Me.ucDistEdit.Distribution = fm.MTTR
      ElseIf e.Col = mtbfColInd Then
        Me.ucDistEdit.Distribution = fm.MTBF
      End If
    End If
  End Sub

  ''' <summary>
  ''' StoreInput commits any pending input in the editor, so Distribution holds the latest entry
  ''' before it is written to the model. The drop-down value is then read back through
  ''' gridModes_GetUnboundValue, so the cell shows whatever the model holds after the assignment.
  ''' </summary>
  Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
    Dim rowInd As Integer = Me.gridModes.Row
    Dim colInd As Integer = Me.gridModes.Col

    Dim fm As FailureMode = FlexGrid.UtilFuncs.GetBoundRowItem(Of FailureMode)(Me.gridModes, rowInd)

    Me.ucDistEdit.StoreInput()

    If colInd = Me.gridModes.Cols("MTTRCol").Index Then
      fm.MTTR = Me.ucDistEdit.Distribution
    ElseIf colInd = gridModes.Cols("MTBFCol").Index Then
      fm.MTBF = Me.ucDistEdit.Distribution
    End If

    Dim valueArgs As New UnboundValueEventArgs(rowInd, colInd, Nothing)
    Me.gridModes_GetUnboundValue(Me.gridModes, valueArgs)
    Me.cddcDistEdit.Value = valueArgs.Value
  End Sub

  ''' <summary>
  ''' The grid's own row move is canceled and the model list is reordered instead; the bound grid
  ''' then follows the list. Grid indices count the fixed header rows. Example: with one fixed row,
  ''' dragging grid row 3 to position 1 moves list item 2 to index 0.
  ''' </summary>
  Private Sub gridModes_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridModes.BeforeDragRow
    e.Cancel = True
    Dim fixFM As Integer = Me.gridModes.Rows.Fixed

    myUnreliable.FailureModes.Move(e.Row - fixFM, e.Position - fixFM)
  End Sub


  ''' <summary>
  ''' Ends any cell edit in progress whenever the control is shown or hidden.
  ''' </summary>
  Private Sub me_VisibleChanged(sender As Object, e As System.EventArgs) Handles MyBase.VisibleChanged
    Me.gridModes.FinishEditing()
  End Sub

  ''' <summary>
  ''' errLog goes through ValidateLog first. Each bound row is then tested with MyDataTester.Test,
  ''' which runs VerifyUsability with the owner's type and ID, and the per-row results are merged
  ''' into errLog and returned.
  ''' </summary>
  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Call Logging.UtilFuncs.ValidateLog(errLog)

    Dim dtt As New MyDataTester(myUnreliable)
    Return errLog.Merge( _
      FlexGrid.UtilFuncs.UpdateRowErrors(Of FailureMode)(Me.gridModes,
                                Function(f) dtt.Test(f),
                                True, False)
    )
  End Function

  ''' <summary>
  ''' Raised in response to an event raised when a new item is added.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="args">The arguments for the event</param>
  Private Sub myUnreliable_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) Handles myUnreliable.AddedFailureMode
    ' A new mode gets the same subscriptions as the existing ones, so its later edits also
    ' revalidate; all rows are then rechecked.
    AddFailureModeHandlers(args.Item)
    UpdateAllErrorIndicators()
  End Sub

  Private Sub myUnreliable_AddFailureModeCanceled(sender As IUnreliable(Of FailureMode), args As ModifyListCanceledEventArgs(Of FailureMode)) Handles myUnreliable.AddFailureModeCanceled
    Me.DisplayCancellationReasons(args, MMAddFailed)
  End Sub

  ''' <summary>
  ''' A reorder changes no values, but row error marks belong to grid positions, so all rows are
  ''' revalidated to move the marks with their items.
  ''' </summary>
  Private Sub myUnreliable_MovedFailureMode(sender As IUnreliable(Of FailureMode), args As MovedListItemWithUndoEventArgs(Of FailureMode)) Handles myUnreliable.MovedFailureMode
    Me.entity_ChangedProp_ForErrors(sender, args)
  End Sub

  ''' <summary>
  ''' A canceled move is reported through the same dialog as a canceled property change.
  ''' </summary>
  Private Sub myUnreliable_MoveFailureModeCanceled(sender As IUnreliable(Of FailureMode), args As MoveListItemCanceledEventArgs(Of FailureMode)) Handles myUnreliable.MoveFailureModeCanceled
    Me.entity_ChangePropCanceled(sender, args)
  End Sub

  ''' <summary>
  ''' Raised in response to an event raised when an item is removed.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="args">The arguments for the event</param>
  Private Sub myUnreliable_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) Handles myUnreliable.RemovedFailureMode
    ' Unsubscribes the removed mode so it no longer triggers revalidation or dialogs in this
    ' control.
    RemoveFailureModeHandlers(args.Item)
    UpdateAllErrorIndicators()
  End Sub


  Private Sub myUnreliable_RemoveFailureModeCanceled(sender As IUnreliable(Of FailureMode), args As ModifyListCanceledEventArgs(Of FailureMode)) Handles myUnreliable.RemoveFailureModeCanceled
    Me.DisplayCancellationReasons(args, MMRemoveFailed)
  End Sub

  ''' <summary>
  ''' Fetches the value for display in the cell's drop down control.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="e">The event arguments</param>
  Private Sub gridModes_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModes.GetUnboundValue
    ' Supplies the distribution objects shown in the unbound MTTR and MTBF cells; rows without a
    ' bound mode are left unset. DropDownClosed also calls this directly with its own arguments.
    Dim fm As FailureMode = FlexGrid.UtilFuncs.GetBoundRowItem(Of FailureMode)(Me.gridModes, e.Row)
    If fm Is Nothing Then Return

    If e.Col = Me.gridModes.Cols("MTTRCol").Index Then
      e.Value = fm.MTTR
    ElseIf e.Col = gridModes.Cols("MTBFCol").Index Then
      e.Value = fm.MTBF
    End If
  End Sub

  ''' <summary>
  ''' Handles the mouse movement to display tooltips using the attached ToolTip control.
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="e">The event arguments</param>
  Private Sub gridModes_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModes.MouseMove
    ' Hovering over a column looks up its tooltip text in FM_PROP_DESC.
    Call C1Common.UtilFuncs.HandleAllToolTip(Me.gridModes, FM_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
  End Sub

  ''' <summary>
  ''' Handles key commands over the grid
  ''' </summary>
  ''' <param name="sender">The object raising the event</param>
  ''' <param name="e">The event arguments</param>
  Private Sub gridModes_KeyDown(sender As Object, e As KeyEventArgs) Handles gridModes.KeyDown
    ' Ctrl+C and Ctrl+V are checked first. Delete is matched with any modifiers, so Ctrl+Delete
    ' also deletes.
    Dim isCtrlDown As Boolean = e.Control

    If isCtrlDown AndAlso e.KeyCode = Keys.C Then
      Call Me.CopySelectedItemsToClipboard(e)
    ElseIf isCtrlDown AndAlso e.KeyCode = Keys.V Then
      Call Me.PasteSelectedItemsFromClipboard(e)
    ElseIf e.KeyCode = Keys.Delete Then
      Call Me.DeleteSelectedItems(e)
    End If
  End Sub

  ''' <summary>
  ''' Deletes the selected items if delete is pressed over the grid
  ''' </summary>
  ''' <param name="e">The event arguments</param>
  Private Sub DeleteSelectedItems(e As KeyEventArgs)
    ' The key is marked handled only when at least one item was removed; otherwise it passes on to
    ' the grid.
    Dim owningDescr As String = Entities.UtilFuncs.GetTypeAndIDString(Me.myUnreliable)

    e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, FailureMode)(
      Me.gridModes,
      Me.myUnreliable.FailureModes,
      Util.UtilFuncs.EachWordUpper(Util.UtilFuncs.GetTypeName(Of FailureMode)("Name")),
      owningDescr,
      Nothing,
      False
    ) > 0
  End Sub

  ''' <summary>
  ''' Pastes items in the clipboard if the user presses ctrl+v
  ''' </summary>
  ''' <param name="e">The event arguments</param>
  Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
    ' Paste always marks the key handled, even when nothing was pasted; problems are reported
    ' through MMPasteErrors.
    Dim owningDescr As String = Entities.UtilFuncs.GetTypeAndIDString(Me.myUnreliable)

    UtilFuncs.PasteItemsFromClipboard(Of Guid, FailureMode)(
                  Me.myUnreliable.FailureModes,
                  gridModes,
                  True,
                  Util.UtilFuncs.EachWordUpper(Util.UtilFuncs.GetTypeName(Of FailureMode)("Name")),
                  owningDescr,
                  MMPasteErrors
               )
    e.Handled = True
  End Sub

  ''' <summary>
  ''' Copies the currently selected item if the user presses ctrl+c
  ''' </summary>
  ''' <param name="e">The event arguments</param>
  ''' <remarks></remarks>
  Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
    ' With an empty selection, Ctrl+C is not marked handled and is left to the grid's default
    ' handling.
    Dim items As IReadOnlyCollection(Of FailureMode) = FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of FailureMode)(Me.gridModes, True)

    If items.Count > 0 Then
      UtilFuncs.CopyItemsToClipboard(Of FailureMode)(items, "Archive", Nothing, Nothing)
      e.Handled = True
    End If
  End Sub


  Private Sub gridModes_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModes.SetUnboundValue

  End Sub

#End Region ' Methods and Functions

#Region " Nested Types "

  ''' <summary>
  ''' Validates the failure modes of one owner in two ways: usability errors through VerifyUsability
  ''' and notes to-dos through CheckFailureModeNotesForToDos. Each check has a whole-list form for
  ''' wizard tree entries and a per-mode form.
  ''' </summary>
  Private Class MyDataTester
    Inherits DataTester

    Private ReadOnly _unrel As IUnreliable(Of FailureMode)

    ''' <summary>
    ''' The entry and manager arguments are ignored; the result depends only on the owner's failure
    ''' modes.
    ''' </summary>
    Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
      Return ErrorTest(entry, _unrel)
    End Function

    ''' <summary>
    ''' All modes write into one shared log. An owner with no failure modes gives an empty log.
    ''' </summary>
    Public Shared Function ErrorTest(entry As WizardTreeEntry, unrel As IUnreliable(Of FailureMode)) As Log
      Dim errLog As New Log

      For i As Integer = 0 To unrel.FailureModes.Count - 1
        unrel.FailureModes(i).VerifyUsability(Entities.UtilFuncs.GetTypeAndIDString(unrel), errLog)
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' The per-row check used by UpdateRowErrorIndicators. It passes Nothing as the log and uses
    ''' the log that VerifyUsability returns.
    ''' </summary>
    Public Function Test(fm As FailureMode) As Log
      Return fm.VerifyUsability(Entities.UtilFuncs.GetTypeAndIDString(_unrel), Nothing)
    End Function

    ''' <summary>
    ''' Unlike the overload that takes a manager, this one reports notes to-dos rather than
    ''' usability errors.
    ''' </summary>
    Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
      Return TaskTest(entry, _unrel)
    End Function

    ''' <summary>
    ''' Collects the to-dos of every mode into one new log; an owner with no modes gives an empty
    ''' log.
    ''' </summary>
    Public Shared Function TaskTest(entry As WizardTreeEntry, unrel As IUnreliable(Of FailureMode)) As Log
      Dim errLog As New Log

      For i As Integer = 0 To unrel.FailureModes.Count - 1
        unrel.FailureModes(i).CheckFailureModeNotesForToDos(errLog, True)
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' Checks a single mode's notes for to-dos and returns the log the check produces.
    ''' </summary>
    Public Shared Function TaskTest(fm As FailureMode) As Log
      Return fm.CheckFailureModeNotesForToDos(Nothing, True)
    End Function

    Public Sub New(unrel As IUnreliable(Of FailureMode))
      _unrel = unrel
    End Sub
  End Class

#End Region ' Nested Types

End Class
