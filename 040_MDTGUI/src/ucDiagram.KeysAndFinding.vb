' Routes the diagram's keyboard shortcuts, mouse hovering over the voltage-area and subgrid grids,
' and context-menu commands to diagram actions: highlighting, scrolling, scaling, deletion,
' copying, complex-option handling and node finding. Highlighting is switched off by passing
' Color.Empty to the same highlight routines that switch it on. The find feature shares
' _findHighlights across its handlers: a text change rebuilds it from _existingGoObjects, a find
' request scrolls to it, and closing the finder clears it. Edits are recorded for undo, either
' pushed directly on UndoStack or grouped in an UndoPack when several items change at once.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Common.Collections
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports MDT.Wizard.Infrastructure
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Distributions
Imports Common.MathHelpers
Imports Common.Util

Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Fields"

#End Region ' Fields

#Region "Form/Control Controls"

#End Region

#Region "Grids"

#End Region ' Grids

#Region "FlexGrid Event Handlers"

#Region "Voltage Area Grid Handlers"

    Private Sub gridVoltageAreas_MouseLeave(sender As Object, e As RowColEventArgs) Handles gridVoltageAreas.MouseLeaveCell
        ' Only leaving a cell is handled here; passing Color.Empty removes whatever highlight the
        ' voltage area's elements carry.
        Dim va = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of VoltageArea)(gridVoltageAreas, e.Row)
        If va IsNot Nothing Then _
            HighlightAllVoltageAreaElements(va, Color.Empty, Drawing2D.DashStyle.Solid)
    End Sub

    Private Sub gridVoltageAreas_MouseMove(sender As Object, e As MouseEventArgs) Handles gridVoltageAreas.MouseMove
        ' The tooltip is optional, so hovering does nothing until a tooltip object exists.
        If toolTip IsNot Nothing Then _
            C1Common.UtilFuncs.HandleAllToolTip(gridVoltageAreas, VOLT_AREA_PROP_DESC, toolTip,
                                                13, e, False, False, True, 8, True)
    End Sub

#End Region ' Voltage Area Grid Handlers

#Region "Subgrid Handlers"

    Private Sub gridSubGrids_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles _
        gridSubGrids.MouseDoubleClick
        ' The hit-test turns the click position into a row; clicks on fixed header rows or below
        ' the last row fall outside the range check and are ignored.
        Dim hti = gridSubGrids.HitTest(e.Location)
        ' Are we hitting a Row???
        With gridSubGrids.Rows
            If hti.Row >= .Fixed AndAlso hti.Row < .Count Then
                ' Each non-fixed row carries its graph in UserData; rows without one fail the
                ' TryCast and nothing scrolls.
                Dim aGraph = TryCast(gridSubGrids.Rows(hti.Row).UserData, Microgrid.Graph)
                If aGraph IsNot Nothing Then _
                    ScrollGraphIntoView(aGraph)
            End If
        End With
    End Sub

    Private Sub gridSubGrids_MouseEnterCell(sender As Object, e As RowColEventArgs) Handles gridSubGrids.MouseEnterCell
        ' Hovering a row outlines every element of that row's graph in solid dark slate blue; the
        ' matching leave handler below clears it again.
        Dim aGraph = TryCast(gridSubGrids.Rows(e.Row).UserData, Microgrid.Graph)
        If aGraph IsNot Nothing Then
            Dim c As Color = Color.DarkSlateBlue
            Dim ds As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
            HighlightAllGraphElements(aGraph, c, ds)
        End If
    End Sub

    Private Sub gridSubGrids_MouseLeaveCell(sender As Object, e As RowColEventArgs) Handles gridSubGrids.MouseLeaveCell
        ' Clears the hover highlight by passing Color.Empty.
        Dim aGraph = TryCast(gridSubGrids.Rows(e.Row).UserData, Microgrid.Graph)
        If aGraph IsNot Nothing Then _
            HighlightAllGraphElements(aGraph, Color.Empty, Drawing2D.DashStyle.Solid)
    End Sub

#End Region

#End Region ' FlexGrid Event Handlers


    Private Sub tsbShowDieselTanks_Click(sender As Object, e As EventArgs) Handles tsbShowDieselTanks.Click

        ' Toggling tank visibility forces a rebuild, and an error check is requested only when
        ' tanks become visible.
        NeedsRebuild = True
        NeedsErrorCheck = ShowDieselTanks
        ' The new setting is stored under "ShowDiesels" only when a configuration object is
        ' present.
        If _config IsNot Nothing Then _config.ConfigurationEntry("ShowDiesels") = ShowDieselTanks

    End Sub

    Private Sub gvDiagram_SelectionMoved(sender As Object, e As EventArgs) Handles gvDiagram.SelectionMoved

        Dim sel = gvDiagram.Selection
        ' The list is replaced on every move, so it holds only the most recently moved selection,
        ' sized to that selection.
        _neededPortAdjustments = New List(Of Object)(sel.Count)

        ' Nodes and links are recorded; any other kind of selected object is skipped.
        For Each go In sel
            Dim node = TryCast(go, Northwoods.Go.GoNode)
            If node IsNot Nothing Then
                _neededPortAdjustments.Add(node)
            Else
                Dim link = TryCast(go, Northwoods.Go.IGoLink)
                If link IsNot Nothing Then _
                    _neededPortAdjustments.Add(link)
            End If
        Next

    End Sub

#Region "ContextMenu Items"

    Private Sub cmsItemConnectLoadsWithoutSwitches_Click(sender As Object, e As EventArgs) Handles cmsItemConnectLoadsWithoutSwitches.Click

        ' Attaches every load to a bus; the two menu items differ only in the first argument,
        ' which here is False and in the handler below is True.
        myMicrogrid.AttachAllLoadsToBusses(False, Nothing)

    End Sub

    Private Sub cmsItemConnectLoadsWithSwitches_Click(sender As Object, e As EventArgs) Handles cmsItemConnectLoadsWithSwitches.Click

        myMicrogrid.AttachAllLoadsToBusses(True, Nothing)

    End Sub

#End Region ' ContextMenu Items

    Private Sub gvDiagram_KeyDown(sender As Object, e As KeyEventArgs) Handles gvDiagram.KeyDown

        Dim ctrl As Boolean = e.Control
        Dim shft As Boolean = e.Shift
        Dim alt As Boolean = e.Alt

        ' Escape clears highlights on every diagram object and stops any scroll that is in
        ' progress; the ?. operator skips the cancel when no scroll manager exists.
        If e.KeyCode = Keys.Escape Then
            HighlightDiagramElements(_existingGoObjects.Values, Color.Empty, Drawing2D.DashStyle.Solid)
            _viewScrollMgr?.Cancel()
        End If

        ' The branches below run only for Control without Shift or Alt, so combinations using
        ' those keys are left to the key-up handler.
        If ctrl AndAlso Not (shft OrElse alt) Then
            ' Change the icon accordingly...
            If e.KeyCode = Keys.ControlKey Then
                ' While Control alone is held, the view shows the move cursor; the key-up handler
                ' puts the arrow back once Control is released.
                gvDiagram.CursorName = "move"
            Else
                gvDiagram.CursorName = "arrow"
            End If
            Cursor = gvDiagram.Cursor

            If ctrl AndAlso e.KeyCode = Keys.Up Then
                ' Each Ctrl+Up grows the grid cell by 10% and each Ctrl+Down shrinks it by 10%, so
                ' the two do not cancel: a width of 10 becomes 11 and then 9.9.
                gvDiagram.GridCellSizeWidth *= 1.1F
                gvDiagram.GridCellSizeHeight *= 1.1F
            ElseIf ctrl AndAlso e.KeyCode = Keys.Down Then
                gvDiagram.GridCellSizeWidth *= 0.9F
                gvDiagram.GridCellSizeHeight *= 0.9F
            ElseIf ctrl AndAlso Not (shft OrElse alt) AndAlso e.KeyCode = Keys.F Then
                ' Ctrl+F is handled on key-down, while the other shortcuts are handled on key-up.
                ExecuteFindNodes()
            End If
        End If

    End Sub

#Region "Scale Up/Down Commands"

    Private Sub ScaleUp()

        ' Both methods are looked up by name through reflection, so renaming ScaleUp or ScaleDown
        ' breaks the undo entry.
        Dim scls As Type = Me.GetType
        Dim bnd As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim mth As System.Reflection.MethodInfo = scls.GetMethod("ScaleUp", bnd)
        Dim mthRev As System.Reflection.MethodInfo = scls.GetMethod("ScaleDown", bnd)
        ' Compared with ScaleDown, the two MethodInfo arguments are passed in swapped order, so
        ' each method registers the other as its reverse.
        Dim u As New UndoableComplimentaryMethodCall(Me, mthRev, mth, {}, {}, "Scale up the diagram by 2%")
        UndoStack.Push(u)

        Dim objs = _existingGoObjects.Values
        Dim view As MDTGoView = gvDiagram
        ' Every object is moved radially by a factor of 1.02, so a distance of 100 becomes 102;
        ' ScaleDown divides by the same factor and returns it to 100.
        UtilFuncs.ExecuteRadialScale(objs, view, Function(dist) dist * 1.02, Nothing, Nothing, False)

    End Sub

    Private Sub ScaleDown()

        Dim scls As Type = Me.GetType
        Dim bnd As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim mth As System.Reflection.MethodInfo = scls.GetMethod("ScaleUp", bnd)
        Dim mthRev As System.Reflection.MethodInfo = scls.GetMethod("ScaleDown", bnd)
        ' The arguments are passed in the opposite order from ScaleUp.
        Dim u As New UndoableComplimentaryMethodCall(Me, mth, mthRev, {}, {}, "Scale down the diagram by 2%")
        UndoStack.Push(u)

        Dim objs = _existingGoObjects.Values
        Dim view As MDTGoView = gvDiagram
        ' Dividing by 1.02 exactly reverses ScaleUp: a distance of 102 returns to 100.
        UtilFuncs.ExecuteRadialScale(objs, view, Function(dist) dist / 1.02, Nothing, Nothing, False)

    End Sub

#End Region ' Scale Up/Down Commands

    Private Sub gvDiagram_KeyUp(sender As Object, e As KeyEventArgs) Handles gvDiagram.KeyUp

        ' The first four shortcuts are tested before the cursor reset in the Else branch, so
        ' releasing them leaves the cursor as it is.
        If e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.A Then
            gvDiagram.SelectAll()
        ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso
                (e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Oemplus) Then
            ScaleUp()

        ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.U AndAlso Not IsResultsDiagram Then
            ' Like the other editing shortcuts, simplifying the network is blocked on a results
            ' diagram.
            myMicrogrid.SimplifyNetwork()

        ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso
                (e.KeyCode = Keys.Subtract OrElse e.KeyCode = Keys.OemMinus) Then
            ScaleDown()

        Else
            ' Releasing Control undoes the move cursor set in the key-down handler.
            If Not e.Control Then
                gvDiagram.Cursor = Cursors.Arrow
                Cursor = gvDiagram.Cursor
            End If

            ' Delete needs no modifier. The Ctrl+L and Ctrl+Shift+L branches below differ only by
            ' Shift: one aligns left edges, the other resets all line names.
            If e.KeyCode = Keys.Delete Then
                DeleteSelectedItems()
            ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.C Then
                CopySelectedItemsToClipboard()
            ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.V Then
            ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.T AndAlso Not IsResultsDiagram Then
                gvDiagram.AlignSelectedTops()
            ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.L AndAlso Not IsResultsDiagram Then
                gvDiagram.AlignSelectedLefts()
            ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.S AndAlso Not IsResultsDiagram Then
                gvDiagram.MatchSelectedSizes()
            ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.Q AndAlso Not IsResultsDiagram Then
                ' Ctrl+Shift+Q builds a complex option from the selection, and adding Alt reverses
                ' it.
                gvDiagram.MakeComplexOptionFromSelection(myMicrogrid)
            ElseIf e.Control AndAlso e.Shift AndAlso e.Alt AndAlso e.KeyCode = Keys.Q AndAlso Not IsResultsDiagram Then
                UnmakeComplexOptionFromSelection()
            ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.L AndAlso Not IsResultsDiagram Then
                myMicrogrid.ResetAllLineNames(Nothing)
            ElseIf e.Control AndAlso e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.Z Then
                ' Ctrl+Shift+Z brings the whole graph into view.
                ScrollFullGraphIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one column per load data set across every microgrid in the site, followed by a
    ''' trailing "Ignore" column, to a fixed file path.
    ''' </summary>
    Private Sub WriteAllLoadsToCSV()
        ' Begin File Output...
        Using writer As New StreamWriter("C:/temp/all_loads.csv")
        ' The empty first header cell sits above the row-index column.
        writer.Write(",")
        For Each mgOfSite As Microgrid In mySite.Microgrids
            For Each bus In mgOfSite.Busses
                For Each ls In bus.LoadSections
                    For Each lwt In ls.LoadDataSets
                        ' Each header is "section/dataset". Because the data rows use the same
                        ' nested loop order, each value lines up under its header.
                        writer.Write(ls.StringID & "/" & lwt.StringID & ",")
                    Next
                Next
            Next
        Next
        writer.WriteLine("Ignore")
        ' There are 35040 rows, indexed 0 through 35039, so every load data list must have at
        ' least that many entries or the index throws.
        For i As Integer = 0 To 35039
            writer.Write(i.ToString() & ",")
            For Each mgOfSite As Microgrid In mySite.Microgrids
                For Each bus In mgOfSite.Busses
                    For Each ls In bus.LoadSections
                        For Each lwt In ls.LoadDataSets
                            writer.Write(lwt.LoadDataList()(i).ToString() & ",")
                        Next
                    Next
                Next
            Next
            ' A constant 0 fills the "Ignore" column on every row.
            writer.WriteLine("0")
        Next
        writer.Flush()
        writer.Close()
        End Using
    End Sub

#Region "Delete Complex Option"

    Private Sub OnDeleteComplexOption(item As MDTGoNode, undos As IUndoPack)
        ' The node overload and the link overload both unwrap the drawn object's entity and hand
        ' it to the IGridComponent overload.
        OnDeleteComplexOption(TryCast(item.GetEntity(), IGridComponent), undos)
    End Sub

    Private Sub OnDeleteComplexOption(item As MDTGoLink, undos As IUndoPack)
        OnDeleteComplexOption(TryCast(item.GetEntity(), IGridComponent), undos)
    End Sub

    Private Sub OnDeleteComplexOption(item As IGridComponent, undos As IUndoPack)
        Dim comp = item.ComplexOption
        If comp IsNot Nothing Then
            ' The prompt is shown only when WillShow allows it; otherwise the check below reuses
            ' whatever answer was given last.
            If MMDeleteComplex.WillShow Then
                MMDeleteComplex.Show(New Log(LogCategories.Information,
                                             $"This action will delete the entire complex option ""{comp.StringID}"". Do you wish to continue?"))
            End If
            ' On confirmation, the whole design option is removed from its microgrid, not only the
            ' clicked item. Complex options of any other type are left untouched.
            If MMDeleteComplex.LastResponse = GraphicalMessageManager.OperationResult.OK Then
                Dim m As MicrogridDesignOption = TryCast(comp, MicrogridDesignOption)
                If m IsNot Nothing Then
                    m.Microgrid.DesignOptions.Remove(m, undos)
                End If
            End If
        End If
    End Sub

#End Region ' Delete Complex Option

    Private Sub DeleteSelectedItems()
        ' A results diagram is read-only, so the user is told so and nothing is deleted.
        If IsResultsDiagram Then
            MMReadOnlyDiagram.Show()
            Return
        End If
        Dim selItms = gvDiagram.Selection
        Dim selNodes As New List(Of MDTGoNode)(selItms.Count)
        Dim selLinks As New List(Of MDTGoLink)(selItms.Count)
        Dim selBoxes As New List(Of MDTGoGroupBox)(selItms.Count)
        ' The selection is split by type. Objects that are not nodes, links or group boxes are
        ' ignored.
        For Each selObj As Northwoods.Go.GoObject In selItms
            Dim nd = TryCast(selObj, MDTGoNode)
            If nd IsNot Nothing Then
                selNodes.Add(nd)
            Else
                Dim link = TryCast(selObj, MDTGoLink)
                If link IsNot Nothing Then
                    selLinks.Add(link)
                Else
                    Dim box = TryCast(selObj, MDTGoGroupBox)
                    If box IsNot Nothing Then _
                        selBoxes.Add(box)
                End If
            End If
        Next

        Dim _itemCnt As Integer = selNodes.Count + selLinks.Count + selBoxes.Count
        Dim _undos As UndoPack = Nothing
        ' A shared pack is created only for two or more items. A single deletion passes Nothing,
        ' so the item records its own undo entry.
        If _itemCnt > 1 Then _
            _undos = New UndoPack("Delete multiple items from " &
                                  myMicrogrid.GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)

        ' Links are handled first, then nodes, then group boxes. An item that belongs to a complex
        ' option goes through the complex-option path, which may delete the whole option after a
        ' prompt.
        For Each lnk In selLinks
            If lnk.EntityIsInComplexOption Then
                OnDeleteComplexOption(lnk, _undos)
            Else
                lnk.DeleteEntity(_undos)
            End If
        Next
        For Each nd In selNodes
            If nd.EntityIsInComplexOption Then
                OnDeleteComplexOption(nd, _undos)
            Else
                nd.DeleteEntity(_undos)
            End If
        Next
        For Each bx In selBoxes
            bx.DeleteEntity(_undos)
        Next
    End Sub

#Region "Node Finder"

#Region "Form/Control Event Handlers"

    Private Sub ucNodeFinder_OnFindNode(sender As ucFindNode, findInfo As FindNodeEventArgs) Handles ucNodeFinder.OnFindNode
        ' The embedded finder control raises the same events as the standalone find form, so both
        ' share one set of handlers.
        frmFindNode_OnFindNode(sender, findInfo)
    End Sub

    Private Sub ucNodeFinder_OnTextChanged(sender As ucFindNode, findInfo As FindNodeEventArgs) Handles ucNodeFinder.OnTextChanged
        frmFindNode_OnTextChanged(sender, findInfo)
    End Sub

#End Region ' Form/Control Event Handlers

    Private Sub ExecuteFindNodes()

        ' The find tab is added only if missing, so repeated Ctrl+F presses never add a second
        ' copy before the tab is shown and focused.
        If Not cdtDeps.TabPages.Contains(cdtpFindNodes) Then _
            cdtDeps.TabPages.Add(cdtpFindNodes)
        cdtDeps.Visible = True
        cdtDeps.SelectedTab = cdtpFindNodes
        ucNodeFinder.Activate()

    End Sub

    Private Sub frmFindNode_OnFormClosed(sender As Object, args As EventArgs)

        ' Clears the green find highlights and drops the list, so a later find request has nothing
        ' to scroll to.
        HighlightDiagramElements(_findHighlights, Color.Empty, Drawing2D.DashStyle.Solid)
        _findHighlights = Nothing

    End Sub

    Private ReadOnly Property RealTimeScroll As Boolean
        Get
            Return ckbRTScroll.Checked
        End Get
    End Property

    Private Sub frmFindNode_OnTextChanged(sender As Object, e As FindNodeEventArgs)
        ' The old matches are cleared before the new search, so highlights from earlier text never
        ' linger.
        HighlightDiagramElements(_findHighlights, Color.Empty, Drawing2D.DashStyle.Solid)
        _findHighlights = FindAllobjects(e, True)
        HighlightDiagramElements(_findHighlights, Color.DarkGreen, Drawing2D.DashStyle.Solid)
        ' FindAllobjects always returns a list, even an empty one, so the count is safe to read.
        e.NumFoundItems = _findHighlights.Count
        ' When real-time scrolling is checked, each keystroke also scrolls to the matches.
        If RealTimeScroll Then _
            frmFindNode_OnFindNode(sender, e)
    End Sub

    ''' <summary>
    ''' Maps the finder's match option to a matcher with the requested case sensitivity; any value
    ''' not listed falls back to a contains match.
    ''' </summary>
    Private Shared Function CreateMatcher(matchOpts As ucFindNode.MatchOptionsEnum, matchCase As Boolean) As IStringMatcher
        Dim matcher As IStringMatcher
        Select Case matchOpts
            Case ucFindNode.MatchOptionsEnum.BeginsWith
                matcher = New BeginsWithMatcher(matchCase)
            Case ucFindNode.MatchOptionsEnum.Contains
                matcher = New ContainsMatcher(matchCase)
            Case ucFindNode.MatchOptionsEnum.EndsWith
                matcher = New EndsWithMatcher(matchCase)
            Case ucFindNode.MatchOptionsEnum.WholeWord
                matcher = New WholeWordMatcher(matchCase)
            Case Else
                matcher = New ContainsMatcher(matchCase)
        End Select
        Return matcher
    End Function

    Private Shared Function TestForFind(ByVal txt As String, ByVal ent As IEntity, ByVal obj As Northwoods.Go.GoObject,
                                        ByVal matcher As IStringMatcher, ByVal into As ICollection(Of Northwoods.Go.GoObject),
                                        e As FindNodeEventArgs) As Boolean
        Dim fragility = e.RequireFragility
        Dim failureModes = e.RequireFailureModes
        ' With neither filter set, only the text test in the Else branch applies. With a filter
        ' set, the entity must pass every requested filter before the text is considered.
        Dim needUnreliableCheck = fragility OrElse failureModes
        If needUnreliableCheck Then
            Dim emptyTextOK = needUnreliableCheck AndAlso String.IsNullOrEmpty(txt)
            If fragility Then
                Dim fragile As IFragile = TryCast(ent, IFragile)
                ' The fragility filter rejects entities that are not IFragile and those with zero
                ' fragility curves.
                If fragile Is Nothing OrElse fragile.FragilityCurves.Count = 0 Then Return False
            End If
            If failureModes Then
                Dim unrelaible As IUnreliable(Of FailureMode) = TryCast(ent, IUnreliable(Of FailureMode))
                If unrelaible Is Nothing Then Return False
                Dim specified As ISpecifiedBase = TryCast(ent, ISpecifiedBase)
                ' An entity with no failure modes of its own still passes if any base
                ' specification has at least one.
                If unrelaible.FailureModes.Count = 0 Then
                    ' Check to see if the border specs have failure modes...
                    Dim specsHaveFMs As Boolean = False
                    For Each sp In specified.BaseSpecifications
                        If sp.FailureModes.Count > 0 Then
                            specsHaveFMs = True
                            Exit For
                        End If
                    Next
                    If Not specsHaveFMs Then Return False
                End If
            End If
            ' With a filter on and empty text, every entity passing the filters is accepted. For
            ' example, RequireFragility with "" collects every entity that has at least one
            ' fragility curve.
            If emptyTextOK Then
                into.Add(obj)
                Return True
            ElseIf matcher.Matches(ent.StringID, txt) Then
                into.Add(obj)
                Return True
            ElseIf e.SearchNotes AndAlso matcher.Matches(ent.Notes, txt) Then
                into.Add(obj)
                Return True
            End If
        Else
            If matcher.Matches(ent.StringID, txt) Then
                into.Add(obj)
                Return True
            ElseIf e.SearchNotes AndAlso matcher.Matches(ent.Notes, txt) Then
                into.Add(obj)
                Return True
            End If
        End If
        Return False
    End Function

    Private Function FindAllobjects(e As FindNodeEventArgs, Optional includeBoxes As Boolean = True) As IReadOnlyCollection(Of Northwoods.Go.GoObject)
        Dim txt As String = e.Text
        Dim result As New List(Of Northwoods.Go.GoObject)(32)
        ' With no filter and empty text, the result is an empty list, so clearing the search box
        ' highlights nothing.
        If Not (e.RequireFailureModes OrElse e.RequireFragility) AndAlso
                String.IsNullOrEmpty(txt) Then Return result
        Dim matcher As IStringMatcher = CreateMatcher(e.Options, e.MatchCase)
        For Each obj In _existingGoObjects.Values
            Dim link = TryCast(obj, MDTGoLink)
            If link IsNot Nothing Then
                TestForFind(txt, link.GetEntity(), link, matcher, result, e)
            Else
                ' Load section nodes are checked before the general node case so that they get the
                ' data-set fallback below.
                Dim sh As LoadSectionDiagramNode = TryCast(obj, LoadSectionDiagramNode)
                If sh IsNot Nothing Then
                    If Not TestForFind(txt, sh.GetEntity(), sh, matcher, result, e) Then
                        ' Section not accepted?  Need to check individual loads and tiers...
                        For Each ld In sh.LoadSection.LoadDataSets
                            ' The section node is added for its first matching data set and the
                            ' loop then stops, so a section is never added twice.
                            If TestForFind(txt, ld, sh, matcher, result, e) Then Exit For
                        Next
                    End If
                Else
                    Dim nd = TryCast(obj, MDTGoNode)
                    If nd IsNot Nothing Then
                        TestForFind(txt, nd.GetEntity(), nd, matcher, result, e)
                    Else
                        ' Group boxes are searched only when includeBoxes is True.
                        If includeBoxes Then
                            Dim gp = TryCast(obj, MDTGoGroupBox)
                            If gp IsNot Nothing Then
                                TestForFind(txt, gp.GetEntity(), gp, matcher, result, e)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return result
    End Function

    Private Sub frmFindNode_OnFindNode(sender As Object, e As FindNodeEventArgs)
        ' Reuses the matches from the last text change rather than searching again; it highlights
        ' them, scrolls their combined bounds into view at medium speed and reports how many there
        ' are.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_findHighlights) Then
            HighlightDiagramElements(_findHighlights, Color.DarkGreen, Drawing2D.DashStyle.Solid)
            Dim rect = UtilFuncs.ComputeBounds(_findHighlights)
            ScrollRectIntoView(rect, Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
            e.NumFoundItems = _findHighlights.Count
        Else
            e.NumFoundItems = 0
        End If
    End Sub

#End Region ' Node Finder

#Region "Copy/Paste Methods"

    Private Sub CopySelectedItemsToClipboard()

        Dim sel = gvDiagram.Selection
        ' Entities from nodes, links and group boxes are collected; other selected objects are
        ' skipped. The list is passed to the clipboard helper under the "Archive" label.
        Dim pasteIts As New List(Of IEntity)(20)
        For Each it In sel
            Dim nd = TryCast(it, MDTGoNode)
            If nd IsNot Nothing Then pasteIts.Add(nd.GetEntity())
            Dim lnk = TryCast(it, MDTGoLink)
            If lnk IsNot Nothing Then pasteIts.Add(lnk.GetEntity())
            Dim bx = TryCast(it, MDTGoGroupBox)
            If bx IsNot Nothing Then pasteIts.Add(bx.GetEntity())
        Next

        UtilFuncs.CopyItemsToClipboard(pasteIts, "Archive", Nothing, Nothing)
    End Sub

#End Region ' Copy/Paste Methods

#Region "Unmake Complex Option"
    Private Sub UnmakeComplexOptionFromSelection()
        Dim sel = gvDiagram.Selection
        Dim options = FindComplexOptions(sel)
        Dim undos As IUndoPack = Nothing
        ' As with deletion, a shared undo pack is made only for two or more options; the phrase
        ' helper builds the pluralised description. A single option gets Nothing and records its
        ' own undo.
        If options.Count > 1 Then _
            undos = New UndoPack($"Unmake {Common.Util.UtilFuncs.MakePluralPhrase("complex design option", options.Count, False, True)}.")
        For Each c In options
            c.Unmake(undos)
        Next
    End Sub

#End Region ' Unmake Complex Option

End Class
