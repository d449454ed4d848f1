' Drives a grid editor that assigns quantities of each model in a system of systems to the system
' itself and to every echelon in its tree. Columns after the StringID column hold one model each,
' in the order of the model list. Rows after the fixed rows hold three read-only summary rows
' (total, available, used), then the system's own row, then every echelon in depth-first order.
' Grid edits, Delete and Ctrl+V go through SetQuantity into the structure nodes. The grid is
' refreshed only from the nodes' change events, which also push undo packs and flag rechecks. The
' nested tester validates the same data and tags each problem with a (row, column) pair that
' NavigateTo turns back into a grid cell.
Imports Common.Application.GUI
Imports Common.Logging
Imports Common.Collections
Imports Common.Identified
Imports Common.Entities
Imports Common.Events
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid

Public Class frmEditSOSEchelonsAssignModels
    Inherits TMOSOSForm

    ''' <summary>
    ''' Validator for this editor. Its location tags use model and echelon positions that match how
    ''' RebuildModelColumns and RebuildEchelonRows lay out the grid.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return Test(SystemOfSystems, entry)
        End Function

        ''' <summary>
        ''' Each model gets the tag (-1, n), where n counts from 1, so NavigateTo adds Cols.Fixed
        ''' and lands on the first model column at Fixed + 1. Echelons start at row tag 4, which
        ''' becomes Rows.Fixed + 4, the first echelon row after the three summary rows and the
        ''' system row.
        ''' </summary>
        Public Shared Function Test(ByVal sos As SystemOfSystems, ByVal entry As WizardTreeEntry) As Log
            Dim errLog As New Log()

            Dim colIndex As Integer = 1
            For Each m In sos.Models
                Dim errLogM As Log = Test(m)
                UpdateUserData(errLogM, entry, MakePair(-1, colIndex))

                errLog.Merge(errLogM)

                colIndex += 1
            Next

            ' rowIndex is passed ByRef so the recursion numbers echelons in the same pre-order
            ' that LoadAllEchelons uses to build _allEchelons. For example, with A(A1, A2) and B,
            ' the rows are A=4, A1=5, A2=6, B=7.
            Dim rowIndex As Integer = 4
            For Each subech As Echelon In sos.Subechelons
                errLog.Merge(TestAll(subech, rowIndex, entry))
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' The commitment check is delegated to the model's own system of systems, not to the one
        ''' the tester was built with.
        ''' </summary>
        Public Shared Function Test(ByVal m As Model, Optional ByVal errLog As Log = Nothing) As Log
            Dim mSOS = m.SystemOfSystems

            Return mSOS.CheckCommitment(m, errLog)
        End Function

        Public Shared Function Test(ByVal ech As Echelon) As Log
            Return Test(ech, Nothing)
        End Function

        ''' <summary>
        ''' CheckHasOwnedModels may return a different log than it was given, so its result is kept.
        ''' The quantity check then appends to that same log.
        ''' </summary>
        Public Shared Function Test(ByVal ech As Echelon, ByVal errLog As Log) As Log
            errLog = ech.CheckHasOwnedModels(errLog)

            ech.CheckAllModelQuantities(errLog)

            Return errLog
        End Function

        ''' <summary>
        ''' Tags this echelon's own problems with its row before descending, then advances the
        ''' shared counter so every child gets the next row.
        ''' </summary>
        Public Shared Function TestAll(ByVal ech As Echelon, ByRef rowIndex As Integer, ByVal entry As WizardTreeEntry) As Log
            Dim errLog As Log = Test(ech)
            UpdateUserData(errLog, entry, MakePair(rowIndex, -1))

            rowIndex += 1

            For Each subech As Echelon In ech.Subechelons
                errLog.Merge(TestAll(subech, rowIndex, entry))
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' Untagged variant that gathers every echelon in the subtree into one log. The recursive
        ''' calls' return values are not used because they add to the same log object.
        ''' </summary>
        Public Shared Function TestAll(ByVal ech As Echelon, ByVal errLog As Log) As Log
            errLog = Test(ech, errLog)

            For Each e As Echelon In ech.Subechelons
                TestAll(e, errLog)
            Next

            Return errLog
        End Function

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
    End Class

    ''' <summary>
    ''' Shared factory so a tester can be built without a form instance; the overridden
    ''' GetSOSDataTester delegates to it.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' The column and row indicators are merged into the base log. Columns are then auto-sized
    ''' because header icons and changed values can alter the needed widths.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        UpdateAllColErrorIndicators(errLog)
        UpdateAllRowErrorIndicators(errLog)

        gridEchelons.AutoSizeCols()

        Return errLog
    End Function

    ''' <summary>
    ''' Clears the header-row icon of every column, since UpdateColErrorIndicator places column
    ''' icons at row 0, and then clears the per-row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        For Each col As C1.Win.C1FlexGrid.Column In gridEchelons.Cols
            gridEchelons.SetCellImage(0, col.Index, Nothing)
        Next

        ClearRowErrors(gridEchelons, True, False)
    End Sub

    ''' <summary>
    ''' locTag is a (row, column) pair that counts only non-fixed rows and columns; a negative part
    ''' means that axis is not targeted. A tag that is not such a pair throws in the DirectCast and
    ''' yields False.
    ''' </summary>
    Public Overrides Function NavigateTo(ByVal locTag As Object) As Boolean
        Try
            Dim tag As Pair(Of Integer, Integer) = DirectCast(locTag, Pair(Of Integer, Integer))
            Dim row As Integer = tag.First
            Dim col As Integer = tag.Second

            ' Offsets the tag by the fixed rows and columns. For example, with one fixed row and
            ' one fixed column, tag (4, -1) selects grid row 5 and clears the column.
            If row >= 0 Then row += gridEchelons.Rows.Fixed
            If col >= 0 Then col += gridEchelons.Cols.Fixed

            ' Selects only the targeted column and row, so any earlier multi-selection is dropped.
            For Each c As C1.Win.C1FlexGrid.Column In gridEchelons.Cols
                c.Selected = (c.Index = col)
            Next

            For Each r As C1.Win.C1FlexGrid.Row In gridEchelons.Rows
                r.Selected = (r.Index = row)
            Next

            ' True when at least one axis was in range. A negative or out-of-range axis leaves it
            ' False for that axis.
            Dim selectionChanged As Boolean = False

            If row < 0 Then
                gridEchelons.Row = -1
            ElseIf row < gridEchelons.Rows.Count Then
                gridEchelons.Row = row
                selectionChanged = True
            End If

            If col < 0 Then
                gridEchelons.Col = -1
            ElseIf col < gridEchelons.Cols.Count Then
                gridEchelons.Col = col
                selectionChanged = True
            End If

            gridEchelons.Focus()

            Return selectionChanged
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cell styles created in OnLoad: a highlight for headers that match the selection, the look of
    ''' the summary rows, and a green fill for non-zero quantities.
    ''' </summary>
    Private _hiliteHeaderStyle As CellStyle
    Private _infoStyle As CellStyle
    Private _nonZeroStyle As CellStyle

    Private Shared ReadOnly NEWLINE_SEPS As String() = {vbCrLf, vbCr, vbLf}

    ''' <summary>
    ''' The styles must exist before RebuildEchelonTree, because row loading and summary-row setup
    ''' assign them.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        _hiliteHeaderStyle = gridEchelons.Styles.Add("HiLiteHeader", "Fixed")
        _hiliteHeaderStyle.BackColor = Color.LightBlue

        _infoStyle = gridEchelons.Styles.Add("Info", "Fixed")
        _infoStyle.BackColor = SystemColors.Info
        _infoStyle.Font = New Drawing.Font("Arial", 9, FontStyle.Bold)

        _nonZeroStyle = gridEchelons.Styles.Add("NonZero", "Normal")
        _nonZeroStyle.BackColor = Color.FromArgb(220, 255, 220)

        RebuildEchelonTree()
        ResetAllAvailabilities()

        RegisterGridForTrimOnPaste(gridEchelons)
    End Sub

    ''' <summary>
    ''' The system itself is wired through Handles clauses on mySOS. Only its echelons need explicit
    ''' handlers, added here for the whole tree.
    ''' </summary>
    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        If mySOS IsNot Nothing Then
            For Each e In mySOS.Subechelons
                AddAllEchelonListeners(e)
            Next
        End If
    End Sub

    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        If mySOS IsNot Nothing Then
            For Each e In mySOS.Subechelons
                RemoveAllEchelonListeners(e)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Attaches the same handlers that the Handles clauses give mySOS, so echelon events update the
    ''' grid the same way system events do. RemoveStructureNodeListeners must detach exactly this
    ''' set.
    ''' </summary>
    Private Sub AddStructureNodeListeners(ByVal stNode As StructureNode)
        If stNode Is Nothing Then Return

        AddHandler stNode.ChangedOwnedModelQuantity, AddressOf stNode_ChangedOwnedModelQuantity
        AddHandler stNode.AddedOwnedModel, AddressOf stNode_ChangedOwnedModels
        AddHandler stNode.RemovedOwnedModel, AddressOf stNode_ChangedOwnedModels

        AddHandler stNode.RemovedSubechelon, AddressOf stNode_RemovedSubechelon
        AddHandler stNode.AddedSubechelon, AddressOf stNode_AddedSubechelon

        AddHandler stNode.ChangeOwnedModelQuantityCanceled, AddressOf stNode_ChangeOwnedModelQuantityCanceled

        AddHandler stNode.ChangedStringID, AddressOf stNode_ChangedStringID_ForDisplay
    End Sub

    Private Sub AddEchelonListeners(ByVal ech As Echelon)
        If ech Is Nothing Then Return

        AddStructureNodeListeners(ech)
    End Sub

    ''' <summary>
    ''' Recursive, so every echelon below toEch is wired as well. Subechelons added later are wired
    ''' by stNode_AddedSubechelon.
    ''' </summary>
    Private Sub AddAllEchelonListeners(ByVal toEch As Echelon)
        If toEch Is Nothing Then Return

        AddEchelonListeners(toEch)

        For Each e As Echelon In toEch.Subechelons
            AddAllEchelonListeners(e)
        Next
    End Sub

    Private Sub RemoveStructureNodeListeners(ByVal stNode As StructureNode)
        If stNode Is Nothing Then Return

        RemoveHandler stNode.ChangedOwnedModelQuantity, AddressOf stNode_ChangedOwnedModelQuantity
        RemoveHandler stNode.AddedOwnedModel, AddressOf stNode_ChangedOwnedModels
        RemoveHandler stNode.RemovedOwnedModel, AddressOf stNode_ChangedOwnedModels

        RemoveHandler stNode.RemovedSubechelon, AddressOf stNode_RemovedSubechelon
        RemoveHandler stNode.AddedSubechelon, AddressOf stNode_AddedSubechelon

        RemoveHandler stNode.ChangeOwnedModelQuantityCanceled, AddressOf stNode_ChangeOwnedModelQuantityCanceled

        RemoveHandler stNode.ChangedStringID, AddressOf stNode_ChangedStringID_ForDisplay
    End Sub

    Private Sub RemoveEchelonListeners(ByVal ech As Echelon)
        If ech Is Nothing Then Return

        RemoveStructureNodeListeners(ech)
    End Sub

    ''' <summary>
    ''' Mirror of AddAllEchelonListeners, used when a subtree leaves the system or the form stops
    ''' listening.
    ''' </summary>
    Private Sub RemoveAllEchelonListeners(ByVal fromEch As Echelon)
        If fromEch Is Nothing Then Return

        RemoveEchelonListeners(fromEch)

        For Each e As Echelon In fromEch.Subechelons
            RemoveAllEchelonListeners(e)
        Next
    End Sub

    ''' <summary>
    ''' The StringID cell holds the node object itself, so a rename only needs the row repainted,
    ''' not reloaded.
    ''' </summary>
    Private Sub stNode_ChangedStringID_ForDisplay(ByVal who As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String)) Handles mySOS.ChangedStringID
        gridEchelons.Rows(GetRowOf(DirectCast(who, StructureNode))).Invalidate()
    End Sub

    ''' <summary>
    ''' Writes the target quantity without refreshing the grid; the grid updates through the node's
    ''' change events. Setting 0 removes the model from the node's owned models, which are keyed by
    ''' GUID.
    ''' </summary>
    Private Sub SetQuantity(ByVal stNode As StructureNode, ByVal m As Model, ByVal qty As Integer)
        If stNode.OwnedModelQuantity(m) = qty Then Return

        If qty = 0 Then
            stNode.OwnedModels.Remove(m.GUID)

            Return
        End If

        ' When the model is not yet owned, the add and the quantity change share one undo pack, so
        ' a single undo reverses both. An existing entry gets a plain quantity change.
        Dim undoPack As IUndoPack = Nothing

        If Not stNode.OwnedModels.ContainsKey(m.GUID) Then
            undoPack = New UndoPack("Add " & m.GetTypeAndIDString & " to " & stNode.GetTypeAndIDString & _
                                    " with quantity " & qty)

            stNode.OwnedModels.Add(m, undoPack)
        End If

        If undoPack Is Nothing Then
            stNode.OwnedModelQuantity(m) = qty
        Else
            stNode.OwnedModelQuantity(m, undoPack) = qty
        End If
    End Sub

    ''' <summary>
    ''' Delete zeroes every selected cell that maps to both a structure node and a model. Summary
    ''' rows, the StringID column and fixed cells are skipped because their lookups return Nothing.
    ''' </summary>
    Private Sub gridEchelons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridEchelons.KeyDown
        If e.KeyCode = Keys.Delete Then
            e.Handled = True

            With gridEchelons.Selection
                For r As Integer = .r1 To .r2
                    Dim stNode = GetStructureNode(r)

                    If stNode IsNot Nothing Then
                        For c As Integer = .c1 To .c2
                            Dim m = GetModel(c)

                            If m IsNot Nothing Then
                                SetQuantity(stNode, m, 0)
                            End If
                        Next
                    End If
                Next
            End With

            Me.NeedsChecks(False, True, True, True) = True

            Return
        End If

        ' Ctrl+V pastes tab-separated text starting at the cursor cell, one text line per grid
        ' row. Rows and columns past the grid's edge are dropped.
        If e.Control AndAlso e.KeyCode = Keys.V Then
            e.Handled = True

            Dim startRow = gridEchelons.Row
            Dim startCol = gridEchelons.Col

            ' TrimEnd drops the trailing line break that spreadsheet copies end with, which would
            ' otherwise become an extra empty row. vbCrLf is listed before vbCr and vbLf so a CRLF
            ' pair counts as one break, not two.
            Dim rows = My.Computer.Clipboard.GetText.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(NEWLINE_SEPS, StringSplitOptions.None)

            ' Clips the paste to the grid. For example, a three-line paste that starts on the
            ' second-to-last row writes only two rows.
            Dim endRow = Math.Min(startRow + rows.Length - 1, gridEchelons.Rows.Count - 1)

            For r As Integer = startRow To endRow
                Dim stNode = GetStructureNode(r)

                If stNode IsNot Nothing Then
                    Dim rowIndex = r - startRow
                    Dim cols = rows(rowIndex).Split(ControlChars.Tab)

                    Dim endCol = Math.Min(startCol + cols.Length - 1, gridEchelons.Cols.Count - 1)

                    ' colIndex tracks the position in the pasted line alongside c. It advances on
                    ' every path so that a skipped column or a rejected value does not shift later
                    ' values left.
                    Dim colIndex = 0

                    For c As Integer = startCol To endCol
                        Dim m = GetModel(c)

                        ' A column with no model, such as the StringID column when the paste
                        ' starts there, uses up one pasted value unused.
                        If m Is Nothing Then
                            colIndex += 1

                            Continue For
                        End If

                        Dim qty As Integer = 0

                        ' A value that is not an integer is reported and skipped, and the rest of
                        ' the paste still applies. "3\tx\t5" at the first model column sets models
                        ' 1 and 3 and reports the x.
                        If Not Integer.TryParse(cols(colIndex), qty) Then
                            DisplayDataEntryError("Can't assign value of '" & cols(colIndex) & "' to column " & c, _
                                                  m, stNode)

                            colIndex += 1

                            Continue For
                        End If

                        SetQuantity(stNode, m, qty)

                        colIndex += 1
                    Next
                End If
            Next

            Me.NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' Pre-order walk: each echelon is added before its children, and this order decides its grid
    ''' row. With no target collection given, it fills _allEchelons.
    ''' </summary>
    Private Sub LoadAllEchelons(ByVal ofEch As Echelon, Optional ByVal into As Common.Collections.ICollection(Of Echelon) = Nothing)
        If into Is Nothing Then
            into = _allEchelons
        End If

        into.Add(ofEch)

        For Each e In ofEch.Subechelons
            LoadAllEchelons(e, into)
        Next
    End Sub

    ''' <summary>
    ''' Starts one past the fixed columns, skipping the StringID column, so only model columns are
    ''' recomputed.
    ''' </summary>
    Private Sub ResetAllAvailabilities()
        With gridEchelons.Cols
            For c As Integer = .Fixed + 1 To .Count - 1
                ResetAvailability(c)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Assumes the StringID column sits at Cols.Fixed, so model i is in column Fixed + 1 + i. With
    ''' one fixed column, column 2 maps to model 0. The StringID column, anything left of it and
    ''' anything past the last column give Nothing.
    ''' </summary>
    Private Function GetModel(ByVal ofCol As Integer) As Model
        With gridEchelons.Cols
            Dim idColIndex As Integer = .Item("StringID").Index

            If ofCol >= .Count OrElse ofCol <= idColIndex Then Return Nothing

            Return mySOS.Models(ofCol - .Fixed - 1)
        End With
    End Function

    ''' <summary>
    ''' Fills the three summary rows for one model column. For example, multiplicity 10 with 7
    ''' committed gives Total 10, Available 3 and Used 7.
    ''' </summary>
    Private Sub ResetAvailability(ByVal col As Integer)
        Dim m = GetModel(col)

        Dim mult As Integer = mySOS.Multiplicity(m)
        Dim commit As Integer = mySOS.TotalCommitment(m)
        Dim avail As Integer = mult - commit

        gridEchelons(gridEchelons.Rows.Fixed + 0, col) = mult
        gridEchelons(gridEchelons.Rows.Fixed + 1, col) = avail
        gridEchelons(gridEchelons.Rows.Fixed + 2, col) = commit
    End Sub

    ''' <summary>
    ''' Columns must be built first, because loading rows writes quantities into the model columns
    ''' by position.
    ''' </summary>
    Private Sub RebuildEchelonTree()
        RebuildModelColumns()
        RebuildEchelonRows()
    End Sub

    ''' <summary>
    ''' A zero quantity clears the cell style so only non-zero assignments get the green fill.
    ''' </summary>
    Private Sub SetCellData(ByVal r As Integer, ByVal c As Integer, ByVal data As Integer)
        gridEchelons(r, c) = data
        gridEchelons.SetCellStyle(r, c, If(data = 0, Nothing, _nonZeroStyle))
    End Sub

    ''' <summary>
    ''' A press on the fixed columns or the StringID column switches to ListBox mode, where whole
    ''' rows are picked. Presses elsewhere go back to normal cell selection.
    ''' </summary>
    Private Sub gridEchelons_BeforeMouseDown(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles gridEchelons.BeforeMouseDown
        If gridEchelons.HitTest(e.X, e.Y).Column <= gridEchelons.Cols.Fixed Then
            gridEchelons.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Else
            gridEchelons.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Default
        End If
    End Sub

    ''' <summary>
    ''' A model column's header and summary cells (rows 0 to 3) are highlighted when every selected
    ''' node owns that model. A node's first two columns are highlighted when it owns every selected
    ''' model.
    ''' </summary>
    Private Sub ManageSelectionHilighting()
        Dim selRows = SelectedRows(gridEchelons, True)
        Dim selCols = SelectedColumns(gridEchelons, True)

        With gridEchelons.Cols
            For c As Integer = .Fixed + 1 To .Count - 1
                Dim m = GetModel(c)

                If m Is Nothing Then Continue For

                Dim stn As CellStyle = If(AllHaveInstancesOf(selRows, m), _hiliteHeaderStyle, Nothing)

                gridEchelons.SetCellStyle(0, c, stn)
                gridEchelons.SetCellStyle(1, c, stn)
                gridEchelons.SetCellStyle(2, c, stn)
                gridEchelons.SetCellStyle(3, c, stn)
            Next
        End With

        With gridEchelons.Rows
            For r As Integer = .Fixed To .Count - 1
                Dim stNode = GetStructureNode(r)

                If stNode Is Nothing Then Continue For

                Dim stn As CellStyle = If(IsContainedByAll(selCols, stNode), _hiliteHeaderStyle, Nothing)

                gridEchelons.SetCellStyle(r, 0, stn)
                gridEchelons.SetCellStyle(r, 1, stn)
            Next
        End With
    End Sub

    Private Sub gridEchelons_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridEchelons.SelChange
        ManageSelectionHilighting()
    End Sub

    ''' <summary>
    ''' Reloads a single echelon's row in place, found through its position in _allEchelons.
    ''' </summary>
    Private Sub LoadRowData(ByVal forEch As Echelon)
        Dim r As Integer = GetRowOf(forEch)

        With gridEchelons.Rows
            LoadRowData(.Item(r), forEch, r - .Fixed + 3)
        End With
    End Sub

    ''' <summary>
    ''' Marks the row as a tree node indented by the node's depth. It stores the node object in the
    ''' StringID cell, where GetEchelon later reads it, and writes one quantity per model in column
    ''' order.
    ''' </summary>
    Private Sub LoadRowData(ByVal r As C1.Win.C1FlexGrid.Row, ByVal stNode As StructureNode, _
                            ByVal ri As Integer)
        Dim stringIDColIndex As Integer = gridEchelons.Cols("StringID").Index

        r.IsNode = True
        r.Node.Level = stNode.Depth
        r.Caption = ri.ToString

        r(stringIDColIndex) = stNode

        Dim qc As Integer = 0

        For Each m In mySOS.Models
            SetCellData(r.Index, gridEchelons.Cols.Fixed + 1 + qc, stNode.OwnedModelQuantity(m))

            qc += 1
        Next

        r.Invalidate()
    End Sub

    ''' <summary>
    ''' Rows before Fixed + 4 are the header, the three summary rows and the system row, so they
    ''' have no echelon.
    ''' </summary>
    Private Function GetEchelon(ByVal ofRow As Integer) As Echelon
        With gridEchelons.Rows
            If ofRow < (.Fixed + 4) OrElse ofRow >= .Count Then Return Nothing

            Dim stringIDColIndex As Integer = gridEchelons.Cols("StringID").Index

            Return DirectCast(.Item(ofRow)(stringIDColIndex), Echelon)
        End With
    End Function

    Private Function GetEchelon(ByVal ofRow As Row) As Echelon
        Return GetEchelon(ofRow.Index)
    End Function

    ''' <summary>
    ''' The system row at Fixed + 3 maps to the system itself; every other row goes through
    ''' GetEchelon.
    ''' </summary>
    Private Function GetStructureNode(ByVal ofRow As Integer) As StructureNode
        If ofRow = (gridEchelons.Rows.Fixed + 3) Then Return mySOS

        Return GetEchelon(ofRow)
    End Function

    ''' <summary>
    ''' Column count is the fixed columns, plus the StringID column, plus one per model. Each model
    ''' column is named and captioned with the model's StringID and typed as Integer.
    ''' </summary>
    Private Sub RebuildModelColumns()
        Try
            ' BeginUpdate stops repainting during the rebuild. The Finally makes sure EndUpdate
            ' runs even if the rebuild throws.
            gridEchelons.BeginUpdate()

            Dim msos = mySOS.Models

            With gridEchelons.Cols
                .Count = .Fixed + 1 + msos.Count

                For c As Integer = 0 To msos.Count - 1
                    Dim [me] As Model = msos.Item(c)
                    Dim ci As Integer = .Fixed + c + 1

                    Dim col As C1.Win.C1FlexGrid.Column = .Item(ci)

                    col.Name = [me].StringID
                    col.Caption = [me].StringID
                    col.AllowSorting = False
                    col.DataType = GetType(Integer)
                Next
            End With
        Finally
            gridEchelons.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' _allEchelons is rebuilt first, because the row count and every row below the system row come
    ''' from its order.
    ''' </summary>
    Private Sub RebuildEchelonRows()
        Try
            gridEchelons.BeginUpdate()

            _allEchelons.Clear()

            For Each e As Echelon In mySOS.Subechelons
                LoadAllEchelons(e)
            Next

            Dim stringIDColIndex As Integer = gridEchelons.Cols("StringID").Index

            With gridEchelons.Rows
                ' Three summary rows plus the system row come before the echelons.
                .Count = .Fixed + 4 + _allEchelons.Count

                Dim srtr = .Item(.Fixed)

                srtr.Style = _infoStyle
                srtr.AllowEditing = False
                ' Summary rows hold no node in the StringID cell and are not tree nodes. Without
                ' this, a reused row could keep an old node object.
                srtr(stringIDColIndex) = Nothing
                srtr.Caption = "Total"
                srtr.IsNode = False

                Dim ravail = .Item(.Fixed + 1)

                ravail.Style = _infoStyle
                ravail.AllowEditing = False
                ravail.Caption = "Available"
                ravail(stringIDColIndex) = Nothing
                ravail.IsNode = False

                Dim ruseding = .Item(.Fixed + 2)

                ruseding.Style = _infoStyle
                ruseding.AllowEditing = False
                ruseding.Caption = "Used"
                ruseding(stringIDColIndex) = Nothing
                ruseding.IsNode = False

                Dim ri As Integer = .Fixed + 3

                ' Clearing the style undoes any summary style left on a reused row when the
                ' echelon count changes. Captions run from 1 for the system row.
                .Item(ri).Style = Nothing
                LoadRowData(.Item(ri), mySOS, ri - .Fixed - 2)

                ri += 1

                For Each [me] As Echelon In _allEchelons
                    .Item(ri).Style = Nothing
                    LoadRowData(.Item(ri), [me], ri - .Fixed - 2)

                    ri += 1
                Next
            End With

            ' Summary values depend on the full assignment data, so they are recomputed after all
            ' rows are loaded.
            ResetAllAvailabilities()
        Finally
            gridEchelons.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' ValidateEdit has already rejected text that is not an integer. This reads the committed
    ''' value and pushes it into the node, skipping summary rows and non-model columns.
    ''' </summary>
    Private Sub gridEchelons_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridEchelons.AfterEdit
        Dim stNode = GetStructureNode(e.Row)

        If stNode Is Nothing Then Return

        Dim m = GetModel(e.Col)

        If m Is Nothing Then Return

        Dim v As Object = gridEchelons(e.Row, e.Col)

        If v Is Nothing Then Return

        Dim vi As Integer = 0

        If Not Integer.TryParse(v.ToString, vi) Then Return

        SetQuantity(stNode, m, vi)
    End Sub

    ''' <summary>
    ''' Cancelling keeps the editor open on the bad text instead of committing it to the
    ''' Integer-typed cell.
    ''' </summary>
    Private Sub gridEchelons_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles gridEchelons.ValidateEdit
        Dim v As String = gridEchelons.Editor.Text
        Dim vi As Integer = 0

        If Not Integer.TryParse(v.ToString, vi) Then
            DisplayDataEntryError("Cannot assign a value of """ & v & """ to a quantity field.", _
                                    GetModel(e.Col), GetStructureNode(e.Row))

            e.Cancel = True
        End If
    End Sub

    Private Sub gridEchelons_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridEchelons.GridError
        DisplayDataEntryError(e.Exception, GetModel(e.Col), GetStructureNode(e.Row))
    End Sub

    ''' <summary>
    ''' Shows nothing when the shared cancellation dialog is set not to show. Otherwise the dialog
    ''' is titled with the model's quantity and the node's ID.
    ''' </summary>
    Private Sub DisplayDataEntryError(ByVal message As String, ByVal m As Model, ByVal stNode As StructureNode)
        If Not frmBase.MMPropChangeCanceled.WillShow Then Return

        frmBase.MMPropChangeCanceled.HeaderText = CreateCancelationLeadIn(m.StringID + " Quantity", stNode.StringID, 1)
        frmBase.MMPropChangeCanceled.Show(New Log(LogCategories.Error, message))
    End Sub

    ''' <summary>
    ''' Turns the exception into a message with the exception's type name, so grid errors share the
    ''' text-message path.
    ''' </summary>
    Private Sub DisplayDataEntryError(ByVal ex As Exception, ByVal m As Model, ByVal stNode As StructureNode)
        DisplayDataEntryError(ex.GetType.FullName + ": " + Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False), m, stNode)
    End Sub

    Private Function GetEchelonDataSource() As UIDObservableKeyedBindingList(Of Echelon)
        Return _allEchelons
    End Function

    ''' <summary>
    ''' Pre-order list of every echelon under the system. An echelon's index here plus Fixed + 4
    ''' gives its grid row.
    ''' </summary>
    Private _allEchelons As New UIDObservableKeyedBindingList(Of Echelon)

    ''' <summary>
    ''' Inverse of GetStructureNode: the system is at Fixed + 3, and echelon i in _allEchelons is at
    ''' Fixed + 4 + i.
    ''' </summary>
    Private Function GetRowOf(ByVal stNode As StructureNode) As Integer
        If stNode Is mySOS Then Return gridEchelons.Rows.Fixed + 3

        Return gridEchelons.Rows.Fixed + 4 + _allEchelons.IndexOf(DirectCast(stNode, Echelon))
    End Function

    ''' <summary>
    ''' Inverse of GetModel, using the same Fixed + 1 offset.
    ''' </summary>
    Private Function GetColOf(ByVal m As Model) As Integer
        Return gridEchelons.Cols.Fixed + 1 + mySOS.Models.IndexOf(m)
    End Function

    ''' <summary>
    ''' Also handles multiplicity changes on the system, since both alter the totals in the summary
    ''' rows. The cell is refreshed before the change's undo pack is pushed onto the form's undo
    ''' stack.
    ''' </summary>
    Private Sub stNode_ChangedOwnedModelQuantity(ByVal stNode As StructureNode, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles mySOS.ChangedOwnedModelQuantity, mySOS.ChangedModelMultiplicty
        RefreshData(stNode, args.Dependent)

        Me.NeedsChecks(False, True, True, False) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Rewriting the cell from the node puts back the value it really holds, so a rejected edit
    ''' does not stay on screen.
    ''' </summary>
    Private Sub stNode_ChangeOwnedModelQuantityCanceled(ByVal who As StructureNode, ByVal args As ModifyDependentValueCanceledEventArgs(Of Model, Integer)) Handles mySOS.ChangeOwnedModelQuantityCanceled
        DisplayCancellationReasons(args, True)
        RefreshData(who, args.Dependent)
    End Sub

    ''' <summary>
    ''' Models outside the system's list are ignored. For them GetColOf would return Fixed, the
    ''' StringID column, because IndexOf gives -1.
    ''' </summary>
    Private Sub RefreshData(ByVal stNode As StructureNode, ByVal m As Model)
        If Not mySOS.Models.Contains(m) Then Return

        Dim ci As Integer = GetColOf(m)

        SetCellData(GetRowOf(stNode), ci, stNode.OwnedModelQuantity(m))

        ResetAvailability(ci)
    End Sub

    ''' <summary>
    ''' Adding or removing an owned model is shown the same way as a quantity change, and its undo
    ''' pack is pushed too.
    ''' </summary>
    Private Sub stNode_ChangedOwnedModels(ByVal stNode As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedOwnedModel, mySOS.RemovedOwnedModel
        RefreshData(stNode, args.Item)

        Me.NeedsChecks(False, True, True, False) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Checks one row's echelon with the tester's echelon check, using GetEchelon to map the grid
    ''' row to its echelon.
    ''' </summary>
    Private Function UpdateRowErrorIndicator(ByVal ofRow As Integer) As Log
        Dim r As Row = gridEchelons.Rows(ofRow)

        Return UpdateRowError(Of Echelon)(r, Function(ech As Echelon) MySOSDataTester.Test(ech), _
                                          Function(row As Row) Me.GetEchelon(row), False)
    End Function

    ''' <summary>
    ''' Runs the echelon check over the grid's rows. It returns the run's log alone when no log is
    ''' given, otherwise the given log with it merged in.
    ''' </summary>
    Private Function UpdateAllRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Dim runLog = UpdateRowErrors(Of Echelon)(gridEchelons, Function(ech As Echelon) MySOSDataTester.Test(ech), _
                                                 Function(row As Row) Me.GetEchelon(row), True, False)
        If errLog Is Nothing Then Return runLog

        Return errLog.Merge(runLog)
    End Function

    ''' <summary>
    ''' Each model column's commitment log is merged into errLog. The loop starts after the StringID
    ''' column.
    ''' </summary>
    Private Function UpdateAllColErrorIndicators(Optional ByVal errLog As Log = Nothing, _
                                              Optional ByVal setIcon As Boolean = True) As Log
        ValidateLog(errLog)

        With gridEchelons.Cols
            For c As Integer = .Fixed + 1 To .Count - 1
                errLog.Merge(UpdateColErrorIndicator(c, setIcon))
            Next
        End With

        Return errLog
    End Function

    ''' <summary>
    ''' The column's log is kept in UserData so MouseMove can show it as a tooltip. It is set to
    ''' Nothing when empty, which clears the tooltip and the 13x13 header icon.
    ''' </summary>
    Private Function UpdateColErrorIndicator(ByVal colIndex As Integer, Optional ByVal setIcon As Boolean = True) As Log
        With gridEchelons.Cols
            If colIndex <= .Fixed OrElse colIndex >= .Count Then Return New Log()
        End With

        Dim errLog = MySOSDataTester.Test(GetModel(colIndex), Nothing)
        Dim errImage As Drawing.Bitmap = Nothing

        gridEchelons.Cols(colIndex).UserData = If(errLog.IsEmpty, Nothing, errLog)

        If setIcon AndAlso Not errLog.IsEmpty Then
            errImage = errLog.IconImage(13, 13)
        End If

        gridEchelons.SetCellImage(0, colIndex, errImage)

        Return errLog
    End Function

    ''' <summary>
    ''' A model list change alters the column layout and every row's quantity cells, so both columns
    ''' and rows are rebuilt.
    ''' </summary>
    Private Sub mySOS_ChangedModels(ByVal who As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel, mySOS.RemovedModel
        RebuildEchelonTree()

        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Any subechelon change can shift every later row, so all echelon rows are rebuilt and the ID
    ''' column is resized for the new names and indents.
    ''' </summary>
    Private Sub stNode_ChangedSubechelons(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon))
        RebuildEchelonRows()

        With gridEchelons
            .AutoSizeCol(.Cols("StringID").Index)
        End With

        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Rows are rebuilt before the removed subtree's handlers are detached.
    ''' </summary>
    Private Sub stNode_RemovedSubechelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.RemovedSubechelon
        stNode_ChangedSubechelons(who, args)

        RemoveAllEchelonListeners(args.Item)
    End Sub

    ''' <summary>
    ''' Rows are rebuilt first, then the whole new subtree is wired so its later changes reach the
    ''' grid.
    ''' </summary>
    Private Sub stNode_AddedSubechelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.AddedSubechelon
        stNode_ChangedSubechelons(who, args)

        AddAllEchelonListeners(args.Item)
    End Sub

    ''' <summary>
    ''' Tooltips cover only two areas: fixed header rows over columns (inCols) and fixed columns
    ''' beside data rows (inRows). Anywhere else the tooltip is cleared.
    ''' </summary>
    Private Sub gridEchelons_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridEchelons.MouseMove
        Dim tip As String = Nothing

        Dim r As Integer = gridEchelons.MouseRow
        Dim c As Integer = gridEchelons.MouseCol

        Dim inCols As Boolean = (c >= gridEchelons.Cols.Fixed) AndAlso _
                                (c < gridEchelons.Cols.Count) AndAlso _
                                (r < gridEchelons.Rows.Fixed) AndAlso _
                                (r >= 0)
        Dim inRows As Boolean = (r >= gridEchelons.Rows.Fixed) AndAlso _
                                (r < gridEchelons.Rows.Count) AndAlso _
                                (c < gridEchelons.Cols.Fixed) AndAlso _
                                (c >= 0)

        If Not inCols And Not inRows Then
            toolTip.SetToolTip(gridEchelons, tip)

            Return
        End If

        If inRows Then
            If r = gridEchelons.Rows.Fixed Then
                tip = "The total quantity of each model defined in the system of systems."

            ElseIf r = (gridEchelons.Rows.Fixed + 1) Then
                tip = "The number of each model yet to be assigned to an echelon or the " + _
                        "system of systems itself."

            ElseIf r = (gridEchelons.Rows.Fixed + 2) Then
                tip = "The number of each model already assigned to an echelon or the " + _
                        "system of systems itself."

            ElseIf r > gridEchelons.Rows.Frozen Then
                Dim errMsg As Object = gridEchelons.Rows(r).UserData

                If errMsg Is Nothing Then
                    tip = Nothing

                ElseIf TypeOf errMsg Is Log Then
                    tip = HTMLTabularLogData(DirectCast(errMsg, Log), False, True, 8, True)

                Else
                    tip = errMsg.ToString

                End If

            Else
                tip = Nothing

            End If

            toolTip.SetToolTip(gridEchelons, tip)

            Return
        End If

        ' The error tooltip shows only within 15 pixels of the column's left edge, adjusted by the
        ' horizontal scroll position. Elsewhere on the header it describes the column.
        Dim gridCol = gridEchelons.Cols(c)
        Dim errLog = gridCol.UserData
        Dim scroll As Integer = gridEchelons.ScrollPosition.X

        If errLog IsNot Nothing AndAlso e.X <= gridCol.Left + scroll + 15 Then
            tip = HTMLTabularLogData(DirectCast(errLog, Log), False, True, 12, True)
        Else
            tip = "The model-to-echelon assignments for model """ + gridCol.Caption + """."
        End If

        toolTip.SetToolTip(gridEchelons, tip)
    End Sub

    ''' <summary>
    ''' An empty selection gives False. Selected rows without a node, such as summary rows, are
    ''' skipped, so a selection made only of such rows gives True.
    ''' </summary>
    Private Function AllHaveInstancesOf(ByVal rows As Common.Collections.IReadOnlyCollection(Of C1.Win.C1FlexGrid.Row), ByVal m As Model) As Boolean
        If rows.Count = 0 Then Return False

        For Each gridRow In rows
            Dim stNode = GetStructureNode(gridRow.Index)

            If stNode Is Nothing Then Continue For

            If Not stNode.OwnedModels.ContainsKey(m.GUID) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Counterpart of AllHaveInstancesOf for columns: an empty selection gives False, and columns
    ''' without a model are skipped.
    ''' </summary>
    Private Function IsContainedByAll(ByVal cols As Common.Collections.IReadOnlyCollection(Of C1.Win.C1FlexGrid.Column), ByVal stNode As StructureNode) As Boolean
        If cols.Count = 0 Then Return False

        For Each gridCol In cols
            Dim m = GetModel(gridCol.Index)

            If m Is Nothing Then Continue For

            If Not stNode.OwnedModels.ContainsKey(m.GUID) Then Return False
        Next

        Return True
    End Function

#Region "Constructors"

    ''' <summary>
    ''' Parameterless constructor kept for the designer; it does not set up a system of systems.
    ''' </summary>
    Protected Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As Utilities)
        MyBase.New(sos, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#End Region

End Class
