' Shows a tree of PropertyEntry rows in a C1FlexGrid for the selected object, which may be diagram
' nodes and links, a whole selection, realizations, buses or upgrade configurations. Setters and
' event handlers only raise flags (_needReload, _needRebuild, _needFilter,
' _needCollapseStateFire), and application_Idle later does the work in a fixed order: reload,
' rebuild, filter, collapse notice. A rebuild turns the object into a PropertyEntry tree through
' the GetProperties and GetSolutionProperties overloads, flattens it with ArrangeByCategory, and
' writes one row per entry with the entry kept in Row.UserData. Node paths such as "/Load/Min" are
' built from entry names and serve as keys for expansion states, placeholder rows and tooltips.
' The public events let a host keep several grids in step.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.GUI.Util
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Windows.Forms
Imports MDT.GUI.NodeType
Imports Northwoods.Go
Imports DRANONO

''' <summary>
''' Data rows start at Rows.Fixed. Each row this class writes is a tree node that holds its
''' PropertyEntry in UserData, and the path, tooltip, copy and description code reads that entry
''' back.
''' </summary>
Public Class ucPropertiesGrid
    ''' <summary>
    ''' Expands every tree node through the shared helper. Rebuild and ReloadImpl also call it when
    ''' no stored states are waiting.
    ''' </summary>
    Public Sub ExpandAllGridItems()
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridProps, True)
    End Sub

    Public Sub CollapseAllGridItems()
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridProps, True)
    End Sub

    ''' <summary>
    ''' Raised from gridProps_AfterScroll unless events are suspended, with the grid's own range
    ''' arguments, so a host can move other grids to the same top row through SetGridScrollRange.
    ''' </summary>
    Public Event GridScrolled(sender As ucPropertiesGrid, args As RangeEventArgs)

    ''' <summary>
    ''' Raised at the end of every ApplyFilter call, even for empty text or when a filter step
    ''' throws, because it sits in the Finally block.
    ''' </summary>
    Public Event FilterApplied(sender As ucPropertiesGrid, filter As String)

    ''' <summary>
    ''' Raised from the idle handler at most once per idle pass after one or more collapses,
    ''' carrying the full map from node path to collapsed flag.
    ''' </summary>
    Public Event CollapseStateChanged(sender As ucPropertiesGrid, newState As Dictionary(Of String, Boolean))

    ''' <summary>
    ''' Raised after an idle pass has rebuilt the rows for a newly assigned object, unless events
    ''' are suspended.
    ''' </summary>
    Public Event GridContentsUpdated(sender As ucPropertiesGrid, args As EventArgs)

    ''' <summary>
    ''' Raised after every selection change, once the description panel has been refreshed.
    ''' </summary>
    Public Event GridSelectionChanged(sender As ucPropertiesGrid, args As RangeEventArgs)

    ''' <summary>
    ''' Realization passed to the display-property calls of nodes, links and group boxes; while it
    ''' is Nothing, microgrid and bus realizations yield an empty entry.
    ''' </summary>
    Public _sr As SiteRealization

    ''' <summary>
    ''' Must be set before a SiteUpgradeConfiguration is shown, because that overload calls
    ''' FindSolutionInfo on it directly.
    ''' </summary>
    Property ViewManager As ResultViewManager

    ''' <summary>
    ''' Undo stack of the undo form found in me_ParentChanged; its Changed event queues a reload so
    ''' the values shown follow undo and redo.
    ''' </summary>
    Private WithEvents myUndoStack As UndoStack = Nothing

    Public Property EventsSuspended As Boolean
        Get
            Return _evtsSuspended
        End Get
        Set(value As Boolean)
            _evtsSuspended = value
            ' Turning suspension off drops a collapse notice queued in the meantime, so collapses
            ' made while suspended are never reported.
            If Not value Then _needCollapseStateFire = False
        End Set
    End Property
    ''' <summary>
    ''' Object the grid currently shows; the SelectedObject setter and Rebuild both write it.
    ''' </summary>
    Private _baseSelObj As Object
    ''' <summary>
    ''' Six styles for category levels one to six, filled in OnLoad and passed to
    ''' SetPropertyGridRowStyles after each rebuild.
    ''' </summary>
    Private ReadOnly _catStyles As List(Of CellStyle) = New List(Of CellStyle)(6)
    Private _needReload As Boolean = False
    ''' <summary>
    ''' Object waiting to be shown. Nothing means no rebuild is pending, which is why it is typed
    ''' Object rather than Boolean.
    ''' </summary>
    Private _needRebuild As Object = Nothing
    Private _needCollapseStateFire As Boolean = False
    Private _needFilter As Boolean = False
    Private _evtsSuspended As Boolean = False

    Public Property SelectedObject As Object
        Get
            Return _baseSelObj
        End Get
        Set(ByVal value As Object)
            ' Only queues the object; the rows change on the next idle pass. Assigning Nothing
            ' queues nothing, so the rows already shown stay until another object is assigned.
            _needRebuild = value
            _baseSelObj = value
        End Set
    End Property

    ''' <summary>
    ''' Maps each node row's path to its Collapsed flag, scanning data rows top to bottom. With
    ''' loadOnlyNonDefCS, only nodes whose flag differs from defCS are kept; for example, defCS
    ''' False keeps just the collapsed nodes, and ApplyNodeExpansionStates can later fill in the
    ''' rest with the same default.
    ''' </summary>
    Public Function GetNodeExpansionStates(Optional ByVal defCS As Boolean = False, Optional ByVal loadOnlyNonDefCS As Boolean = False) As Dictionary(Of String, Boolean)

        With gridProps.Rows
            Dim topRow As Integer = .Fixed
            Dim rowCnt As Integer = .Count

            Dim results As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)(CInt(rowCnt / 2))
            For rowIdx As Integer = topRow To rowCnt - 1
                Dim curRw As Row = .Item(rowIdx)
                If curRw.IsNode Then
                    Dim pe As PropertyEntry = TryCast(curRw.UserData, PropertyEntry)
                    If pe IsNot Nothing AndAlso (Not loadOnlyNonDefCS OrElse curRw.Node.Collapsed <> defCS) Then
                        ' Paths must be unique: Add throws ArgumentException when two sibling
                        ' entries share a name and so produce the same path.
                        results.Add(MakeNodePathString(rowIdx), curRw.Node.Collapsed)
                    End If
                End If
            Next
            Return results
        End With
    End Function

    ''' <summary>
    ''' Lists every node row's path with its entry's description, in row order. This is the shape
    ''' AddMissingRows takes, and that routine relies on the row order to place its placeholders.
    ''' </summary>
    Public Function GetOrderedNodeRowPaths() As List(Of Pair(Of String, String))
        With gridProps.Rows
            Dim topRow As Integer = .Fixed
            Dim rowCnt As Integer = .Count

            Dim results As New List(Of Pair(Of String, String))(rowCnt)
            For rowIdx As Integer = topRow To rowCnt - 1
                Dim curRw As Row = .Item(rowIdx)
                Dim pe As PropertyEntry
                If curRw.IsNode AndAlso (Not TryCast(curRw.UserData, PropertyEntry) Is Nothing) Then
                    pe = TryCast(curRw.UserData, PropertyEntry)
                    results.Add(MakePair(MakeNodePathString(rowIdx), pe.Description))

                End If
            Next
            Return results
        End With
    End Function

    ''' <summary>
    ''' Sets each node's Collapsed flag from states by path, and nodes whose path is absent get
    ''' defSt. An empty map sets every node to defSt.
    ''' </summary>
    Public Sub ApplyNodeExpansionStates(ByVal states As Dictionary(Of String, Boolean), Optional ByVal defSt As Boolean = False)
        gridProps.BeginUpdate()
        Try
            With gridProps.Rows
                Dim topRow As Integer = .Fixed
                Dim rowCnt As Integer = .Count

                If states.Count = 0 Then
                    For ri As Integer = topRow To rowCnt - 1
                        Dim curRw As Row = .Item(ri)
                        If curRw.IsNode Then
                            curRw.Node.Collapsed = defSt
                        End If
                    Next
                    ' The Return still runs the Finally, so EndUpdate is called.
                    Return
                End If

                For ri As Integer = topRow To rowCnt - 1
                    Dim curRw As Row = .Item(ri)
                    If curRw.IsNode Then
                        Dim pth As String = MakeNodePathString(ri)
                        Dim shouldColl As Boolean = defSt
                        ' TryGetValue writes False into shouldColl on a miss, so defSt has to be
                        ' restored here; without this, a defSt of True would be lost for unknown
                        ' paths.
                        If Not states.TryGetValue(pth, shouldColl) Then shouldColl = defSt
                        curRw.Node.Collapsed = shouldColl
                    End If
                Next
            End With
        Finally
            gridProps.EndUpdate()
        End Try
    End Sub

    Public Sub StoreCurrentExpansionStates()
        ' Captures the current states so that the next Rebuild reapplies them instead of expanding
        ' everything.
        StoredExpansionStates = GetNodeExpansionStates()
    End Sub

    Public Property StoredExpansionStates As Dictionary(Of String, Boolean)
        Get
            Return _applyStates
        End Get
        Set(value As Dictionary(Of String, Boolean))
            _applyStates = value
        End Set
    End Property
    ''' <summary>
    ''' Consumed and cleared by Rebuild; ReloadImpl applies it without clearing.
    ''' </summary>
    Private _applyStates As Dictionary(Of String, Boolean) = Nothing
    ''' <summary>
    ''' Shared style for placeholder rows inserted by AddMissingRows, drawn with the Info system
    ''' color.
    ''' </summary>
    Private Shared MISSING_PS As PropertyStyle = PropertyEntry.MakeStyle("MissingEntry", "", SystemColors.Info, "")

    ''' <summary>
    ''' Walks rowPths in order and, for each path not found, inserts a placeholder row right after
    ''' the previous found or inserted row, so placeholders keep the list's order. For example,
    ''' "/Load/Max" with "Load" present but "Max" missing gives a level-1 row named "Max", with the
    ''' pair's second item as its description.
    ''' </summary>
    Public Sub AddMissingRows(rowPths As IReadOnlyList(Of Pair(Of String, String)))
        gridProps.BeginUpdate()
        Try
            With gridProps.Rows
                Dim fxdRw As Integer = .Fixed
                ' With no data rows there is no row to anchor inserts to.
                If .Count <= fxdRw Then Return
                ' The anchor starts at the first data row, so a missing first path lands below
                ' that row, not above it.
                Dim lastNonMissingRow As Row = .Item(.Fixed)

                For Each curRowPth In rowPths
                    Dim pth As String = curRowPth.First
                    Dim findRes = FindRow(pth)
                    If Not findRes.Item1 Then
                        ' The level is the segment count minus one: "/A/B/C" splits into three
                        ' segments and gives level 2, and the key is the last segment.
                        Dim segs As IEnumerable(Of String) = pth.Substring(1).Split("/"c)
                        Dim level As Integer = segs.Count - 1
                        Dim key As String = segs.Last
                        Dim missEnt As New PropertyEntry(key, Nothing, "", curRowPth.Second, MISSING_PS, Nothing, Nothing)
                        lastNonMissingRow = .Insert(lastNonMissingRow.Index + 1)
                        AddEntryToRow(missEnt, lastNonMissingRow.Index, level, True)
                    Else
                        lastNonMissingRow = findRes.Item2.Row
                    End If
                Next

                ' Inserted rows are visible, so the current filter is run again to hide those that
                ' don't match.
                If Not String.IsNullOrEmpty(tsTxtPropFilter.Text) Then
                    ApplyFilter(tsTxtPropFilter.Text)
                End If
            End With
        Finally
            gridProps.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Clearing SelectedObject queues no rebuild, so the grid keeps its rows; only later
    ''' assignments see the cleared realization.
    ''' </summary>
    Public Sub Reset()
        SelectedObject = Nothing
        _sr = Nothing
    End Sub

    Public Sub Reset(ByVal forSR As SiteRealization)
        SelectedObject = Nothing
        _sr = forSR
    End Sub

    ''' <summary>
    ''' Only flags the reload. ReloadImpl runs on the next idle pass, so many calls in a row cost a
    ''' single reload.
    ''' </summary>
    Public Sub Reload()
        _needReload = True
    End Sub

    Public Sub SetGridScrollRange(rng As CellRange)
        ' Only the range's top row is used.
        SetGridScrollRange(rng.TopRow)
    End Sub

    Public Sub SetGridScrollRange(topRow As Integer)
        gridProps.TopRow = topRow
    End Sub

    Public Property ShowUnitsColumn As Boolean
        Get
            Return gridProps.Cols("Units").Visible
        End Get
        Set(value As Boolean)
            gridProps.Cols("Units").Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Terms separated by ";" are combined with OR: the first resets visibility through
    ''' ApplySingleFilter, and each later term only unhides further matches. For example, "Min;Max"
    ''' shows rows whose names contain Min or Max plus their ancestors. Empty terms are skipped, so
    ''' "Min;;Max" acts like "Min;Max".
    ''' </summary>
    Public Sub ApplyFilter(txt As String)
        gridProps.BeginUpdate()
        ' The TextChanged handler is detached while the text box is written, so setting the text
        ' here does not queue another filter pass through _needFilter.
        RemoveHandler tsTxtPropFilter.TextChanged, AddressOf tsTxtPropFilter_TextChanged
        Try
            tsTxtPropFilter.Text = txt
            If String.IsNullOrEmpty(txt) Then
                ' An empty filter shows every row, header rows included.
                MakeAllRowsVisible()
                Return
            End If
            Dim seps As String() = txt.Split(";"c)
            Dim t As String
            t = seps.First
            ' If the first term is empty, no reset happens: rows keep the visibility they had
            ' before, and later terms only add to it.
            If Not String.IsNullOrEmpty(t) Then ApplySingleFilter(t)
            For i As Integer = 1 To seps.Count - 1
                t = seps(i)
                If Not String.IsNullOrEmpty(t) Then ApplySubsequentFilter(t)
            Next
        Finally
            AddHandler tsTxtPropFilter.TextChanged, AddressOf tsTxtPropFilter_TextChanged
            gridProps.EndUpdate()
            RaiseEvent FilterApplied(Me, txt)
        End Try
    End Sub

    ''' <summary>
    ''' First pass, top to bottom: a row whose parent row is already visible is shown. Because
    ''' parents come before children and are decided first, a matching node shows its whole subtree.
    ''' Other rows show when their name matches or is Nothing. The second pass shows the ancestors
    ''' of each visible node, so "Min" under a non-matching "Aggregated" makes "Aggregated" visible
    ''' too.
    ''' </summary>
    Private Sub ApplySingleFilter(txt As String)
        With gridProps.Rows
            Dim fxdRw As Integer = .Fixed
            For rwi As Integer = fxdRw To .Count - 1
                Dim r As Row = .Item(rwi)
                If IsChildOfVisible(r) Then
                    r.Visible = True
                Else
                    Dim name As String = r.Item("Name")?.ToString()
                    r.Visible = (name Is Nothing) OrElse IsFilterMatch(name, txt)
                End If
            Next
            For rwi As Integer = fxdRw To .Count - 1
                MakeParentsVisible(.Item(rwi))
            Next
        End With
    End Sub

    ''' <summary>
    ''' A term wrapped in double quotes must equal the name exactly, case included, so a quoted Max
    ''' matches "Max" but not "max" or "Max Power". Any other term is a case-insensitive substring
    ''' test. The term is trimmed first, so a blank term becomes empty and, since IndexOf of an
    ''' empty string returns 0, matches every name.
    ''' </summary>
    Private Shared Function IsFilterMatch(src As String, txt As String) As Boolean
        txt = txt.Trim()
        ' The length check of at least 2 keeps a lone quote from counting as both opening and
        ' closing quote; such a term is searched for as a plain substring.
        If txt.Length >= 2 AndAlso txt.First = """"c AndAlso txt.Last = """"c Then
            txt = txt.Substring(1, txt.Length - 2)
            Return txt.Equals(src, StringComparison.CurrentCulture)
        Else
            Return ContainsSubstring(src, txt)
        End If
    End Function

    Private Shared Function ContainsSubstring(src As String, txt As String) As Boolean
        Return (src.IndexOf(txt, StringComparison.CurrentCultureIgnoreCase) >= 0)
    End Function

    ''' <summary>
    ''' Climbs from a visible node to the root, showing each ancestor. A hidden row or a non-node
    ''' row stops at once.
    ''' </summary>
    Private Shared Sub MakeParentsVisible(ofRow As Row)
        If Not ofRow.Visible OrElse Not ofRow.IsNode Then Return
        Dim prnt As C1.Win.C1FlexGrid.Node = ofRow.Node.Parent
        If prnt IsNot Nothing Then
            prnt.Row.Visible = True
            MakeParentsVisible(prnt.Row)
        End If
    End Sub

    ''' <summary>
    ''' Shows hidden child rows and, with recursive, their hidden descendants. A child that is
    ''' already visible is not descended into, so hidden rows below it stay hidden.
    ''' </summary>
    Private Shared Sub MakeChildrenVisible(ofRow As Row, Optional recursive As Boolean = True)
        If Not ofRow.Visible OrElse Not ofRow.IsNode Then Return
        For Each curN As C1.Win.C1FlexGrid.Node In ofRow.Node.Nodes
            Dim rwCol As Row = curN.Row
            If Not rwCol.Visible Then
                rwCol.Visible = True
                If recursive Then
                    MakeChildrenVisible(rwCol)
                End If
            End If
        Next
    End Sub

    Private Sub MakeAllRowsVisible()
        For Each curRw As Row In gridProps.Rows
            curRw.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' True only for a node row whose parent row is visible; top-level nodes and plain rows give
    ''' False.
    ''' </summary>
    Private Function IsChildOfVisible(r As Row) As Boolean
        If Not r.IsNode Then Return False
        Dim n As C1.Win.C1FlexGrid.Node = r.Node
        If n.Parent Is Nothing Then Return False
        Return n.Parent.Row.Visible
    End Function

    ''' <summary>
    ''' A leading "/" is optional. Segments are compared to each node's tree-column data with
    ''' String.Equals, so case must match and non-string data never matches. When no node matches,
    ''' the second item is the deepest node that did match, or Nothing.
    ''' </summary>
    ''' <summary>The nodes of the properties grid that have no parent, in row order.</summary>
    Private Function TopLevelNodes() As C1.Win.C1FlexGrid.Node()
        Dim result As New System.Collections.Generic.List(Of C1.Win.C1FlexGrid.Node)()
        For r As Integer = gridProps.Rows.Fixed To gridProps.Rows.Count - 1
            Dim rw As Row = gridProps.Rows(r)
            ' Deeper nodes are skipped; FindRow walks down from these top-level nodes through
            ' Node.Nodes.
            If rw.IsNode AndAlso rw.Node.Parent Is Nothing Then result.Add(rw.Node)
        Next r
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' For example, with "/Load/Max" where "Load" exists without a "Max" child, the first segment
    ''' matches and the second doesn't, giving (False, the Load node). AddMissingRows reads only the
    ''' flag and, on a hit, the node's row.
    ''' </summary>
    Private Function FindRow(rowPth As String) As (Boolean, C1.Win.C1FlexGrid.Node)
        If rowPth.StartsWith("/") Then rowPth = rowPth.Substring(1)
        Dim pths As String() = rowPth.Split("/"c)
        Dim nds As C1.Win.C1FlexGrid.Node() = TopLevelNodes()
        Dim lastN As C1.Win.C1FlexGrid.Node = Nothing
        For jj As Integer = 0 To pths.Count - 1
            Dim t = FindChildNode(nds, pths(jj))
            Dim childN As C1.Win.C1FlexGrid.Node = t.Item1
            If childN Is Nothing Then Return (False, lastN)
            If jj = pths.Count - 1 Then
                Return (True, childN)
            Else
                lastN = childN
                nds = childN.Nodes
            End If
        Next
        Return (False, lastN)
    End Function

    ''' <summary>
    ''' Returns the first node whose entry name equals data, compared case-sensitively, together
    ''' with the sibling just before it. When none matches, the first item is Nothing and the second
    ''' is the last node scanned; an empty array gives (Nothing, Nothing). Nodes without a
    ''' PropertyEntry never match, because Equals with Nothing is False.
    ''' </summary>
    Private Function FindChildNode(ns As C1.Win.C1FlexGrid.Node(), data As String) As (C1.Win.C1FlexGrid.Node, C1.Win.C1FlexGrid.Node)
        Dim lastN As C1.Win.C1FlexGrid.Node = Nothing
        For Each n As C1.Win.C1FlexGrid.Node In ns
            If data.Equals(TryCast(n.Row.UserData, PropertyEntry)?.Name) Then Return (n, lastN) ' the name the row's path is made of
            lastN = n
        Next
        Return (Nothing, lastN)
    End Function

    Private ReadOnly Property WNR(forWN As WaterNetwork) As WaterNetworkRealization
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property MGR(forMG As Microgrid) As MicrogridRealization
        Get
            ' Looks the microgrid up through _sr, giving Nothing while no site realization is set.
            Return If(_sr?.MicrogridRealization(forMG), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Joins the entry names of the given row indices, each prefixed by "/": rows named "Load" then
    ''' "Min" give "/Load/Min". Rows without a PropertyEntry add nothing, and an empty sequence
    ''' gives an empty string.
    ''' </summary>
    Private Function CreateNodePathString(pth As IEnumerable(Of Integer)) As String
        Dim result As String = ""
        With gridProps.Rows
            For Each pi As Integer In pth
                Dim rwPE As PropertyEntry = TryCast(.Item(pi).UserData, PropertyEntry)
                If rwPE IsNot Nothing Then result &= "/" & rwPE.Name
            Next
        End With
        Return result
    End Function

    ''' <summary>
    ''' Turns the pending object into rows. Afterwards, stored expansion states are applied once and
    ''' then cleared; with none stored, every node is expanded. The description panel is reset in
    ''' the Finally so it is refreshed for the new rows even if building throws.
    ''' </summary>
    Private Sub Rebuild()

        If _needRebuild Is Nothing Then
        Else
            gridProps.BeginUpdate()
            Try
                Dim asGNode As Microgrid.GNode = TryCast(_needRebuild, Microgrid.GNode)
                If asGNode IsNot Nothing Then
                    RebuildPropGrid(GetProperties(asGNode))
                Else
                    RebuildPropGrid(GetProperties(_needRebuild))
                End If
                _baseSelObj = _needRebuild
                If Not _applyStates Is Nothing Then
                    ApplyNodeExpansionStates(_applyStates)
                    _applyStates = Nothing
                Else
                    ExpandAllGridItems()
                End If
            Finally
                gridProps.EndUpdate()
                ResetDescription()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Setting the selection to Nothing and back leaves _needRebuild holding the same object, so
    ''' the idle handler rebuilds it right after this call in the same pass. States and top row are
    ''' applied here to the rows present now, and the rebuild then applies stored states again or
    ''' expands all, consuming them. With no selection, nothing is queued.
    ''' </summary>
    Public Sub ReloadImpl()
        Dim origView As Integer = gridProps.TopRow
        Dim ss = SelectedObject
        SelectedObject = Nothing
        SelectedObject = ss
        If _applyStates IsNot Nothing Then
            ApplyNodeExpansionStates(_applyStates)
        Else
            ExpandAllGridItems()
        End If
        gridProps.TopRow = origView 'Would prefer this be applied after the redraw is complete, but effort
    End Sub

    ''' <summary>
    ''' Drops all data rows, then writes one row per pair from ArrangeByCategory, each pair carrying
    ''' an entry and its tree level. Count is grown once so the rows exist before AddEntryToRow
    ''' fills them. A Nothing or empty entry leaves only the header rows.
    ''' </summary>
    Protected Sub RebuildPropGrid(ByVal topObj As PropertyEntry)
        gridProps.BeginUpdate()
        Try
            With gridProps.Rows
                'First reset the grid by removing all added rows
                .Count = .Fixed
                'Now try adding new
                If topObj Is Nothing Then Return
                Dim pls As IList(Of Pair(Of PropertyEntry, Integer)) = topObj.ArrangeByCategory()
                If pls.Count = 0 Then Return
                Dim r As Integer = .Fixed
                .Count += pls.Count
                For Each cPair In pls
                    AddEntryToRow(cPair.First, r, cPair.Second)
                    r += 1
                Next
            End With
        Finally
            ' Returning on an empty entry still ends the update, so the grid lays out and draws
            ' the rows of the next selection.
            gridProps.EndUpdate()
        End Try
        ' The Return inside the Try skips this step and the row styles, so an empty grid is
        ' neither filtered nor restyled.
        If Not String.IsNullOrEmpty(tsTxtPropFilter.Text) Then
            ApplyFilter(tsTxtPropFilter.Text)
        End If
        ' Row styles come last so they see the final rows and their levels.
        UtilFuncs.SetPropertyGridRowStyles(gridProps, _catStyles, False)
    End Sub

    Private ReadOnly Property HasPowerflowResults As Boolean
        Get
            Return HasPowerflowResults(ViewManager)
        End Get
    End Property

    ''' <summary>
    ''' True only when the main run info is a SolverRunInfo whose PRM settings will compute
    ''' powerflow.
    ''' </summary>
    Private Shared ReadOnly Property HasPowerflowResults(viewMgr As ResultViewManager) As Boolean
        Get
            Dim sri As SolverRunInfo = TryCast(viewMgr.MainSolverRunInfo, SolverRunInfo)
            Return sri IsNot Nothing AndAlso sri.PRMSettings.WillComputePowerflow
        End Get
    End Property

    ''' <summary>
    ''' Fills Name, Value and Units from the entry and keeps the entry in UserData, which the path,
    ''' tooltip, copy and description code reads back. The level sets the row's indent in the tree.
    ''' A value style on the entry becomes a grid style on the Value cell only.
    ''' </summary>
    Private Sub AddEntryToRow(entry As PropertyEntry, rowIndex As Integer, indexLevel As Integer, Optional makeNode As Boolean = True)
        Dim currRow As Row = gridProps.Rows(rowIndex)
        If makeNode Then
            currRow.IsNode = True
            currRow.Node.Level = indexLevel
        End If
        currRow.Item("Name") = entry.Name
        currRow.Item("Value") = entry.Value
        currRow.Item("Units") = entry.Units
        currRow.UserData = entry
        If entry.ValueCellStyle IsNot Nothing Then
            Dim cs As CellStyle = MakeCellStyle(entry.ValueCellStyle)
            gridProps.SetCellStyle(currRow.Index, gridProps.Cols("Value").Index, cs)
        End If
    End Sub

    ''' <summary>
    ''' Only hidden rows are tested, so a later term can add rows but never hide one. Each newly
    ''' shown match also reveals its ancestors and its hidden descendants.
    ''' </summary>
    Private Sub ApplySubsequentFilter(txt As String)
        With gridProps.Rows
            Dim fxdRw As Integer = .Fixed
            For rwi As Integer = fxdRw To .Count - 1
                Dim r As Row = .Item(rwi)
                If Not r.Visible Then
                    Dim name As String = r.Item("Name")?.ToString()
                    If (name Is Nothing) OrElse IsFilterMatch(name, txt) Then
                        r.Visible = True
                        MakeParentsVisible(r)
                        MakeChildrenVisible(r)
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds a grid style named after the property style and copies the back color and format string
    ''' into it.
    ''' </summary>
    Private Function MakeCellStyle(propStyle As PropertyStyle) As CellStyle
        Dim formatter As CellStyle = gridProps.Styles.Add(propStyle.StyleName)
        formatter.BackColor = propStyle.Color
        formatter.Format = propStyle.Format
        Return formatter
    End Function

#Disable Warning IDE1006 ' Naming Styles
    Private Sub gridProps_AfterSelChange(sender As Object, e As RangeEventArgs) Handles gridProps.AfterSelChange
#Enable Warning IDE1006 ' Naming Styles
        ' The description is refreshed first, so listeners of GridSelectionChanged see the panel
        ' already updated.
        ResetDescription()
        RaiseEvent GridSelectionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Always resets the panel to the bold heading; the entry's description is appended only for a
    ''' data row with a PropertyEntry, and for other rows the panel keeps its previous visibility.
    ''' The panel is hidden when the description is empty; otherwise it is resized to the measured
    ''' HTML height at its current width, plus 2 pixels.
    ''' </summary>
    Private Sub ResetDescription()
        cslDesc.Text = "<b>Description:</b><br>"
        Dim rw As Integer = gridProps.Row
        If rw < gridProps.Rows.Fixed Then Return
        Dim rowPE As PropertyEntry = TryCast(gridProps.Rows(rw).UserData, PropertyEntry)
        If rowPE Is Nothing Then Return

        cslDesc.Visible = Not String.IsNullOrEmpty(rowPE.Description)
        cslDesc.Text += rowPE.Description
        Dim size As Size = cslDesc.Measure(cslDesc.Width)
        cslDesc.Height = size.Height + 2
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Picks the tooltip for the cell under the mouse. A Name cell shows the bold node path plus
    ''' NameTooltip, or Description when that is empty. A Value cell shows ValueTooltip or, failing
    ''' that, the full value text when it differs from the cell's display. Everywhere else the
    ''' tooltip is cleared. Text is set only when it changes, so moving within one cell does not
    ''' reset a tooltip already shown.
    ''' </summary>
    Private Sub gridProps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridProps.MouseMove
#Enable Warning IDE1006 ' Naming Styles
        Dim hti As HitTestInfo = gridProps.HitTest(e.Location)
        Dim c As Integer = hti.Column
        Dim vc As Integer = gridProps.Cols("Value").Index
        Dim nc As Integer = gridProps.Cols("Name").Index

        If vc <> c AndAlso nc <> c Then
            toolTip.SetToolTip(gridProps, String.Empty)
            Return
        End If

        Dim r As Integer = hti.Row
        If r <= gridProps.Rows.Fixed Then
            toolTip.SetToolTip(gridProps, String.Empty)
            Return
        End If
        Dim rowPE As PropertyEntry = TryCast(gridProps.Rows(r).UserData, PropertyEntry)
        If rowPE Is Nothing Then
            toolTip.SetToolTip(gridProps, String.Empty)
            Return
        End If

        If c = vc Then
            Dim str As String = rowPE.ValueTooltip
            If Not String.IsNullOrEmpty(str) Then 'first try the ValueTooltip
                If toolTip.GetToolTip(gridProps) <> str Then toolTip.SetToolTip(gridProps, str)
                Return
            End If
            Dim val = rowPE.Value
            If val Is Nothing Then
                toolTip.SetToolTip(gridProps, String.Empty)
                Return
            End If
            str = val.ToString()
            ' For example, a value 3.14159 that the cell format shows as "3.14" gets "3.14159" as
            ' its tooltip; when the text equals the display, no tooltip is needed.
            If str <> gridProps.GetDataDisplay(r, c) Then
                If toolTip.GetToolTip(gridProps) <> str Then toolTip.SetToolTip(gridProps, str)
            Else
                toolTip.SetToolTip(gridProps, vbNullString)
            End If
        ElseIf c = nc Then

            Dim str As String = MakeNodePathString(r)
            Dim descStr As String = rowPE.NameTooltip
            If String.IsNullOrEmpty(descStr) Then descStr = rowPE.Description
            If Not String.IsNullOrEmpty(descStr) Then
                str = "<b>" & str & "</b><br><br>" & descStr
                If toolTip.GetToolTip(gridProps) <> str Then toolTip.SetToolTip(gridProps, str)
            Else
                If toolTip.GetToolTip(gridProps) <> str Then toolTip.SetToolTip(gridProps, str)
            End If
        End If
    End Sub

    Private Sub tsTxtPropFilter_TextChanged(sender As Object, e As EventArgs) Handles tsTxtPropFilter.TextChanged
        ' Typing only flags the filter, which runs once on the next idle pass however many keys
        ' were pressed.
        _needFilter = True
    End Sub

    Private Sub btnClearFilter_Click(sender As Object, e As EventArgs) Handles btnClearFilter.Click
        ' Clearing the text raises TextChanged, so the idle pass runs an empty filter that shows
        ' every row.
        tsTxtPropFilter.Text = String.Empty
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub gridProps_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridProps.AfterScroll
#Enable Warning IDE1006 ' Naming Styles
        ' While suspended, a scroll is neither echoed nor reported.
        If _evtsSuspended Then Return
        SetGridScrollRange(e.NewRange)
        RaiseEvent GridScrolled(Me, e)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub gridProps_AfterCollapse(sender As Object, e As RowColEventArgs) Handles gridProps.AfterCollapse
#Enable Warning IDE1006 ' Naming Styles
        ' Collapses within one pass, such as from Collapse All, lead to a single
        ' CollapseStateChanged.
        _needCollapseStateFire = True
    End Sub

    ''' <summary>
    ''' Writes one line per data row with a PropertyEntry: name, value and units separated by tabs,
    ''' for example "/Load/Min", tab, "12.5", tab, "kW" when fullPth is set. visibleOnly keeps only
    ''' rows whose IsVisible is True. selectedOnly drops the columns outside the current selection,
    ''' and when none of the three columns is selected the result is empty.
    ''' </summary>
    Private Function GetAllContentText(fullPth As Boolean, Optional visibleOnly As Boolean = False, Optional selectedOnly As Boolean = False) As String
        With gridProps.Rows
            Dim cls As ColumnCollection = gridProps.Cols
            Dim fxdRw As Integer = .Fixed
            Dim cnt As Integer = .Count - 1
            Dim showName As Boolean = True
            Dim showValue As Boolean = True
            Dim showUnits As Boolean = True

            If selectedOnly Then
                Dim curSel As CellRange = gridProps.Selection
                Dim selMinRow As Integer = curSel.r1
                Dim selMaxRow As Integer = curSel.r2
                Dim nameCol As Integer = cls("Name").Index
                Dim valCol As Integer = cls("Value").Index
                Dim units As Integer = cls("Units").Index
                showName = curSel.ContainsCol(nameCol)
                showValue = curSel.ContainsCol(valCol)
                showUnits = curSel.ContainsCol(units)
            End If
            If Not showName AndAlso Not showValue AndAlso Not showUnits Then Return String.Empty

            Dim sb As Text.StringBuilder = New Text.StringBuilder(2048)
            Dim curPth As String
            For ri As Integer = fxdRw To cnt
                If Not visibleOnly OrElse .Item(ri).IsVisible Then
                    Dim pe As PropertyEntry = TryCast(.Item(ri).UserData, PropertyEntry)
                    If pe IsNot Nothing Then
                        curPth = pe.Name
                        ' The full path replaces the name only when the Name column is written.
                        If fullPth Then
                            If showName Then curPth = MakeNodePathString(ri)
                        End If
                        If showName Then sb.Append(curPth).Append(vbTab)
                        If showValue Then sb.Append(pe.Value?.ToString()).Append(vbTab)
                        If showUnits Then sb.Append(pe.Units)
                        sb.AppendLine()
                    End If
                End If
            Next
            Return sb.ToString()
        End With
    End Function

    Private Function MakeNodePathString(r As Integer) As String
        ' The helper gives the row indices from the root down to r, and their names are joined
        ' into the path.
        Dim pa As IList(Of Integer) = C1Common.FlexGrid.UtilFuncs.GetNodeFullPath(r, gridProps)
        Return CreateNodePathString(pa)
    End Function

#Disable Warning IDE1006 ' Naming Styles
    Private Sub tsmiCopyFullPths_Click(sender As Object, e As EventArgs) Handles tsmiCopyFullPths.Click
#Enable Warning IDE1006 ' Naming Styles
        ' Full paths for every data row, hidden rows included.
        Clipboard.SetText(GetAllContentText(True))
    End Sub

    Private Sub tsmiCopyFullPathVisible_Click(sender As Object, e As EventArgs) Handles tsmiCopyFullPathVisible.Click
        Clipboard.SetText(GetAllContentText(True, True))
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub tsmiCopyFlat_Click(sender As Object, e As EventArgs) Handles tsmiCopyFlat.Click
#Enable Warning IDE1006 ' Naming Styles
        Clipboard.SetText(GetAllContentText(False))
    End Sub

    Private Sub tsmiCopyFlatVisible_Click(sender As Object, e As EventArgs) Handles tsmiCopyFlatVisible.Click
        Clipboard.SetText(GetAllContentText(False, True))
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub cmsItemCopySelFullPath_Click(sender As Object, e As EventArgs) Handles cmsItemCopySelFullPath.Click
#Enable Warning IDE1006 ' Naming Styles
        ' The selection copies also pass visibleOnly, so hidden rows are left out.
        Clipboard.SetText(GetAllContentText(True, True, True))
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub cmsCopySelFlat_Click(sender As Object, e As EventArgs) Handles cmsCopySelFlat.Click
#Enable Warning IDE1006 ' Naming Styles
        Clipboard.SetText(GetAllContentText(False, True, True))
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub cmsMain_Opening(sender As Object, e As CancelEventArgs) Handles cmsMain.Opening
#Enable Warning IDE1006 ' Naming Styles
        Dim rw As Integer = gridProps.Row
        With gridProps.Rows
            ' The expand and collapse items show only when the current row is a data node. A
            ' current row below Fixed, such as -1, fails the first test before Item is read.
            Dim showNodeMenuItems As Boolean = (rw >= .Fixed) AndAlso .Item(rw).IsNode
            tssExpansions.Visible = showNodeMenuItems
            tsMenuItemExpandNode.Visible = showNodeMenuItems
            tsMenuItemCollapseNode.Visible = showNodeMenuItems
        End With
    End Sub

    Private Sub tsMenuItemExpandNode_Click(sender As Object, e As EventArgs) Handles tsMenuItemExpandNode.Click
        Dim rowC As Row = gridProps.Rows.Item(gridProps.Row)
        rowC.Node.Expanded = True
        ' Expands the node itself, then every node in its subtree through the helper.
        C1Common.FlexGrid.UtilFuncs.SetAllTreeNodesExpanded(gridProps, True, rowC.Node, True)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub tsMenuItemCollapseNode_Click(sender As Object, e As EventArgs) Handles tsMenuItemCollapseNode.Click
#Enable Warning IDE1006 ' Naming Styles
        Dim rowC As Row = gridProps.Rows.Item(gridProps.Row)
        rowC.Node.Collapsed = True
        C1Common.FlexGrid.UtilFuncs.SetAllTreeNodesExpanded(gridProps, False, rowC.Node, True)
    End Sub

    ''' <summary>
    ''' The dialog starts from the current filter text. FilterChanged is handled only while the
    ''' modal dialog is open, so each change is applied to the grid at once, and the handler is
    ''' removed when the dialog closes.
    ''' </summary>
    Private Sub tsbAdvancedFilter_Click(sender As Object, e As EventArgs) Handles tsbAdvancedFilter.Click
        Dim ucafGetter As New ucAdvancedPropertyGridFilter With {.Filter = tsTxtPropFilter.Text}
        AddHandler ucafGetter.FilterChanged, AddressOf OnAdvancedFilterChanged
        Dim bd As New BasicDialog(Of ucAdvancedPropertyGridFilter)("Select Advanced Filter Items", ucafGetter, True, True)
        bd.ShowDialog()
        RemoveHandler ucafGetter.FilterChanged, AddressOf OnAdvancedFilterChanged
    End Sub

    Private Sub OnAdvancedFilterChanged(sender As ucAdvancedPropertyGridFilter, args As Events.SingleValueEventArgs(Of String))
        ApplyFilter(args.Value)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Double-clicking a node toggles its whole subtree: a collapsed node is expanded along with
    ''' all its descendants, and an expanded one is collapsed along with them. Clicks outside the
    ''' data rows do nothing.
    ''' </summary>
    Private Sub gridProps_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridProps.MouseDoubleClick
#Enable Warning IDE1006 ' Naming Styles
        Dim hti As HitTestInfo = gridProps.HitTest(e.Location)
        With gridProps.Rows
            Dim r As Integer = hti.Row
            If r < .Fixed OrElse r >= .Count Then Return

            Dim rr = .Item(r)
            If Not rr.IsNode Then Return

            Dim collapseAll As Boolean = rr.Node.Collapsed
            rr.Node.Expanded = collapseAll
            If collapseAll Then
                C1Common.FlexGrid.UtilFuncs.SetAllTreeNodesExpanded(gridProps, True, rr.Node, True)
            Else
                C1Common.FlexGrid.UtilFuncs.SetAllTreeNodesExpanded(gridProps, False, rr.Node, True)
            End If
        End With
    End Sub

    Private Sub ucPropertiesGrid_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        myUndoStack = Nothing
        ' Application.Idle is a shared event, so the handler would otherwise keep a reference to
        ' the control and keep being called after disposal.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub me_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        ' The undo stack comes from the undo form found from this control; when none is found, the
        ' previous stack stays hooked.
        Dim ff As frmBase = UtilFuncs.FindFirstUndoForm(Me)
        If ff IsNot Nothing Then myUndoStack = ff.UndoStack
    End Sub

    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        Reload()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, args As EventArgs) Handles btnRefresh.Click
        Reload()
    End Sub

    Private Sub btnExpandAll_Click(sender As Object, args As EventArgs) Handles btnExpandAll.Click
        ExpandAllGridItems()
    End Sub

    Private Sub btnCollapseAll_Click(sender As Object, args As EventArgs) Handles btnCollapseAll.Click
        CollapseAllGridItems()
    End Sub

    ''' <summary>
    ''' Depth-first search for the first ToolStrip, starting with the control itself.
    ''' </summary>
    Private Function GetToolbar(withinCont As Control) As ToolStrip
        Dim ts As ToolStrip = TryCast(withinCont, ToolStrip)
        If ts IsNot Nothing Then Return ts
        For Each c As Control In withinCont.Controls
            ts = GetToolbar(c)
            If ts IsNot Nothing Then Return ts
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Setup here needs the designer-made grid, its styles and the toolbar to exist.
        gridProps.Rows.DefaultSize = 17

        With gridProps.Styles
            ' The six styles are kept in level order, L1 first and L6 last.
            _catStyles.Add(.Item("L1CategoryNode"))
            _catStyles.Add(.Item("L2CategoryNode"))
            _catStyles.Add(.Item("L3CategoryNode"))
            _catStyles.Add(.Item("L4CategoryNode"))
            _catStyles.Add(.Item("L5CategoryNode"))
            _catStyles.Add(.Item("L6CategoryNode"))
        End With

        gridProps.Rows(0).Height = 12
        Dim tsMain As ToolStrip = GetToolbar(Me)
        If tsMain IsNot Nothing Then tsMain.Items.Add(New ToolStripSeparator)
        ' Called directly because the parent may already be in place before Load, in which case no
        ' later ParentChanged would hook the undo stack.
        me_ParentChanged(Me, EventArgs.Empty)
        ResetDescription()
        toolTip.BackColor = SystemColors.Info
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
        AddHandler gridProps.MouseDown, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection
    End Sub
    ''' <summary>
    ''' Runs queued work in a fixed order. Reload comes first because it requeues the selection, so
    ''' the rebuild just after picks it up. The filter follows the rebuild so it sees the new rows,
    ''' and the collapse notice comes last so it reports the final states. Each flag is cleared only
    ''' after its work, so a step that throws leaves its flag set for the next pass.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        ' Idle keeps firing in the designer and after disposal, and no work is done then.
        If DesignMode OrElse IsDisposed Then
            Return
        End If
        If _needReload Then
            ReloadImpl()
            _needReload = False
        End If
        If _needRebuild IsNot Nothing Then
            Rebuild()
            _needRebuild = Nothing
            If Not _evtsSuspended Then RaiseEvent GridContentsUpdated(Me, EventArgs.Empty)
        End If

        If _needFilter Then
            ApplyFilter(tsTxtPropFilter.Text)
            _needFilter = False
        End If

        If _needCollapseStateFire Then
            FireCollapseStateChange()
            _needCollapseStateFire = False
        End If
    End Sub

    Private Sub FireCollapseStateChange()
        If _evtsSuspended Then Return
        RaiseEvent CollapseStateChanged(Me, GetNodeExpansionStates())
    End Sub

    ''' <summary>
    ''' Sums up the selection into categories: load statistics, fixed generation by kind, battery
    ''' power and energy, and fixed weight and volume. Only items with IsFixed add capacity, read
    ''' from their first specification; for example, fixed diesel units of 50 and 30 plus a
    ''' non-fixed 100 give a total of 80.
    ''' </summary>
    Private Function GetProperties(goSel As GoSelection) As PropertyEntry
        Dim pth As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)

        Dim slss As IList(Of LoadSection) = GatherAllItems(Of LoadSection)(goSel)
        Dim dgs As IList(Of DieselGenerator) = GatherAllItems(Of DieselGenerator)(goSel)
        Dim pgs As IList(Of PropaneGenerator) = GatherAllItems(Of PropaneGenerator)(goSel)
        Dim ngs As IList(Of NaturalGasGenerator) = GatherAllItems(Of NaturalGasGenerator)(goSel)
        Dim sgs As IList(Of SolarGenerator) = GatherAllItems(Of SolarGenerator)(goSel)
        Dim ws As IList(Of WindGenerator) = GatherAllItems(Of WindGenerator)(goSel)
        Dim hs As IList(Of HydroGenerator) = GatherAllItems(Of HydroGenerator)(goSel)
        Dim bats As IList(Of Battery) = GatherAllItems(Of Battery)(goSel)

        'properties for loads
        Dim t As Tuple(Of Double, Double, Double) = MDT.UtilFuncs.ComputeLoadStats(slss)
        Dim tiers As IReadOnlyCollection(Of LoadTier) = MDT.UtilFuncs.GetUsedLoadTiers(slss)

        Dim totDG As Double = dgs.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totPG As Double = pgs.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totNG As Double = ngs.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totSG As Double = sgs.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totWG As Double = ws.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totHG As Double = hs.Sum(Function(x) If(x.IsFixed, x.Specifications(0).Capacity, 0.0))
        Dim totBPower As Double = bats.Sum(Function(x) If(x.IsFixed, x.Specifications(0).MaxDischargeRate, 0.0))
        Dim totBEnergy As Double = bats.Sum(Function(x) If(x.IsFixed, x.Specifications(0).EnergyCapacity, 0.0))

        Dim ld As PropertyEntry, msg As String

        msg = "Statistics for loads of all tiers aggregated into a single profile."
        ld = pth.AddSubProperty("Aggregated", Nothing, "Load", msg, Nothing, Nothing, Nothing)
        ld.AddSubProperty("Min", t.First, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        ld.AddSubProperty("Average", t.Second, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        ld.AddSubProperty("Max", t.Third, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)

        ' One tier adds its name under the aggregate entry, several tiers each add Min, Average
        ' and Max under the tier's ID, and no tier adds nothing.
        If tiers.Count = 1 Then
            ld.AddSubProperty("Tier (Only)", tiers.First.ToString(), "", "", Nothing, Nothing, Nothing)
        ElseIf tiers.Count > 1 Then
            For Each tier As LoadTier In tiers
                Dim stld As PropertyEntry = pth.AddSubProperty(tier.StringID, Nothing, "Load", "", Nothing, Nothing, Nothing)
                Dim stt As Tuple(Of Double, Double, Double) = MDT.UtilFuncs.ComputeLoadStats(slss, tier)
                stld.AddSubProperty("Min", stt.First, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
                stld.AddSubProperty("Average", stt.Second, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
                stld.AddSubProperty("Max", stt.Third, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            Next
        End If

        'properties for fixed generation
        If totDG > 0 Then
            ' Generation rows appear only when their total is above zero.
            pth.AddSubProperty("Total Diesel Generation", totDG, "Generation", "Total amount of fixed diesel generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If
        If totPG > 0 Then
            pth.AddSubProperty("Total Propane Generation", totPG, "Generation", "Total amount of fixed propane generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If
        If totNG > 0 Then
            pth.AddSubProperty("Total Natural Gas Generation", totNG, "Generation", "Total amount of fixed natural gas generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If
        If totSG > 0 Then
            pth.AddSubProperty("Total Solar Generation", totSG, "Generation", "Total amount of fixed solar generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If
        If totWG > 0 Then
            pth.AddSubProperty("Total Wind Generation", totWG, "Generation", "Total amount of fixed wind generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If
        If totHG > 0 Then
            pth.AddSubProperty("Total Hydro Generation", totHG, "Generation", "Total amount of fixed hydro generation in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        ' Battery power and energy are shown together when either is above zero, so one of them
        ' may read zero.
        If totBEnergy > 0 OrElse totBPower > 0 Then
            pth.AddSubProperty("Total Battery Power", totBPower, "Storage", "Total amount of fixed battery discharge power in the selection", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            pth.AddSubProperty("Total Battery Energy", totBEnergy, "Storage", "Total amount of fixed battery energy in the selection", PropertyEntry.ENERGY_STYLE, Nothing, Nothing)
        End If

        'weight and volume
        Dim fxdItems As IList(Of ISpecifiedBase) = GatherAllItems(Of ISpecifiedBase)(goSel)
        Dim totW As Double = MDT.UtilFuncs.ComputeFixedWeight(fxdItems)
        Dim totV As Double = MDT.UtilFuncs.ComputeFixedVolume(fxdItems)

        ' Weight and volume rows are always added, even for an empty selection.
        pth.AddSubProperty("Fixed Weight", totW, "Weight", "The weight of all fixed items in the selection", PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
        pth.AddSubProperty("Fixed Volume", totV, "Volume", "The volume of all fixed items in the selection", PropertyEntry.VOLUME_STYLE, Nothing, Nothing)

        Return pth
    End Function

    ''' <summary>
    ''' Collects the entities of selected MDTGoNode objects first and of MDTGoLink objects second,
    ''' so node entities come before link entities whatever the selection order. Other objects, and
    ''' entities not of type T, are skipped; the Class constraint lets TryCast test for T.
    ''' </summary>
    Private Shared Function GatherAllItems(Of T As Class)(fromSel As GoSelection) As IList(Of T)
        Dim results As New List(Of T)(fromSel.Count)
        For Each goO As Object In fromSel
            Dim mn As MDTGoNode = TryCast(goO, MDTGoNode)
            If mn IsNot Nothing Then
                Dim ent As T = TryCast(mn.GetEntity(), T)
                If ent IsNot Nothing Then results.Add(ent)
            End If
        Next
        For Each goO As Object In fromSel
            Dim ml As MDTGoLink = TryCast(goO, MDTGoLink)
            If ml IsNot Nothing Then
                Dim ent As T = TryCast(ml.GetEntity(), T)
                If ent IsNot Nothing Then results.Add(ent)
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Picks a builder by the runtime type of o, testing in the order written, so the first match
    ''' wins: an object matching several tests, for instance a node that is also an
    ''' ISitePropertyProvider, takes the earlier branch. Nothing and unknown types return Nothing,
    ''' which leaves the rebuilt grid empty.
    ''' </summary>
    Private Function GetProperties(o As Object, Optional ByVal spec As Specification = Nothing) As PropertyEntry
        If o Is Nothing Then
            Return Nothing
        ElseIf TypeOf (o) Is MDTGoNode Then
            Return DirectCast(o, MDTGoNode).GetDisplayProperties(_sr)
        ElseIf TypeOf (o) Is MDTGoLink Then
            Return DirectCast(o, MDTGoLink).GetDisplayProperties(_sr)
        ElseIf TypeOf (o) Is MicrogridRealization Then
            Return GetSolutionProperties(DirectCast(o, MicrogridRealization))
        ElseIf TypeOf (o) Is SiteRealization Then
            Return GetSolutionProperties(DirectCast(o, SiteRealization))
        ElseIf TypeOf (o) Is Microgrid Then
            Return GetSolutionProperties(DirectCast(o, Microgrid))
        ElseIf TypeOf (o) Is BusRealization Then
            Return GetSolutionProperties(DirectCast(o, BusRealization))
        ElseIf TypeOf (o) Is Bus Then
            Return GetSolutionProperties(DirectCast(o, Bus))
        ElseIf TypeOf (o) Is SiteUpgradeConfiguration Then
            Return GetSolutionProperties(DirectCast(o, SiteUpgradeConfiguration))
        ElseIf TypeOf (o) Is GoSelection Then
            Return GetProperties(DirectCast(o, GoSelection))
        ElseIf TypeOf (o) Is MDTGoGroupBox Then
            Dim gb As MDTGoGroupBox = CType(o, MDTGoGroupBox)
            Return gb.GetDisplayProperties(_sr)
        ElseIf TypeOf (o) Is Path Then
            Dim asP As Path = CType(o, Path)
            Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)

            asP.LoadPropertyEntries(pe)
            If _sr IsNot Nothing Then
                Dim pathStats = MGR(asP.FindMicrogrid).PathStatistics(asP)
            End If
            Return pe
        ElseIf TypeOf (o) Is ISitePropertyProvider Then
            Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
            DirectCast(o, ISitePropertyProvider).LoadPropertyEntries(pe, Nothing)
            Return pe
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Creates an empty root entry, fills it through the matching overload and returns it.
    ''' </summary>
    Private Function GetSolutionProperties(real As MicrogridRealization) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        GetSolutionProperties(real, propEntry)
        Return propEntry
    End Function

    Private Function GetSolutionProperties(real As BusRealization) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        GetSolutionProperties(real, propEntry)
        Return propEntry
    End Function

    Private Function GetSolutionProperties(real As WaterNetworkRealization) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        real.LoadPropertyEntries(propEntry)
        Return propEntry
    End Function

    ''' <summary>
    ''' Formats with the style's .NET format string and, when asked, appends a space and the units:
    ''' 12.345 with "0.0" and "kW" gives "12.3 kW".
    ''' </summary>
    Private Shared Function FormatValue(val As Double, fmt As PropertyStyle, Optional withUnits As Boolean = False) As String
        Dim result As String = val.ToString(fmt.Format)
        If withUnits Then result &= " " & fmt.Units
        Return result
    End Function

    Private Sub GetSolutionProperties(real As MicrogridRealization, pe As PropertyEntry)
        ' Without a site realization, the entry is left empty.
        If _sr Is Nothing Then Return
        real.LoadPropertyEntries(pe, _sr)
    End Sub

    Private Sub GetSolutionProperties(real As BusRealization, pe As PropertyEntry)
        If _sr Is Nothing Then Return
        real.LoadPropertyEntries(pe, _sr)
    End Sub

    ''' <summary>
    ''' Adds rows in four groups. First, under "Variable Selections", one row per upgrade holding
    ''' the value of its first entry, with its notes converted to HTML. Second, constraint metrics
    ''' with light green and misty rose as the colors. Third, a Satisfied or Unsatisfied row per
    ''' suboption dependency. Last, the realization's own entries through the overload that needs
    ''' _sr.
    ''' </summary>
    Private Sub GetSolutionProperties(upgConfig As SOSUpgradeConfiguration, mgr As MicrogridRealization, pe As PropertyEntry)
        'this (below) probably should be its own method (but can't just be LoadPropertyValues() type b/c it requires upgConfig as well
        Dim settings As ModelUpgradeConfiguration = upgConfig.ModelUpgradeConfig(mgr.Microgrid)
        For Each kvUpg In settings.Upgrades
            pe.AddSubProperty(kvUpg.Key.StringID, kvUpg.Value.First.Value,
                              "Variable Selections", "",
                              Nothing, kvUpg.Value.First.Value.Notes.HTMLify(True), Nothing)
        Next
        'End (of block)

        For Each pf As MicrogridConstraint In settings.Constraints
            pf.LoadPropertyEntries(settings, pe, "Metric Values", True, KnownColor.LightGreen, KnownColor.MistyRose)
        Next

        Dim duds As IEnumerable(Of SuboptionDependency) = settings.SuboptionDependencies()
        For Each d As SuboptionDependency In duds
            Dim r As Response = settings.Response(d)
            Dim v As Double = r.PeriodValues.First.Value
            ' The feasibility result decides both the row's text and its description: the
            ' dependency's own description when satisfied, the violation analysis as HTML
            ' otherwise.
            Dim sts As Boolean = d.IsFullyFeasible(r, True)
            'Ensure we always add new formatter
            Dim formatter As CellStyle = gridProps.Styles.Add("")
            Dim fmt As New PropertyStyle("", "", d.Units)
            formatter.Format = d.PreferredFormat
            formatter.BackColor = If(sts, Color.LightGreen, Color.MistyRose)
            Dim result As String = If(sts, "Satisfied", "Unsatisfied")
            Dim analysis As SuboptionDependency.ViolationAnalysis = d.Analyze(upgConfig)
            Dim descr As String = If(sts, d.Describe(True), analysis.ToHTMLString(False))
            pe.AddSubProperty(d.StringID, result, "Dependencies", "",
                              fmt, descr, Nothing)
        Next

        GetSolutionProperties(mgr, pe)
    End Sub

    ''' <summary>
    ''' Same steps as the microgrid overload, applied to a water network, except that each
    ''' constraint is cast to IMDTConstraint, which throws InvalidCastException for one that isn't.
    ''' The network's own entries are loaded last, without a realization argument.
    ''' </summary>
    Private Sub GetSolutionProperties(upgConfig As SOSUpgradeConfiguration, wnr As WaterNetworkRealization, pe As PropertyEntry)
        'this (below) probably should be its own method (but can't just be LoadPropertyValues() type b/c it requires upgConfig as well
        Dim settings As ModelUpgradeConfiguration = upgConfig.ModelUpgradeConfig(wnr.WaterNetwork)
        For Each kvUpg In settings.Upgrades
            pe.AddSubProperty(kvUpg.Key.StringID, kvUpg.Value.First.Value,
                              "Variable Selections", "",
                              Nothing, kvUpg.Value.First.Value.Notes.HTMLify(True), Nothing)
        Next
        'End (of block)
        For Each constr As Constraint In settings.Constraints
            DirectCast(constr, IMDTConstraint).LoadPropertyEntries(settings, pe, "Metric Values", True, KnownColor.LightGreen, KnownColor.MistyRose)
        Next

        Dim duds As IEnumerable(Of SuboptionDependency) = settings.SuboptionDependencies()
        For Each d As SuboptionDependency In duds
            Dim r As Response = settings.Response(d)
            Dim v As Double = r.PeriodValues.First.Value
            Dim sts As Boolean = d.IsFullyFeasible(r, True)
            'Ensure we always add new formatter
            Dim formatter As CellStyle = gridProps.Styles.Add("")
            Dim fmt As New PropertyStyle("", "", d.Units)
            formatter.Format = d.PreferredFormat
            formatter.BackColor = If(sts, Color.LightGreen, Color.MistyRose)
            Dim result As String = If(sts, "Satisfied", "Unsatisfied")
            Dim analysis As SuboptionDependency.ViolationAnalysis = d.Analyze(upgConfig)
            Dim descr As String = If(sts, d.Describe(True), analysis.ToHTMLString(False))
            pe.AddSubProperty(d.StringID, result, "Dependencies", "",
                              fmt, descr, Nothing)
        Next

        wnr.LoadPropertyEntries(pe)
    End Sub

    ''' <summary>
    ''' Matches by reference: returns respFunc as a Constraint only when that same instance is among
    ''' the set's constraints, and Nothing otherwise.
    ''' </summary>
    Private Shared Function FindConstraint(ByVal respSet As ResponseSet, ByVal respFunc As ResponseFunction) As Constraint
        For Each c As Constraint In respSet.Constraints
            If c Is respFunc Then Return TryCast(respFunc, Constraint)
        Next
        Return Nothing
    End Function

    Private Function GetSolutionProperties(upgConfig As SiteUpgradeConfiguration) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)

        ' Needs ViewManager to find the solution info that the configuration uses when loading its
        ' entries.
        Dim infoVM As ResultViewManager.SolutionInfo = ViewManager.FindSolutionInfo(upgConfig)
        upgConfig.LoadPropertyEntries(propEntry, infoVM)

        Return propEntry
    End Function

    Private Function GetSolutionProperties(real As SiteRealization) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        real.LoadPropertyEntries(propEntry)
        Return propEntry
    End Function

    Private Function GetSolutionProperties(mg As Microgrid) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        mg.LoadPropertyEntries(propEntry, Nothing)
        Return propEntry
    End Function

    Private Function GetSolutionProperties(b As Bus) As PropertyEntry
        Dim propEntry As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        b.LoadPropertyEntries(propEntry, Nothing)
        Return propEntry
    End Function

    Public Sub SetGridSelection(newSel As CellRange)
        ' Selects only when the range's bottom row exists here, so a range taken from a grid with
        ' more rows is ignored entirely; the False argument keeps the grid from scrolling to the
        ' selection.
        If newSel.BottomRow < gridProps.Rows.Count Then gridProps.Select(newSel, False)
    End Sub

    Public Function GetGridScrollTopRow() As Integer
        ' Pairs with SetGridScrollRange so a host can save and restore the scroll position.
        Return gridProps.TopRow
    End Function
End Class
