' Lets the user choose which models an echelon owns and how many of each, in a flex grid bound to
' the system of systems' model list. The Assigned, Available and Committed cells are unbound and
' are computed on request from the echelon and mySOS. Ticking the StringID check box adds or
' removes ownership, and only owned models can have their Assigned cell edited. Change events from
' the echelon and the system of systems refresh the affected rows, set NeedsChecks and push undo
' packs. Sorting a computed column uses a delegate-based comparer and is recorded as an undoable
' sort, and row validation runs through MyEchelonDataTester.
Imports C1.Win.C1FlexGrid
Imports Common.AppGlobals
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Controls.DataTypes
Imports Common.Controls.ErrorProvider.UtilFuncs
Imports Common.Databinding
Imports Common.Application.GlobalsCore
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Events


Public Class frmEditEchelonModels
    Inherits TMOEchelonForm

    ''' <summary>
    ''' Tooltip text for each grid column, keyed by column name; gridModels_MouseMove passes it to
    ''' HandleAllToolTip, so the keys must match the grid's column names.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Shared Sub New()
        ' The capacity of 4 matches the four entries added below.
        Dim d As New Common.Collections.Dictionary(Of String, String)(4)
        ' Fill dictionary
        d.Add("StringID", "The name of the model.")
        d.Add("Committed", "The total number of this model committed to all echelons of the system of systems.")
        d.Add("Available", "The number of this model that are yet unassigned.")
        d.Add("Assigned", "The current number of this model assigned to this echelon.")

        ' Assign to PROP_DESCS
        PROP_DESCS = d
    End Sub
    ''' <summary>
    ''' An empty list that is bound whenever the grid has to be cleared, namely when the echelon is
    ''' replaced or the form closes. It is shared by every instance of the form.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_SRC As UIDObservableKeyedBindingList(Of Model) = New UIDObservableKeyedBindingList(Of Model)

    ''' <summary>
    ''' Created in gridModels_BeforeSort from the comparer in place before the sort.
    ''' gridModels_AfterSort then fills in the new comparer and pushes it, so AfterSort depends on
    ''' BeforeSort having run first.
    ''' </summary>
    Private _sortUndo As Common.Undoing.UndoableSort(Of Model)
    ''' <summary>
    ''' A light gray style created in OnLoad for the read-only computed columns and for Assigned
    ''' cells of models the echelon does not own. It is Nothing until OnLoad runs.
    ''' </summary>
    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle

    '========================= Constructors and Lifetime Methods ============================
    ' Parameterless form needed for derived classes!
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The echelon, owner form and utilities are all handed to the base echelon form.
    ''' </summary>
    Public Sub New(ech As Echelon, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(ech, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A shared factory, so callers can get a tester for an echelon without creating the form.
    ''' </summary>
    Public Shared Function CreateEchelonDataTester(ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    Public Overrides Function GetEchelonDataTester(ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    ''' <summary>
    ''' The setter first binds the grid to the empty list, then swaps the echelon and rebinds to
    ''' mySOS.Models. Check boxes and cell styles are set per cell rather than drawn from the
    ''' binding, so both must be reapplied after every rebind.
    ''' </summary>
    Public Overloads Overrides Property Echelon() As Echelon
        Get
            Return MyBase.Echelon
        End Get
        Set(value As Echelon)
            ' Clear grid
            gridModels.RebindGrid(EMPTY_MOD_SRC, EMPTY_MOD_SRC, AddressOf modelList_SortApplied)

            ' Assign property to MyBase
            MyBase.Echelon = value

            ' Rebind grid
            RebindModelGrid()

            ' Update all statuses
            UpdateAllModelCheckBoxes()
            UpdateAllRowCellStyles()
        End Set
    End Property

    ''' <summary>
    ''' Base indicators are updated first, and the model grid's row errors are then merged into the
    ''' same log, which is returned.
    ''' </summary>
    Protected Overloads Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' Autosize fixed columns
        gridModels.AutosizeFixedColumns()

        ' Update error indicators in model grid
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the base indicators, then the row errors kept by the model grid.
    ''' </summary>
    Protected Overloads Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Clear model grid
        gridModels.ClearRowErrors(True, False)
    End Sub
    ''' <summary>
    ''' Binding the empty list before the base close detaches the grid from the system of systems'
    ''' model list.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        ' Empty model grid
        gridModels.RebindGrid(EMPTY_MOD_SRC, EMPTY_MOD_SRC, AddressOf modelList_SortApplied)

        ' Call base method
        MyBase.OnFormClosed(e)
    End Sub
    ''' <summary>
    ''' Order matters here: the disabled style must exist and the grid must be bound before check
    ''' boxes and styles are applied to the rows.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Call base method
        MyBase.OnLoad(e)

        ' Manage grid rows
        AddHandler gridModels.GridChanged, AddressOf ManageRowIndices

        ' Create disabled style
        _disabledStyle = gridModels.Styles.Add("Disabled")
        ' Committed and Available are always computed, so both columns are shown with the gray
        ' style.
        _disabledStyle.BackColor = Color.LightGray

        ' Update styles
        gridModels.Cols("Committed").Style = _disabledStyle
        gridModels.Cols("Available").Style = _disabledStyle
        ' Committed holds text such as "3 of 5", so it is right-aligned explicitly to line up like
        ' the numeric columns.
        gridModels.Cols("Committed").TextAlign = TextAlignEnum.RightCenter

        ' Populate the grid with models
        gridModels.RebindGrid(mySOS.Models, Nothing, AddressOf modelList_SortApplied)

        ' Hook up grid with RegisterGridForTrimOnPaste
        gridModels.RegisterGridForTrimOnPaste("Assigned")

        ' Update all statuses
        UpdateAllModelCheckBoxes()
        UpdateAllRowCellStyles()
    End Sub

    '================================ Model Grid =================================
    Private Sub gridModels_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridModels.BeforeEdit
        ' Editing Assigned is cancelled for models the echelon does not own. Rows that yield no
        ' model are left editable.
        If (e.Col = gridModels.Cols("Assigned").Index) Then
            Dim m As Model = GetModel(e.Row)
            If (Not m Is Nothing) Then
                e.Cancel = (Not DirectCast(myEchelon, StructureNode).OwnedModels.ContainsKey(m.GUID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The StringID check box controls ownership. Adding or removing the model raises
    ''' AddedOwnedModel or RemovedOwnedModel, and myEchelon_AddedRemovedModel then refreshes the row
    ''' and records undo.
    ''' </summary>
    Private Sub gridModels_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridModels.AfterEdit
        If (e.Col = gridModels.Cols("StringID").Index) Then
            Dim [mod] As Model = GetModel(e.Row)
            If (Not [mod] Is Nothing) Then
                If (gridModels.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked) Then
                    DirectCast(myEchelon, StructureNode).OwnedModels.Add([mod])
                Else
                    DirectCast(myEchelon, StructureNode).OwnedModels.Remove([mod])
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supplies display values for the unbound columns. Nothing is set for rows that yield no model
    ''' or for other columns.
    ''' </summary>
    Private Sub gridModels_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModels.GetUnboundValue
        ' Collect some variables
        Dim cs As ColumnCollection = gridModels.Cols

        ' Get the model
        Dim m As Model = GetModel(e.Row)
        If (Not m Is Nothing) Then
            ' Check whether this is assignment column
            If (e.Col = cs("Assigned").Index) Then
                e.Value = DirectCast(myEchelon, StructureNode).OwnedModelQuantity(m)
            ElseIf (e.Col = cs("Available").Index) Then
                e.Value = GetAvailability(m)
            ElseIf (e.Col = cs("Committed").Index) Then
                ' For example, with a commitment of 3 and a multiplicity of 5 the cell shows "3 of
                ' 5".
                e.Value = mySOS.TotalCommitment(m) & " of " & mySOS.Multiplicity(m)
            End If

            ' Dispose of Columns
            cs = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Multiplicity minus total commitment, so 5 with 3 committed gives 2. Returns 0 when there is
    ''' no system of systems; it is also used as the sort key for the Available column.
    ''' </summary>
    Private Function GetAvailability(m As Model) As Integer
        If mySOS Is Nothing Then
            Return 0
        Else
            Return mySOS.Multiplicity(m) - mySOS.TotalCommitment(m)
        End If
    End Function

    Private Sub gridModels_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModels.MouseMove

        ' Shows the PROP_DESCS descriptions as tooltips while the mouse is over the grid.
        Call HandleAllToolTip(sender, PROP_DESCS, toolTip, _
                                        13, e, True, False, True, 8, True)

    End Sub

    ''' <summary>
    ''' Writes an edited Assigned value into the echelon. The result comes back through
    ''' ChangedOwnedModelQuantity, or through ChangeOwnedModelQuantityCanceled if the echelon
    ''' refuses it.
    ''' </summary>
    Private Sub gridModels_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModels.SetUnboundValue
        ' Check that this is the Quantity column
        If (e.Col = gridModels.Cols("Assigned").Index) Then
            DirectCast(myEchelon, StructureNode).OwnedModelQuantity(GetModel(e.Row)) = e.Value
        End If
    End Sub

    ''' <summary>
    ''' The Assigned cell of an unowned model gets the gray style. Passing Nothing clears any cell
    ''' style, so the column's own style shows again.
    ''' </summary>
    Private Sub UpdateRowCellStyles(ByVal ofRow As Integer)
        ' Make sure the row index is valid
        Dim m As Model = GetModel(ofRow)
        If (Not m Is Nothing) Then
            ' Update the Assigned column
            Dim style As CellStyle = Nothing
            If (Not DirectCast(myEchelon, StructureNode).OwnedModels.ContainsKey(m.GUID)) Then
                style = _disabledStyle
            End If
            gridModels.SetCellStyle(ofRow, gridModels.Cols("Assigned").Index, style)
        End If
    End Sub
    Private Sub UpdateAllRowCellStyles()
        With gridModels.Rows
            ' Starts after the fixed rows, so header rows are never treated as models.
            For row As Integer = .Fixed To .Count - 1
                UpdateRowCellStyles(row)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the StringID check box to match whether the echelon owns the row's model.
    ''' </summary>
    Private Sub UpdateModelCheckBox(ByVal ofRow As Integer)
        ' Make sure the row index is valid
        Dim m As Model = GetModel(ofRow)
        If (Not m Is Nothing) Then
            ' Update the Check box
            Dim state As CheckEnum
            If (DirectCast(myEchelon, StructureNode).OwnedModels.ContainsKey(m.GUID)) Then
                state = C1.Win.C1FlexGrid.CheckEnum.Checked
            Else
                state = C1.Win.C1FlexGrid.CheckEnum.Unchecked
            End If
            gridModels.SetCellCheck(ofRow, gridModels.Cols("StringID").Index, state)
        End If
    End Sub
    Private Sub UpdateAllModelCheckBoxes()
        With gridModels.Rows
            For row As Integer = .Fixed To .Count - 1
                UpdateModelCheckBox(row)
            Next
        End With
    End Sub

    Private Function GetModelGridDataSource() As Common.Collections.IList(Of Model)
        Return gridModels.DataSource
    End Function


    Private Function GetModel(row As Integer) As Model
        Return gridModels.GetBoundRowItem(Of Model)(row)
    End Function


    ''' <summary>
    ''' Grid row equals the fixed row count plus the model's list index. With one fixed row, the
    ''' model at index 0 is on row 1.
    ''' </summary>
    Private Function GetRowOf(m As Model) As Integer
        Return gridModels.Rows.Fixed + GetModelGridDataSource.IndexOf(m)
    End Function

    ''' <summary>
    ''' Binds the grid to the current system of systems' models; callers reapply check boxes and
    ''' styles afterwards.
    ''' </summary>
    Private Sub RebindModelGrid()
        ' Rebind the model grid
        gridModels.RebindGrid(mySOS.Models, EMPTY_MOD_SRC, AddressOf modelList_SortApplied)
    End Sub

    ''' <summary>
    ''' A sort moves models to different rows, so the per-cell check boxes and styles are reapplied
    ''' and checks are flagged.
    ''' </summary>
    Private Sub modelList_SortApplied(ByVal who As ISortable(Of Model), ByVal args As EventArgs)
        UpdateAllModelCheckBoxes()
        UpdateAllRowCellStyles()
        NeedsChecks(False, True, True, False) = True
    End Sub

    '======================== Error Indicators =========================
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Validate log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Validate rows
        errLog.Merge(gridModels.UpdateRowErrors(Of Model)(AddressOf New MyEchelonDataTester(myEchelon).Test, _
                                                True, False))

        ' The log now holds the base indicators plus one entry per failing row from
        ' MyEchelonDataTester.Test.
        Return errLog
    End Function

    ''' <summary>
    ''' Validates a single row, using a new tester built for the current echelon.
    ''' </summary>
    Private Function UpdateModelRowError(ByVal rIndex As Integer) As Common.Logging.Log
        Return gridModels.UpdateRowError(Of Model)(rIndex, AddressOf New MyEchelonDataTester(myEchelon).Test, True, False)
    End Function

    '========================= StructureNode Events =====================
    Private Sub myEchelon_ChangedModelQuantity(who As StructureNode, args As ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles myEchelon.ChangedOwnedModelQuantity
        ' Invalidate row
        gridModels.Rows(GetRowOf(args.Dependent)).Invalidate()

        ' Indicate that a change has been made
        NeedsChecks(False, True, True, False) = True
        ' Pushing the echelon's undo pack lets the form undo the quantity change.
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myEchelon_ChangeModelQuantityCanceled(who As StructureNode, args As ModifyDependentValueCanceledEventArgs(Of Model, Integer)) Handles myEchelon.ChangeOwnedModelQuantityCanceled
        ' Shows the user why the echelon refused the quantity change.
        DisplayCancellationReasons(args, True)
    End Sub

    ''' <summary>
    ''' Handles both adding and removing ownership. The row's check box and Assigned style are
    ''' recomputed, and unlike a quantity change, the last NeedsChecks flag is also set.
    ''' </summary>
    Private Sub myEchelon_AddedRemovedModel(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Model)) Handles myEchelon.AddedOwnedModel, myEchelon.RemovedOwnedModel
        ' Update the check box and invalidate a row
        Dim row As Integer = GetRowOf(args.Item)
        UpdateModelCheckBox(row)
        UpdateRowCellStyles(row)
        gridModels.Rows(row).Invalidate()

        ' Indicate that a change has been made
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    '========================= SystemOfSystems Events =====================
    Private Sub mySOS_ChangedModelMultiplicty(who As SystemOfSystems, args As ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles mySOS.ChangedModelMultiplicty
        ' Invalidate row
        gridModels.Rows(GetRowOf(args.Dependent)).Invalidate()

        ' Indicate that a change has been made
        NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub mySOS_AddedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel
        ' Inserts the new model into the grid's list at the index carried by the event.
        GetModelGridDataSource.Insert(args.Index, args.Item)

        ' Indicate that a change has been made
        NeedsChecks(False, True, True, True) = True
    End Sub
    Private Sub mySOS_RemovedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        ' Removes the model from the grid's list by item rather than by index.
        GetModelGridDataSource.Remove(args.Item)

        ' Indicate that a change has been made
        NeedsChecks(False, True, True, True) = True
    End Sub

    '============================== Grid Error ===============================
    Private Sub gridModels_GridError(sender As Object, e As GridErrorEventArgs) Handles gridModels.GridError
        ' Reports grid edit errors using the MMPropChangeCanceled handling.
        DisplayGridErrorReasons(gridModels, e, MMPropChangeCanceled)
    End Sub


    ''' <summary>
    ''' Computed columns have no bound property, so their sorts are done here with a comparer on the
    ''' computed value. Any other column falls through to the grid's own sort.
    ''' </summary>
    Private Sub gridModels_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModels.BeforeSort
        ' Collect sort interface
        Dim myObs As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))
        If (Not myObs Is Nothing) Then
            ' Maintain sort for undo
            _sortUndo = New Common.Undoing.UndoableSort(Of Model)(myObs, "Sort models list by """ & gridModels.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")

            ' Stays Nothing for columns without a computed key, which leaves the sort to the grid.
            Dim getter As Func(Of Model, Integer) = Nothing
            If (e.Col = gridModels.Cols("Committed").Index) Then
                ' Committed sorts by total commitment only, not by the "x of y" text shown in the
                ' cell.
                getter = (Function(m As Model) DirectCast(mySOS, StructureNode).TotalCommitment(m))
            ElseIf (e.Col = gridModels.Cols("Available").Index) Then
                getter = Function(m As Model) GetAvailability(m)
            ElseIf (e.Col = gridModels.Cols("Assigned").Index) Then
                getter = Function(m As Model) ModQtyWrapper(m)
            End If

            ' Once the list has sorted itself, the event is marked handled and AfterSort is called
            ' directly, so the undo entry is still pushed.
            If (Not getter Is Nothing) Then
                ' Indicate handling
                myObs.Sort(New DelegatedComparer(Of Model, Integer)(e.Order, getter))
                e.Handled = True

                ' Go to after sort
                gridModels_AfterSort(sender, e)
            End If
        End If
    End Sub
    Private Sub gridModels_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModels.AfterSort
        ' Collect sort interface
        Dim myObs As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))
        If (Not myObs Is Nothing) Then
            ' Maintain sort for undo
            _sortUndo.NewComparer = myObs.Comparer
            UndoStack.Push(_sortUndo)
        End If
    End Sub
    ''' <summary>
    ''' Orders items by a key taken from a delegate, and reverses the result when the grid asks for
    ''' a descending sort.
    ''' </summary>
    Private Class DelegatedComparer(Of ItemT, RetT As IComparable(Of RetT))
        Implements IDirectionAwareComparer(Of ItemT)

        Private _sortDir As C1.Win.C1FlexGrid.SortFlags
        Private _delegate As Func(Of ItemT, RetT)

        Public ReadOnly Property Direction As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ItemT).Direction
            Get
                If _sortDir = C1.Win.C1FlexGrid.SortFlags.Descending Then
                    Return ComponentModel.ListSortDirection.Descending
                Else
                    Return ComponentModel.ListSortDirection.Ascending
                End If
            End Get
        End Property

        Public Function [Compare](x As ItemT, y As ItemT) As Integer Implements IComparer(Of ItemT).Compare
            Dim xVal As RetT = _delegate(x)
            Dim yVal As RetT = _delegate(y)

            ' Two Nothing keys count as equal. For Integer keys, as used in this form, a key is
            ' never Nothing.
            If xVal Is Nothing AndAlso yVal Is Nothing Then
                Return 0
            Else
                Dim dir As Integer
                If _sortDir = C1.Win.C1FlexGrid.SortFlags.Descending Then
                    dir = -1
                Else
                    dir = 1
                End If
                ' When only x is Nothing, y is compared with x and the sign is flipped, which
                ' keeps the comparison from x's side.
                If xVal Is Nothing Then
                    ' check only x since if y is nothing, we know x is not nothing yet
                    ' our value would be less than y
                    Return dir * -1 * yVal.CompareTo(xVal)
                Else
                    ' Descending with keys 2 and 5: CompareTo returns a negative value, times -1
                    ' gives a positive one, so the item with key 2 sorts after the one with 5.
                    Return dir * xVal.CompareTo(yVal)
                End If
            End If
        End Function

        Public Sub New(sortDir As C1.Win.C1FlexGrid.SortFlags, delFunc As Func(Of ItemT, RetT))
            _sortDir = sortDir
            _delegate = delFunc
        End Sub
    End Class

    ''' <summary>
    ''' Returns a model only when exactly one row is selected, and Nothing otherwise.
    ''' </summary>
    Private Function GetSelectedModel() As Model
        ' Make sure only one row is selected
        If (gridModels.SelectedRowCount(False) <> 1) Then
            Return Nothing
        End If

        ' Return the only row selected
        Return GetModel(gridModels.Row)
    End Function

    ''' <summary>
    ''' Sort key for the Assigned column; it returns 0 when no echelon is set instead of failing the
    ''' cast.
    ''' </summary>
    Private Function ModQtyWrapper(ofModel As Model) As Integer
        If (myEchelon Is Nothing) Then
            Return 0
        Else
            Return DirectCast(myEchelon, StructureNode).OwnedModelQuantity(ofModel)
        End If
    End Function

    ''' <summary>
    ''' Validates an echelon's model quantities through the echelon's own CheckModelQuantity.
    ''' </summary>
    Private Class MyEchelonDataTester
        Inherits EchelonDataTester



        ''' <summary>
        ''' Ignores the wizard entry and manager and tests the echelon this tester was built with.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Common.Logging.Log
            Return Test(Echelon, Nothing)
        End Function

        Public Overloads Shared Function Test(ByVal ech As Echelon, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            ' Validate log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            For Each mod_ As Model In DirectCast(ech, StructureNode).OwnedModels
                ' Only owned models marked as selected are checked, and every result goes into the
                ' same log.
                If (mod_.IsSelected) Then
                    Test(mod_, ech, errLog)
                End If
            Next

            Return errLog
        End Function
        Public Overloads Shared Function Test(ByVal m As Model, ByVal ech As Echelon, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Return DirectCast(ech, StructureNode).CheckModelQuantity(m, errLog)
        End Function
        ''' <summary>
        ''' The instance overload used as the per-row test delegate by the grid's row error updates.
        ''' It throws when the tester has no echelon.
        ''' </summary>
        Public Overloads Function Test(ByVal m As Model) As Common.Logging.Log
            If Echelon Is Nothing Then
                Throw New Common.Exceptions.ApplicationError("An attempt was made to use the Test(Model) method of the frmEditEchelonModels.MyEchelonDataTester class without an assigned echelon.")
            Else
                Return Test(m, Echelon, Nothing)
            End If
        End Function

        Public Sub New(ech As Echelon)
            MyBase.New(ech)
        End Sub
    End Class
End Class
