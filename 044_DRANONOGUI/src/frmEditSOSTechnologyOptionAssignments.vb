' Edits which models use which system-of-systems technology options through a check-box grid, with
' models bound as rows and one unbound Boolean column per option. Cell reads come from whether a
' model holds a shared option for that column's option, and cell writes add or remove that shared
' option on the model. The resulting model events (or cancellations) write the model's real state
' back into the cell, restyle it and push undo packs. Listeners on the system, its models and its
' options keep columns, header text and check flags in step. Selection changes highlight option
' headers used by every selected model and model names using every selected option.
Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Wizard.GUI

Partial Public Class frmEditSOSTechnologyOptionAssignments
    Inherits TMOSOSForm

#Region " Private Sub Classes "

    ''' <summary>
    ''' Data tester for this form. TestEntry passes the tester's own system to the shared system
    ''' overload, and the shared model overload also supplies the per-row error test after a sort.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry,
                                            ByVal mgr As WizardTreeManager) As Log
            Return Me.Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Returns a new Log with nothing added to it.
        ''' </summary>
        Public Shared Function Test(ByVal sos As SystemOfSystems) As Log
            Dim log As Log = New Log()

            Return log
        End Function

        ''' <summary>
        ''' Returns a new Log with nothing added to it. Because of this, UpdateRowErrors after a
        ''' sort gets no entries for any model.
        ''' </summary>
        Public Shared Function Test(ByVal m As Model) As Log
            Dim log As Log = New Log()

            Return log
        End Function

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

#End Region

#Region " Shared Members "

    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Maps bound property names to tooltip text for the shared tooltip helper. The shared
    ''' constructor fills it with the single StringID entry.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' One shared empty model list, used as the companion list when binding and as the grid's
    ''' source once the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_SRC As UIDObservableKeyedBindingList(Of Model) =
        New UIDObservableKeyedBindingList(Of Model)

#End Region

#Region " Properties "

#Region " SOS "

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Unhooks every model and option of the current system, mirroring AddSOSListeners, so no
    ''' handler is left attached to the old system.
    ''' </summary>
    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        If (Not Me.mySOS Is Nothing) Then
            For Each m As Model In Me.mySOS.Models
                Me.RemoveModelListeners(m)
            Next

            For Each sto As SOSTechnologyOption In Me.mySOS.TechnologyOptions
                Me.RemoveTecOptListeners(sto)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hooks every existing model and option. Items added or removed later are handled one by one
    ''' by the AddedModel and AddedTechnologyOption handlers.
    ''' </summary>
    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        If (Not Me.mySOS Is Nothing) Then
            For Each m As Model In Me.mySOS.Models
                Me.AddModelListeners(m)
            Next

            For Each sto As SOSTechnologyOption In Me.mySOS.TechnologyOptions
                Me.AddTecOptListeners(sto)
            Next
        End If
    End Sub

#End Region

#End Region

#Region " Event Handlers "

#Region " SOS "

    ''' <summary>
    ''' A new option needs its own column. Columns are regenerated from the system's full option
    ''' list, then every check cell is restyled, since column indices may have shifted.
    ''' </summary>
    Private Sub mySOS_AddedTechnologyOptions(ByVal who As SystemOfSystems,
                                             ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.AddedTechnologyOption
        Me.AddTecOptListeners(args.Item)
        Me.RebuildTecOptCols()
        Me.SetAllCellStyles()
        ' Every structural or assignment change here sets NeedsChecks with this same flag pattern.
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedTechnologyOptions(ByVal who As SystemOfSystems,
                                               ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption
        Me.RemoveTecOptListeners(args.Item)
        Me.RebuildTecOptCols()
        Me.SetAllCellStyles()
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Models are rows of the bound list rather than columns, so only their listeners and the
    ''' checks need updating.
    ''' </summary>
    Private Sub mySOS_AddedModel(ByVal who As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel
        Me.AddModelListeners(args.Item)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedModel(ByVal who As SystemOfSystems,
                                   ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        Me.RemoveModelListeners(args.Item)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region

#End Region

#Region " Private Methods "

    Private Function GetModelGridDataSource() As UIDObservableKeyedBindingList(Of Model)
        Return Me.gridModels.DataSource
    End Function

    ''' <summary>
    ''' Resolves a grid row to the model it is bound to, using the shared FlexGrid helper.
    ''' </summary>
    Private Function GetModel(ByVal ofRow As Integer) As Model
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Model)(Me.gridModels, ofRow)
    End Function

    ''' <summary>
    ''' Returns Nothing for the fixed columns, the model-name column at index Fixed and any index
    ''' past the end. The option object itself is stored in header row 1 of its column.
    ''' </summary>
    Private Function GetTecOpt(ByVal ofCol As Integer) As SOSTechnologyOption
        With Me.gridModels.Cols
            If ((ofCol <= .Fixed) OrElse (ofCol >= .Count)) Then Return Nothing
        End With
        Return DirectCast(Me.gridModels.Item(1, ofCol), SOSTechnologyOption)
    End Function

    ''' <summary>
    ''' Assumes grid row order matches the order of the system's model list. With 2 fixed rows, the
    ''' third model (index 2) is at grid row 4.
    ''' </summary>
    Private Function GetRowOf(ByVal m As Model) As Integer
        Return (Me.mySOS.Models.IndexOf(m) + Me.gridModels.Rows.Fixed)
    End Function

    ''' <summary>
    ''' Sets the column count to the fixed columns, plus one name column, plus one per option. For
    ''' example, one fixed column and three options give five columns, with options at columns 2 to
    ''' 4. Row 0 holds the same caption for each option column so the merged header spans them, and
    ''' row 1 holds the option object that GetTecOpt reads back.
    ''' </summary>
    Private Sub RebuildTecOptCols()
        With Me.gridModels.Cols
            .Count = (.Fixed + 1 + Me.mySOS.TechnologyOptions.Count)
            Dim colIdx As Integer = (.Fixed + 1)
            For Each sto As SOSTechnologyOption In Me.mySOS.TechnologyOptions
                With .Item(colIdx)
                    .Item(0) = "System of Systems Technology Options"
                    .Item(1) = sto
                    .Style = Me._loliteDataStyle
                    .AllowSorting = False
                    .AllowEditing = True
                End With
                colIdx += 1
            Next
            ' Autosizes using row 0 only, from the fixed columns to the last column.
            Me.gridModels.AutoSizeCols(.Fixed, .Count - 1, 0)
        End With
    End Sub

    Private Sub AddTecOptListeners(ByVal tecOpt As SOSTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            AddHandler tecOpt.ChangedStringID, AddressOf Me.tecOpt_ChangedStringID_ForDisplay
        End If
    End Sub

    Private Sub RemoveTecOptListeners(ByVal tecOpt As SOSTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            RemoveHandler tecOpt.ChangedStringID, AddressOf Me.tecOpt_ChangedStringID_ForDisplay
        End If
    End Sub

    ''' <summary>
    ''' Renaming an option only changes its header text, so row 1 is repainted and that option's
    ''' column is resized to fit the new name.
    ''' </summary>
    Private Sub tecOpt_ChangedStringID_ForDisplay(ByVal who As IStringIdentified,
                                                  ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        Me.gridModels.Rows(1).Invalidate()
        Me.gridModels.AutoSizeCol(Me.GetColOf(DirectCast(who, SOSTechnologyOption)))
    End Sub

    ''' <summary>
    ''' The added and removed events share one handler, and both canceled events share another,
    ''' because each case only needs the cell re-read from the model.
    ''' </summary>
    Private Sub AddModelListeners(ByVal m As Model)
        If (Not m Is Nothing) Then
            AddHandler m.AddedSharedTechnologyOption, AddressOf Me.model_ChangedSharedTechnologyOption
            AddHandler m.RemovedSharedTechnologyOption, AddressOf Me.model_ChangedSharedTechnologyOption
            AddHandler m.AddSharedTechnologyOptionCanceled, AddressOf Me.model_ChangeSharedTechnologyOptionCanceled
            AddHandler m.RemoveSharedTechnologyOptionCanceled, AddressOf Me.model_ChangeSharedTechnologyOptionCanceled
        End If
    End Sub

    Private Sub RemoveModelListeners(ByVal m As Model)
        If (Not m Is Nothing) Then
            RemoveHandler m.AddedSharedTechnologyOption, AddressOf Me.model_ChangedSharedTechnologyOption
            RemoveHandler m.RemovedSharedTechnologyOption, AddressOf Me.model_ChangedSharedTechnologyOption
            RemoveHandler m.AddSharedTechnologyOptionCanceled, AddressOf Me.model_ChangeSharedTechnologyOptionCanceled
            RemoveHandler m.RemoveSharedTechnologyOptionCanceled, AddressOf Me.model_ChangeSharedTechnologyOptionCanceled
        End If
    End Sub

    ''' <summary>
    ''' Linear scan by reference identity over the option columns. Returns -1 when the option has no
    ''' column.
    ''' </summary>
    Private Function GetColOf(ByVal tecOpt As SOSTechnologyOption) As Integer
        With Me.gridModels.Cols
            For c As Integer = (.Fixed + 1) To .Count - 1
                If (GetTecOpt(c) Is tecOpt) Then Return c
            Next
        End With
        Return -1
    End Function

    Private Sub SetCellStyle(ByVal r As Integer,
                             ByVal c As Integer)
        ' Reads the cell's current value, which for option columns comes from GetUnboundValue, and
        ' styles the cell from it.
        Me.SetCellStyle(r, c, CBool(Me.gridModels.Item(r, c)))
    End Sub

    Private Sub SetCellStyle(ByVal r As Integer,
                             ByVal c As Integer,
                             ByVal data As Boolean)
        ' Checked cells get the green highlight style, and unchecked cells get the plain Boolean
        ' style. Both styles render as centred check boxes.
        Me.gridModels.SetCellStyle(r, c, (If(data, Me._hiliteDataStyle, Me._loliteDataStyle)))
    End Sub

    ''' <summary>
    ''' Skips the fixed columns and the name column, so only option cells get a Boolean style.
    ''' </summary>
    Private Sub SetAllCellStyles()
        With Me.gridModels
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                For c As Integer = (.Cols.Fixed + 1) To .Cols.Count - 1
                    Me.SetCellStyle(r, c)
                Next
            Next
        End With
    End Sub

    Private Sub SetCellData(ByVal r As Integer,
                            ByVal c As Integer,
                            ByVal data As Boolean)
        Me.gridModels.Item(r, c) = data
        Me.SetCellStyle(r, c, data)
    End Sub

    ''' <summary>
    ''' Writes the model's actual assignment state rather than the value the user entered. After a
    ''' canceled change, this reverts the check box.
    ''' </summary>
    Private Sub RefreshData(ByVal m As Model,
                            ByVal tecOpt As SOSTechnologyOption)
        Dim c As Integer = Me.GetColOf(tecOpt)
        Me.SetCellData(Me.GetRowOf(m), c, frmEditSOSTechnologyOptionAssignments.IsUsedBy(m, tecOpt))
    End Sub

    ''' <summary>
    ''' Item.Parent is the system-level option that the added or removed shared option belongs to.
    ''' The change's undo pack is pushed here, so each grid edit becomes one undo step.
    ''' </summary>
    Private Sub model_ChangedSharedTechnologyOption(ByVal who As Model,
                                                    ByVal args As ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption))
        Me.RefreshData(who, args.Item.Parent)
        Me.NeedsChecks(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the change was refused, then puts the cell back to the model's unchanged state.
    ''' Nothing is pushed to the undo stack.
    ''' </summary>
    Private Sub model_ChangeSharedTechnologyOptionCanceled(ByVal who As Model,
                                                           ByVal args As ModifyListCanceledEventArgs(Of SharedModelTechnologyOption))
        Me.DisplayCancellationReasons(args, True)
        Me.RefreshData(who, args.Item.Parent)
    End Sub

    ''' <summary>
    ''' Two passes. Each option's header cell in row 1 is highlighted when every selected model uses
    ''' that option. Each model's fixed cell and name cell are highlighted when that model uses
    ''' every selected option. Passing Nothing as the style clears the highlight.
    ''' </summary>
    Private Sub ManageSelectionHilighting()
        Dim rows As IReadOnlyCollection(Of Row) = C1Common.FlexGrid.UtilFuncs.SelectedRows(Me.gridModels, True)
        With Me.gridModels.Cols
            For c As Integer = (.Fixed + 1) To (.Count - 1)
                Dim sto As SOSTechnologyOption = Me.GetTecOpt(c)
                If (Not sto Is Nothing) Then Me.gridModels.SetCellStyle(1, c,
                                                                      (If(Me.IsUsedByAll(rows, sto), Me._hiliteHeaderStyle,
                                                                       Nothing)))
            Next
            Dim cols As IReadOnlyCollection(Of Column) =
                C1Common.FlexGrid.UtilFuncs.SelectedColumns(Me.gridModels, True)
            With Me.gridModels.Rows
                For r As Integer = .Fixed To .Count - 1
                    Dim m As Model = Me.GetModel(r)
                    If (Not m Is Nothing) Then
                        Dim hilite As Boolean = Me.IsUsingAll(cols, m)
                        Me.gridModels.SetCellStyle(r, 0, (If(hilite, Me._hiliteHeaderStyle, Nothing)))
                        Me.gridModels.SetCellStyle(r, 1, (If(hilite, Me._hiliteHeaderStyle, Nothing)))
                    End If
                Next
            End With
        End With
    End Sub

    ''' <summary>
    ''' A click on the fixed or name columns switches to ListBox mode so whole models can be picked
    ''' as rows. Clicks elsewhere use normal cell selection, which drives the column-based
    ''' highlighting.
    ''' </summary>
    Private Sub gridModels_BeforeMouseDown(ByVal sender As Object, ByVal e As BeforeMouseDownEventArgs) Handles gridModels.BeforeMouseDown
        If (Me.gridModels.HitTest(e.X, e.Y).Column <= Me.gridModels.Cols.Fixed) Then
            Me.gridModels.SelectionMode = SelectionModeEnum.ListBox
        Else
            Me.gridModels.SelectionMode = SelectionModeEnum.Default
        End If
    End Sub

    Private Sub gridModels_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridModels.SelChange
        Me.ManageSelectionHilighting()
    End Sub

    ''' <summary>
    ''' Supplies the check state of option cells. Cells without both a model and an option keep the
    ''' grid's own value.
    ''' </summary>
    Private Sub gridModels_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridModels.GetUnboundValue
        Dim m As Model = Me.GetModel(e.Row), sto As SOSTechnologyOption = Me.GetTecOpt(e.Col)
        If ((Not m Is Nothing) AndAlso (Not sto Is Nothing)) Then
            e.Value = frmEditSOSTechnologyOptionAssignments.IsUsedBy(m, sto)
        End If
    End Sub

    Private Sub gridModels_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridModels.SetUnboundValue
        Dim m As Model = Me.GetModel(e.Row), sto As SOSTechnologyOption = Me.GetTecOpt(e.Col)
        If ((Not m Is Nothing) AndAlso (Not sto Is Nothing)) Then
            ' GetSharedTechnologyOption gives the model's current link to this option, or Nothing
            ' when there is none.
            Dim newBool As Boolean = CBool(e.Value), stmo As SharedModelTechnologyOption = m.GetSharedTechnologyOption(sto)
            ' Acts only when the requested state differs from the current one. Checking an already
            ' linked option, or unchecking an unlinked one, does nothing. The grid is then updated
            ' from the model's events, not from here.
            If ((Not (newBool And (Not stmo Is Nothing))) AndAlso (Not ((Not newBool) And (stmo Is Nothing)))) Then
                If (newBool) Then
                    m.AddSharedTechnologyOption(sto)
                Else
                    ' Removal goes through the model's collection by the shared option's GUID.
                    m.SharedTechnologyOptions.Remove(stmo.GUID)
                End If
            End If
        End If
    End Sub

    Private Sub gridModels_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridModels.MouseMove
        ' The shared helper handles tooltips it can describe, such as the StringID column from
        ' PROP_DESCS. Only when it declines does this method handle the option header rows.
        If (Not C1Common.UtilFuncs.HandleAllToolTip(Me.gridModels, PROP_DESCS, Me.toolTip, 13, e, False, False, True, 8, True)) Then
            With Me.gridModels
                Dim mRow As Integer = .MouseRow, mCol As Integer = .MouseCol
                ' Clears the tooltip outside the header rows, and also over the fixed and name
                ' columns.
                If ((mRow < 0) OrElse (mRow >= .Rows.Fixed) OrElse (mCol <= .Cols.Fixed)) Then
                    Me.toolTip.SetToolTip(Me.gridModels, Nothing)
                    Return
                ElseIf (mRow = 0) Then
                    Me.toolTip.SetToolTip(Me.gridModels, "The system of system level technology options for use by " &
                        "the models.")
                ElseIf (mRow = 1) Then
                    Dim sto As SOSTechnologyOption = Me.GetTecOpt(mCol)
                    If (sto Is Nothing) Then
                        Me.toolTip.SetToolTip(Me.gridModels, Nothing)
                        Return
                    Else
                        Me.toolTip.SetToolTip(Me.gridModels, "System of system level technology option """ & sto.StringID &
                            """ for use by the models.")
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Holds the undo record between BeforeSort and AfterSort of the same sort. AfterSort relies on
    ''' BeforeSort having set it when the data source is sortable.
    ''' </summary>
    Private _sortUndo As UndoableSort(Of Model)
    Private Sub gridModels_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridModels.BeforeSort
        Dim s As ISortable(Of Model) = TryCast(Me.gridModels.DataSource, ISortable(Of Model))
        If (Not s Is Nothing) Then
            ' The description quotes the sorted column's caption and the sort order, e.g. Sort
            ' models list by "Model Name" (Ascending).
            Me._sortUndo = New UndoableSort(Of Model)(s, "Sort models list by """ & Me.gridModels.Cols(e.Col).Caption &
                                                      """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridModels_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridModels.AfterSort
        Dim s As ISortable(Of Model) = TryCast(Me.gridModels.DataSource, ISortable(Of Model))
        If (Not s Is Nothing) Then
            ' The comparer is only known once the sort is done, so it is filled in here before the
            ' undo record is pushed.
            Me._sortUndo.NewComparer = s.Comparer
            Me.UndoStack.Push(Me._sortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever the bound model list is re-sorted. Row errors, cell styles and highlights all
    ''' depend on row positions, so each is recomputed.
    ''' </summary>
    Private Sub modelList_SortApplied(ByVal who As ISortable(Of Model), ByVal args As EventArgs)
        C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of Model)(Me.gridModels, Function(m As Model) MySOSDataTester.Test(m), True, False)
        Me.SetAllCellStyles()
        Me.ManageSelectionHilighting()
    End Sub

    ''' <summary>
    ''' A model uses an option exactly when it holds a shared option for it.
    ''' </summary>
    Private Shared Function IsUsedBy(ByVal m As Model, ByVal tecOpt As SOSTechnologyOption) As Boolean
        Return (Not m.GetSharedTechnologyOption(tecOpt) Is Nothing)
    End Function

    ''' <summary>
    ''' An empty selection returns False so no header lights up. Selected rows without a bound model
    ''' are skipped rather than counted as non-users.
    ''' </summary>
    Private Function IsUsedByAll(ByVal rows As IReadOnlyCollection(Of Row), ByVal tecOpt As SOSTechnologyOption) As Boolean
        If (rows.Count = 0) Then
            Return False
        Else
            For Each r As Row In rows
                Dim m As Model = Me.GetModel(r.Index)
                If ((Not m Is Nothing) AndAlso (Not frmEditSOSTechnologyOptionAssignments.IsUsedBy(m, tecOpt))) Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same rule as IsUsedByAll from the column side. Selected columns with no option, such as the
    ''' name column, are ignored.
    ''' </summary>
    Private Function IsUsingAll(ByVal cols As IReadOnlyCollection(Of Column), ByVal m As Model) As Boolean
        If (cols.Count = 0) Then
            Return False
        Else
            For Each c As Column In cols
                Dim sto As SOSTechnologyOption = Me.GetTecOpt(c.Index)
                If ((Not sto Is Nothing) AndAlso (Not IsUsedBy(m, sto))) Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

#End Region

#Region " Construction & Destruction "

    ''' <summary>
    ''' Builds the tooltip descriptions once and stores them as a read-only dictionary.
    ''' </summary>
    Shared Sub New()
        Dim descs As Dictionary(Of String, String) = New Dictionary(Of String, String)(1)
        descs.Add("StringID", "The name of the model.")
        PROP_DESCS = descs
    End Sub

    Protected Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems,
                   ByVal parent As Form,
                   ByVal utils As Utilities)
        MyBase.New(sos, parent, utils)
        Me.InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Grid styles created in OnLoad. The header highlight is derived from the Fixed style, and the
    ''' two data styles are derived from Normal.
    ''' </summary>
    Private _hiliteHeaderStyle, _hiliteDataStyle As CellStyle, _loliteDataStyle As CellStyle

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Rebinds the grid to the shared empty list before the base close runs, using the same
        ' helper and sort handler as OnLoad.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of Model)(Me.gridModels, frmEditSOSTechnologyOptionAssignments.EMPTY_MOD_SRC, frmEditSOSTechnologyOptionAssignments.EMPTY_MOD_SRC, AddressOf Me.modelList_SortApplied)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        AddHandler Me.gridModels.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        ' The styles must exist before RebuildTecOptCols and SetAllCellStyles below, which assign
        ' them.
        Me._hiliteHeaderStyle = Me.gridModels.Styles.Add("HiLiteHeader", "Fixed")
        With Me._hiliteHeaderStyle
            .BackColor = Color.LightBlue
        End With
        Me._hiliteDataStyle = Me.gridModels.Styles.Add("HiLiteData", "Normal")
        With Me._hiliteDataStyle
            ' The Boolean data type makes these cells show check boxes. The highlighted variant
            ' differs only by its pale green back colour.
            .BackColor = Color.FromArgb(220, 255, 220)
            .DataType = GetType(Boolean)
            .ImageAlign = ImageAlignEnum.CenterCenter
        End With

        Me._loliteDataStyle = Me.gridModels.Styles.Add("LoLiteData", "Normal")
        With Me._loliteDataStyle
            .DataType = GetType(Boolean)
            .ImageAlign = ImageAlignEnum.CenterCenter
        End With

        ' Row 0 and the name column allow merging so repeated header captions join into one cell.
        Me.gridModels.Item(1, 1) = "Model Name"
        With Me.gridModels.Rows.Item(0)
            .AllowMerging = True
            .TextAlign = TextAlignEnum.CenterCenter
        End With
        Me.gridModels.Cols(1).AllowMerging = True

        ' Binds the system's models as rows, with modelList_SortApplied called after each sort.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of Model)(Me.gridModels, Me.mySOS.Models, frmEditSOSTechnologyOptionAssignments.EMPTY_MOD_SRC, AddressOf Me.modelList_SortApplied)
		C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridModels, "StringID")

		' Option columns are added after binding, and check cells are styled only once those
		' columns exist.
		Me.RebuildTecOptCols()
        Me.SetAllCellStyles()
    End Sub

End Class
