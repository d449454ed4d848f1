' Shows the nodes of a water network, and optionally those of chosen design options, as a
' checkable tree in a drop-down grid, and keeps the set of checked nodes. Any change to the
' network, the included design options or the node-type filters ends in RebuildNodeGrid.
' RebuildNodeGrid truncates the grid and rewrites a root label, one section per node type and a
' subtree per design option, taking each node row's check from the selection set. Checking a cell
' updates _selections, then ResetSelectionChecks re-syncs every check box. Node-type visibility
' lives in one BitArray that the Include properties, the filter menu and the grid builder all
' share.
Imports C1.Win.C1FlexGrid
Imports MDT.WaterNetworkModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Util
Imports C1Common.FlexGrid

Public Class ucWaterNodeSelector
    Inherits C1.Win.C1Input.DropDownForm

    Public Enum SelectionModeEnum
        [Single]
        Multiple
    End Enum

    ''' <summary>
    ''' Indexes into _includeBools and tags the filter menu items. None is the last value, so the
    ''' real types occupy bit indices 0 to 4, and None doubles as the "no single type" answer of
    ''' GetOnlyIncludedItems.
    ''' </summary>
    Private Enum IncludeBools
        Pumps
        Valves
        Junctions
        Tanks
        Reservoirs

        None
    End Enum

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses on RebuildCallback and
    ''' myWaterNet_RemovedDesignOption follow whatever network this field holds. Design option
    ''' events are wired by hand instead.
    ''' </summary>
    Protected WithEvents myWaterNet As WaterNetwork
    Public Property WaterNetwork As WaterNetwork
        Get
            Return Me.myWaterNet
        End Get
        Set(value As WaterNetwork)
            ' Assigning the same instance does nothing, so handlers are never detached and
            ' re-added twice, and no redundant rebuild happens.
            If value Is Me.myWaterNet Then Return
            Me.RemoveWaterNetworkHandlers()
            Me.myWaterNet = value
            Me.AddWaterNetworkHandlers()
            Me.RebuildNodeGrid()
        End Set
    End Property

    Private _selMode As SelectionModeEnum = SelectionModeEnum.Single
    Public Property SelectionMode As SelectionModeEnum
        Get
            Return Me._selMode
        End Get
        Set(value As SelectionModeEnum)
            If value = Me._selMode Then Return
            Me._selMode = value
            Me.AssertSelectionMode()
        End Set
    End Property

    ''' <summary>
    ''' Holds the checked nodes. Every row's check box is derived from membership here through
    ''' UpdateCellCheck. In Single mode the set is cleared before each add, so it keeps at most one
    ''' node.
    ''' </summary>
    Private ReadOnly _selections As New UIDHashSet(Of IWaterNode)(25)
    Public Property Selections As IReadOnlyCollection(Of IWaterNode)
        Get
            Return Me._selections
        End Get
        Set(value As IReadOnlyCollection(Of IWaterNode))
            Me._selections.Clear()
            For Each wn As IWaterNode In value
                Me._selections.Add(wn)
            Next
            ' Expands the tree before re-syncing checks so the selected rows can be revealed.
            ' ResetSelectionChecks(True) then opens each selected row's ancestors.
            Me.gridNodes.ExpandTreeToLevel(2, True)
            Me.ResetSelectionChecks(True)
        End Set
    End Property

    ''' <summary>
    ''' Per-depth styles built in the constructor: index 0 is the root label and index 1 is the
    ''' first level of section labels. GetRowStyle falls back to the "Italic" style for deeper
    ''' levels.
    ''' </summary>
    Private ReadOnly _rowStyles As New List(Of CellStyle)

    Private Shared ReadOnly EMPTY_MDOS As IReadOnlyCollection(Of WaterNetworkDesignOption) = New List(Of WaterNetworkDesignOption)(0)
    Private ReadOnly _includedOpts As New UIDHashSet(Of WaterNetworkDesignOption)(1)
    Public Property IncludedDesignOptions As IReadOnlyCollection(Of WaterNetworkDesignOption)
        Get
            Return Me._includedOpts
        End Get
        Set(value As IReadOnlyCollection(Of WaterNetworkDesignOption))
            ' A null assignment is treated as an empty list, so clearing the design options can be
            ' done with Nothing.
            If value Is Nothing Then value = EMPTY_MDOS

            ' Returns early when the new list matches the current set, so handlers are not churned
            ' and the grid is not rebuilt needlessly.
            If Common.Collections.UtilFuncs.ItemListEquality(value, Me._includedOpts, Nothing) Then Return
            ' Handlers must come off the old options before the set is cleared, because
            ' RemoveAllWNDesOptHandlers only knows options still in _includedOpts.
            Me.RemoveAllWNDesOptHandlers()
            Me._includedOpts.Clear()
            value.CopyTo(Me._includedOpts)
            Me.AddAllWNDesOptHandlers()
            Me.RebuildNodeGrid()
        End Set
    End Property

    ''' <summary>
    ''' One bit per IncludeBools value, including None, all starting True so every node type is
    ''' shown by default.
    ''' </summary>
    Private ReadOnly _includeBools As New BitArray([Enum].GetValues(GetType(IncludeBools)).Length, True)
    Public Property IncludeValves As Boolean
        Get
            Return Me._includeBools(IncludeBools.Valves)
        End Get
        Set(value As Boolean)
            If value = Me.IncludeValves Then Return
            Me._includeBools(IncludeBools.Valves) = value
            Me.RebuildNodeGrid()
        End Set
    End Property
    Public Property IncludeJunctions As Boolean
        Get
            Return Me._includeBools(IncludeBools.Junctions)
        End Get
        Set(value As Boolean)
            If value = Me.IncludeJunctions Then Return
            Me._includeBools(IncludeBools.Junctions) = value
            Me.RebuildNodeGrid()
        End Set
    End Property
    Public Property IncludeReservoirs As Boolean
        Get
            Return Me._includeBools(IncludeBools.Reservoirs)
        End Get
        Set(value As Boolean)
            If value = Me.IncludeReservoirs Then Return
            Me._includeBools(IncludeBools.Reservoirs) = value
            Me.RebuildNodeGrid()
        End Set
    End Property
    Public Property IncludeTanks As Boolean
        Get
            Return Me._includeBools(IncludeBools.Tanks)
        End Get
        Set(value As Boolean)
            If value = Me.IncludeTanks Then Return
            Me._includeBools(IncludeBools.Tanks) = value
            Me.RebuildNodeGrid()
        End Set
    End Property
    Public Property IncludePumps As Boolean
        Get
            Return Me._includeBools(IncludeBools.Pumps)
        End Get
        Set(value As Boolean)
            If value = Me.IncludePumps Then Return
            Me._includeBools(IncludeBools.Pumps) = value
            Me.RebuildNodeGrid()
        End Set
    End Property
    ''' <summary>
    ''' Sets all five type filters at once and rebuilds at most once, instead of once per property.
    ''' If every value already matches, nothing happens.
    ''' </summary>
    Public Sub SetIncludeValues(Optional pumps As Boolean = True,
                                Optional valves As Boolean = True,
                                Optional tanks As Boolean = True,
                                Optional junctions As Boolean = True,
                                Optional reservoirs As Boolean = True)
        If Me.IncludeValves = valves AndAlso
           Me.IncludeReservoirs = reservoirs AndAlso
           Me.IncludeJunctions = junctions AndAlso
           Me.IncludeTanks = tanks AndAlso
           Me.IncludePumps = pumps Then Return

        Me._includeBools(IncludeBools.Valves) = valves
        Me._includeBools(IncludeBools.Reservoirs) = reservoirs
        Me._includeBools(IncludeBools.Junctions) = junctions
        Me._includeBools(IncludeBools.Tanks) = tanks
        Me._includeBools(IncludeBools.Pumps) = pumps
        Me.RebuildNodeGrid()
    End Sub

    Public Sub GrabFocus()
        Me.gridNodes.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Each filter menu item carries its IncludeBools value in Tag. tsmiItem_CheckedChanged and
        ' SetShowOnlyValue read the Tag to find which bit to change.
        Me.tsmiTanksOnly.Tag = IncludeBools.Tanks
        Me.tsmiPumpsOnly.Tag = IncludeBools.Pumps
        Me.tsmiJunctionsOnly.Tag = IncludeBools.Junctions
        Me.tsmiValvesOnly.Tag = IncludeBools.Valves
        Me.tsmiReservoirsOnly.Tag = IncludeBools.Reservoirs
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        ' Runs the same cleanup as Disposed, so network and design option handlers are detached as
        ' soon as the drop-down closes.
        Me.me_Disposed(Me, e)
    End Sub


    Public Sub New()
        Me.InitializeComponent()

        Dim rs As CellStyle
        ' Registers styles "TreeNode0" and "TreeNode1", both based on "Normal", and keeps them in
        ' _rowStyles in depth order.
        For i As Integer = 0 To 1
            rs = Me.gridNodes.Styles.Add("TreeNode" & i, "Normal")
            Me._rowStyles.Add(rs)
        Next

        rs = Me.GetRowStyle(0)
        rs.ForeColor = SystemColors.ActiveCaption
        Dim f As New Font(rs.Font.FontFamily, 10.0F, FontStyle.Bold)
        rs.Font = f

        rs = Me.GetRowStyle(1)
        rs.ForeColor = Color.DarkGreen
        f = New Font(rs.Font.FontFamily, 10.0F, FontStyle.Regular)
        rs.Font = f

        rs = Me.gridNodes.Styles.Add("Italic", "Normal")
        f = New Font(rs.Font.FontFamily, rs.Font.Size, FontStyle.Italic)
        rs.Font = f
    End Sub

    ''' <summary>
    ''' Label rows at depth 0 or 1 get their own style. Any deeper label uses Italic. For example,
    ''' depth 2, the name of a design option, gives Italic because _rowStyles has only two entries.
    ''' </summary>
    Protected Function GetRowStyle(depth As Integer) As CellStyle
        If depth >= Me._rowStyles.Count Then
            Return Me.gridNodes.Styles("Italic")
        Else
            Return Me._rowStyles(depth)
        End If
    End Function


    ''' <summary>
    ''' Adds the necessary event listeners to this dialog.
    ''' 
    ''' This method should be overridden to add all the handlers necessary for
    ''' implementers. Whenever overriding this method you should add an invocation
    ''' of MyBase.AddWaterNetworkHandlers() before listeners are added, e.g. at
    ''' the top of your override.
    ''' </summary>
    Protected Overridable Sub AddWaterNetworkHandlers()
        ' Design option handlers go with the network handlers, so the WaterNetwork setter detaches
        ' and re-attaches them around the swap.
        Me.AddAllWNDesOptHandlers()
    End Sub
    ''' <summary>
    ''' Removes the event listeners added to this dialog.
    ''' 
    ''' This method should be overridden to remove all the handlers you added
    ''' for implementers. Whenever overriding this method you should add an invocation
    ''' of MyBase.RemoveWaterNetworkHandlers() before listeners are removed, e.g. at
    ''' the top of your override.
    ''' </summary>
    Protected Overridable Sub RemoveWaterNetworkHandlers()
        Me.RemoveAllWNDesOptHandlers()
    End Sub

    Private Sub tsmiItem_CheckedChanged(sender As Object, e As EventArgs) Handles tsmiPumpsOnly.Click,
                                                                                  tsmiValvesOnly.Click,
                                                                                  tsmiJunctionsOnly.CheckedChanged,
                                                                                  tsmiTanksOnly.Click,
                                                                                  tsmiReservoirsOnly.Click
        ' The Tag must hold an IncludeBools value set in OnLoad. Otherwise the DirectCast fails.
        Dim item = DirectCast(sender, ToolStripMenuItem)
        Dim includeBool = DirectCast(item.Tag, IncludeBools)
        Me.ExecuteFilterChange(item, includeBool)
    End Sub
    ''' <summary>
    ''' Gives "show only this type" behaviour. Unchecking the active item turns every type back on
    ''' and unchecks all items. Checking an item turns off and unchecks every other item, then
    ''' enables the chosen type alone.
    ''' </summary>
    Private Sub ExecuteFilterChange(filterItem As ToolStripMenuItem, which As IncludeBools)
        If Not filterItem.Checked Then
            For Each item As Object In Me.tsbFilterNodes.DropDownItems
                Dim filterToolItem = TryCast(item, ToolStripMenuItem)
                If filterToolItem Is Nothing Then Continue For

                Me.SetShowOnlyValue(filterToolItem, DirectCast(filterToolItem.Tag, IncludeBools), True, False)
            Next
        Else
            For Each item As Object In Me.tsbFilterNodes.DropDownItems
                If item Is filterItem Then Continue For
                Dim toolItem = TryCast(item, ToolStripMenuItem)
                If toolItem Is Nothing Then Continue For

                Me.SetShowOnlyValue(toolItem, DirectCast(toolItem.Tag, IncludeBools), False, False)
            Next
            ' The chosen item's bit is set separately, because the loop above skips that item.
            Me._includeBools(DirectCast(filterItem.Tag, IncludeBools)) = True
        End If

        Me.RebuildNodeGrid()
        ' With only one type left the list is short, so every tree node is expanded to show it
        ' directly.
        If filterItem.Checked Then
            Me.gridNodes.ExpandAllTreeNodes(True)
        End If
    End Sub
    ''' <summary>
    ''' Writes the bit named by the item's Tag. When the check state has to change, CheckedChanged
    ''' is detached around the assignment so the programmatic change does not re-enter
    ''' ExecuteFilterChange.
    ''' </summary>
    Private Sub SetShowOnlyValue(filterItem As ToolStripMenuItem, which As IncludeBools, include As Boolean, checked As Boolean)
        Me._includeBools(DirectCast(filterItem.Tag, IncludeBools)) = include
        If filterItem.Checked = checked Then Return

        RemoveHandler filterItem.CheckedChanged, AddressOf Me.tsmiItem_CheckedChanged
        filterItem.Checked = checked
        AddHandler filterItem.CheckedChanged, AddressOf Me.tsmiItem_CheckedChanged
    End Sub

    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Me.RemoveWaterNetworkHandlers()
        ' Clearing the WithEvents field also drops the handlers from its Handles clauses.
        Me.myWaterNet = Nothing
    End Sub

    Private Sub RebuildNodeGrid()
        Me.gridNodes.BeginUpdate()
        Try
            ' Cuts the grid back to its fixed header rows. The rows that follow are then rewritten
            ' in order from that index.
            Me.gridNodes.Rows.Count = Me.gridNodes.Rows.Fixed

            ' With no network the grid stays empty. The Finally block still calls EndUpdate on
            ' this early return.
            If Me.myWaterNet Is Nothing Then Return
            Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
            Dim currRow = Me.gridNodes.Rows.Fixed
            ' Computed once and passed to every section, so all sections agree on whether section
            ' labels are drawn.
            Dim onlyIncludeItems = Me.GetOnlyIncludedItems()
            Me.AddLabelRow(currRow, 0, FirstCharUpper(Me.myWaterNet.GetTypeAndIDString()))
            currRow += 1
            currRow = Me.AddAllNodeRows(IncludeBools.Junctions, Me.myWaterNet.Junctions, "Junctions", currRow, onlyIncludeItems, 1)
            currRow = Me.AddAllNodeRows(IncludeBools.Reservoirs, Me.myWaterNet.Reservoirs, "Reservoirs", currRow, onlyIncludeItems, 1)
            currRow = Me.AddAllNodeRows(IncludeBools.Valves, Me.myWaterNet.Valves, "Valves", currRow, onlyIncludeItems, 1)
            currRow = Me.AddAllNodeRows(IncludeBools.Tanks, Me.myWaterNet.Tanks, "Tanks", currRow, onlyIncludeItems, 1)
            currRow = Me.AddAllNodeRows(IncludeBools.Pumps, Me.myWaterNet.Pumps, "Pumps", currRow, onlyIncludeItems, 1)
            ' Design option subtrees go after the base network's sections, starting at the next
            ' free row.
            Me.LoadDesignOptionRows(currRow, 1)
            Me.gridNodes.ExpandTreeToLevel(2, False)
        Finally
            Me.gridNodes.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Builds a "Design Option Nodes" label at initDepth, one label per option at initDepth + 1,
    ''' and that option's type sections below it. With initDepth 1, option names sit at level 2,
    ''' section labels at 3 and nodes at 4. The Pumps section comes before Tanks here, the reverse
    ''' of the base network.
    ''' </summary>
    Private Sub LoadDesignOptionRows(currRow As Integer, initDepth As Integer)
        If Me._includedOpts.Count = 0 Then Return

        Dim onlyIncludeItems = Me.GetOnlyIncludedItems()
        Me.AddLabelRow(currRow, initDepth, "Design Option Nodes")
        currRow += 1
        For Each mdo In Me._includedOpts
            Dim wn = mdo.WaterNetwork
            Me.AddLabelRow(currRow, initDepth + 1, mdo.StringID)
            currRow += 1
            currRow = Me.AddAllNodeRows(IncludeBools.Junctions, mdo.Junctions, "Junctions", currRow, onlyIncludeItems, initDepth + 2)
            currRow = Me.AddAllNodeRows(IncludeBools.Reservoirs, mdo.Reservoirs, "Reservoirs", currRow, onlyIncludeItems, initDepth + 2)
            currRow = Me.AddAllNodeRows(IncludeBools.Valves, mdo.Valves, "Valves", currRow, onlyIncludeItems, initDepth + 2)
            currRow = Me.AddAllNodeRows(IncludeBools.Pumps, mdo.Pumps, "Pumps", currRow, onlyIncludeItems, initDepth + 2)
            currRow = Me.AddAllNodeRows(IncludeBools.Tanks, mdo.Tanks, "Tanks", currRow, onlyIncludeItems, initDepth + 2)
        Next
    End Sub
    ''' <summary>
    ''' Returns the single enabled node type when exactly one is on, otherwise None. For example,
    ''' only Tanks on gives Tanks. Tanks and Pumps on gives None as soon as the second is found. All
    ''' off gives the initial None.
    ''' </summary>
    Private Function GetOnlyIncludedItems() As IncludeBools
        Dim firstFound As Boolean = False
        Dim firstVal As IncludeBools = IncludeBools.None
        For Each e As IncludeBools In [Enum].GetValues(GetType(IncludeBools))
            If e = IncludeBools.None Then Continue For

            If Me._includeBools(e) Then
                If firstFound Then Return IncludeBools.None
                firstFound = True
                firstVal = e
            End If
        Next

        Return firstVal
    End Function
    ''' <summary>
    ''' Label rows store a plain string in the Nodes column. ResetSelectionChecks, BeforeEdit and
    ''' CellChecked tell labels from nodes by the failed cast to IWaterNode.
    ''' </summary>
    Private Sub AddLabelRow(currRow As Integer, level As Integer, label As String)
        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        Dim row = Me.AddRowIfNeeded(currRow)
        row.IsNode = True
        row.Node.Level = level
        row(nodeColIdx) = label
        row.Style = Me.GetRowStyle(level)
    End Sub
    ''' <summary>
    ''' Adds nothing when the type is filtered out or the list is empty, and returns currRow
    ''' unchanged. With no single-type filter it adds a section label and indents the nodes one
    ''' level. With depth 1 the label is at 1 and the nodes at 2. With a Tanks-only filter the tank
    ''' nodes sit at level 1 with no label. Returns the next free row.
    ''' </summary>
    Private Function AddAllNodeRows(Of ItemT As IWaterNode)(inclElem As IncludeBools, itemList As IReadOnlyCollection(Of ItemT), itemSectLabel As String, currRow As Integer, onlyIncludeItems As IncludeBools, depth As Integer) As Integer
        If Me._includeBools(inclElem) AndAlso itemList.Count > 0 Then
            If onlyIncludeItems = IncludeBools.None Then
                Me.AddLabelRow(currRow, depth, itemSectLabel)
                currRow += 1
                depth += 1
            End If
            currRow += Me.AddNodeRows(currRow, depth, itemList)
        End If
        Return currRow
    End Function
    ''' <summary>
    ''' Returns the number of rows written, not the next row index. The caller adds it to its own
    ''' currRow.
    ''' </summary>
    Private Function AddNodeRows(Of NodeT As IWaterNode)(currRow As Integer, level As Integer, nodes As IEnumerable(Of NodeT)) As Integer
        Dim init = currRow
        For Each n In nodes
            Me.AddNodeRow(currRow, level, n)
            currRow += 1
        Next
        Return currRow - init
    End Function
    Private Sub AddNodeRow(currRow As Integer, level As Integer, forNode As IWaterNode)
        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        Dim row = Me.AddRowIfNeeded(currRow)
        row.IsNode = True
        row.Node.Level = level
        ' The node object itself is stored in the cell, so the CellChecked and selection code can
        ' read it back with TryCast.
        row(nodeColIdx) = forNode
        Me.UpdateCellCheck(currRow, forNode)
        row.Style = Me.gridNodes.Styles.Normal
    End Sub
    ''' <summary>
    ''' Same layout as AddNodeRow, but uses InsertRow so existing rows at and below currRow move
    ''' down instead of being overwritten.
    ''' </summary>
    Private Sub InsertNodeRow(currRow As Integer, level As Integer, forNode As IWaterNode)
        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        Dim row = Me.InsertRow(currRow)
        row.IsNode = True
        row.Node.Level = level
        row(nodeColIdx) = forNode
        Me.UpdateCellCheck(currRow, forNode)
        row.Style = Me.gridNodes.Styles.Normal
    End Sub
    ''' <summary>
    ''' Sets the "Selected" check from membership in _selections and returns that membership, so
    ''' callers can act on selected rows.
    ''' </summary>
    Private Function UpdateCellCheck(r As Integer, n As IWaterNode) As Boolean
        Dim isInList As Boolean = Me._selections.Contains(n)
        Me.gridNodes.SetCellCheck(r, Me.gridNodes.Cols("Selected").Index, If(isInList, CheckEnum.Checked, CheckEnum.Unchecked))
        Return isInList
    End Function
    Private Function AddRowIfNeeded(currRow As Integer) As Row
        ' In the sequential filling done by RebuildNodeGrid, currRow equals Rows.Count here, so
        ' the count passed is 1 and exactly the needed row is appended. Otherwise the existing row
        ' is reused.
        If currRow >= Me.gridNodes.Rows.Count Then
            Me.gridNodes.Rows.Add(Me.gridNodes.Rows.Count - currRow + 1)
        End If
        Return Me.gridNodes.Rows(currRow)
    End Function
    Private Function InsertRow(index As Integer) As Row
        If index >= Me.gridNodes.Rows.Count Then
            Me.gridNodes.Rows.Add(Me.gridNodes.Rows.Count - index + 1)
        Else
            Me.gridNodes.Rows.Insert(index)
        End If
        Return Me.gridNodes.Rows(index)
    End Function

    Private Sub AssertSelectionMode()
        Select Case Me._selMode
            Case SelectionModeEnum.Single
            Case SelectionModeEnum.Multiple
        End Select
    End Sub
    ''' <summary>
    ''' Re-derives every node row's check from _selections. CellChecked is detached first because
    ''' SetCellCheck would otherwise fire gridNodes_CellChecked for each row and recurse.
    ''' </summary>
    Private Sub ResetSelectionChecks(Optional makeSelsVisible As Boolean = False)
        RemoveHandler Me.gridNodes.CellChecked, AddressOf Me.gridNodes_CellChecked
        Dim checkColIdx = Me.gridNodes.Cols("Selected").Index
        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        Try
            Me.gridNodes.BeginUpdate()

            Dim rows = Me.gridNodes.Rows
            For r = rows.Fixed To rows.Count - 1
                Dim n = TryCast(rows(r)(nodeColIdx), IWaterNode)
                If n Is Nothing Then Continue For

                ' With makeSelsVisible, each selected row has its ancestors expanded. The grid
                ' also scrolls to it only in Single mode, where at most one row can be selected.
                If Me.UpdateCellCheck(r, n) AndAlso makeSelsVisible Then
                    Me.MakeVisible(r, Me._selMode = SelectionModeEnum.Single)
                End If
            Next
        Finally
            Me.gridNodes.EndUpdate()
        End Try
        AddHandler Me.gridNodes.CellChecked, AddressOf Me.gridNodes_CellChecked
    End Sub
    ''' <summary>
    ''' Expands the row's node, then recurses up through its parents so the whole path is open. Only
    ''' the first call scrolls, because the recursion passes no scroll flag. For r = 12 the top row
    ''' becomes 7, leaving the row five lines below the top. For r = 3 it clamps to 0.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        Dim row = Me.gridNodes.Rows(r)
        If row.Node IsNot Nothing Then
            row.Node.Expanded = True
            If row.Node.Parent IsNot Nothing Then
                Me.MakeVisible(row.Node.Parent.Row.Index)
            End If
        End If
        If scroll Then
            Me.gridNodes.TopRow = Math.Max(r - 5, 0)
        End If
    End Sub
    Private Sub gridNodes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridNodes.BeforeEdit
        Dim checkColIdx = Me.gridNodes.Cols("Selected").Index
        If e.Col <> checkColIdx Then Return

        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        ' Label rows hold strings, so editing their check cell is cancelled. Only rows holding an
        ' IWaterNode can be checked.
        If TypeOf Me.gridNodes.Rows(e.Row)(nodeColIdx) IsNot IWaterNode Then
            e.Cancel = True
            Return
        End If
    End Sub
    Private Sub gridNodes_CellChecked(sender As Object, e As RowColEventArgs) Handles gridNodes.CellChecked
        Dim isChecked As Boolean = (Me.gridNodes.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
        Dim nodeColIdx = Me.gridNodes.Cols("Nodes").Index
        Dim wn = TryCast(Me.gridNodes(e.Row, nodeColIdx), IWaterNode)
        If wn Is Nothing Then Return
        If isChecked Then
            ' Single mode replaces the previous selection. ResetSelectionChecks below then
            ' unchecks the row that held it.
            If Me._selMode = SelectionModeEnum.Single Then
                Me._selections.Clear()
            End If
            Me._selections.Add(wn)
        Else
            Me._selections.Remove(wn)
        End If
        ' Re-syncs all check boxes from _selections, so every row showing a selected node agrees
        ' with the set.
        Me.ResetSelectionChecks()
    End Sub

    Private Sub AddAllWNDesOptHandlers()
        For Each mdo In Me._includedOpts
            Me.AddWNDesOptHandlers(mdo)
        Next
    End Sub
    ''' <summary>
    ''' Any of the ten add or remove events of a design option triggers a full grid rebuild through
    ''' RebuildCallback.
    ''' </summary>
    Private Sub AddWNDesOptHandlers(desOpt As WaterNetworkDesignOption)
        AddHandler desOpt.AddedWaterPump, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedWaterValve, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedWaterReservoir, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedWaterJunction, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedWaterStorageTank, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWaterPump, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWaterValve, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWaterReservoir, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWaterJunction, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWaterStorageTank, AddressOf Me.RebuildCallback
    End Sub
    Private Sub RemoveAllWNDesOptHandlers()
        For Each mdo In Me._includedOpts
            Me.RemoveWNDesOptHandlers(mdo)
        Next
    End Sub
    ''' <summary>
    ''' Must mirror AddWNDesOptHandlers event for event so a removed option keeps no reference back
    ''' to this control.
    ''' </summary>
    Private Sub RemoveWNDesOptHandlers(desOpt As WaterNetworkDesignOption)
        RemoveHandler desOpt.AddedWaterPump, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedWaterValve, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedWaterReservoir, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedWaterJunction, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedWaterStorageTank, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWaterPump, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWaterValve, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWaterReservoir, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWaterJunction, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWaterStorageTank, AddressOf Me.RebuildCallback
    End Sub

    Private Sub RebuildCallback(sender As Object, args As EventArgs) Handles myWaterNet.AddedWaterStorageTank,
                                                                              myWaterNet.RemovedWaterStorageTank,
                                                                              myWaterNet.AddedWaterValve,
                                                                              myWaterNet.RemovedWaterValve,
                                                                              myWaterNet.AddedWaterPump,
                                                                              myWaterNet.RemovedWaterPump,
                                                                              myWaterNet.AddedWaterJunction,
                                                                              myWaterNet.RemovedWaterJunction,
                                                                              myWaterNet.AddedWaterReservoir,
                                                                              myWaterNet.RemovedWaterReservoir
        ' Rebuilds the whole grid, not just the affected section. The checks come back from
        ' _selections, so selections survive the rebuild.
        Me.RebuildNodeGrid()
    End Sub
    Private Sub myWaterNet_RemovedDesignOption(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.RemovedDesignOption
        ' Drops the removed option from the included set and detaches from it before rebuilding,
        ' so its subtree disappears and its later events are no longer received.
        Me._includedOpts.Remove(args.Item)
        Me.RemoveWNDesOptHandlers(args.Item)
        Me.RebuildNodeGrid()
    End Sub

End Class
