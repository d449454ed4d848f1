' Shows the elements of a water network as a tree in a flex grid inside a drop-down form, with a
' check cell per element, and keeps the checked elements in a set exposed as Selections. Assigning
' WaterNetwork, changing an include flag, or any add/remove event from the network all lead to
' RebuildElementGrid, which truncates the grid and writes a network label row, then a label row
' per category and one row per element. The filter menu items carry an IncludeBools tag that
' ExecuteFilterChange reads to narrow the grid to one category. Checking a cell updates the set,
' may close the drop-down, and redraws every check through ResetSelectionChecks.
Imports System.ComponentModel

Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports C1Common.FlexGrid
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Serialization
Imports Common.Util
Public Class ucChooseWaterElement
    Inherits C1.Win.C1Input.DropDownForm

    Private _DismissOnSelection As Boolean

    Public Property DismissOnSelection As Boolean
        Get
            Return _DismissOnSelection
        End Get
        Set(value As Boolean)
            _DismissOnSelection = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to closing on selection, which matches the default Single selection mode.
    ''' </summary>
    Public Sub New()
        Me.DismissOnSelection = True

        InitializeComponent()

        Dim StyleSlected As CellStyle

        ' Creates styles "TreeNode0" and "TreeNode1", derived from "Normal", in list order so that
        ' GetRowStyle can index them by tree level: level 0 for the network label, level 1 for
        ' category labels.
        For i As Integer = 0 To 1
            _rowStyles.Add(gridElements.Styles.Add("TreeNode" & i, "Normal"))
        Next

        Dim s1 = GetRowStyle(0)
        s1.ForeColor = SystemColors.ActiveCaption
        s1.Font = New Font(s1.Font.FontFamily, 10, FontStyle.Bold)
        Dim s2 = GetRowStyle(1)
        s2.ForeColor = Color.DarkGreen
        s2.Font = New Font(s2.Font.FontFamily, 10, FontStyle.Regular)

        ' "Italic" is the fallback GetRowStyle returns for any level of 2 or more.
        StyleSlected = gridElements.Styles.Add("Italic", "Normal")
        StyleSlected.Font = New Font(StyleSlected.Font.FontFamily, StyleSlected.Font.Size, FontStyle.Italic)


        ' Tags must be in place before any CheckedChanged handler or SetIncludeValues casts them
        ' back to IncludeBools. OnLoad sets them again.
        SetAllMenuItemTags()
    End Sub

    Protected WithEvents myWaterNet As WaterNetwork

    '''We will need to make specific events in the future. But for now, a filter will do.
    '''It is possible to destroy existing nodes' connections, so they must be dismissed
    '''if we change the filter in the middle. Otherwise, weird things can happen.
    Public Property WaterNetwork As WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(value As WaterNetwork)
            ' Reassigning the same instance would otherwise detach and reattach handlers and
            ' rebuild the grid for nothing.
            If value Is myWaterNet Then Return 'Same stuff. Bail
            ' The old network's handlers come off before the field changes. Because myWaterNet is
            ' WithEvents, the assignment itself moves RebuildCallback's Handles bindings to the
            ' new network.
            RemoveWaterNetworkHandlers()
            myWaterNet = value
            AddWaterNetworkHandlers()
            RebuildElementGrid()
        End Set
    End Property

    Public Enum SelectionModeEnum
        [Single]
        Multiple
    End Enum

    Private _selMode As SelectionModeEnum = SelectionModeEnum.Single
    Public Property SelectionMode As SelectionModeEnum
        Get
            Return _selMode
        End Get
        Set(value As SelectionModeEnum)
            If value = _selMode Then Return
            _selMode = value
            ' Single mode closes the drop-down on a check; Multiple keeps it open so several items
            ' can be checked.
            DismissOnSelection = (_selMode = SelectionModeEnum.Single)
            AssertSelectionMode()
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out this live set as a read-only view, so callers see later check changes
    ''' without fetching it again.
    ''' </summary>
    Private ReadOnly _selections As New UIDHashSet(Of IWaterEntity)(25)
    Public Property Selections As IReadOnlyCollection(Of IWaterEntity)
        Get
            Return _selections
        End Get
        Set(value As IReadOnlyCollection(Of IWaterEntity))
            ' Replaces the whole selection. Nothing leaves it empty. Check marks are redrawn, and
            ' in Single mode the grid scrolls to the checked row.
            _selections.Clear()
            If value IsNot Nothing Then
                For Each v As IWaterEntity In value
                    _selections.Add(v)
                Next
            End If

            ExpandTreeToLevel(gridElements, 2, True)
            ResetSelectionChecks(True)
        End Set
    End Property

    Private Enum IncludeBools
        Pipes
        Pumps
        Valves
        Reservoirs
        Junctions
        Tanks
        System
        None
    End Enum

    ''' <summary>
    ''' Holds one bit per enum value, including None. All bits start True, so every category is
    ''' shown until a filter changes that.
    ''' </summary>
    Private ReadOnly _includeBools As New BitArray([Enum].GetValues(GetType(IncludeBools)).Length, True)

    Public Property IncludeSystem As Boolean
        Get
            Return _includeBools(IncludeBools.System)
        End Get
        Set(value As Boolean)
            ' Each Include setter rebuilds only on a real change, so assigning the current value
            ' costs nothing.
            If value = IncludeSystem Then Return
            _includeBools(IncludeBools.System) = value
            RebuildElementGrid()
        End Set
    End Property

    Public Property IncludePumps As Boolean
        Get
            Return _includeBools(IncludeBools.Pumps)
        End Get
        Set(value As Boolean)
            If value = IncludePumps Then Return
            _includeBools(IncludeBools.Pumps) = value
            RebuildElementGrid()
        End Set
    End Property
    Public Property IncludePipes As Boolean
        Get
            Return _includeBools(IncludeBools.Pipes)
        End Get
        Set(value As Boolean)
            If value = IncludePipes Then Return
            _includeBools(IncludeBools.Pipes) = value
            RebuildElementGrid()
        End Set
    End Property
    Public Property IncludeValves As Boolean
        Get
            Return _includeBools(IncludeBools.Valves)
        End Get
        Set(value As Boolean)
            If value = IncludeValves Then Return
            _includeBools(IncludeBools.Valves) = value
            RebuildElementGrid()
        End Set
    End Property
    Public Property IncludeReservoirs As Boolean
        Get
            Return _includeBools(IncludeBools.Reservoirs)
        End Get
        Set(value As Boolean)
            If value = IncludeReservoirs Then Return
            _includeBools(IncludeBools.Reservoirs) = value
            RebuildElementGrid()
        End Set
    End Property
    Public Property IncludeJunctions As Boolean
        Get
            Return _includeBools(IncludeBools.Junctions)
        End Get
        Set(value As Boolean)
            If value = IncludeJunctions Then Return
            _includeBools(IncludeBools.Junctions) = value
            RebuildElementGrid()
        End Set
    End Property
    Public Property IncludeTanks As Boolean
        Get
            Return _includeBools(IncludeBools.Tanks)
        End Get
        Set(value As Boolean)
            If value = IncludeTanks Then Return
            _includeBools(IncludeBools.Tanks) = value
            RebuildElementGrid()
        End Set
    End Property

    Public Sub SetIncludeValues(
                               Optional pipes As Boolean = True,
                               Optional pumps As Boolean = True,
                               Optional tanks As Boolean = True,
                               Optional valves As Boolean = True,
                               Optional reservoirs As Boolean = True,
                               Optional junctions As Boolean = True,
                               Optional system As Boolean = True
                               )

        ' All seven flags are written only if at least one differs. The menu sync and the rebuild
        ' below run either way.
        If Me.IncludePipes <> pipes OrElse
            Me.IncludePumps <> pumps OrElse
            Me.IncludeTanks <> tanks OrElse
            Me.IncludeValves <> valves OrElse
            Me.IncludeReservoirs <> reservoirs OrElse
            Me.IncludeJunctions <> junctions OrElse
            Me.IncludeSystem <> system Then
            _includeBools(IncludeBools.Pipes) = pipes
            _includeBools(IncludeBools.Pumps) = pumps
            _includeBools(IncludeBools.Tanks) = tanks
            _includeBools(IncludeBools.Junctions) = junctions
            _includeBools(IncludeBools.Valves) = valves
            _includeBools(IncludeBools.Reservoirs) = reservoirs
            _includeBools(IncludeBools.System) = system
        End If

        ' Clears the check on every "only" menu item without firing its handler. Each item's flag
        ' is written back with its current value, so the flags set above survive.
        For Each itm In tsbFilterNodes.DropDownItems
            Dim i As ToolStripMenuItem = TryCast(itm, ToolStripMenuItem)
            Dim eval As IncludeBools = CType(i.Tag, IncludeBools)
            SetShowOnlyValue(i, eval, _includeBools(eval), False)
        Next

        RebuildElementGrid()
    End Sub

    Public Sub GrabFocus()
        gridElements.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SetAllMenuItemTags()
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        me_Disposed(Me, e)
    End Sub

    ''' <summary>
    ''' Shared by all seven "only" items. The item's Tag, not the sender's identity, selects the
    ''' category.
    ''' </summary>
    Private Sub tsmiItem_CheckedChanged(sender As Object, e As EventArgs) Handles tsmiSystemOnly.CheckedChanged, tsmiPipesOnly.CheckedChanged, tsmiTanksOnly.CheckedChanged, tsmiValvesOnly.CheckedChanged, tsmiReservoirsOnly.CheckedChanged, tsmiPumpsOnly.CheckedChanged, tsmiJunctionsOnly.CheckedChanged
        Dim itm = CType(sender, ToolStripMenuItem)
        Dim eval As IncludeBools = CType(itm.Tag, IncludeBools)
        ExecuteFilterChange(itm, eval)
    End Sub

    ''' <summary>
    ''' Unchecking an item restores every category. Checking one excludes and unchecks all others,
    ''' then includes its own. For example, checking Pumps leaves only the Pumps bit set, so
    ''' GetOnlyIncludedItems returns Pumps and the pumps are listed at level 1 with no "Pumps" label
    ''' row.
    ''' </summary>
    Private Sub ExecuteFilterChange(filterItem As ToolStripMenuItem, which As IncludeBools)
        If Not filterItem.Checked Then
            For Each itm In tsbFilterNodes.DropDownItems
                Dim fi = TryCast(itm, ToolStripMenuItem)
                If fi IsNot Nothing Then
                    SetShowOnlyValue(fi, CType(fi.Tag, IncludeBools), True, False)

                End If
            Next
        Else
            For Each itm In tsbFilterNodes.DropDownItems
                ' The chosen item is skipped so that it stays checked; its flag is set just below.
                If itm Is filterItem Then Continue For
                Dim fi = TryCast(itm, ToolStripMenuItem)
                If fi IsNot Nothing Then
                    SetShowOnlyValue(fi, CType(fi.Tag, IncludeBools), False, False)
                End If
            Next
            _includeBools(CType(filterItem.Tag, IncludeBools)) = True
        End If

        RebuildElementGrid()
        ' With one category, expanding every node makes all of its elements visible at once.
        If filterItem.Checked Then ExpandAllTreeNodes(gridElements, True)
    End Sub


    Private Sub SetShowOnlyValue(
                                filterItem As ToolStripMenuItem,
                                which As IncludeBools,
                                [include] As Boolean,
                                [checked] As Boolean
                                )

        ' The flag is found through the item's Tag. The handler is detached around the Checked
        ' write so that this programmatic change does not re-enter ExecuteFilterChange.
        _includeBools(CType(filterItem.Tag, IncludeBools)) = [include]
        If filterItem.Checked <> [checked] Then
            RemoveHandler filterItem.CheckedChanged, AddressOf tsmiItem_CheckedChanged
            filterItem.Checked = [checked]
            AddHandler filterItem.CheckedChanged, AddressOf tsmiItem_CheckedChanged
        End If
    End Sub

    ''' <summary>
    ''' OnClosed also calls this, so closing the drop-down drops the network and its handlers, not
    ''' only disposal. Setting the WithEvents field to Nothing detaches its Handles-bound handlers.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveWaterNetworkHandlers()
        myWaterNet = Nothing

    End Sub

    Private Sub RebuildElementGrid()
        Dim NodeColIndex As Integer
        With gridElements
            .BeginUpdate()
            Try
                ' Cuts the grid back to its fixed header rows. With no network the Return still
                ' passes through Finally, so EndUpdate always balances BeginUpdate.
                .Rows.Count = .Rows.Fixed
                If myWaterNet Is Nothing Then
                    Return
                End If
                NodeColIndex = .Cols("Nodes").Index

                Dim currRow As Integer = .Rows.Fixed
                Dim onlyIncludeItems = GetOnlyIncludedItems()

                ' The network label sits at level 0. Categories sit at level 1 and elements at
                ' level 2, or elements at level 1 when only one category is shown.
                AddLabelRow(currRow, 0, FirstCharUpper(myWaterNet.GetTypeAndIDString))
                currRow += 1

                ' The system entity is wrapped in a one-element array so that it goes through the
                ' same path as the element lists. Each call returns the next free row for the next
                ' call.
                currRow = AddAllNodeRows(IncludeBools.System, {myWaterNet.SystemEntity}, "System", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Tanks, myWaterNet.Tanks, "Tanks", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Pumps, myWaterNet.Pumps, "Pumps", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Pipes, myWaterNet.Pipes, "Pipes", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Valves, myWaterNet.Valves, "Valves", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Junctions, myWaterNet.Junctions, "Junctions", currRow, onlyIncludeItems, 1)
                currRow = AddAllNodeRows(IncludeBools.Reservoirs, myWaterNet.Reservoirs, "Reservoirs", currRow, onlyIncludeItems, 1)
                ExpandTreeToLevel(gridElements, 2, False)
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the one category whose bit is set, or None when none or several are set. For
    ''' example, with Pipes and Tanks both set, the loop finds Pipes, then returns None on Tanks.
    ''' </summary>
    Private Function GetOnlyIncludedItems() As IncludeBools
        Dim foundInclBool As Boolean = False
        Dim foundVal As IncludeBools = IncludeBools.None
        For Each evBool As IncludeBools In [Enum].GetValues(GetType(IncludeBools))
            If evBool = IncludeBools.None Then Continue For
            If _includeBools(evBool) Then
                If foundInclBool Then Return IncludeBools.None
                foundInclBool = True
                foundVal = evBool
            End If
        Next
        Return foundVal
    End Function

    Private Sub AddLabelRow(currRow As Integer, level As Integer, label As String)
        Dim NodeColIndex As Integer = gridElements.Cols("Nodes").Index
        Dim r = AddRowIfNeeded(currRow)

        r.IsNode = True
        r.Node.Level = level
        r(NodeColIndex) = label
        r.Style = GetRowStyle(level)
    End Sub

    ''' <summary>
    ''' Excluded or empty categories add no rows at all, not even a label. Count enumerates the
    ''' sequence once before the rows are written.
    ''' </summary>
    Private Function AddAllNodeRows(Of ItemT As IWaterEntity)(inclElem As IncludeBools, itemList As IEnumerable(Of ItemT), itemSectLabel As String, currRow As Integer, onlyIncludeItems As IncludeBools, depth As Integer) As Integer
        If _includeBools(inclElem) AndAlso itemList.Count > 0 Then
            ' When several categories are shown, a label row is added at depth and the elements go
            ' one level below it.
            If onlyIncludeItems = IncludeBools.None Then
                AddLabelRow(currRow, depth, itemSectLabel)
                currRow += 1
                depth += 1
            End If

            currRow += AddNodeRows(currRow, depth, itemList)
        End If
        Return currRow
    End Function

    ''' <summary>
    ''' Returns the number of rows written. The caller adds it to its own row cursor.
    ''' </summary>
    Private Function AddNodeRows(Of NodeT As IWaterEntity)(currRow As Integer, level As Integer, nodes As IEnumerable(Of NodeT)) As Integer
        Dim startRow As Integer = currRow
        For Each n In nodes
            AddNodeRow(currRow, level, CType(n, IWaterEntity))
            currRow += 1
        Next
        Return currRow - startRow
    End Function

    Private Sub AddNodeRow(currRow As Integer, level As Integer, forNode As IWaterEntity)
        Dim NodeColIndex As Integer = gridElements.Cols("Nodes").Index
        Dim r = AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level
        ' The entity object itself is stored in the cell. Later handlers use TryCast to
        ' IWaterEntity to tell element rows from label rows, which hold strings.
        r(NodeColIndex) = forNode
        ' Checks are taken from _selections on each rebuild, so a selection survives filter
        ' changes and network events.
        UpdateCellCheck(currRow, forNode)

        r.Style = gridElements.Styles.Normal
    End Sub

    Private Function UpdateCellCheck(r As Integer, n As IWaterEntity) As Boolean
        Dim chkInd = _selections.Contains(n)
        gridElements.SetCellCheck(r, gridElements.Cols("Selected").Index, If(chkInd, CheckEnum.Checked, CheckEnum.Unchecked))

        Return chkInd
    End Function


    Private ReadOnly _rowStyles As New List(Of CellStyle)
    ''' <summary>
    ''' Levels 0 and 1 get the TreeNode styles. Any deeper level gets "Italic". Element rows do not
    ''' use this method; they use Normal.
    ''' </summary>
    Protected Function GetRowStyle(depth As Integer) As CellStyle
        If depth >= _rowStyles.Count Then Return gridElements.Styles("Italic")
        Return _rowStyles(depth)
    End Function
    ''' <summary>
    ''' Add required water network event handlers here.
    ''' </summary>
    Protected Overridable Sub AddWaterNetworkHandlers()

    End Sub

    ''' <summary>
    ''' Remove all added waternetwork handlers here.
    ''' </summary>
    Protected Overridable Sub RemoveWaterNetworkHandlers()

    End Sub

    ''' <summary>
    ''' Rows are written one after another, so currRow equals Count whenever this adds. The argument
    ''' is then Count - currRow + 1 = 1, for example Count 3 and currRow 3.
    ''' </summary>
    Private Function AddRowIfNeeded(currRow As Integer) As Row
        With gridElements
            If currRow >= .Rows.Count Then
                .Rows.Add(.Rows.Count - currRow + 1)
            End If
            Return .Rows(currRow)
        End With
    End Function
    ''' <summary>
    ''' At or past the end it appends like AddRowIfNeeded; otherwise it inserts a row at index and
    ''' shifts later rows down.
    ''' </summary>
    Private Function InsertRow(index As Integer) As Row
        With gridElements
            If index >= .Rows.Count Then
                .Rows.Add(.Rows.Count - index + 1)
            Else
                .Rows.Insert(index)
            End If
            Return .Rows(index)
        End With
    End Function

    Private Sub AssertSelectionMode()
        Select Case _selMode
            Case SelectionModeEnum.Single
            Case SelectionModeEnum.Multiple
        End Select

    End Sub

    Private Sub ResetSelectionChecks(Optional makeSelsVisible As Boolean = False)
        ' Detached so that writing check states here does not raise CellChecked and change
        ' _selections again. It is reattached after the loop.
        RemoveHandler gridElements.CellChecked, AddressOf gridElements_CellChecked

        Dim selColInd = gridElements.Cols("Selected").Index
        Dim nodeColIndex As Integer = gridElements.Cols("Nodes").Index
        Try

            gridElements.BeginUpdate()

            With gridElements.Rows
                ' Only rows holding an entity are touched. Label rows keep whatever check state
                ' they have.
                For i = .Fixed To .Count - 1
                    Dim evWDC As IWaterEntity = TryCast(.Item(i).Item(nodeColIndex), IWaterEntity)
                    If evWDC IsNot Nothing Then
                        If UpdateCellCheck(i, evWDC) Then
                            ' With makeSelsVisible, each checked row's ancestors are expanded. In
                            ' Single mode the grid also scrolls to that row.
                            If makeSelsVisible Then MakeVisible(i, _selMode = SelectionModeEnum.Single)
                        End If
                    End If
                Next
            End With
        Finally
            gridElements.EndUpdate()
        End Try

        AddHandler gridElements.CellChecked, AddressOf gridElements_CellChecked
    End Sub

    ''' <summary>
    ''' Expands the row's node, then walks up through its parents. Parents are called without
    ''' scroll, so only the starting row moves TopRow. For example, row 12 gives TopRow 7, and row 3
    ''' gives 0.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        Dim row = gridElements.Rows(r)
        If row.Node IsNot Nothing Then
            row.Node.Expanded = True
            If row.Node.Parent IsNot Nothing Then
                MakeVisible(row.Node.Parent.Row.Index)
            End If
        End If
        If scroll Then
            gridElements.TopRow = System.Math.Max(r - 5, 0)
        End If
    End Sub

    Private Sub gridElements_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridElements.BeforeEdit
        Dim selColInd = gridElements.Cols("Selected").Index
        ' Only edits to the Selected column are checked here; other columns pass through.
        If e.Col <> selColInd Then Return

        Dim nodeColIndex As Integer = gridElements.Cols("Nodes").Index

        Dim nItem As IWaterEntity = TryCast(gridElements.Rows(e.Row).Item(nodeColIndex), IWaterEntity)
        ' Cancelling stops network and category label rows from being checked.
        If nItem Is Nothing Then
            e.Cancel = True
            Return
        End If
    End Sub


    ''' <summary>
    ''' Any list change rebuilds the whole grid instead of patching single rows.
    ''' </summary>
    Private Sub myWaterNet_AddRemoveItem(Of T)(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of T))
        RebuildElementGrid()
    End Sub
    Private Sub gridElements_CellChecked(sender As Object, e As RowColEventArgs) Handles gridElements.CellChecked
        Dim chkd As Boolean = gridElements.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked
        Dim nodeColIndex As Integer = gridElements.Cols("Nodes").Index
        Dim nItem = TryCast(gridElements.Item(e.Row, nodeColIndex), IWaterEntity)
        If nItem Is Nothing Then Return
        If chkd Then
            ' In Single mode the set is emptied first, so it holds at most one entity. The old
            ' row's check is cleared by the ResetSelectionChecks call below.
            If (_selMode = SelectionModeEnum.Single) Then _selections.Clear()
            _selections.Add(nItem)
            ' The drop-down closes before the checks are redrawn. The set is already updated, so
            ' the owner sees the new selection.
            If Me.DismissOnSelection Then CloseDropDown()
        Else
            _selections.Remove(nItem)
        End If
        ' Redraws every check from the set, which keeps the grid matching _selections after a
        ' Single-mode replacement.
        ResetSelectionChecks()
    End Sub


    ''' <summary>
    ''' Bound through Handles on the WithEvents field, so it follows whichever network is assigned.
    ''' Each add or remove of any element type rebuilds the grid.
    ''' </summary>
    Private Sub RebuildCallback(sender As Object, args As EventArgs) Handles myWaterNet.AddedWaterPipe, myWaterNet.RemovedWaterPipe, myWaterNet.AddedWaterPump, myWaterNet.RemovedWaterPump, myWaterNet.AddedWaterValve, myWaterNet.RemovedWaterValve, myWaterNet.AddedWaterStorageTank, myWaterNet.RemovedWaterStorageTank, myWaterNet.AddedWaterJunction, myWaterNet.RemovedWaterJunction, myWaterNet.AddedWaterReservoir, myWaterNet.RemovedWaterReservoir
        RebuildElementGrid()
    End Sub

    ''' <summary>
    ''' Maps each menu item to its category. Called from both the constructor and OnLoad.
    ''' </summary>
    Private Sub SetAllMenuItemTags()
        tsmiTanksOnly.Tag = IncludeBools.Tanks
        tsmiReservoirsOnly.Tag = IncludeBools.Reservoirs
        tsmiPipesOnly.Tag = IncludeBools.Pipes
        tsmiJunctionsOnly.Tag = IncludeBools.Junctions
        tsmiPumpsOnly.Tag = IncludeBools.Pumps
        tsmiValvesOnly.Tag = IncludeBools.Valves
        tsmiSystemOnly.Tag = IncludeBools.System
    End Sub

End Class
