' Handles grid and drop-down events for a microgrid design-option editor covering lines, node
' insertions, bus options, batteries, UPS units and generators. The grids display related objects
' through GetUnboundValue handlers. Each DropDownClosed handler calls the matching handler again
' to refresh the drop-down's shown value after an edit. BeforeEdit and BeforeDropDownOpen handlers
' load the current row's object, and the design option selected in gridDesOpts, into shared
' editors (_lSpecEditor, _lineNodeEditor, _breakNodeEditor, _lineSelector). DropDownClosed
' handlers then write the editor's choice back, so the grid's current Row and Col must still point
' at the edited cell when the drop-down closes.
Imports System.ComponentModel
Imports MDT.ClassExtenders.GUI
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1Command
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities
Imports Common.Identified
Imports Common.Entities.DesignOption
Imports Common.Entities.DesignOption.Microgrid
Imports Common.Tuples

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region "Fields"

#End Region 'Fields

#Region "Microgrid Components Tab"
    ''' <summary>
    ''' Runs after the battery spec drop-down closes and resynchronises the drop-down's value with
    ''' what the grid cell now shows.
    ''' </summary>
    Private Sub cddcBatSpecs_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcBatSpecs.DropDownClosed

        ' The drop-down event carries no cell, so the grid's current cell is taken to be the one
        ' being edited.
        Dim row As Int32 = gridBats.Row
        Dim col As Int32 = gridBats.Col

        ' Columns are looked up by name on every call, so the indexes follow the current column
        ' layout even after reordering.
        Dim specColInd As Int32 = gridBats.Cols("SpecificationsCol").Index
        Dim baselineSpecColInd As Int32 = gridBats.Cols("BaselineSpecCol").Index

        ' Both spec columns share this drop-down, so either one triggers the refresh; any other
        ' column leaves the drop-down untouched.
        If col = specColInd OrElse col = baselineSpecColInd Then
            ' A fresh argument object with a Nothing value is passed so the grid's own
            ' unbound-value handler fills in exactly what the cell would display.
            Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridBats_GetUnboundValue(gridBats, GetUnboundArgs)

            cddcBatSpecs.Value = GetUnboundArgs.Value
        End If
    End Sub

    ''' <summary>
    ''' Moves focus into the UPS spec editor as soon as its drop-down opens, so keyboard input goes
    ''' to the editor and not to the grid.
    ''' </summary>
    Private Sub cddcUPSSpecs_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cddcUPSSpecs.DropDownOpened

        Me._upsSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Same refresh as the battery drop-down, applied to gridUPSs and cddcUPSSpecs.
    ''' </summary>
    Private Sub cddcUPSSpecs_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcUPSSpecs.DropDownClosed

        Dim row As Int32 = Me.gridUPSs.Row
        Dim col As Int32 = Me.gridUPSs.Col

        Dim specColInd As Int32 = Me.gridUPSs.Cols("SpecificationsCol").Index
        Dim baselineSpecColInd As Int32 = Me.gridUPSs.Cols("BaselineSpecCol").Index

        If col = specColInd OrElse col = baselineSpecColInd Then
            Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridUPSs_GetUnboundValue(Me.gridUPSs, GetUnboundArgs)

            Me.cddcUPSSpecs.Value = GetUnboundArgs.Value
        End If
    End Sub
#End Region 'Microgrid Components Tab

#Region "DockChanged Preventions"
    ''' <summary>
    ''' Forces the dock back to Fill whenever anything changes it.
    ''' </summary>
    Private Sub ccdDef_DockChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ccdDef.DockChanged

        ' Prevent tab docking visual issues
        RemoveHandler ccdDef.DockChanged, AddressOf ccdDef_DockChanged
        ' The handler is detached first because assigning Dock raises DockChanged again, which
        ' would otherwise call this handler recursively.
        ccdDef.Dock = DockStyle.Fill
        AddHandler ccdDef.DockChanged, AddressOf ccdDef_DockChanged
    End Sub

    ''' <summary>
    ''' Same re-entrancy guard as ccdDef, applied to the bus assets panel.
    ''' </summary>
    Private Sub ccdBusAssets_DockChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ccdBusAssets.DockChanged

        ' Prevent tab docking visual issues
        RemoveHandler ccdBusAssets.DockChanged, AddressOf ccdBusAssets_DockChanged
        ccdBusAssets.Dock = DockStyle.Fill
        AddHandler ccdBusAssets.DockChanged, AddressOf ccdBusAssets_DockChanged
    End Sub
#End Region 'DockChanged Preventions

#Region "Bus Components Tab"

#Region "Copy/Paste"
    ''' <summary>
    ''' Shared Ctrl+C / Ctrl+V handling for any entity grid. Ctrl+C copies the selected bound rows
    ''' to the clipboard. Ctrl+V pastes into forList, tagging the items with tag and reporting
    ''' errors through MMPasteErrors. Other keys leave evtArgs.Handled unchanged, so callers can
    ''' test it to see whether the key was consumed.
    ''' </summary>
    Private Sub HandleCopyPaste(Of EntityT As Entity) _
        (ByVal forGrid As C1FlexGrid, ByVal forList As IKeyedCollectionWithUndo(Of Guid, EntityT), _
         ByVal tag As String, ByVal evtArgs As KeyEventArgs)

        Dim ctrlPressed As Boolean = evtArgs.Control
        If ctrlPressed AndAlso evtArgs.KeyCode = Keys.C Then
            CopyItemsToClipboard(Of EntityT)(GetSelectedBoundRowItems(Of EntityT)(forGrid), _
                                 "Archive", Nothing, Nothing)
            ' Marking the key handled lets callers such as gridLines_KeyDown skip their own key
            ' processing for the same keystroke.
            evtArgs.Handled = True
        ElseIf ctrlPressed AndAlso evtArgs.KeyCode = Keys.V Then
            PasteItemsFromClipboard(Of Guid, EntityT)(forList, forGrid, True, tag, Me.myMicrogrid.GetTypeAndIDString, MMPasteErrors, myMicrogrid)
            evtArgs.Handled = True
        End If
    End Sub
#End Region 'Copy/Paste

#Region "Design Option Rows"
    ''' <summary>
    ''' Key handling for the lines grid. Copy and paste go first; Delete runs only if the keystroke
    ''' was not already consumed.
    ''' </summary>
    Private Sub gridLines_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles gridLines.KeyDown

        ' The lines shown belong to the design option selected in gridDesOpts, so that option's
        ' Lines collection is the target for paste and delete.
        Dim selectedOpt As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)

        HandleCopyPaste(Of Line)(gridLines, selectedOpt.Lines, "Line", e)

        ' Delete key
        If Not e.Handled AndAlso e.KeyCode = Keys.Delete Then
            Dim firstNodeColInd As Int32 = Me.gridLines.Cols("FirstNodeCol").Index
            Dim secondNodeColInd As Int32 = Me.gridLines.Cols("SecondNodeCol").Index
            ' Selection c1..c2 gives the selected column span; only the columns matter for
            ' choosing between clearing nodes and deleting whole lines.
            Dim selRange As CellRange = Me.gridLines.Selection

            ' If the whole selection is within both node columns (and not in the specs column or
            ' any other irrelevant column), assume that we mean to only delete the node
            ' information rather than the whole line.
            If selRange.c1 >= firstNodeColInd AndAlso _
               selRange.c2 <= secondNodeColInd Then
                ' Every selected line is affected, not only the current row.
                Dim selItems As IReadOnlyCollection(Of Line) = _
                    GetSelectedBoundRowItems(Of Line)(gridLines)

                Dim affectedNodesDesc As String
                ' Builds the undo description. For example, c1 = c2 = FirstNodeCol gives "first
                ' node", and c1 = FirstNodeCol, c2 = SecondNodeCol gives "both nodes".
                If selRange.c1 = selRange.c2 Then
                    If selRange.c1 = firstNodeColInd Then
                        affectedNodesDesc = "first node"
                    Else
                        affectedNodesDesc = "second node"
                    End If
                Else
                    affectedNodesDesc = "both nodes"
                End If
                ' A descriptive undo text is built only when more than one line is selected; a
                ' single line gets an empty description.
                Dim pack As New UndoPack(If(selItems.Count > 1, "Clear " & affectedNodesDesc & " from multiple lines.", String.Empty))

                For Each selItem As Line In selItems
                    ' Walks each selected column, but only the two node columns change anything;
                    ' any other column inside the span is skipped.
                    For colInd As Int32 = selRange.c1 To selRange.c2
                        If colInd = firstNodeColInd Then
                            ' Passing the pack records each cleared node in one shared undo step,
                            ' so a single undo restores every line.
                            selItem.FirstNode(pack) = Nothing
                        ElseIf colInd = secondNodeColInd Then
                            selItem.SecondNode(pack) = Nothing
                        End If
                    Next
                Next
            Else
                ' Outside the node columns, Delete removes the selected lines from the design
                ' option. The key counts as handled only if at least one line was actually
                ' deleted.
                e.Handled = DeleteSelectedItems(Of Guid, Line)(Me.gridLines, _
                                                               selectedOpt.Lines, _
                                                               EachWordUpper(GetTypeName(Of Line)()), _
                                                               selectedOpt.GetTypeAndIDString(), _
                                                               Nothing, _
                                                               False) > 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supplies the displayed value for unbound cells in the lines grid. The spec and "Unrel"
    ''' helpers are tried first, and the node columns are filled only when neither helper returns
    ''' True.
    ''' </summary>
    Private Sub gridLines_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
        Handles gridLines.GetUnboundValue

        If Not GetGridSpecColUnboundValue(Of LineSpec, Line)(gridLines, e) AndAlso Not _
           GetGridUnrelUnboundValue(Me.gridLines, e) Then
            Dim firstNodeColInd As Int32 = Me.gridLines.Cols("FirstNodeCol").Index
            Dim secondNodeColInd As Int32 = Me.gridLines.Cols("SecondNodeCol").Index

            ' Rows with no bound Line, such as the new-row line, leave e.Value as Nothing and so
            ' show blank.
            Dim rowLine As Line = GetBoundRowItem(Of Line)(gridLines, e.Row)

            If rowLine IsNot Nothing Then
                If e.Col = firstNodeColInd Then
                    e.Value = rowLine.FirstNode
                ElseIf e.Col = secondNodeColInd Then
                    e.Value = rowLine.SecondNode
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supplies the node and line objects shown in the node insertion grid. Rows without a bound
    ''' insertion stay blank.
    ''' </summary>
    Private Sub gridNodeInserts_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
        Handles gridNodeInserts.GetUnboundValue

        Dim nodeColInd As Int32 = Me.gridNodeInserts.Cols("NodeCol").Index
        Dim lineColInd As Int32 = Me.gridNodeInserts.Cols("LineCol").Index

        Dim nodeIns As MicrogridDesignOptionNodeInsertion = GetBoundRowItem(Of MicrogridDesignOptionNodeInsertion)(gridNodeInserts, e.Row)

        If nodeIns IsNot Nothing Then
            If e.Col = nodeColInd Then
                e.Value = nodeIns.Node
            ElseIf e.Col = lineColInd Then
                e.Value = nodeIns.Line
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing IncludedDesignOptions after a node edit discards the editor's node list;
    ''' gridLines_BeforeEdit sets it again from the selected design option before the next node
    ''' edit.
    ''' </summary>
    Private Sub gridLines_AfterEdit(ByVal sender As System.Object, ByVal e As RowColEventArgs) _
        Handles gridLines.AfterEdit

        'If the line nodes col changed rebuild the node list for the selector

        Dim firstNodeColIndex As Int32 = Me.gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeColInd As Int32 = Me.gridLines.Cols("SecondNodeCol").Index

        If e.Col = firstNodeColIndex OrElse e.Col = secondNodeColInd Then
            Me._lineNodeEditor.IncludedDesignOptions = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Prepares the shared editors before a cell in the lines grid is edited. If either the
    ''' failure-mode or the fragility-curve helper returns True, that helper has taken the edit and
    ''' nothing else here runs.
    ''' </summary>
    Private Sub gridLines_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) _
        Handles gridLines.BeforeEdit

        If Not fmGrid_BeforeEdit_For_FailModes(sender, e) AndAlso Not fmGrid_BeforeEdit_For_FragCurves(sender, e) Then
            Dim specsColIndex As Int32 = Me.gridLines.Cols("SpecificationsCol").Index
            Dim failmodescolind As Int32 = Me.gridLines.Cols("FailModes").Index
            Dim firstNodeColIndex As Int32 = Me.gridLines.Cols("FirstNodeCol").Index
            Dim secondNodeColInd As Int32 = Me.gridLines.Cols("SecondNodeCol").Index
            Dim baselineSpecColInd As Int32 = Me.gridLines.Cols("BaselineSpecCol").Index
            Dim curveColgrdtrans As Int32 = Me.gridLines.Cols("FragCurves").Index

            ' All remaining editor setup depends on the Line bound to the edited row.
            Dim rowLine As Line = GetBoundRowItem(Of Line)(gridLines, e.Row)
            If rowLine Is Nothing Then
                ' With no Line behind the row, editing is cancelled for the specs, failure-mode,
                ' both node and fragility-curve columns, since they have no object to write to;
                ' other columns may still be edited.
                e.Cancel = (e.Col = specsColIndex OrElse e.Col = failmodescolind) OrElse (e.Col = firstNodeColIndex OrElse e.Col = secondNodeColInd) OrElse e.Col = curveColgrdtrans
                Return
            End If

            ' The node choices are limited to the design option currently selected in gridDesOpts.
            Dim selectedMGopt As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)

            ' One spec editor serves both spec columns; SelectBaselineSpec tells it which of the
            ' line's specs to edit.
            If specsColIndex = e.Col Then
                _lSpecEditor.Line = rowLine
                _lSpecEditor.SelectBaselineSpec = False
            ElseIf baselineSpecColInd = e.Col Then
                _lSpecEditor.Line = rowLine
                _lSpecEditor.SelectBaselineSpec = True
            ElseIf firstNodeColIndex = e.Col Then
                ' Preselects the line's current first node. The list holds zero items if the line
                ' has none, and one item otherwise.
                Dim nodeList As New List(Of IMicrogridNode)(1)
                If rowLine IsNot Nothing Then
                    If rowLine.HasFirstNode Then
                        nodeList.Add(rowLine.FirstNode)
                    End If
                End If
                ' Every include flag is switched on, so the editor's other filters do not narrow
                ' the node choices; IncludedDesignOptions does the restricting.
                Me._lineNodeEditor.SetIncludeValues(True, True, True, True,
                                                 True, True, True, True,
                                                 True, True, True, True,
                                                 True, True, True)
                Me._lineNodeEditor.IncludedDesignOptions = New List(Of MicrogridDesignOption)(1) _
                                                               From {selectedMGopt}
                ' Selections is set last, after the include flags and design options are
                ' configured.
                Me._lineNodeEditor.Selections = nodeList
            ElseIf secondNodeColInd = e.Col Then
                Dim nodeList As New List(Of IMicrogridNode)(1)
                If rowLine IsNot Nothing Then
                    If rowLine.HasSecondNode Then
                        nodeList.Add(rowLine.SecondNode)
                    End If
                End If
                Me._lineNodeEditor.SetIncludeValues(True, True, True, True,
                                                True, True, True, True,
                                                True, True, True, True,
                                                True, True, True)
                Me._lineNodeEditor.IncludedDesignOptions = New List(Of MicrogridDesignOption)(1) _
                                                               From {selectedMGopt}
                Me._lineNodeEditor.Selections = nodeList
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares the break-node editor for the node insertion grid in the same way as the line node
    ''' columns.
    ''' </summary>
    Private Sub gridNodeInserts_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) _
        Handles gridNodeInserts.BeforeEdit

        Dim nodeColInd As Int32 = Me.gridNodeInserts.Cols("NodeCol").Index

        Dim nodeIns As MicrogridDesignOptionNodeInsertion = GetBoundRowItem(Of MicrogridDesignOptionNodeInsertion)(gridNodeInserts, e.Row)
        If nodeIns Is Nothing Then
            ' Only the node column needs a bound insertion; on a row without one, edits to other
            ' columns are not cancelled here.
            e.Cancel = (e.Col = nodeColInd)
            Return
        End If

        If nodeColInd = e.Col Then
            Dim selectedMGopt As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)

            Dim nodeList As New List(Of IMicrogridNode)(1)
            ' Preselects the insertion's current node when it has one; otherwise the editor opens
            ' with no selection.
            If nodeIns IsNot Nothing AndAlso nodeIns.Node IsNot Nothing Then
                nodeList.Add(nodeIns.Node)
            End If
            Me._breakNodeEditor.SetIncludeValues(True, True, True, True,
                                             True, True, True, True,
                                             True, True, True, True,
                                             True, True, True)
            Me._breakNodeEditor.IncludedDesignOptions = New List(Of MicrogridDesignOption)(1) _
                                                            From {selectedMGopt}
            Me._breakNodeEditor.Selections = nodeList
        End If
    End Sub

    Private Sub cddcLineSpecs_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cddcLineSpecs.DropDownOpened

        Me._lSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the line spec drop-down from the grid after it closes, using the same
    ''' unbound-value path the grid uses to draw the cell.
    ''' </summary>
    Private Sub cddcLineSpecs_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcLineSpecs.DropDownClosed

        Dim row As Int32 = Me.gridLines.Row
        Dim col As Int32 = Me.gridLines.Col

        Dim specColInd As Int32 = Me.gridLines.Cols("SpecificationsCol").Index
        Dim baselineSpecColInd As Int32 = Me.gridLines.Cols("BaselineSpecCol").Index

        If col = specColInd OrElse col = baselineSpecColInd Then
            Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridLines_GetUnboundValue(Me.gridLines, GetUnboundArgs)

            Me.cddcLineSpecs.Value = GetUnboundArgs.Value
        End If
    End Sub

    Private Sub cddcLineNodes_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cddcLineNodes.DropDownOpened

        Me._lineNodeEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Writes the node chosen in _lineNodeEditor into the current line's first or second node, then
    ''' refreshes the drop-down text and redraws the row.
    ''' </summary>
    Private Sub cddcLineNodes_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcLineNodes.DropDownClosed

        Dim fnColInd As Int32 = Me.gridLines.Cols("FirstNodeCol").Index
        Dim snColInd As Int32 = Me.gridLines.Cols("SecondNodeCol").Index

        Dim row As Int32 = Me.gridLines.Row
        Dim col As Int32 = Me.gridLines.Col

        ' Only the two node columns use this drop-down; any other current column leaves the line
        ' unchanged.
        If col = fnColInd OrElse col = snColInd Then
            Dim rowLine As Line = GetBoundRowItem(Of Line)(gridLines, row)
            If rowLine IsNot Nothing Then
                If col = fnColInd Then
                    ' FirstOrDefault takes the first chosen node. An empty selection gives
                    ' Nothing, which clears the node.
                    rowLine.FirstNode = Me._lineNodeEditor.Selections.FirstOrDefault()
                ElseIf col = snColInd Then
                    rowLine.SecondNode = Me._lineNodeEditor.Selections.FirstOrDefault()
                End If

                ' Re-reads the cell value through the grid's own handler, so the text matches what
                ' the cell will draw.
                Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)

                Me.gridLines_GetUnboundValue(Me.gridLines, GetUnboundArgs)
                ' Text is set only while the drop-down is shown. A Nothing value becomes an empty
                ' string rather than being passed to ToString.
                If Me.cddcLineNodes.Visible Then
                    Me.cddcLineNodes.Text = If(GetUnboundArgs.Value Is Nothing,
                                               String.Empty, GetUnboundArgs.Value.ToString())
                End If

                ' The grid caches drawn unbound values, so the row is invalidated to repaint it
                ' with the new node.
                Me.gridLines.Rows(row).Invalidate()
            End If
        End If
    End Sub

    Private Sub cddcBreakNodes_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) _
       Handles cddcBreakNodes.DropDownOpened

        Me._breakNodeEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Writes the node chosen in _breakNodeEditor into the current insertion, then refreshes the
    ''' drop-down value and redraws the row.
    ''' </summary>
    Private Sub cddcBreakNodes_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcBreakNodes.DropDownClosed

        Dim nodeColInd As Int32 = Me.gridNodeInserts.Cols("NodeCol").Index

        Dim row As Int32 = Me.gridNodeInserts.Row
        Dim col As Int32 = Me.gridNodeInserts.Col

        If col = nodeColInd Then
            Dim nodeIns As MicrogridDesignOptionNodeInsertion = GetBoundRowItem(Of MicrogridDesignOptionNodeInsertion)(gridNodeInserts, row)
            If nodeIns IsNot Nothing Then
                If col = nodeColInd Then
                    ' An empty selection stores Nothing as the insertion's node.
                    nodeIns.Node = Me._breakNodeEditor.Selections.FirstOrDefault()
                End If

                Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)

                Me.gridNodeInserts_GetUnboundValue(Me.gridNodeInserts, GetUnboundArgs)
                Me.cddcBreakNodes.Value = GetUnboundArgs.Value

                ' Invalidating the row makes the grid fetch the new value through
                ' gridNodeInserts_GetUnboundValue.
                Me.gridNodeInserts.Rows(row).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before the line picker opens. It prevents opening on rows with nothing to edit and
    ''' otherwise preselects the insertion's current line.
    ''' </summary>
    Private Sub cddcLine_BeforeDropDownOpen(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles cddcLine.BeforeDropDownOpen

        Dim lineColInd As Int32 = Me.gridNodeInserts.Cols("LineCol").Index

        Dim row As Int32 = Me.gridNodeInserts.Row
        Dim col As Int32 = Me.gridNodeInserts.Col

        If col = lineColInd Then
            Dim nodeIns As MicrogridDesignOptionNodeInsertion = GetBoundRowItem(Of MicrogridDesignOptionNodeInsertion)(gridNodeInserts, row)

            ' Cancelling here keeps the picker from opening on a row with no bound insertion, such
            ' as the new-row line.
            If nodeIns Is Nothing Then
                e.Cancel = True
                Return
            End If

            ' Preselecting the current line lets the user see and keep the existing choice.
            Me._lineSelector.SelectedLine = nodeIns.Line
        End If
    End Sub

    Private Sub cddcLine_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cddcLine.DropDownOpened

        Me._lineSelector.GrabFocus()
    End Sub

    ''' <summary>
    ''' Stores the line picked in _lineSelector on the current insertion, then refreshes the
    ''' drop-down value and the row.
    ''' </summary>
    Private Sub cddcLine_DropDownClosed(ByVal sender As System.Object, ByVal e As DropDownClosedEventArgs) _
        Handles cddcLine.DropDownClosed

        Dim lineColInd As Int32 = Me.gridNodeInserts.Cols("LineCol").Index

        Dim row As Int32 = Me.gridNodeInserts.Row
        Dim col As Int32 = Me.gridNodeInserts.Col

        If col = lineColInd Then
            Dim nodeIns As MicrogridDesignOptionNodeInsertion = GetBoundRowItem(Of MicrogridDesignOptionNodeInsertion)(gridNodeInserts, row)

            If nodeIns IsNot Nothing Then
                If col = lineColInd Then
                    ' Whatever SelectedLine holds is stored, including Nothing.
                    nodeIns.Line = Me._lineSelector.SelectedLine
                End If

                Dim GetUnboundArgs As New UnboundValueEventArgs(row, col, Nothing)

                Me.gridNodeInserts_GetUnboundValue(Me.gridNodeInserts, GetUnboundArgs)
                Me.cddcLine.Value = GetUnboundArgs.Value

                Me.gridNodeInserts.Rows(row).Invalidate()
            End If
        End If
    End Sub
#End Region 'Design Option Rows

#Region "Bus Assets"
    ''' <summary>
    ''' Replaces the grid's built-in new row with a dialog-driven flow that either reuses a chosen
    ''' bus or creates a new one, then adds a bus option for it to the selected design option.
    ''' </summary>
    Private Sub gridBusOpts_BeforeAddRow(ByVal sender As Object, ByVal e As RowColEventArgs) _
        Handles gridBusOpts.BeforeAddRow

        ' The grid's own row add is always cancelled; the new BusDesignOption is added to the
        ' selected design option's BusOptions instead.
        e.Cancel = True

        Dim theBus As Bus = Nothing
        ' The bus dialog is limited to the currently selected design option.
        Dim includedDesignOptions As New UIDHashSet(Of MicrogridDesignOption)(1)
        Dim selectedDesignOption As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
        includedDesignOptions.Add(selectedDesignOption)

        ' Collects each distinct bus already used by a bus option in any design option and passes
        ' it to the dialog as TabooBusses. Bus options without a bus are skipped.
        Dim busTaboos As New List(Of Bus)(10)
        For Each mgDesOpt As MicrogridDesignOption In myMicrogrid.DesignOptions
            For Each busOpt As BusDesignOption In mgDesOpt.BusOptions
                If busOpt.Bus IsNot Nothing AndAlso Not busTaboos.Contains(busOpt.Bus) Then busTaboos.Add(busOpt.Bus)
            Next
        Next

        Dim dlgRes As DialogResult = DialogResult.Cancel
        Dim selectedObjs As IReadOnlyCollection(Of Bus) = Nothing
        ' The Using block disposes the dialog, but Selections is read before it closes so the
        ' chosen buses survive.
        Using selectionForm As New frmSelectBus(myMicrogrid)
            selectionForm.IncludedDesignOptions = includedDesignOptions
            selectionForm.TabooBusses = busTaboos
            dlgRes = selectionForm.ShowDialog()
            selectedObjs = selectionForm.Selections
        End Using
        ' Only Cancel aborts. Any other result continues, even with no selection, and then a new
        ' bus is created.
        If dlgRes = DialogResult.Cancel Then Return

        ' Gathers every bus of the microgrid plus each bus referenced by any bus option, as the
        ' collection GenerateTempName receives when naming a new bus.
        Dim startBusses As New UIDHashSet(Of Bus)(myMicrogrid.Busses)
        For Each mgDesOpt As MicrogridDesignOption In myMicrogrid.DesignOptions
            For Each busOpt As BusDesignOption In mgDesOpt.BusOptions
                startBusses.Add(busOpt.Bus)
            Next
        Next

        ' Only the first selected bus is used. No selection, or a Nothing collection, yields
        ' Nothing and leads to creating a new bus.
        theBus = If(selectedObjs Is Nothing, Nothing, selectedObjs.FirstOrDefault())

        If theBus Is Nothing Then
            theBus = New Bus(selectedDesignOption.Microgrid,
                             GenerateTempName(Of Bus)("Bus", 1, startBusses))

            ' The new bus's properties dialog runs before the bus option is built; its result is
            ' not checked, so the bus is added either way.
            Using frmSetProp As New frmSetBusProperties(theBus, GetParentSubformUtilites(Me))
                frmSetProp.ShowDialog()
            End Using
        End If

        ' The option's temporary name is generated against the selected design option's existing
        ' bus options, starting from "Bus Option" and 1.
        Dim newBusOpt As New BusDesignOption(theBus, _
                                             GenerateTempName(Of BusDesignOption)("Bus Option", 1, _
                                                          selectedDesignOption.BusOptions))

        selectedDesignOption.BusOptions.Add(newBusOpt)
    End Sub
#End Region 'Bus Assets

#End Region 'Bus Components Tab

#Region "Bus Assets Tab"

#Region "Batteries Context Menu"
    ''' <summary>
    ''' Decides whether the battery copy-down menu may open.
    ''' </summary>
    Private Sub cmsBats_Opening(ByVal sender As System.Object, ByVal e As CancelEventArgs) _
        Handles cmsBats.Opening

        ' CheckShouldCopyDown decides first; the column test below runs only if that check allows
        ' the menu.
        e.Cancel = Not CheckShouldCopyDown(Me, gridBats)
        If Not e.Cancel Then
            ' The selection must reach past the StringID column. For example, if StringID is
            ' column 2, a selection over columns 1–2 cancels the menu, while one over 1–4 opens
            ' it.
            If Me.gridBats.Selection.c2 <= Me.gridBats.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the current battery's values, for each copyable column inside the selected column
    ''' span, to every battery below it in the selected bus option.
    ''' </summary>
    Private Sub cmsItemCopyDownBats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmsItemCopyDownBats.Click

        Dim selRange As CellRange = gridBats.Selection
        Dim specsColInd As Int32 = Me.gridBats.Cols("SpecificationsCol").Index
        Dim baselineSpecsColInd As Int32 = Me.gridBats.Cols("BaselineSpecCol").Index
        Dim failmodesColInd As Int32 = Me.gridBats.Cols("FailModes").Index
        Dim notesColInd As Int32 = Me.gridBats.Cols("Notes").Index
        Dim curveColInd As Int32 = Me.gridBats.Cols("FragCurves").Index

        ' The grid's current row is the source battery; its position in the bus option's Batteries
        ' list marks where copying starts.
        Dim bat As Battery = GetBoundRowItem(Of Battery)(gridBats, gridBats.Row)
        Dim busOpt As BusDesignOption = GetSelectedBoundRowItem(Of BusDesignOption)(gridBusOpts)
        Dim batInd As Int32 = busOpt.Batteries.IndexOf(bat)

        ' One sequential undo pack collects every copy made below, so a single undo reverses the
        ' whole copy-down.
        Dim pack2 As New UndoPack("Copy all selected items from " & bat.GetTypeAndIDString & _
                                      " down to all batteries below.",
                                      ICompoundUndoable.BehaviorType.Sequential)

        ' A column is copied only when it lies inside the selection span. For example, with c1 = 3
        ' and c2 = 6, a specs column at 5 is copied but one at 7 is not.
        If selRange.c1 <= specsColInd AndAlso selRange.c2 >= specsColInd Then
            CopySpecsDown(Of BatterySpec, Battery)(busOpt.Batteries, batInd, True, pack2)
        End If

        If selRange.c1 <= baselineSpecsColInd AndAlso selRange.c2 >= baselineSpecsColInd Then
            CopyBaselineSpecDown(Of BatterySpec, Battery)(busOpt.Batteries, batInd, pack2)
        End If

        If selRange.c1 <= failmodesColInd AndAlso selRange.c2 >= failmodesColInd Then
            CopyFailureModesDown(Of Battery)(busOpt.Batteries, batInd, True, pack2)
        End If

        If selRange.c1 <= curveColInd AndAlso selRange.c2 >= curveColInd Then
            CopyFragilityCurvesDown(Of Battery)(busOpt.Batteries, batInd, True, pack2)
        End If

        If selRange.c1 <= notesColInd AndAlso selRange.c2 >= notesColInd Then
            ' Covers indexes batInd + 1 to Count - 1. For example, with 5 batteries and the source
            ' at index 1, indexes 2, 3 and 4 receive its notes; if the source is last, nothing
            ' changes.
            For belowInd As Int32 = batInd + 1 To busOpt.Batteries.Count - 1
                busOpt.Batteries(belowInd).Notes(pack2) = bat.Notes
            Next
        End If
    End Sub

#End Region 'Batteries Context Menu

#Region "DG's Context Menu"

    ''' <summary>
    ''' Decides whether the generator context menu may open, using the same CheckShouldCopyDown and
    ''' StringID column rules as the battery menu.
    ''' </summary>
    Private Sub cmsDGens_Opening(ByVal sender As System.Object, ByVal e As CancelEventArgs) _
        Handles cmsDGens.Opening

        e.Cancel = Not CheckShouldCopyDown(Me, gridDGens)
        If Not e.Cancel Then
            ' Cancels the menu when the selection ends at or before the StringID column of
            ' gridDGens.
            If Me.gridDGens.Selection.c2 <= Me.gridDGens.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region 'DG's Context Menu

#End Region 'Bus Assets Tab
End Class
