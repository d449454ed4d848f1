Imports DRANONO.SOSConstraint

Imports C1.Win.C1FlexGrid
Imports Common.Application
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

''' <summary>
''' Form used to show form to user to allow view, editing of collection of SOSConstraints
''' in a SystemOfSystems object.
''' </summary>
Public Class frmEditSOSConstraints
    Inherits TMOSOSForm

#Region " Class Implementation "

#Region " Namespace Specific "
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function
#End Region

    ''' <summary>
    ''' Gets the system of systems data tester to use to test the system of systems.
    ''' </summary>
    ''' <param name="sos">The system of systems to be tested.</param>
    ''' <returns>A system of systems data tester appropriate for the testing of the user input system of systems.</returns>
    ''' <remarks>Overriden by all forms editing system of systems.</remarks>
    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' This class enforces keeping the tested objects within this form
    ''' and establishes the methods for testing the conditions used for
    ''' this form.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        ''' <summary>
        ''' Creates a new MySOSDataTester for a system of systems.
        ''' </summary>
        ''' <param name="sos">The system of systems to test.</param>
        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

        ''' <summary>
        ''' Gets the test results for this tester.
        '''  </summary>
        ''' <param name="entry"> The WizardTreeEntry object whose Test results are being requested.  
        '''   If called with a null reference, test results for all WizardTreeEntry 
        '''   objects are returned.</param>
        ''' <param name="mgr">The WizardTreeManager object that called this 
        '''   method. </param>
        ''' <returns>Returns the Log object containing the testing results.</returns>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            ' The entry and manager are ignored, so every request tests the whole system of
            ' systems.
            Return Test(SystemOfSystems)
        End Function

        ''' <summary>
        ''' Returns the result of checking that the SystemOfSystems has constraints defined.
        ''' </summary>
        ''' <param name="sos">The system of systems to be tested.</param>
        Public Shared Function Test(sos As SystemOfSystems) As Log
            ' Checks the whole system of systems: that it has constraints, a cost constraint and a
            ' probability constraint, and then each constraint's usability. Everything goes into
            ' one log.
            Dim errLog As New Log()
            sos.CheckHasConstraints(errLog)
            sos.CheckHasCostConstraint(errLog)
            sos.CheckHasProbabilityConstraint(errLog)
            For Each con In sos.Constraints
                Test(con, errLog)
            Next
            Return errLog
        End Function

        ''' <summary>
        ''' Test that a constraint is ready for using in optimization.
        ''' </summary>
        Public Shared Function Test(con As SOSConstraint) As Log
            ' Used for single-row error indicators and "Show All Messages". With no log passed in,
            ' VerifyUsability supplies the log it returns.
            Return con.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Test that a constraint is ready for using in optimization.
        ''' </summary>
        Public Shared Function Test(con As SOSConstraint, errLog As Log) As Log
            Return con.VerifyUsability(errLog)
        End Function

    End Class

    Private Class ExtData
        Public rfList As IReadOnlyList(Of ResponseFunction)
        Public grid As C1FlexGrid
    End Class

    ''' <summary>
    ''' Error message manager for removing a constraint.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' Error message manager for adding a constraint.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Holds the string for combo items for EvalMode.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String

    ''' <summary>
    ''' Confirmation message when a constraint is removed.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveBadIdea As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, _
        "Confirm pre-defined constraint removal", "Are you sure you want to do this?", 250, True, False, "Confirm Removal")

    ''' <summary>
    ''' Descriptions of the grid columns, shown as tool tips.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Static constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' The keys must match the grid column names exactly, or no tool tip is found for that
        ' column.
        Dim _propDescs As New Dictionary(Of String, String)(8)
        _propDescs.Add("StringID", "The name of the constraint.")
        _propDescs.Add("IsSelected", "Whether or not this constraint is selected for inclusion in the system of systems.")
        _propDescs.Add("Units", "The units that describe the value of this constraint.")
        _propDescs.Add("ImprovementType", "The direction of improvement for the constraint.")
        _propDescs.Add("UseSingleValueResponse", "Whether or not to use the single value response in optimization.")
        _propDescs.Add("UsePeriodResponses", "Whether or not to use per-period responses in optimization.")
        _propDescs.Add("UseCumulativeResponses", "Whether or not to use cumulative responses in optimization.")
        _propDescs.Add("EvaluationMode", "The method by which this constraint will be evaluated.")
        _propDescs.Add("Notes", "Any user supplied notes associated with the constraint.")
        PROP_DESCS = _propDescs

        ' Builds the pipe-separated list the grid uses for combo items, one entry per
        ' EvaluationModeEnum name with a trailing "|". For example, two names A and B give "A|B|".
        For Each eval In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR = EVAL_MODE_COMBO_STR & eval.ToString & "|"
        Next
    End Sub

    ''' <summary>Used for when filtering is not used in the following grids.</summary>
    Private Shared ReadOnly EMPTY_CON_SRC As New UIDObservableKeyedBindingList(Of SOSConstraint)

#Region " GUI Data "

    ''' <summary>
    ''' Undo object used to keep track of sorting.
    ''' </summary>
    Private _scSortUndo As UndoableSort(Of SOSConstraint)

#End Region

    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(sos As SystemOfSystems, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Resizes the fixed columns and refreshes the edit buttons after the base update, then adds
    ''' the per-row errors of both grids to the log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPreDefCons)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridUserDefCons)

        ManageEditPreDefRespDataButton()
        ManageEditUserDefRespDataButton()

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ManageEditPreDefRespDataButton()
        ManageEditUserDefRespDataButton()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridPreDefCons, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridUserDefCons, True, False)
    End Sub

    ''' <summary>
    ''' Handles the loading of the form by setting the gridview and loading the combos.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'A call to DefaultInitializeGrid() is required in the OnLoad method of the parent form, after 
        '  the Assign method of the grid is called and before any of the grid properties are changed.
        DefaultInitializeGrid(gridPreDefCons, True, True)
        DefaultInitializeGrid(gridUserDefCons, True, True)

        'add edit note buttons to grid for Notes column
        AddHandler gridPreDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridUserDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        gridPreDefCons.Cols("Notes").Style = gridPreDefCons.Styles.Item("NotesStyle")
        gridUserDefCons.Cols("Notes").Style = gridUserDefCons.Styles.Item("NotesStyle")

        ' One add-menu item per constraint prototype. cmAddBtnItems_Opening disables those already
        ' present.
        For Each conProto In DRANONO.SystemOfSystems.ConstraintPrototypes
            Dim menuItem As New StringIDToolStripMenuItem(Of SystemOfSystems.ConstraintPrototype)(conProto)
            cmAddBtnItems.Items.Add(menuItem)
            AddHandler menuItem.Click, AddressOf conProtoMenuItem_Click
        Next conProto

        '---- build the enum data maps of improvement type and eval mode
        gridPreDefCons.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")
        ' Both grids share one data map for ImprovementType.
        gridUserDefCons.Cols("ImprovementType").DataMap = gridPreDefCons.Cols("ImprovementType").DataMap

        gridUserDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
        gridPreDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR


        '--- load the userdefined and predefined grids with constraints
        RebindPreDefConGrid()
        RebindUserDefConGrid()

        'adds the ability for grids to trim on paste
        RegisterGridForTrimOnPaste(gridPreDefCons)
        RegisterGridForTrimOnPaste(gridUserDefCons)

        ' Shows the committed count so the text box and _num2Add start out equal.
        txtNum2Add.Text = _num2Add.ToString

        ManageDeleteUserDefConsButton()
        ManageDeletePreDefConsButton()
        ManageEditUserDefRespDataButton()
        ManageEditPreDefRespDataButton()
    End Sub

    ''' <summary>
    ''' Handles the closing of the form by clearing the grids and removing everything.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The grids are rebound to the shared empty list when closing, so they no longer show the
        ' system's constraint lists.
        RebindGrid(gridPreDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, _
            Sub(s, evt) sosConsList_SortApplied(s, evt))

        RebindGrid(gridUserDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, _
            Sub(s, evt) sosConsList_SortApplied(s, evt))

        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Every constraint gets listeners when the system's listeners are attached. RemoveSOSListeners
    ''' must detach the same set.
    ''' </summary>
    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        If mySOS IsNot Nothing Then
            For Each con In mySOS.Constraints
                AddConstraintListeners(con)
            Next
        End If
    End Sub

    Protected Overrides Sub RemoveSOSListeners()

        MyBase.RemoveSOSListeners()

        If mySOS IsNot Nothing Then
            For Each con In mySOS.Constraints
                RemoveConstraintListeners(con)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Handles the button click on the row to edit the response data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridUserDefCons_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridUserDefCons.CellButtonClick
        If e.Col = gridUserDefCons.Cols("StringID").Index Then
            EditResponseData(GetUserDefCon(e.Row), mySOS.UserDefinedConstraints, Me.gridUserDefCons)
        End If
    End Sub

    ''' <summary>
    ''' Handles the button click on the row to edit the response data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridPreDefCons_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridPreDefCons.CellButtonClick
        If e.Col = gridPreDefCons.Cols("StringID").Index Then
            EditResponseData(GetPreDefCon(e.Row), mySOS.PreDefinedConstraints, Me.gridPreDefCons)
        End If
    End Sub

    ''' <summary>
    ''' Enables the canceling of the deleting of rows with a progress bar in the lower left displaying 
    ''' progress of the deleting.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>All grids that allow deleting of rows must use this.</remarks>
    Private Sub grid_BeforeDeleteRow(sender As Object, e As RowColEventArgs) _
            Handles gridPreDefCons.BeforeDeleteRow, gridUserDefCons.BeforeDeleteRow

        'updates the progress bar with each deleted row
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            'resets the progress bar
            ResetGeneralProgressBar(0, 0, 0, False, 0, "")
        End If
    End Sub

#Region " DragNDrop Grids "

    ''' <summary>
    ''' Used to hold if we are in drag mode... (drag mode will be enabled if the user pressed the Ctrl
    ''' key down while clicking on the grid).
    ''' </summary>              
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Handles the startup and closing of drag mode on the grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>The grid must allow dragging and also allow deleting rows.  Also enables the canceling of deleting
    ''' rows with a progress bar in the lower left displaying progress of the deleting.</remarks>
    Private Sub gridUserDefCons_KeyDown(sender As Object, e As KeyEventArgs) Handles gridUserDefCons.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        ElseIf e.KeyCode = Keys.Delete Then
            ' Sizes the progress for the rows about to be deleted before the grid starts firing
            ' BeforeDeleteRow.
            Dim delCount As Integer = SelectedRowCount(gridUserDefCons, False)
            _opProg.Reset(delCount, 0)
            ResetGeneralProgressBar(delCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Prepares the cancelable progress display for deleting constraints.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridPreDefCons_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPreDefCons.KeyDown
        If e.KeyCode = Keys.Delete Then
            Dim delCount As Integer = SelectedRowCount(gridPreDefCons, True)

            _opProg.Reset(delCount, 0)
            ResetGeneralProgressBar(delCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Handles the closing of drag mode on the grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Grid must allow dragging of rows.</remarks>
    Private Sub gridUserDefCons_KeyUp(sender As Object, e As KeyEventArgs) Handles gridUserDefCons.KeyUp
        If e.KeyCode = Keys.ControlKey Then ExitDragMode()

    End Sub

    ''' <summary>
    ''' Displays the tool tips for the grid under the mouse.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>The PROP_DESCS constant must be spelled the same way as the grids' properties</remarks>
    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPreDefCons.MouseMove, gridUserDefCons.MouseMove
        ' Shows the column descriptions from PROP_DESCS as tool tips for whichever grid the mouse
        ' is over.
        C1Common.UtilFuncs.HandleAllToolTip(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid), PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Enables or disables the delete user defined constraints button when selection on user defined constraints grid changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridUserDefCons_SelChange(sender As Object, e As System.EventArgs) Handles gridUserDefCons.SelChange
        ManageDeleteUserDefConsButton()
        ManageEditUserDefRespDataButton()
    End Sub

    ''' <summary>
    ''' Enables or disables the delete pre defined constraints button when selection on pre defined constraints grid changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridPreDefCons_SelChange(sender As Object, e As EventArgs) Handles gridPreDefCons.SelChange
        ManageDeletePreDefConsButton()
        ManageEditPreDefRespDataButton()
    End Sub

    ''' <summary>
    ''' Manages whether or not the delete con button should be enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ManageDeleteUserDefConsButton() As Boolean
        btnDelUserDefCons.Enabled = SelectedRowCount(gridUserDefCons, False) > 0
        Return btnDelUserDefCons.Enabled
    End Function

    ''' <summary>
    ''' Manages whether or not the delete pre defined constraint button should be enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ManageDeletePreDefConsButton() As Boolean
        btnDelPreDefCons.Enabled = SelectedRowCount(gridPreDefCons, False) > 0
        Return btnDelPreDefCons.Enabled
    End Function

    ''' <summary>
    ''' Manages whether or not the edit user defined constraint response data button should be enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ManageEditUserDefRespDataButton() As Boolean
        ' Editing response data needs exactly one selected row.
        btnEditUserDefRespData.Enabled = SelectedRowCount(gridUserDefCons, False) = 1

        Dim u As SOSConstraint = GetSelectedUserDefCon()

        ' Alignment and icon are reset first, so an icon from an earlier selection never stays
        ' behind.
        btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditUserDefRespData.Image = Nothing

        If u Is Nothing Then Return btnEditUserDefRespData.Enabled

        ' The error icon is shown only when real-time error checking is on, and only if the
        ' response data check logged something.
        If RealTimeErrorCheck Then
            Dim tmpErrLog As Log = u.CheckAllResponseData(Nothing)
            If tmpErrLog.IsEmpty = False Then
                btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleRight
                btnEditUserDefRespData.Image = tmpErrLog.IconImage(13, 13)
            End If
        End If

        Return btnEditUserDefRespData.Enabled
    End Function

    ''' <summary>
    ''' Manages whether or not the edit pre defined constraint response data button should be enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ManageEditPreDefRespDataButton() As Boolean
        ' Same rules as the user-defined edit button.
        btnEditPreDefRespData.Enabled = SelectedRowCount(gridPreDefCons, False) = 1

        Dim p As SOSConstraint = GetSelectedPreDefCon()

        btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditPreDefRespData.Image = Nothing

        If p Is Nothing Then Return btnEditPreDefRespData.Enabled

        If RealTimeErrorCheck Then
            Dim tmpErrLog As Log = p.CheckAllResponseData(Nothing)
            If tmpErrLog.IsEmpty = False Then
                btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleRight
                btnEditPreDefRespData.Image = tmpErrLog.IconImage(13, 13)
            End If
        End If

        Return btnEditPreDefRespData.Enabled
    End Function

    Private Sub EnterDragMode()
        _inDragMode = True
        ' The hand cursor shows that a mouse press will now start a drag instead of a selection.
        gridUserDefCons.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridUserDefCons.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' This method copies a dropped constraint into the system of systems.
    ''' </summary>
    Private Sub DropConstraint(dropped As SOSConstraint, ByVal effect As DragDropEffects)
        ' A copy is cloned into this system of systems, its references are resolved, and it gets a
        ' name that does not clash with the existing constraints. Any other effect adds the same
        ' instance as it is.
        If effect = DragDropEffects.Copy Then
            dropped = CType(dropped.Clone(mySOS, False), SOSConstraint)
            dropped.ResolveAllReferences()
            ' dropped given new name
            dropped.StringID = GenerateTempName(dropped.StringID, 1, mySOS.Constraints, True, False)
        End If

        mySOS.Constraints.Add(dropped)
    End Sub

    ''' <summary>
    ''' This method handles dropping of a single constraint.
    ''' </summary>
    Private Sub DropSingleCon(e As DragEventArgs)
        Dim typ As Type = GetType(SOSConstraint)
        DropConstraint(CType(e.Data.GetData(typ), SOSConstraint), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' This method handles dropping of multiple constraints.
    ''' </summary>
    Private Sub DropMultipleCons(e As DragEventArgs)
        Dim selCons = CType(e.Data.GetData(GetType(LinkedList(Of SOSConstraint))), LinkedList(Of SOSConstraint))
        For Each d In selCons
            DropConstraint(d, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Handles the dropping of a user defined constraint from a another user defined constraint grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridUserDefCons_DragDrop(sender As Object, e As DragEventArgs) Handles gridUserDefCons.DragDrop
        Dim typ As Type = GetType(LinkedList(Of SOSConstraint))

        Dim conType As Type = GetType(SOSConstraint)

        ' A single constraint is checked before a list, because drag data is tested in that order.
        If e.Data.GetDataPresent(conType) Then
            'Calls method that handles dropping of a single constraint.
            DropSingleCon(e)
        ElseIf e.Data.GetDataPresent(typ) Then
            'Calls method that handles dropping of multiple constraints.
            DropMultipleCons(e)
        End If
        ExitDragMode()
    End Sub

    ''' <summary>
    ''' Enables or disables the dropping of a user defined constraint.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridUserDefCons_DragOver(sender As Object, e As DragEventArgs) Handles gridUserDefCons.DragOver
        Dim listType As Type = GetType(LinkedList(Of SOSConstraint))
        Dim conType As Type = GetType(SOSConstraint)

        ' Only constraint data is accepted, and it is always accepted as a copy.
        If e.Data.GetDataPresent(listType) _
        OrElse e.Data.GetDataPresent(conType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

    ''' <summary>
    ''' Handles the dragging of a user defined constraint from this grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridUserDefCons_MouseDown(sender As Object, e As MouseEventArgs) Handles gridUserDefCons.MouseDown
        ' A drag starts only while Ctrl is held (see gridUserDefCons_KeyDown). Without it the
        ' mouse does ordinary selection.
        If _inDragMode Then
            gridUserDefCons.DoDragDrop(GetSelectedBoundRowItems(Of SOSConstraint)(gridUserDefCons, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#Region " Sorting "

    ''' <summary>
    ''' Handles when sorting has begun.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grid_BeforeSort(sender As Object, e As SortColEventArgs) _
            Handles gridUserDefCons.BeforeSort, gridPreDefCons.BeforeSort
        ' The undo record is created before the sort, while the list still has its old order.
        ' grid_AfterSort completes it, so the two handlers must stay paired on the same grid.
        Dim theGrid As C1FlexGrid = CType(sender, C1FlexGrid)
        Dim cons As ISortable(Of SOSConstraint) = TryCast(theGrid.DataSource, ISortable(Of SOSConstraint))
        ' When the data source is not sortable, no undo is recorded for the sort.
        If cons IsNot Nothing Then _scSortUndo = New UndoableSort(Of SOSConstraint)(cons, "Sort system of systems constraint list by """ & theGrid.Cols(e.Col).Caption & """")
    End Sub


    ''' <summary>
    ''' This is triggered when sorting actually happens.
    ''' </summary>
    Private Sub grid_AfterSort(sender As Object, e As SortColEventArgs) _
            Handles gridUserDefCons.AfterSort, gridPreDefCons.AfterSort
        Dim theGrid As C1FlexGrid = CType(sender, C1FlexGrid)
        Dim cons As ISortable(Of SOSConstraint) = TryCast(theGrid.DataSource, ISortable(Of SOSConstraint))
        If cons IsNot Nothing Then
            ' The comparer in use after sorting becomes the redo state, and only then is the
            ' record pushed.
            _scSortUndo.NewComparer = cons.Comparer
            UndoStack.Push(_scSortUndo)
        End If

    End Sub

    ''' <summary>
    ''' Handles event raised when sorting has been applied by an IUndoable object.
    ''' </summary>
    ''' <param name="who">The ISortable object to which sorting has been applied.</param>
    ''' <param name="args">An EventArgs object that contains the event data.</param>
    Private Sub sosConsList_SortApplied(ByVal who As ISortable(Of SOSConstraint), ByVal args As EventArgs)
        ' A sort replayed by undo or redo changes row order, so the form state is refreshed
        ' without pushing a new undo record.
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' After this call errLog is used as a log that can be merged into.
        ValidateLog(errLog)

        errLog.Merge(UpdateRowErrors(gridPreDefCons, Function(e As SOSConstraint) MySOSDataTester.Test(e), True, False))
        errLog.Merge(UpdateRowErrors(gridUserDefCons, Function(e As SOSConstraint) MySOSDataTester.Test(e), True, False))

        Return errLog
    End Function

    Private Sub AddConstraintListeners(con As SOSConstraint)

        If con Is Nothing Then Return

        ' The property names listed here must match those in RemoveConstraintListeners, or
        ' detaching will leave handlers behind.
        AddAllValueChangeEvents(con, "StringID", "Notes", "Units", "ImprovementType", _
            "EvaluationMode", "IsSelected", "UseSingleValueResponse", _
            "UsePeriodResponses", "UseCumulativeResponses")

    End Sub

    Private Sub RemoveConstraintListeners(con As SOSConstraint)

        If con Is Nothing Then Return

        RemoveAllValueChangeEvents(con, "StringID", "Notes", "Units", "ImprovementType", _
            "EvaluationMode", "IsSelected", "UseSingleValueResponse", _
            "UsePeriodResponses", "UseCumulativeResponses")

    End Sub

    Private Function GetPreDefConGridDataSource() As IList(Of SOSConstraint)
        Return CType(gridPreDefCons.DataSource, IList(Of SOSConstraint))
    End Function

    Private Function GetUserDefConGridDataSource() As IList(Of SOSConstraint)
        Return CType(gridUserDefCons.DataSource, IList(Of SOSConstraint))
    End Function

    Private Function GetSelectedPreDefCon() As SOSConstraint
        ' Nothing unless exactly one row is selected, so callers can check for Nothing instead of
        ' counting.
        If SelectedRowCount(gridPreDefCons, False) <> 1 Then Return Nothing
        Return GetPreDefCon(Me.gridPreDefCons.Row)
    End Function

    Private Function GetPreDefCon(row As Integer) As SOSConstraint
        ' Assumes the row is a data row bound to a constraint.
        Return CType(gridPreDefCons.Rows(row).DataSource, SOSConstraint)
    End Function

    Private Function GetSelectedUserDefCon() As SOSConstraint
        If SelectedRowCount(gridUserDefCons, False) <> 1 Then Return Nothing
        Return GetUserDefCon(Me.gridUserDefCons.Row)
    End Function

    Private Function GetUserDefCon(row As Integer) As SOSConstraint
        Return CType(gridUserDefCons.Rows(row).DataSource, SOSConstraint)
    End Function

    ''' <summary>
    ''' Handles when the user wants to add to user defined constraints.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddNewUserDef_Click(sender As Object, e As EventArgs) Handles btnAddNewUserDef.Click
        ' Adds _num2Add new constraints (1 to 5000, as set by txtNum2Add_Validating) with the
        ' default settings shown, giving progress as it goes.
        Dim udcs As IKeyedCollectionWithUndo(Of Guid, SOSConstraint) = mySOS.Constraints
        Dim baseName As String = "Constraint"

        ' The form is disabled for the batch so no other edits happen between the adds.
        SetEnabled(False)
        ' A non-zero total here lets the added handlers tell a batch from a single add.
        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

        ' Grid redraws are held back until every constraint has been added.
        gridUserDefCons.BeginUpdate()
        Dim name As String
        For i As Integer = 1 To _num2Add
            _opProg.Current += 1
            ' Each name is generated against the collection that already holds the earlier
            ' additions of this batch.
            name = GenerateTempName(baseName, 1, udcs, False, False)
            udcs.Add(New SOSConstraint(mySOS, name, "", ImprovementType.Minimize, True, True, False, ResponseFunction.EvaluationModeEnum.Internal))
            ' The next name is generated from the one just made rather than from "Constraint".
            baseName = name
            sspbProgress.Value = i

        Next i
        gridUserDefCons.EndUpdate()
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        SetEnabled(True)

        ' Resetting to zero ends the batch, so later single adds move the grid cursor again.
        _opProg.Reset(0, 0)
        gridUserDefCons.Focus()
    End Sub

    Private _num2Add As Integer = 1
    ''' <summary>
    ''' Handles the mouse up event of the add a new pre defined constraint button; which pops up the context menu.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddNewPreDef_MouseUp(sender As Object, e As MouseEventArgs) Handles btnAddNewPreDef.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            cmAddBtnItems.Show(btnAddNewPreDef, 0, btnAddNewPreDef.Height)
        End If
    End Sub

#Region " SystemOfSystems Events "

    ''' <summary>
    ''' Handles event that indicates when a constraint has been added.
    ''' </summary>
    ''' <param name="who">The system of systems to whom the constraint is added.</param>
    ''' <param name="args">The constraint added as ModifiedListWithUndoEventArgs.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_AddedConstraint(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.AddedConstraint
        ' Attaches listeners to the new constraint and pushes the add onto the undo stack so it
        ' can be undone.
        AddConstraintListeners(args.Item)
        Me.NeedsChecks(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Handles event that indicates when the system of systems has a predefined constraint added.
    ''' </summary>
    ''' <param name="who">The system of systems to whom the predefined constraint is added.</param>
    ''' <param name="args">The event arguments which include the added item and its index.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_AddedPredefinedConstraint(who As SystemOfSystems, args As ModifiedListEventArgs(Of SOSConstraint)) Handles mySOS.AddedPreDefinedConstraint
        ' While a batch add is in progress, the grid cursor is not moved for each added item. The
        ' list index becomes a grid row by adding the fixed rows, for example index 0 with one
        ' fixed row gives row 1.
        If _opProg.IsDone Then
            gridPreDefCons.Row = args.Index + gridPreDefCons.Rows.Fixed
            gridPreDefCons.Col = gridPreDefCons.Cols("Units").Index
        End If
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Handles event that indicates when the system of systems has a user defined constraint added.
    ''' </summary>
    ''' <param name="who">The system of systems to whom the user defined constraint is added.</param>
    ''' <param name="args">The event arguments which include the added item and its index.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_AddedUserDefinedConstraint(who As SystemOfSystems, args As ModifiedListEventArgs(Of SOSConstraint)) Handles mySOS.AddedUserDefinedConstraint
        ' Same rule as for pre-defined constraints, except the cursor lands on the name column so
        ' a new constraint can be renamed at once.
        If _opProg.IsDone Then
            gridUserDefCons.Row = args.Index + gridUserDefCons.Rows.Fixed
            gridUserDefCons.Col = gridUserDefCons.Cols("StringID").Index
        End If
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Handles event that indicates when addition of a constraint to a system of systems is canceled.
    ''' </summary>
    ''' <param name="who">The system of systems.</param>
    ''' <param name="args">The canceled arguments which include an item and index.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_AddConstraintCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySOS.AddConstraintCanceled
        ' Explains why an addition was refused, for example one canceled by a listener on the
        ' system of systems.
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

#Region " Resetting Grids "

    ''' <summary>
    ''' Resets the pre defined constraints grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebindPreDefConGrid()
        RebindGrid(gridPreDefCons, mySOS.PreDefinedConstraints, EMPTY_CON_SRC, _
            Sub(s, evt) sosConsList_SortApplied(s, evt))
    End Sub

    ''' <summary>
    ''' Resets the user defined constraints grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebindUserDefConGrid()
        RebindGrid(gridUserDefCons, mySOS.UserDefinedConstraints, EMPTY_CON_SRC, _
            Sub(s, evt) sosConsList_SortApplied(s, evt))
    End Sub
#End Region

    Private _editForm As frmEditDiscreteResponseData

    ''' <summary>
    ''' Handles event that indicates when a constraint is about to be removed.
    ''' </summary>
    ''' <param name="who">The system of systems from which the constraint is removed.</param>
    ''' <param name="args">The constraint being removed as ModifyingListEventArgs.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_RemovingConstraint(who As SystemOfSystems, args As ModifyingListEventArgs(Of SOSConstraint)) Handles mySOS.RemovingConstraint
        ' Only the cost and probability constraints trigger a prompt. Any other constraint exits
        ' before Show, so it is removed without asking. When WillShow is False, no prompt appears
        ' and the removal goes ahead.
        If MMRemoveBadIdea.WillShow Then
            If args.Item Is mySOS.CostConstraint Then
                MMRemoveBadIdea.Log = New Log(LogCategories.Warning, _
                    "Removing the cost constraint of the system of systems is generally a bad idea.  Doing " & _
                    "so will result in no consideration of cost at the system of systems level in an " & _
                    "optimization run.")
            ElseIf args.Item Is mySOS.ProbabilityConstraint Then
                MMRemoveBadIdea.Log = New Log(LogCategories.Warning, _
                    "Removing the total probability constraint of the system of systems is generally a bad " & _
                    "idea.  Doing so will result in no consideration of suboption probability at the system " & _
                    "of systems level in an optimization run.")
            Else
                Exit Sub
            End If
            MMRemoveBadIdea.Show()

            If MMRemoveBadIdea.LastResponse = GraphicalMessageManager.OperationResult.No Then
                args.CancelWithReason("User canceled", LogCategories.Information)
                ' Tells mySOS_RemoveConstraintCanceled that this cancel came from the user's own
                ' answer.
                _iUserCanceled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles event that indicates when a constraint has been removed.
    ''' </summary>
    ''' <param name="who">The system of systems from which the constraint is removed.</param>
    ''' <param name="args">The constraint removed as ModifiedListWithUndoEventArgs.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_RemovedConstraint(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.RemovedConstraint
        ' If the response data dialog is open on the constraint being removed, it is dismissed so
        ' the dialog does not go on editing a constraint that is no longer in the system of
        ' systems.
        If _editForm IsNot Nothing AndAlso _editForm.ResponseFunction Is args.Item Then _
            _editForm.Dismiss(DialogResult.Cancel)
        ' Listeners are detached here because AddSOSListeners attached them to every constraint.
        ' An undo that re-adds the constraint goes through mySOS_AddedConstraint, which attaches
        ' them again.
        RemoveConstraintListeners(args.Item)
        Me.NeedsChecks(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private _iUserCanceled As Boolean = False

    ''' <summary>
    ''' Handles event that indicates when an attempt to remove the constraint from a system of systems has been canceled.
    ''' </summary>
    ''' <param name="who">The system of systems.</param>
    ''' <param name="args">Event args that give the details on the removal canceled action.</param>
    ''' <remarks></remarks>
    Private Sub mySOS_RemoveConstraintCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySOS.RemoveConstraintCanceled
        Dim noShow As Boolean = True
        If _iUserCanceled Then
            Dim cancelLog As Log = args.Log
            ' The confirmation prompt cancels with the reason text "User canceled". When the user
            ' said No and that is the only logged reason, the failure box is skipped so the user
            ' is not told about their own choice. This literal must stay identical to the one
            ' passed to CancelWithReason in mySOS_RemovingConstraint.
            If cancelLog.Count = 1 Then noShow = (cancelLog.First().Message <> "User canceled")
            ' The flag is cleared on every canceled removal, so it never carries over to a later
            ' removal that failed for another reason.
            _iUserCanceled = False
        End If

        If noShow Then DisplayCancellationReasons(args, MMRemoveFailed, True)
        ' The grid may already have dropped the rows the user deleted. Rebinding both grids puts
        ' them back in step with the constraint lists, which still hold the constraints.
        RebindPreDefConGrid()
        RebindUserDefConGrid()

        UpdateRowErrors(gridPreDefCons, Function(e As SOSConstraint) MySOSDataTester.Test(e), True, False)
        UpdateRowErrors(gridUserDefCons, Function(e As SOSConstraint) MySOSDataTester.Test(e), True, False)
    End Sub

    ''' <summary>
    ''' Handles the situation when an error occurrs within the grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grid_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridPreDefCons.GridError, gridUserDefCons.GridError
        ' Grid edit errors are reported with the shared property-change-canceled message box.
        DisplayGridErrorReasons(DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid), e, frmBase.MMPropChangeCanceled)

    End Sub

#End Region

    Private Sub conProtoMenuItem_Click(sender As Object, e As EventArgs)

        Dim selPreDefConProto As StringIDToolStripMenuItem(Of SystemOfSystems.ConstraintPrototype) = _
            CType(sender, StringIDToolStripMenuItem(Of SystemOfSystems.ConstraintPrototype))

        ' The prototype builds the constraint for this system of systems. The cursor then moves to
        ' Units, the first column to fill in.
        mySOS.PreDefinedConstraints.Add(selPreDefConProto.Item.CreateImpl(mySOS))
        gridPreDefCons.Col = gridPreDefCons.Cols("Units").Index
        gridPreDefCons.Focus()
    End Sub

    Private Sub cmAddBtnItems_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        ' A prototype is disabled when a pre-defined constraint with the same name as its menu
        ' text already exists, so each pre-defined constraint can be added only once.
        For Each itm As ToolStripMenuItem In cmAddBtnItems.Items
            itm.Enabled = True
            Dim str As String = itm.Text
            For Each con In mySOS.PreDefinedConstraints

                If con.StringID = str Then
                    itm.Enabled = False
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Handles Click on the Edit Response Data button.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemEditPreDefRespData_Click(sender As Object, e As EventArgs) Handles cmsItemEditPreDefRespData.Click, btnEditPreDefRespData.Click
        Dim p As SOSConstraint = GetSelectedPreDefCon()
        If p IsNot Nothing Then EditResponseData(p, mySOS.PreDefinedConstraints, Me.gridPreDefCons)
    End Sub

    ''' <summary>
    ''' Handles click of the Edit User Defined Response Data button.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemEditUserDefRespData_Click(sender As Object, e As EventArgs) Handles cmsItemEditUserDefRespData.Click, btnEditUserDefRespData.Click
        Dim u As SOSConstraint = GetSelectedUserDefCon()
        If u IsNot Nothing Then EditResponseData(u, mySOS.UserDefinedConstraints, Me.gridUserDefCons)
    End Sub

    Private Sub cmsItemPreDefDelete_Click(sender As Object, e As EventArgs) Handles cmsItemPreDefDelete.Click, btnDelPreDefCons.Click
        ' Both delete commands remove from mySOS.Constraints, so a removal raises the same
        ' Removing, Removed and RemoveConstraintCanceled events whichever grid it starts in.
        DeleteSelectedItems(gridPreDefCons, mySOS.Constraints, False)
    End Sub


    Private Sub cmsItemUserDefDelete_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefDelete.Click, btnDelUserDefCons.Click
        DeleteSelectedItems(gridUserDefCons, mySOS.Constraints, False)
    End Sub

    Private Sub cmsPreDefCons_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPreDefCons.Opening
        Dim selCount As Integer = SelectedRowCount(gridPreDefCons, False)

        cmsItemPreDefDelete.Enabled = selCount > 0
        cmsItemEditPreDefRespData.Enabled = selCount = 1

        cmsItemPreConCopyWithHead.Enabled = gridPreDefCons.Rows.Count > gridPreDefCons.Rows.Fixed
        cmsItemPreConCopyWithoutHead.Enabled = gridPreDefCons.Rows.Count > gridPreDefCons.Rows.Fixed

        cmsItemPreDefDelete.Text = "Delete Constraint"
        ' The label becomes plural with a count when the selection is not exactly one. For example
        ' 3 selected gives "Delete Constraints (3)".
        If selCount <> 1 Then cmsItemPreDefDelete.Text &= "s (" & selCount & ")"

        Dim con As SOSConstraint = GetSelectedPreDefCon()

        Dim btn As ToolStripMenuItem = cmsItemPreDefShowAllMsgs
        ' Enabled only when exactly one constraint is selected and its test reports at least one
        ' message.
        btn.Enabled = con IsNot Nothing AndAlso Not MySOSDataTester.Test(con).IsEmpty
        btn.Text = "Show All"
        If con IsNot Nothing Then _
            btn.Text &= " """ & con.StringID & """"

        btn.Text &= " Messages"
    End Sub

    ''' <summary>
    ''' Handles when a context menu is opened and then enables, disables, and renames each option in connection to rows selected.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsUserDefCons_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsUserDefCons.Opening
        Dim selCount As Integer = SelectedRowCount(gridUserDefCons, False)

        cmsItemEditUserDefRespData.Enabled = selCount = 1

        cmsItemUserDefDelete.Enabled = selCount > 0
        cmsItemUserDefCopy.Enabled = selCount > 0
        cmsItemUserDefCopyClip.Enabled = selCount > 0

        cmsItemUserConCopyWithHead.Enabled = gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed
        cmsItemUserConCopyWithoutHead.Enabled = gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed

        ' "Archive" is the clipboard format name shared with cmsItemUserDefCopyClip_Click. Paste
        ' stays disabled when nothing of that format is there.
        Dim clipCount As Integer = UtilFuncs.ClipboardCount(Of SOSConstraint)("Archive", True)
        cmsItemUserDefPasteClip.Enabled = clipCount > 0

        cmsItemUserDefDelete.Text = "Delete Constraint"
        If selCount <> 1 Then cmsItemUserDefDelete.Text &= "s (" & selCount & ")"

        cmsItemUserDefCopy.Text = "Copy Constraint"
        If selCount <> 1 Then cmsItemUserDefCopy.Text &= "s (" & selCount & ")"

        cmsItemUserDefCopyClip.Text = "Copy Constraint"
        If selCount <> 1 Then cmsItemUserDefCopyClip.Text &= "s (" & selCount & ")"
        cmsItemUserDefCopyClip.Text &= " to Clipboard"

        cmsItemUserDefPasteClip.Text = "Paste Constraint"
        If clipCount <> 1 Then cmsItemUserDefPasteClip.Text &= "s (" & clipCount & ")"
        cmsItemUserDefPasteClip.Text &= " from Clipboard"

        gridUserDefCons.Focus()

        cmsItemAddUserDefCons.Text = "Add Constraint"
        ' The add label reflects the count committed in txtNum2Add. For example 5 gives "Add
        ' Constraints (5)".
        If _num2Add <> 1 Then cmsItemAddUserDefCons.Text &= "s (" & _num2Add & ")"

        Dim con As SOSConstraint = GetSelectedUserDefCon()

        With cmsItemUserDefShowAllMsgs
            .Enabled = con IsNot Nothing AndAlso Not MySOSDataTester.Test(con).IsEmpty
            .Text = "Show All"
            If con IsNot Nothing Then _
                .Text &= " """ & con.StringID & """"

            .Text &= " Messages"
        End With

    End Sub

#Region " Copy Constraint "

    ''' <summary>
    ''' Handles key press events on numCopies
    ''' </summary>
    ''' <param name="sender">Event sender</param>
    ''' <param name="e">Event arguments.  Looks for Enter and Esc keys.  Any other keys are passed
    ''' to the normal key press handlers on the text box.</param>
    ''' <remarks>Enter key will attempt to commit the number of copies.  Esc key will reset the number of 
    ''' constraints to the last committed value.</remarks>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        ' Enter commits through the same validation as losing focus and then runs the add at once.
        ' Handled stops the key from also reaching the text box.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim cancel As New System.ComponentModel.CancelEventArgs
            txtNum2Add_Validating(sender, cancel)
            If Not cancel.Cancel Then btnAddNewUserDef_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            ' Escape puts back the last committed count and throws away the typed text.
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub

    ''' <summary>
    ''' Handles focus loss on numCopies.  Attempts to commit the number of copies to be made
    ''' when a constraint is copied.  If the value fails validation, the focus remains on numCopies
    ''' </summary>
    ''' <param name="sender">Event sender</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks>Calls DisplayAddCountFieldErrorReasons to display any validation failure</remarks>
    Private Sub txtNum2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        ' Accepts only whole numbers from 1 to 5000. For example "0", "5001" or "abc" cancel the
        ' change and report it, and _num2Add keeps its last committed value.
        Dim value As Integer = Nothing
        Dim gotInt As Boolean = Integer.TryParse(txtNum2Add.Text, value)
        e.Cancel = Not gotInt OrElse value < 1 OrElse value > 5000
        If Not e.Cancel Then
            _num2Add = value
        Else
            ' 5000 is passed on so the error message can state the upper limit.
            DisplayAddCountFieldErrorReasons(value, gotInt, 5000, frmBase.MMPropChangeCanceled)
        End If
    End Sub

#End Region


    Private ReadOnly _extDat As New ExtData
    Private _editCon As SOSConstraint
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

    ''' <summary>
    ''' The dialog can step to another constraint while it is open. The constraint being edited
    ''' always has its listeners detached, so the old one gets its listeners back and the new one
    ''' loses them.
    ''' </summary>
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(sender As Object, args As ModifiedValueEventArgs(Of ResponseFunction))
        If _extDat Is Nothing Then Exit Sub

        ' _editCon tracks whichever constraint currently lacks listeners, so EditResponseData
        ' restores the right one when the dialog closes.
        _editCon = CType(args.NewValue, SOSConstraint)

        AddConstraintListeners(CType(args.OldValue, SOSConstraint))
        RemoveConstraintListeners(_editCon)

        With _extDat
            Dim idx As Integer = .rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
            ' Keeps the grid row in step with the dialog. Example: list index 2 with one fixed row
            ' selects grid row 3. An index of -1 (not in the list) clears the row.
            .grid.Row = If(idx = -1, -1, idx + .grid.Rows.Fixed)
        End With
    End Sub

    ''' <summary>
    ''' Opens the modal response data editor on one constraint. others is the list the dialog can
    ''' step through, and otherGrid is the grid whose row follows it. A Nothing constraint does
    ''' nothing.
    ''' </summary>
    Private Sub EditResponseData(ofCon As SOSConstraint, others As IReadOnlyList(Of SOSConstraint), otherGrid As C1FlexGrid)
        If ofCon Is Nothing Then Exit Sub

        ' Listeners stay detached while the dialog edits the constraint. They are restored after
        ' ShowDialog returns, on whichever constraint the dialog ended on.
        RemoveConstraintListeners(ofCon)
        _editCon = ofCon

        Dim rfList As New ListBaseView(Of SOSConstraint, ResponseFunction)(others)
        _extDat.rfList = rfList
        _extDat.grid = otherGrid

        Using respFuncFrm As New frmEditDiscreteResponseData(ofCon, MyUtilities, rfList)
            AddHandler respFuncFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
            ' Set only while the dialog is shown, so mySOS_RemovedConstraint can dismiss it.
            _editForm = respFuncFrm
            respFuncFrm.ShowDialog()
            _editForm = Nothing
            ' The handler is removed before the form is disposed, so the form does not keep a
            ' reference to this window.
            RemoveHandler respFuncFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
        End Using

        ' _editCon may differ from ofCon if the user stepped to another constraint in the dialog.
        AddConstraintListeners(_editCon)
        _editCon = Nothing

        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub cmsItemCopyCon_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefCopy.Click
        ' Duplicates go through DropConstraint, so each copy is cloned and given a fresh name.
        TMOForm.DuplicateItems(Of SOSConstraint)(gridUserDefCons, Sub(d, evt) DropConstraint(d, evt))
    End Sub

    Private Sub cmsItemUserConCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemUserConCopyWithHead.Click
        CopyGridData(gridUserDefCons, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemUserConCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemUserConCopyWithoutHead.Click
        CopyGridData(gridUserDefCons, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemPreConCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPreConCopyWithHead.Click
        CopyGridData(gridPreDefCons, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPreConCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPreConCopyWithoutHead.Click
        CopyGridData(gridPreDefCons, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemUserDefShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefShowAllMsgs.Click
        Dim con As SOSConstraint = GetSelectedUserDefCon()
        If con Is Nothing Then Exit Sub

        TMOForm.MMShowAllMessages.HeaderText = _
            "The following are all reported messages of " & con.GetTypeAndIDString()

        ' The messages shown are the same per-constraint test results used to enable this item.
        TMOForm.MMShowAllMessages.Show(MySOSDataTester.Test(con))

    End Sub

    Private Sub cmsItemPreDefShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPreDefShowAllMsgs.Click
        Dim con As SOSConstraint = GetSelectedPreDefCon()
        If con Is Nothing Then Exit Sub

        TMOForm.MMShowAllMessages.HeaderText = _
            "The following are all reported messages of " & con.GetTypeAndIDString()

        TMOForm.MMShowAllMessages.Show(MySOSDataTester.Test(con))

    End Sub

    Private Sub cmsItemUserDefCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefCopyClip.Click
        ' Writes the selected rows under the same "Archive" format that the paste item reads.
        UtilFuncs.CopyItemsToClipboard(Of SOSConstraint)(GetSelectedBoundRowItems(Of SOSConstraint)(Me.gridUserDefCons, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemUserDefPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefPasteClip.Click
        Dim pasteErr As New Log
        ' Pasted constraints go into the system's constraint collection. All paste problems are
        ' collected in one log and shown together.
        UtilFuncs.PasteItemsFromClipboard(Of SOSConstraint)(mySOS.Constraints, pasteErr, True, mySOS)
        If Not pasteErr.IsEmpty Then TMOForm.MMPasteErrors.Show(pasteErr)
    End Sub

#End Region

End Class
