Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1Common.Command
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports DRANONO
Imports DRANONO.GUI.Controls

''' <summary>
''' Microgrid constraint modification form
''' </summary>
''' <remarks></remarks>
Public Class frmMGConstraints

#Region "Fields"
  ''' <summary>
  ''' An empty collection to initialize the grids.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2019-12-19</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Shared ReadOnly EMPTY_MG_SRC As New UIDObservableKeyedBindingList(Of Model)

  ''' <summary>
  ''' Mapping from microgrid property names to their descriptions.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-04-23</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Shared ReadOnly MG_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)
#End Region

#Region "Functions"
  ''' <summary>
  ''' Creates a <see cref="DataTester"/> object for testing the data in this form.
  ''' </summary>
  ''' <param name="s">The site being tested.</param>
  ''' <returns>The data tester</returns>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Public Shared Function CreateDataTester(s As Site) As IWizardGridEntryTester
    ' Each call returns a new tester bound to s. Later tests always check that site, whatever
    ' entry they are given.
    Return New MyDataTester(s)
  End Function

  ''' <summary>
  ''' Updates the error indicators on the form, returning a <see cref="Log"/>
  ''' containing the errors.
  ''' </summary>
  ''' <param name="errLog">Optional.  The log to store the recorded errors in.  If Nothing or
  ''' omitted, a new log is created.</param>
  ''' <returns>errLog, if not Nothing,  otherwise the new log containing the errors. </returns>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    ' The base result is passed on, so the editor and row checks add to one log: the base errors
    ' first, then the editor's, then the grid rows'.
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    ucEditMGCons.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function
#End Region

#Region "Sub-routines"
  ''' <summary>
  ''' Initializes the form
  ''' </summary>
  ''' <param name="e">Not used.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    ' The grid is initialised before it is bound. RebindMicrogridGrid reads mySite.Microgrids
    ' without checking for Nothing, so the form must have been created with a site.
    DefaultInitializeGrid(gridMicrogrids)

    RebindMicrogridGrid()

    LoadTabLayout()
    ' The editor is given the form's tool tip, so grid and editor tips share one control.
    ucEditMGCons.ResetToolTip(toolTip)
  End Sub

  ''' <summary>
  ''' Handles this form being closed
  ''' </summary>
  ''' <param name="e">Arguments</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
    MyBase.OnFormClosing(e)
    ' The layout is saved even if the base handler or a listener sets e.Cancel, so a cancelled
    ' close still writes the layout.
    Call SaveTabLayout()
  End Sub

  ''' <summary>
  ''' Prepares for the closing of the form by getting rid of handlers for the site's
  ''' members.
  ''' </summary>
  ''' <param name="e">The event arguments.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' The handler is detached before the grid is emptied, so clearing the rows cannot call
    ' SetConEditMicrogrid on a closed form.
    RemoveHandler gridMicrogrids.SelChange, AddressOf gridMicrogrids_SelChange
    ' The grid is rebound to the shared empty list so it no longer shows the site's microgrids
    ' after closing.
    RebindGrid(gridMicrogrids, EMPTY_MG_SRC, EMPTY_MG_SRC, AddressOf list_SortApplied(Of Model))
  End Sub

  ''' <summary>
  ''' Prepares for saving changes by saving the current tab layout in the configuration file.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub OnBeforeSaveChanges()
    MyBase.OnBeforeSaveChanges()
    SaveTabLayout()
  End Sub

  ''' <summary>
  ''' Loads the tab layout from the configuration file.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-19-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Sub LoadTabLayout()
    ' Any failure in reading or applying the saved layout is swallowed, so the form opens with its
    ' designer layout instead of failing to load.
    Try
      Dim cfg As CustomSavedData = Utilities.UIConfiguration
      If cfg Is Nothing Then Return
      ' Load and save must use the same configuration key. A layout saved under any other key is
      ' never read back.
      Dim layout As Object = cfg.ConfigurationEntry("frmMGListing:TabLayout")
      If layout Is Nothing Then Return

      C1Common.Command.UtilFuncs.ApplyDockingTabLayout(Me, layout.ToString)
    Catch
    End Try

  End Sub

  ''' <summary>
  ''' Saves the tab layout in the configuration file.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-19-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Sub SaveTabLayout()
    ' Unlike loading, saving has no Try block, so a failure here reaches OnFormClosing or
    ' OnBeforeSaveChanges.
    Dim cfg As CustomSavedData = Utilities.UIConfiguration
    If cfg Is Nothing Then Return

    cfg.ConfigurationEntry("frmMGListing:TabLayout") = C1Common.Command.UtilFuncs.ExtractDockingTabLayout(Me)
  End Sub

  ''' <summary>
  ''' Overrides the function to clear error indicators in the form so that they
  ''' clear all row errors.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()
    ucEditMGCons.ClearErrorIndicators()
    ClearRowErrors(gridMicrogrids)
  End Sub

  ''' <summary>
  ''' Overrides the function for adding site handlers so it adds handlers for microgrids
  ''' that belong to the site.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub AddSiteHandlers()
    MyBase.AddSiteHandlers()
    ' With no site there are no microgrids to subscribe to, and only the base handlers are added.
    If mySite Is Nothing Then Return
    For Each mg As Microgrid In mySite.Microgrids
      AddMicrogridHandlers(mg)
    Next
  End Sub

  ''' <summary>
  ''' Overrides the function for removing site handlers so it removes handlers for the 
  ''' microgrids that belong to the site.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overrides Sub RemoveSiteHandlers()
    MyBase.RemoveSiteHandlers()
    If mySite Is Nothing Then Return
    ' This walks the current list. Microgrids removed earlier already lost their handlers in
    ' mySite_RemovedMicrogrid, and added ones gained theirs in mySite_AddedMicrogrid. Together
    ' these keep one subscription per listed microgrid.
    For Each mg As Microgrid In mySite.Microgrids
      RemoveMicrogridHandlers(mg)
    Next
  End Sub

  ''' <summary>
  ''' Subscribes to events for the microgrid.
  ''' </summary>
  ''' <param name="mg">The <see cref="Microgrid"/> for which events are to be subscribed.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overridable Sub AddMicrogridHandlers(mg As Microgrid)
    ' A Nothing microgrid is ignored rather than passed on.
    If mg Is Nothing Then Return
    AddAllAffiliatedValueEvents(Of frmMGConstraints, Microgrid)(mg, Me)
  End Sub

  ''' <summary>
  ''' Unsubscribes to events for the microgrid.
  ''' </summary>
  ''' <param name="mg">The <see cref="Microgrid"/> for which events are to be subscribed.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Protected Overridable Sub RemoveMicrogridHandlers(mg As Microgrid)
    If mg Is Nothing Then Return
    RemoveAllAffiliatedValueEvents(Of frmMGConstraints, Microgrid)(mg, Me)
  End Sub

  ''' <summary>
  ''' Called when one or more microgrids have been selected
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-19-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub SetConEditMicrogrid()
    Dim mgs As IReadOnlyCollection(Of Microgrid) = gridMicrogrids.GetSelectedBoundRowItems(Of Microgrid)(False)
    ' Only a single selected row gives the editor a microgrid. No selection or several selected
    ' rows give Nothing, which also disables the editor.
    Dim mg As Microgrid = If(mgs.Count = 1, mgs.First, Nothing)
    ' The check compares references, so a selection change that stays on the same microgrid row
    ' does not reassign or re-enable the editor.
    If mg IsNot ucEditMGCons.Microgrid Then
      ucEditMGCons.Enabled = mg IsNot Nothing
      ucEditMGCons.Microgrid = mg
    End If
  End Sub

  ''' <summary>
  ''' Called when the grid's selection is being changed
  ''' </summary>
  ''' <param name="sender">Not used.</param>
  ''' <param name="e">Arguments.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-19-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub gridMicrogrids_SelChange(sender As Object, e As EventArgs) Handles gridMicrogrids.SelChange
    SetConEditMicrogrid()
  End Sub

  ''' <summary>
  ''' Rebinds the microgrid grid
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub RebindMicrogridGrid()
    RebindGrid(gridMicrogrids, mySite.Microgrids, EMPTY_MG_SRC, AddressOf list_SortApplied(Of Model))
  End Sub

  ''' <summary>
  ''' Updates those grids displaying site models when model positions change.
  ''' </summary>
  ''' <param name="sender">The site whose model positions are changing.</param>
  ''' <param name="args">Arguments identifying the old and new positions of the model.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub mySite_MovedModel(sender As SystemOfSystems,
                                args As MovedListItemWithUndoEventArgs(Of Model)) Handles mySite.MovedModel
    ' A model move is treated as a property change on every grid, so each grid refreshes its rows.
    entity_ChangedProp_ForAll(sender, args)
  End Sub

  ''' <summary>
  ''' Called when a model move is canceled.
  ''' </summary>
  ''' <param name="sender">The <see cref="SystemOfSystems"/> whose edit is being canceled.</param>
  ''' <param name="args">Arguments identifying the model that was being moved.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub mySite_MoveModelCanceled(sender As SystemOfSystems,
                                       args As MoveListItemCanceledEventArgs(Of Model)) Handles mySite.MoveModelCanceled
    ' A cancelled move is routed to the same path as a cancelled property change.
    entity_ChangePropCanceled(sender, args)
  End Sub

  ''' <summary>
  ''' Updates the indicators in a single data row that correspond with data errors.
  ''' </summary>
  ''' <param name="errLog">Optional.  The log that will contain any errors encountered in 
  ''' updating the error indicators.  Existing contents will be preserved. If this
  ''' parameter is omitted, a new <see cref="Log"/> object containing error details
  ''' will be created.</param>
  ''' <returns>errLog, if not Nothing, otherwise a new <see cref="Log"/> object containing 
  ''' error details, if any.</returns>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-04-22</CreationDate>
  ''' <ModificationHistory></ModificationHistory>
  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Merge is called on errLog right after this, so errLog must not be Nothing once this call
    ' returns. Each row is checked with the per-microgrid overload of Test.
    Return errLog.Merge(UpdateRowErrors(Of Microgrid)(gridMicrogrids, Function(e As Microgrid) MyDataTester.Test(e), True))
  End Function

  ''' <summary>
  ''' Handles the addition of an associated microgrid.
  ''' </summary>
  ''' <param name="Sender">The source of the event.</param>
  ''' <param name="args">Arguments identifying the model and a parent.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-04-23</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub mySite_AddedMicrogrid(sender As SystemOfSystems,
                                    args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.AddedModel
    ' Other model types added to the site are ignored here. They do not mark the form dirty or
    ' push an undo pack from this handler.
    Dim mg As Microgrid = TryCast(args.Item, Microgrid)

    If mg IsNot Nothing Then
      AddMicrogridHandlers(mg)
      NeedsChecks(False) = True
      UndoStack.Push(args.UndoPack)
      ' The selection is re-read after an add so the editor matches whatever row is now selected.
      SetConEditMicrogrid()
    End If
  End Sub

  ''' <summary>
  ''' Handles the removal of an associated microgrid.
  ''' </summary>
  ''' <param name="Sender">The source of the event.</param>
  ''' <param name="args">Arguments identifying the model and a parent.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-04-24</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Sub mySite_RemovedMicrogrid(sender As SystemOfSystems,
                                      args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.RemovedModel
    ' As with additions, only microgrids are handled. Other removed models leave Dirty and the
    ' undo stack untouched.
    Dim mg As Microgrid = TryCast(args.Item, Microgrid)

    If mg IsNot Nothing Then
      RemoveMicrogridHandlers(mg)
      NeedsChecks(False) = True
      UndoStack.Push(args.UndoPack)
    End If
  End Sub

  ''' <summary>
  ''' Handles needing to display a tool tip on the microgrid grid.
  ''' </summary>
  ''' <param name="sender">Not used.</param>
  ''' <param name="e">Arguments.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-23</CreationDate>
  ''' <ModificationHistory></ModificationHistory>
  Private Sub gridMicrogrids_MouseMove(sender As Object, e As MouseEventArgs) Handles gridMicrogrids.MouseMove
    C1Common.UtilFuncs.HandleAllToolTip(gridMicrogrids, MG_PROP_DESC, toolTip, 13, e)
  End Sub
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Fills the microgrid property descriptions.
  ''' </summary>
  ''' <remarks></remarks>
  Shared Sub New()
    ' The shared constructor runs once per type, before any instance reads MG_PROP_DESC, so all
    ' forms share one filled description map.
    AddEntityColumnDescriptions(MG_PROP_DESC, "microgrid")
  End Sub

  ''' <summary>
  ''' Instantiates the empty constructor 
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Public Sub New()
    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  ''' <summary>
  ''' Creates a new form for this type.
  ''' </summary>
  ''' <param name="s">The <see cref="Site"/> that this form manages.</param>
  ''' <param name="parent">The parent form.</param>
  ''' <param name="utils">Utilities used by the session.</param>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Public Sub New(s As Site, parent As Form, utils As SubformUtilities)
    MyBase.New(s, parent, utils)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

#Region "My DataTester"
  ''' <summary>
  ''' Class used to test the data in the form.
  ''' </summary>
  ''' <remarks></remarks>
  ''' <CreationDate>2020-01-09</CreationDate>
  ''' <ModificationHistory>
  ''' </ModificationHistory>
  Private Class MyDataTester
    Inherits DataTester

#Region "Fields"
    ''' <summary>
    ''' The site being tested.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <CreationDate>2019-09-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Private ReadOnly _site As Site
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Tests the entry for errors.
    ''' </summary>
    ''' <param name="entry">The entry to test.</param>
    ''' <param name="mgr">Not used.</param>
    ''' <returns>A <see cref="Log"/> containing the results of the test.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2020-02-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry,
                                        ByVal mgr As WizardTreeManager) As Log
      ' mgr is ignored. The site comes from construction.
      Return ErrorTest(entry, _site)
    End Function

    ''' <summary>
    ''' Tests the entry for errors.
    ''' </summary>
    ''' <param name="entry">The entry to test.</param>
    ''' <param name="s">The site to be checked.</param>
    ''' <returns>A <see cref="Log"/> containing the results of the test.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2020-01-09</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Shared Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
      ' Site constraints are logged first, then each microgrid's constraints in list order.
      ' TaskTest uses the opposite order.
      Dim log As New Log

      'Check system constraints.
      For i = 0 To s.Constraints.Count - 1
        Dim con As SOSConstraint = s.Constraints(i)
        Dim tempLog As Log = Test(con)
        ' i is the position within the list being walked. It restarts at 0 for every microgrid, so
        ' the navigation target is the constraint together with its own list index.
        Dim nav As New ObjectNavigation(con, i)
        ' Every entry is labelled "<unknown>" and points at the constraint via nav. Both site and
        ' microgrid constraints are labelled the same way.
        UpdateUserData(tempLog, entry, New Pair(Of String, BasicNavigation)("<unknown>", nav))
        log.Merge(tempLog)
      Next

      'MG constraints
      For Each mg As Microgrid In s.Microgrids
        For i = 0 To mg.Constraints.Count - 1
          Dim con As ModelConstraint = mg.Constraints(i)
          Dim tempLog As Log = Test(con)
          Dim nav As New ObjectNavigation(con, i)
          UpdateUserData(tempLog, entry, New Pair(Of String, BasicNavigation)("<unknown>", nav))
          log.Merge(tempLog)
        Next
      Next

      Return log
    End Function
#End Region

#Region "Types"
    ''' <summary>
    ''' Tests to make sure that the all mg constraints are usable.
    ''' </summary>
    ''' <param name="mg">The mg to test.</param>
    ''' <returns>A <see cref="log"/> containing the errors, if any.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2020-01-09</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Shared Function Test(mg As Microgrid) As Log
      Dim errLog As New Log

      ' One log is shared by all constraints of the microgrid. The return value of VerifyUsability
      ' is not used; results are collected through errLog. An empty constraint list returns an
      ' empty log.
      For Each con In mg.Constraints
        con.VerifyUsability(errLog)
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' Tests to make sure that the the constraint is usable.
    ''' </summary>
    ''' <param name="con">The constraint to test.</param>
    ''' <returns>A <see cref="log"/> containing the errors, if any.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2020-02-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Shared Function Test(con As Constraint) As Log
      ' Nothing is passed, and whatever VerifyUsability returns is handed back unchanged.
      Return con.VerifyUsability(Nothing)
    End Function
#End Region

#Region "IDataTaskTester"
    ''' <summary>
    ''' Tests the entry for tasks
    ''' </summary>
    ''' <param name="entry">The entry to test.</param>
    ''' <returns>A <see cref="Log"/> containing the results of the test.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2019-08-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
      ' The entry is checked for to-do notes on the site given at construction, not for errors.
      Return TaskTest(entry, _site)
    End Function

    ''' <summary>
    ''' Tests the entry for tasks
    ''' </summary>
    ''' <param name="s">The site to be checked.</param>
    ''' <param name="entry">The entry to test.</param>
    ''' <returns>A <see cref="Log"/> containing the results of the test.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2019-08-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal s As Site) As Log
      Dim log As New Log

      ' Microgrid constraints are logged before site constraints here, the reverse of ErrorTest.
      For Each mg As Microgrid In s.Microgrids
        For i = 0 To mg.Constraints.Count - 1
          Dim con As ModelConstraint = mg.Constraints(i)
          Dim tempLog As Log = TaskTest(con)
          Dim nav As New ObjectNavigation(con, i)
          UpdateUserData(tempLog, entry, New Pair(Of String, BasicNavigation)("<unknown>", nav))
          log.Merge(tempLog)
        Next
      Next

      For i = 0 To s.Constraints.Count - 1
        Dim con As SOSConstraint = s.Constraints(i)
        Dim tempLog As Log = TaskTest(con)
        Dim nav As New ObjectNavigation(con, i)
        UpdateUserData(tempLog, entry, New Pair(Of String, BasicNavigation)("<unknown>", nav))
        log.Merge(tempLog)
      Next

      Return log
    End Function

    ''' <summary>
    ''' Tests the constraint to see if it has any unresolved to-do notes.
    ''' </summary>
    ''' <param name="con">The constraint in question.</param>
    ''' <returns>A <see cref="Log"/> containing the data tasks.</returns>
    ''' <remarks></remarks>
    ''' <CreationDate>2019-08-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Shared Function TaskTest(ByVal con As Constraint) As Log
      ' Only unresolved to-do notes are reported here, not usability errors.
      Return con.CheckNotesForToDos()
    End Function
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Instantiates a new tester.
    ''' </summary>
    ''' <param name="s">The <see cref="Site"/> being tested.</param>
    ''' <remarks></remarks>
    ''' <CreationDate>2020-02-20</CreationDate>
    ''' <ModificationHistory>
    ''' </ModificationHistory>
    Public Sub New(ByVal s As Site)
      ' The site is fixed for the tester's lifetime.
      _site = s
    End Sub
#End Region
  End Class
#End Region
#End Region

End Class
