Imports DRANONO.GUI.Controls.Collections
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Numeric
Imports Common.Tuples
Imports Common.Util
Imports DRANONO.IO
Imports System.Drawing.Imaging
Imports Common.Collections
Imports C1.Win.C1Command
Imports System.Drawing
Imports Common.Databinding
Partial Public Class ucAreaScheduleGantt
    Inherits DRANONO.GUI.Controls.ucViewManaged

#Region "Constructor, Fields, Properties, Constants"
    ''' <summary>
    ''' Shared by every grid and every paint, so this pen must not be disposed per cell.
    ''' </summary>
    Private Shared ReadOnly BORDER_PEN As New Pen(Color.Black, 1)
    ''' <summary>
    ''' A single shared extractor for the system of systems; model extractors are created per model
    ''' in RebuildGrids because they take the model.
    ''' </summary>
    Private Shared ReadOnly SOS_UM_EXTRACT As New SOSUpgradeMapProviderExtractor
    Private ReadOnly _redraw As Boolean = True
    Private _panning As Boolean = False
    Private _cancelScroll As Boolean = True
    Private _lastMousePt As New Point(-1, -1)
    ''' <summary>
    ''' Per-grid flag. True after a zoom, which stops Resize and AfterResizeColumn from spreading
    ''' the time columns to fill the width again. DistributeGridColumns sets it back to False.
    ''' </summary>
    Private ReadOnly _customWidth As New Dictionary(Of C1FlexGrid, Boolean)
    Private _prevSel As Object = Nothing 'Caches the current selection at mouse click time
    Private _dSpace As DesignSpace
    Private ReadOnly _fixedExpanded As New Dictionary(Of C1FlexGrid, Boolean)(5) 'Flagged true while the fixed first column is shown at its full width
    ''' <summary>
    ''' Width of column 0 saved when it is collapsed, so that expanding restores it instead of
    ''' auto-sizing.
    ''' </summary>
    Private ReadOnly _lastCol0Wdth As New Dictionary(Of C1FlexGrid, Integer)(5)
    Private _currGrid As C1FlexGrid = Nothing

    ' different gantt controls for each structure, held in a set of C1.Win.C1Command.C1DockingTabPage, live on a tabbed docking control
    Private ReadOnly _allPages As New HashSet(Of C1DockingTabPage)(20)
    ''' <summary>
    ''' One tab page per selected structure. RebuildGrids replaces this map each time, so a page
    ''' survives only while its structure is still loaded.
    ''' </summary>
    Private _structPageMap As New Databinding.UIDDictionary(Of Entities.IEntity, C1DockingTabPage)(20)

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds or reuses one tab and grid per selected structure, then drops the tabs of
    ''' structures that are no longer selected.
    ''' </summary>
    Public Sub RebuildGrids()

        If Not _redraw Then
            Exit Sub
        End If

        Dim csol = myViewMgr?.CurrentSolution

        ' Without a current solution or configuration, every tab is dropped, not just emptied.
        If csol Is Nothing OrElse Not IsConfigured Then
            ClearContents()
            Exit Sub
        End If

        ' Filled by LoadStructureRows for each structure it keeps. It must be complete before the
        ' removal pass below, which treats any key missing from it as deselected.
        Dim newStructMap As New Databinding.UIDDictionary(Of Entities.IEntity, C1DockingTabPage)(_structPageMap.Count)

        Dim sos = csol.SystemOfSystems
        ' The system of systems is loaded before the models, so on a first build its tab comes
        ' first.
        If myViewMgr.IsSelected(sos) Then
            LoadStructureRows(Of SOSTechnologyOption, SOSTechnologyArea) _
                (sos, SOS_UM_EXTRACT, sos.SelectedTechnologyOptions, sos.TechnologyAreas, newStructMap)
        End If

        For Each mdl In sos.SelectedModels
            If myViewMgr.IsSelected(mdl) Then
                LoadStructureRows(Of ModelTechnologyOption, ModelTechnologyArea) _
                    (mdl, New ModelUpgradeMapProviderExtractor(mdl),
                     mdl.SelectedLocalTechnologyOptions,
                     mdl.TechnologyAreas, newStructMap)
            End If
        Next

        ' make sure the design space is loaded
        Dim solvrUnos = myViewMgr.SolverRunInfos
        ' With one run, its design space is used. With several, only the run of the current
        ' solution is used. With none, _dSpace keeps its previous value. It is only read when
        ' cells are painted.
        If solvrUnos.Count = 1 Then
            _dSpace = solvrUnos(0).Solver.GetDesignSpace
        ElseIf solvrUnos.Count > 1 Then
            Dim solnInfo = myViewMgr.CurrentSolutionInfo
            Dim runInfo = solnInfo?.RunInfo
            If runInfo IsNot Nothing Then
                _dSpace = runInfo.Solver.GetDesignSpace
            End If
        End If

        ' loop over existing tabs, and remove any that aren't still selected
        For Each kvp In _structPageMap
            If Not newStructMap.ContainsKey(kvp.Key) Then
                ' remove this page
                _allPages.Remove(kvp.Value)
                Dim oldGrid = If(kvp.Value.Controls.Count > 0, TryCast(kvp.Value.Controls(0), C1FlexGrid), Nothing)
                If oldGrid IsNot Nothing Then
                    _customWidth.Remove(oldGrid)
                    _fixedExpanded.Remove(oldGrid)
                    _lastCol0Wdth.Remove(oldGrid)
                    If _currGrid Is oldGrid Then _currGrid = Nothing
                End If
                ' The page may have been floated into another docking tab, so it is removed from
                ' whatever tab now holds it.
                Dim par = TryCast(kvp.Value.Parent, C1DockingTab)
                If par IsNot Nothing Then
                    par.TabPages.Remove(kvp.Value)
                    ' remove the docking tab if it's not the main schedule tab and it's no longer got any pages in it
                    If Not par Is cdtSchedules AndAlso par.TabPages.Count = 0 AndAlso par.Parent IsNot Nothing Then
                        par.Parent.Controls.Remove(par)
                    End If
                End If
                kvp.Value.Dispose()
            End If
        Next kvp

        ' Swapped only after the removal pass, which still needs the old map to find the stale
        ' pages.
        _structPageMap = newStructMap

    End Sub

    Public Overrides Sub RefreshContents()
        RebuildGrids()
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)
        If DesignMode Then Exit Sub
        NeedIdleRefresh = True
        ManageControls()

    End Sub

    ''' <summary>
    ''' Builds or refreshes the grid for one structure: one area node row per base area, one option
    ''' row under it per selected option, and an "Unassigned" group for base options that belong to
    ''' no area.
    ''' </summary>
    Private Sub LoadStructureRows(Of OptionT As TechnologyOption, AreaT As TechnologyArea) _
            (struct As Entities.IEntity,
             extractor As IUpgradeMapProviderExtractor,
             options As IReadOnlyCollection(Of OptionT), areas As IReadOnlyCollection(Of AreaT),
             newStructMap As Dictionary(Of Entities.IEntity, C1DockingTabPage))

        Dim processedNPter = 0
        ' A structure with no options gets no tab. It is then missing from newStructMap, so
        ' RebuildGrids removes any tab it had before.
        If options.Count = 0 AndAlso processedNPter = 0 Then Exit Sub

        Dim tab As C1DockingTabPage = Nothing
        ' New pages always join the main docking tab, even when other pages have been floated.
        If Not _structPageMap.TryGetValue(struct, tab) Then
            tab = New C1.Win.C1Command.C1DockingTabPage()
            _allPages.Add(tab)
            AddHandler tab.Disposed, AddressOf tabPage_Disposed
            cdtSchedules.TabPages.Add(tab)
            cdtSchedules.Visible = True
        End If
        tab.Text = struct.GetTypeAndIDString
        tab.Tag = struct
        ' Registering the page here is what keeps it through the removal pass in RebuildGrids.
        newStructMap(struct) = tab

        ' Create grid as necessary
        Dim schedGrid = If(tab.Controls.Count > 0, TryCast(tab.Controls(0), C1FlexGrid), Nothing)
        If schedGrid Is Nothing Then
            schedGrid = New C1FlexGrid
            ' Options
            schedGrid.AllowDragging = AllowDraggingEnum.None
            schedGrid.AllowEditing = False
            schedGrid.AllowMerging = AllowMergingEnum.Free
            schedGrid.AllowSorting = AllowSortingEnum.None
            schedGrid.AutoClipboard = True
            schedGrid.ClipboardCopyMode = ClipboardCopyModeEnum.DataAndRowHeaders
            schedGrid.DrawMode = DrawModeEnum.OwnerDraw
            schedGrid.Dock = DockStyle.Fill

            schedGrid.KeyActionTab = KeyActionEnum.MoveAcross
            ' One fixed row holds the period headers. One fixed column holds the tree and the
            ' option names.
            schedGrid.Rows.Count = 1
            schedGrid.Rows.Fixed = 1
            schedGrid.Cols.Count = 1
            schedGrid.Cols.Fixed = 1
            schedGrid.Tree.Column = 0
            ' The expand/collapse image sits at the right edge of column 0; HitExpandImage depends
            ' on that placement.
            schedGrid.Cols(0).ImageAlignFixed = ImageAlignEnum.RightCenter
            ' Both entries must exist before the handlers below are attached, because Resize and
            ' MouseClick index these dictionaries without a check.
            _customWidth(schedGrid) = False
            _fixedExpanded(schedGrid) = True

            ' Add area header row and style. Record it's index for future access
            Dim areaHdrStyle As CellStyle = schedGrid.Styles.Add("AreaHeader", schedGrid.Styles.Normal)
            areaHdrStyle.BackColor = Color.LightGray

            ' Body placeholder column for tree images.  Others bound by area/tech/supertech.
            For r As Integer = 0 To schedGrid.Rows.Fixed - 1
                schedGrid.Item(r, 0) = " "
                schedGrid.Rows(r).AllowMerging = True
                schedGrid.Rows(r).TextAlign = TextAlignEnum.CenterCenter
            Next

            schedGrid.Parent = tab
            AddHandler schedGrid.OwnerDrawCell, AddressOf schedGrid_OwnerDrawCell
            AddHandler schedGrid.MouseWheel, AddressOf schedGrid_MouseWheel
            AddHandler schedGrid.BeforeMouseDown, AddressOf schedGrid_BeforeMouseDown
            AddHandler schedGrid.BeforeSelChange, AddressOf schedGrid_BeforeSelChange
            AddHandler schedGrid.MouseMove, AddressOf schedGrid_MouseMove
            AddHandler schedGrid.MouseUp, AddressOf schedGrid_MouseUp
            AddHandler schedGrid.MouseClick, AddressOf schedGrid_MouseClick
            AddHandler schedGrid.BeforeScroll, AddressOf schedGrid_BeforeScroll
            AddHandler schedGrid.AfterScroll, AddressOf schedGrid_AfterScroll
            AddHandler schedGrid.Resize, AddressOf schedGrid_Resize
            AddHandler schedGrid.AfterResizeColumn, AddressOf schedGrid_AfterResizeColumn
            AddHandler schedGrid.GotFocus, AddressOf schedGrid_GotFocus

        End If

        ' The state of column 0 that the user last chose; a new grid starts expanded.
        Dim expND = _fixedExpanded(schedGrid)

        ' Default heights for a fresh grid. For example, a DefaultSize of 17 gives option rows of
        ' 34 and area rows of 51.
        Dim optionRowHgt = 2 * schedGrid.Rows.DefaultSize
        Dim areaRowHgt = 3 * schedGrid.Rows.DefaultSize

        Dim revertToSaved As Boolean = True
        With schedGrid.Rows
            ' On a rebuild, the current heights of the first area row and the first option row are
            ' reused, so a zoom survives the rebuild.
            If .Count > .Fixed Then areaRowHgt = .Item(.Fixed).Height
            If .Count > .Fixed + 1 Then
                For ri = .Fixed + 1 To .Count - 1
                    If TypeOf .Item(ri).Item(0) Is TechnologyOption Then
                        optionRowHgt = .Item(ri).Height
                        Exit For
                    End If
                Next
                ' Saved expansion states are restored only when the grid already had body rows; a
                ' fresh grid takes the initial tree expansion instead.
                revertToSaved = False
            End If
        End With

        Dim sos = myViewMgr?.CurrentSolution

        If Not IsConfigured OrElse sos Is Nothing Then
            schedGrid.Rows.Count = schedGrid.Rows.Fixed
        Else

            Dim ump = extractor.UpgradeMapProvider(sos)
            If ump Is Nothing Then
                schedGrid.Rows.Count = schedGrid.Rows.Fixed
            Else
                ' Must be read before the rows are cleared below, because the getter reads node
                ' states from the live rows.
                Dim savedStates = If(revertToSaved, Nothing, Me.RowStates)


                Dim colFixCt = schedGrid.Cols.Fixed
                Dim rowFixCt = schedGrid.Rows.Fixed

                ' EndUpdate sits in Finally so painting resumes even if a provider call throws.
                schedGrid.BeginUpdate()
                Try
                    ' add one row for the area and one for this technology's times
                    ' Start with no rows below the fixed row(s) and add them all dynamically
                    ' to simplify row-order tracking.
                    schedGrid.Rows.Count = rowFixCt

                    ' set the column headings
                    ' assume that the time segments are either monthly or quarterly
                    ' so we can let the tech progress indicate when months have changed
                    Dim tfp = ump.TimeframeProvider
                    Dim dRngEnum = tfp.EnumerateTimeframeRanges()
                    ' One column per time interval. For example, 1 fixed column and 12 intervals
                    ' give columns 1 to 12, and column c shows range c - 1.
                    Dim maxCol = colFixCt + tfp.NumTimeIntervals
                    schedGrid.Cols.Count = maxCol
                    schedGrid.Rows(0).Format = ""
                    Dim fmtTup = UtilFuncs.GetColumnDateFormat(tfp)
                    For cIdx = colFixCt To maxCol - 1
                        With schedGrid.Cols(cIdx)
                            .AllowResizing = False
                            .Item(0) = FormatDateRange(tfp, dRngEnum(cIdx - colFixCt), fmtTup)
                            ' Each column keeps its DateRange here; the tooltip code reads it back
                            ' from this value.
                            .UserData = dRngEnum(cIdx - colFixCt)
                        End With
                    Next

                    Dim rowIdx = rowFixCt ' Start with just the fixed row(s)

                    ' add all row and column style settings here
                    schedGrid.Cols(0).AllowMerging = True

                    Dim aList = ump.GetAllBaseAreas
                    ' Add one set of Option rows for each area in list
                    Dim optsInAreas As New UIDHashSet(Of TechnologyOption)(ump.GetAllBaseOptions.Count)
                    For Each tArea In aList
                        'add area and bind 
                        With schedGrid.Rows
                            .Count += 1
                            With .Item(rowIdx)
                                ' The same area object goes in every cell of the row. Free merging
                                ' joins equal adjacent cells, so the time cells become one band.
                                ' Column 0 not holding an option also sends this row to default
                                ' drawing.
                                .Item(0) = tArea 'Bind area
                                .IsNode = True
                                .Node.Level = 0
                                .Height = areaRowHgt
                                .AllowMerging = True
                                .Style = schedGrid.Styles("AreaHeader")
                                For scol = colFixCt To maxCol - 1
                                    ' Store area in col 0 for style switch in OwnerDrawCell events
                                    .Item(scol) = tArea ' Used for styling flags in CellFormatting event
                                Next
                                .TextAlign = TextAlignEnum.CenterCenter
                            End With
                        End With

                        ' Previous assignment blocked area cell but no area header, do here
                        schedGrid.SetCellStyle(rowIdx, 0, schedGrid.Styles("AreaHeader"))

                        rowIdx += 1

                        For Each tOpt In tArea.Options
                            'Exclude the eliminated options
                            If Not tOpt.IsSelected Then
                                If Not optsInAreas.Contains(tOpt) Then optsInAreas.Add(tOpt)
                                Continue For
                            End If

                            Dim toStr = tOpt.StringID

                            ' Add this option and bind to the map provider
                            With schedGrid.Rows
                                .Count += 1
                                With schedGrid.Rows(rowIdx)
                                    .Item(0) = tOpt
                                    .AllowMerging = True
                                    .Height = optionRowHgt
                                    .TextAlign = TextAlignEnum.CenterCenter
                                    .IsNode = True
                                    .Node.Level = 1
                                End With
                            End With

                            Dim oStMap = ump.GetBaseUpgradeMap(tOpt)
                            Dim cIdx = colFixCt
                            For Each dRng In dRngEnum
                                Dim tSub = oStMap(dRng)
                                ' Consecutive periods that map to the same suboption object hold
                                ' equal values and merge into one span. That span is the bar
                                ' DrawSuboptionCell draws, using GetMergedRange.
                                schedGrid.Item(rowIdx, cIdx) = tSub
                                cIdx += 1
                            Next

                            ' Options listed under an area are kept out of the "Unassigned" group,
                            ' even if they appear under several areas.
                            If Not optsInAreas.Contains(tOpt) Then optsInAreas.Add(tOpt)

                            rowIdx += 1
                        Next

                    Next

                    Dim unassignedOptions = ump.GetAllBaseOptions
                    Dim unassignedOptList As New List(Of TechnologyOption)(unassignedOptions.Count)
                    For Each tOpt In unassignedOptions
                        If optsInAreas.Contains(tOpt) Then Continue For
                        unassignedOptList.Add(tOpt)
                    Next

                    Dim blankRowSuperTech = 0


                    If unassignedOptList.Count > 0 OrElse blankRowSuperTech > 0 Then
                        ' add an unassigned area node and unassigned options that map
                        ' to it
                        With schedGrid.Rows
                            .Count += 1
                            With .Item(rowIdx)
                                ' A plain string, not a TechnologyArea. RowStates therefore skips
                                ' this node, and its expansion is never saved or restored.
                                .Item(0) = "Unassigned"
                                .IsNode = True
                                .Node.Level = 0
                                .Height = areaRowHgt
                                .AllowMerging = True
                                .Style = schedGrid.Styles("AreaHeader")
                                For scol = colFixCt To maxCol - 1
                                    ' Store area in col 0 for style switch in OwnerDrawCell events
                                    .Item(scol) = .Item(0) ' Used for styling flags in CellFormatting event
                                Next
                                .TextAlign = TextAlignEnum.CenterCenter
                            End With


                            ' Previous assignment blocked area cell but no area header, do here
                            schedGrid.SetCellStyle(rowIdx, 0, schedGrid.Styles("AreaHeader"))
                            rowIdx += 1


                            For Each tOpt In unassignedOptList
                                ' then add this option and bind to the map provider
                                Dim toStr = tOpt.StringID
                                With schedGrid.Rows
                                    .Count += 1
                                    With schedGrid.Rows(rowIdx)
                                        .Item(0) = tOpt
                                        .AllowMerging = True
                                        .Height = optionRowHgt
                                        .TextAlign = TextAlignEnum.CenterCenter
                                        .IsNode = True
                                        .Node.Level = 1
                                    End With
                                End With

                                Dim oStMap = ump.GetBaseUpgradeMap(tOpt)
                                Dim cIdx = colFixCt
                                For Each dRng In dRngEnum
                                    Dim tSub = oStMap(dRng)
                                    schedGrid.Item(rowIdx, cIdx) = tSub
                                    cIdx += 1
                                Next

                                rowIdx += 1
                            Next

                        End With
                    End If

                    'Set Supertech column width to autosize
                    schedGrid.AutoSizeCol(0)

                    'If we are auto expanding then expand column 0
                    If expND Then
                        ' AutoSizeCol has just run, but ExpandFixedCols replaces that width with a
                        ' saved one if the grid was ever collapsed.
                        ExpandFixedCols(schedGrid)
                    Else
                        CollapseFixedCols(schedGrid)
                    End If

                    'Complete the initial binding and node expansion.
                    schedGrid.Row = -1 'Req'd to make expand/collapse nodes work properly
                    If revertToSaved Then
                        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(schedGrid, False)
                    Else
                        Me.RowStates = savedStates
                    End If

                Finally
                    schedGrid.EndUpdate()
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Remove everything
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearContents()
        For Each pg In _allPages
            Dim par = TryCast(pg.Parent, C1DockingTab)
            If par IsNot Nothing AndAlso Not par Is cdtSchedules Then
                par.TabPages.Remove(pg)
                If par.TabPages.Count = 0 AndAlso par.Parent IsNot Nothing Then
                    par.Parent.Controls.Remove(par)
                End If
            End If
        Next
        cdtSchedules.TabPages.Clear()
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    ''' <summary>
    ''' Node expansion of every area row in the main docking tab, keyed by area. Only rows whose
    ''' column 0 holds a TechnologyArea are read or written.
    ''' </summary>
    Private Property RowStates() As Dictionary(Of TechnologyArea, Boolean)
        Get
            Dim states As New Databinding.UIDDictionary(Of TechnologyArea, Boolean)(100)
            For Each tab As C1DockingTabPage In cdtSchedules.TabPages
                Dim schedGrid As C1FlexGrid = TryCast(tab.Controls(0), C1FlexGrid)
                Dim colFixCt = schedGrid.Cols.Fixed
                If schedGrid.Cols.Count <= colFixCt Then
                    Continue For
                End If

                With schedGrid.Rows
                    ' Row fixed is == 1
                    For ri = .Fixed To .Count - 1
                        Dim thisR = .Item(ri)
                        Dim area As Object = thisR.Item(0)
                        Dim tArea As TechnologyArea = TryCast(area, TechnologyArea)
                        If tArea IsNot Nothing AndAlso thisR.IsNode Then
                            states.Add(tArea, thisR.Node.Expanded)
                        End If
                    Next
                End With
            Next
            Return states
        End Get
        Set(ByVal value As Dictionary(Of TechnologyArea, Boolean))
            For Each tab As C1DockingTabPage In cdtSchedules.TabPages
                Dim schedGrid As C1FlexGrid = TryCast(tab.Controls(0), C1FlexGrid)
                Dim colFixCt = schedGrid.Cols.Fixed
                If schedGrid.Cols.Count <= colFixCt Then
                    Continue For
                End If

                With schedGrid.Rows
                    ' Row fixed is == 1
                    For ri = .Fixed To .Count - 1
                        Dim thisR = .Item(ri)
                        Dim area As Object = thisR.Item(0)
                        Dim tArea As TechnologyArea = TryCast(area, TechnologyArea)
                        If tArea IsNot Nothing AndAlso thisR.IsNode Then
                            Dim ndState = True
                            ' An area missing from the saved states, such as a newly added one,
                            ' opens expanded.
                            If Not value.TryGetValue(tArea, ndState) Then ndState = True
                            thisR.Node.Expanded = ndState
                        End If
                    Next
                End With
            Next
        End Set
    End Property

    ''' <summary>
    ''' Rebuilding is deferred by setting NeedIdleRefresh rather than done here.
    ''' </summary>
    Private Sub myViewMgr_AddedSelectedStructure(sender As ResultViewManager, args As Events.ModifiedListWithUndoEventArgs(Of Entities.IEntity)) _
      Handles myViewMgr.AddedSelectedStructure
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_RemovedSelectedStructure(sender As ResultViewManager, args As Events.ModifiedListWithUndoEventArgs(Of Entities.IEntity)) _
      Handles myViewMgr.RemovedSelectedStructure

        ' A removed structure's tab is taken out right away rather than on the next rebuild.
        Dim tab = FindTab(args.Item)
        If tab Is Nothing Then Exit Sub

        ' Captured before the page leaves its parent, since the top-level form cannot be reached
        ' afterwards.
        Dim frm = TryCast(tab.TopLevelControl, Form)

        Dim tabOwner = TryCast(tab.Parent, C1DockingTab)
        Dim isFloating As Boolean = False
        If tabOwner IsNot Nothing Then
            isFloating = tabOwner.Floating
            tabOwner.TabPages.Remove(tab)
            If tabOwner.TabPages.Count = 0 AndAlso tabOwner.Parent IsNot Nothing AndAlso Not tabOwner Is cdtSchedules Then
                tabOwner.Parent.Controls.Remove(tabOwner)
            End If
        End If
        _structPageMap.Remove(args.Item)
        _allPages.Remove(tab)
        If _currGrid IsNot Nothing AndAlso _currGrid.Parent Is tab Then _currGrid = Nothing
        tab.Dispose()


        If frm Is Nothing Then Exit Sub
        If Not isFloating Then Exit Sub

        ' When a floating form is left holding only the main docking tab, that tab is docked back
        ' into ccdSchedules. A form left with no controls is closed.
        If frm.Controls.Count = 1 AndAlso frm.Controls(0) Is cdtSchedules Then
            ccdSchedules.Controls.Add(cdtSchedules)
        End If
        If frm IsNot Nothing AndAlso frm.Controls.Count = 0 Then
            frm.Close()
        End If

    End Sub

    ''' <summary>
    ''' Find the tab for the gantt chart of this structure, if one has already been created - may return Nothing
    ''' </summary>
    ''' <param name="ofStruct"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindTab(ofStruct As Entities.IEntity) As C1DockingTabPage
        For Each tab As C1DockingTabPage In _allPages
            If tab.Tag Is Nothing Then
                ' grid isn't being used for anything, so just keep going
                Continue For
            End If

            Dim newStruct = TryCast(tab.Tag, Entities.IEntity)
            If newStruct Is Nothing Then
                Return Nothing
            End If

            If ofStruct.NonGUIDEquals(newStruct) Then
                Return tab
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps _allPages from holding pages that have been disposed.
    ''' </summary>
    Private Sub tabPage_Disposed(sender As Object, args As System.EventArgs)
        ' this is for tab pages created for small multiple configurations
        _allPages.Remove(DirectCast(sender, C1DockingTabPage))
    End Sub

    Private Sub ccdSchedules_DockChanged(sender As Object, e As EventArgs) Handles ccdSchedules.DockChanged
        ' Detached while Dock is set back to Fill, so this assignment does not raise the handler
        ' again.
        RemoveHandler ccdSchedules.DockChanged, AddressOf ccdSchedules_DockChanged
        ccdSchedules.Dock = DockStyle.Fill
        AddHandler ccdSchedules.DockChanged, AddressOf ccdSchedules_DockChanged
    End Sub

    ''' <summary>
    ''' Formats the given DateRange as it should be shown in the grid column headers for monthly or quarterly time periods
    ''' </summary>
    ''' <param name="tfp"></param>
    ''' <param name="dr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FormatDateRange(tfp As ITimeframeProvider, dr As DateRange) As String
        Return UtilFuncs.FormatDateRange(tfp, dr, UtilFuncs.GetColumnDateFormat(tfp))
    End Function

    ''' <summary>
    ''' Formats the given DateRange as it should be shown in the grid column headers for monthly or quarterly time periods
    ''' </summary>
    ''' <param name="tfp"></param>
    ''' <param name="dr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatDateRange(tfp As ITimeframeProvider, dr As DateRange, formatTup As Tuple(Of String, String, String)) As String
        Return UtilFuncs.FormatDateRange(tfp, dr, formatTup.First, formatTup.Second, formatTup.Third)
    End Function

    ''' <summary>
    ''' Given a flex grid and the column index being considered, return the DateRange for it, assuming rows were
    ''' added in order of the time periods in which they are optimized
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="ofCol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDateRange(grid As C1FlexGrid, ofCol As Integer) As DateRange


        Dim sol = myViewMgr?.CurrentSolution
        If Not IsConfigured OrElse sol Is Nothing Then
            Return Nothing
        End If

        Dim ump = GetMapExtractor(grid).UpgradeMapProvider(sol)
        Dim tfp = ump.TimeframeProvider
        Dim dRngEnum = tfp.EnumerateTimeframeRanges()

        Dim colFixCt = grid.Cols.Fixed

        ' The column index minus the fixed count is the index into the enumerated ranges, matching
        ' the order in which columns were built.
        Return dRngEnum(ofCol - colFixCt)

    End Function

    ''' <summary>
    ''' Given a control contained in any level of a common structure's view, return an upgrade map provider extractor
    ''' for the structure being displayed by that view.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMapExtractor(forCont As Control) As IUpgradeMapProviderExtractor
        Dim struct = GetStructure(forCont)
        If struct Is Nothing Then
            Return Nothing
        End If

        ' Only Model and SystemOfSystems tags produce an extractor. Model is tested first.
        Dim mdl = TryCast(struct, Model)
        If mdl IsNot Nothing Then
            Return New MultiSameModelUpgradeMapProviderExtractor(mdl)
        End If

        Dim sos = TryCast(struct, SystemOfSystems)
        If sos IsNot Nothing Then
            Return New MultiSameSOSUpgradeMapProviderExtractor(sos)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Given a control contained in any level of a structure's tab page, return that tab page.
    ''' </summary>
    ''' <param name="ofCont"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentTab(ofCont As Control) As C1DockingTabPage
        If ofCont Is Nothing Then
            Return Nothing
        End If
        Dim tab = TryCast(ofCont, C1DockingTabPage)
        If tab IsNot Nothing Then Return tab
        ' Walks up the Parent chain. It still finds the page after the page has been floated,
        ' because the grid stays inside its page.
        Return GetParentTab(ofCont.Parent)
    End Function

    ''' <summary>
    ''' Given a control contained in any level of a common structure's view, return the structure
    ''' being displayed by that view.
    ''' </summary>
    ''' <param name="forCont"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStructure(forCont As Control) As Entities.IEntity
        Dim tab = GetParentTab(forCont)
        If tab Is Nothing Then Return Nothing
        Return TryCast(tab.Tag, Entities.IEntity)
    End Function

    ''' <summary>
    ''' Return the column index for the given date of optimization period, or -1 for Nothing
    ''' </summary>
    ''' <param name="tfp"></param>
    ''' <param name="grid"></param>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetColOf(tfp As ITimeframeProvider, grid As C1FlexGrid, d As Date) As Integer
        If tfp Is Nothing Then Return -1

        ' constant number of columns for fixed first column(s)
        Dim fixOfs = tfp.NumTimeIntervals(tfp.StartDate, d, True)
        Return grid.Cols.Fixed + fixOfs
    End Function

#Region "Widen/narrow by ctrl-scroll; prevent scroll after selection"
    ''' <summary>
    ''' This toggles off auto-scroll if ctrl-MouseDown over a chart point. ClickSelect is used so mouse hover doesn't
    ''' scroll ...
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_BeforeMouseDown(sender As Object, e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs)
        ' - Pressing the +/- expansion image must not cancel the selection
        Dim schedGrid = DirectCast(sender, C1FlexGrid)
        ' A press on the expand image keeps the current selection so MouseUp can restore it. The
        ' image cell would otherwise become the selection.
        Dim hitPlus = HitExpandImage(schedGrid, e.X, e.Y)
        _prevSel = If(hitPlus, CObj(schedGrid.Selection), Nothing)
        If hitPlus Then Return

        With schedGrid
            ' Ctrl+press starts panning, and BeforeSelChange cancels every selection change until
            ' MouseUp.
            If (Control.ModifierKeys And Keys.Control) <> 0 Then
                _lastMousePt = New Point(e.X, e.Y)
                _panning = True
            Else
                Dim ht = .HitTest(e.X, e.Y)
                If ht.Row >= 0 AndAlso ht.Row < .Rows.Count AndAlso
                    ht.Column < .Cols.Count AndAlso ht.Column >= 0 Then
                    If TypeOf (.Item(ht.Row, ht.Column)) Is TechnologySuboption Then
                        ' Cancels the grid's next scroll, so clicking a bar does not scroll it
                        ' into view. BeforeScroll clears the flag after one use. Because the flag
                        ' starts True, the first scroll after construction is also cancelled.
                        _cancelScroll = True
                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Force cancel of selection change if panning is active
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_BeforeSelChange(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs)
        If _panning Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' With ctrl-mouse button down, drag to pan view smoothly. Widen or narrow grid with ctrl-scroll.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim grid = DirectCast(sender, C1FlexGrid)
        If _panning Then
            Dim newMPt = e.Location
            Dim dx = newMPt.X - _lastMousePt.X
            Dim dy = newMPt.Y - _lastMousePt.Y
            If dx <> 0 OrElse dy <> 0 Then
                Dim pt = grid.ScrollPosition
                ' The grid moves by the same pixels as the mouse; for example, a drag of 10 px
                ' right adds 10 to ScrollPosition.X.
                grid.ScrollPosition = New Point(pt.X + dx, pt.Y + dy)
                ' Updated only when the mouse moved, so a zero move does not shift the anchor
                ' point.
                _lastMousePt = e.Location
            End If
        Else
            ' Clean up tooltips, they don't clear unless the mouse leaves the control
            With grid
                Dim ht = .HitTest(e.Location)
                ' Only body rows get tooltips. Time columns show the suboption and its period;
                ' column 0 shows the option notes.
                If ht.Row >= .Rows.Fixed AndAlso ht.Row < .Rows.Count Then
                    If ht.Column < .Cols.Count Then
                        If ht.Column >= .Cols.Fixed Then
                            Dim colDRng = TryCast(.Cols(ht.Column).UserData, DateRange)
                            Dim tSub = TryCast(.Item(ht.Row, ht.Column), TechnologySuboption)
                            SetToolTip(grid, tSub, colDRng)
                        ElseIf ht.Column >= 0 Then
                            ' assume anything else that's not < 0 would be the Supertech column
                            ' Skip row header if invalid - date column header for example
                            Dim tOpt = TryCast(.Item(ht.Row, ht.Column), TechnologyOption)
                            SetToolTip(grid, tOpt, True)
                        Else
                            ' col 0 hovering over area row or area or super header blocks
                            toolTip.SetToolTip(grid, Nothing)
                        End If
                    Else
                        ' Off the grid on the right
                        toolTip.SetToolTip(grid, Nothing)
                    End If
                Else
                    ' Off the grid on top or bottom
                    toolTip.SetToolTip(grid, Nothing)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' End panning view smoothly. Retain current selection.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim schedGrid = DirectCast(sender, C1FlexGrid)
        ' Any button release ends panning, whichever button started it.
        _panning = False
        If _prevSel IsNot Nothing Then
            schedGrid.Select(DirectCast(_prevSel, CellRange))
        End If
        _prevSel = Nothing
    End Sub

    ''' <summary>
    ''' With ctrl-mouse button down, drag to pan view smoothly.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_BeforeScroll(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs)
        e.Cancel = _cancelScroll
        _cancelScroll = False
    End Sub

    ''' <summary>
    ''' With ctrl-mouse button down, drag to pan view smoothly.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_AfterScroll(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs)
        e.Cancel = _cancelScroll
    End Sub

    ''' <summary>
    ''' Distribute all columns after resize or initial add to the grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_Resize(sender As Object, e As System.EventArgs)
        Dim schedGrid = DirectCast(sender, C1FlexGrid)
        If Me.DesignMode Then Exit Sub
        If Not _customWidth(schedGrid) Then
            DistributeGridColumns(schedGrid)
        End If
    End Sub

    ''' <summary>
    ''' Distribute all columns after resize or initial add to the grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_AfterResizeColumn(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs)
        Dim schedGrid = DirectCast(sender, C1FlexGrid)
        If Not _customWidth(schedGrid) Then
            DistributeGridColumns(schedGrid)
        End If
    End Sub

    ''' <summary>
    ''' The toolbar buttons act on the grid that last had focus, and do nothing before any grid has
    ''' had focus.
    ''' </summary>
    Private Sub schedGrid_GotFocus(sender As Object, e As EventArgs)
        _currGrid = DirectCast(sender, C1FlexGrid)
    End Sub

    ''' <summary>
    ''' If clicking on the +/- sign then toggle the fixed cells
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim grid = DirectCast(sender, C1FlexGrid)
        Dim hitPlus = HitExpandImage(grid, e.X, e.Y)
        If Not hitPlus Then Exit Sub
        ' Toggles between the full width of column 0 and a narrow strip just wide enough for the
        ' image.
        If _fixedExpanded(grid) Then
            CollapseFixedCols(grid)
        Else
            ExpandFixedCols(grid)
        End If
    End Sub
    ''' <summary>
    ''' Because we have only one supertech per tech and other numbers map easily, the
    ''' times have no superscript or tooltip.
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="tecOpt"></param>
    ''' <param name="setNothing"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetToolTip(grid As C1FlexGrid, tecOpt As TechnologyOption, Optional setNothing As Boolean = True) As String
        ' Options without notes clear the tooltip when setNothing is True, so a stale tip does not
        ' remain.
        If tecOpt Is Nothing OrElse String.IsNullOrEmpty(tecOpt.Notes) Then
            If setNothing Then
                toolTip.SetToolTip(grid, Nothing)
            End If
            Return String.Empty
        Else
            toolTip.SetToolTip(grid, tecOpt.Notes)
            Return tecOpt.Notes
        End If
    End Function
    ''' <summary>
    ''' Because we have only one supertech per tech and other numbers map easily, the
    ''' times have no superscript or tooltip.
    ''' </summary>
    ''' <param name="subOpt"></param>
    ''' <param name="grid"></param>
    ''' <param name="dr"></param>
    ''' <param name="setNothing"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetToolTip(grid As C1FlexGrid, subOpt As TechnologySuboption, dr As DateRange, Optional setNothing As Boolean = True) As String
        If subOpt Is Nothing OrElse dr Is Nothing Then
            If setNothing Then
                toolTip.SetToolTip(grid, Nothing)
            End If
            Return String.Empty
        Else
            Dim sol = myViewMgr?.CurrentSolution
            Dim mapProv = GetMapExtractor(grid).UpgradeMapProvider(sol)
            Dim tecOpt = subOpt.Option
            Dim tStr = subOpt.StringID & " of " & tecOpt.StringID
            tStr &= " "
            tStr &= mapProv.GetFullDateRange(subOpt, dr).ToString
            If Not String.IsNullOrEmpty(subOpt.Notes) Then
                ' C1SuperTooltip renders HTML, so "<br>" puts the notes on their own lines.
                tStr &= "<br><br>" & subOpt.Notes
            End If
            toolTip.SetToolTip(grid, tStr)
            Return tStr
        End If
    End Function

    ''' <summary>
    ''' Increase or decrease column and row default sizes in increments of 20%
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PerformScale(ByVal e As MouseEventArgs, grid As C1FlexGrid, horizontal As Boolean, vertical As Boolean)
        If Not horizontal AndAlso Not vertical Then
            Exit Sub
        End If
        With grid
            .BeginUpdate()
            Try
                ' A negative Delta shrinks and a positive one grows. Only the sign is used, so
                ' each wheel event is one 20% step.
                If e.Delta < 0.0 Then
                    ' Don't allow columns to get too small
                    If vertical Then
                        With .Rows
                            For rowNum As Integer = .Fixed To .Count - 1
                                ' A size of -1 is skipped. Scaling it would give Max(Min(-0.83,
                                ' -2), 1) = 1, a one-pixel row.
                                If .Item(rowNum).Height = -1 Then
                                    'Row is auto-split, keep it that way
                                    Continue For
                                End If
                                ' 0.8333333 is 1/1.2, so shrinking undoes a grow step; for
                                ' example, 30 becomes 25 and 25 grows back to 30. Min with size -
                                ' 1 guarantees a shrink of at least one pixel, and Max keeps the
                                ' size at least 1.
                                .Item(rowNum).Height = CInt(Math.Max(Math.Min(.Item(rowNum).Height * 0.8333333F, .Item(rowNum).Height - 1), 1))
                            Next
                        End With
                    End If

                    If horizontal Then
                        With .Cols
                            For colNum As Integer = .Fixed To .Count - 1
                                If .Item(colNum).Width = -1 Then
                                    'Column is auto-split, keep it that way
                                    Continue For
                                End If
                                .Item(colNum).Width = CInt(Math.Max(Math.Min(.Item(colNum).Width * 0.8333333F, .Item(colNum).Width - 1), 1))
                            Next
                        End With
                    End If
                    ' Marks the zoom so resizing does not spread the columns out again.
                    _customWidth(grid) = True

                Else
                    If vertical Then
                        With .Rows
                            For rowNum As Integer = .Fixed To .Count - 1
                                If .Item(rowNum).Height = -1 Then
                                    'Row is auto-split, keep it that way
                                    Continue For
                                End If
                                ' Max with size + 1 makes small rows still grow; for example, 2
                                ' gives Max(2.4, 3) = 3.
                                .Item(rowNum).Height = CInt(Math.Max(Math.Max(.Item(rowNum).Height * 1.2F, .Item(rowNum).Height + 1), 1))
                            Next
                        End With
                    End If

                    If horizontal Then
                        With .Cols
                            For colNum As Integer = .Fixed To .Count - 1
                                If .Item(colNum).Width = -1 Then
                                    'Column is auto-split, keep it that way
                                    Continue For
                                End If
                                .Item(colNum).Width = CInt(Math.Max(Math.Max(.Item(colNum).Width * 1.2F, .Item(colNum).Width + 1), 1))
                            Next
                        End With
                    End If
                    _customWidth(grid) = True

                End If
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Scroll horizontally using the mouse wheel
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PerformHorizontalScroll(ByVal e As MouseEventArgs, grid As C1FlexGrid)
        ' Without this check, a zero Delta would still scroll one column, since only a positive
        ' Delta flips the sign.
        If e.Delta = 0 Then Exit Sub

        ' Every event moves by the width of the first time column, whatever Delta's size. After
        ' DistributeGridColumns or a uniform zoom, that is one column.
        Dim cwid = grid.Cols(grid.Cols.Fixed).Width
        If e.Delta > 0 Then
            cwid = -cwid
        End If
        Dim pt = grid.ScrollPosition
        grid.ScrollPosition = New Point(pt.X + cwid, pt.Y)
    End Sub

    ''' <summary>
    ''' With ctrl-mouse button down, increase or decrease the spread of the component grids.
    ''' With shift-mouse button down, scroll horizontally.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim grid = DirectCast(sender, C1FlexGrid)
        Dim anyControlDown = (Control.ModifierKeys And Keys.Control) <> 0
        Dim anyShiftDown = (Control.ModifierKeys And Keys.Shift) <> 0
        ' A plain wheel is left to the grid's own vertical scrolling.
        If e.Delta = 0 OrElse (Not anyControlDown AndAlso Not anyShiftDown) Then Exit Sub
        ' Ctrl alone scales rows and columns. Ctrl+Shift scales columns only. Shift alone scrolls
        ' sideways.
        If anyControlDown Then
            ' One steering wheel click is a delta of 120. Graduate 20% change in size for every 360 degrees turn
            ' of the scroll wheel.
            PerformScale(e, grid, True, Not anyShiftDown)
        ElseIf anyShiftDown Then
            PerformHorizontalScroll(e, grid)
        End If
    End Sub
#End Region

#Region "Owner-draw to center individual controls instead of stretching them"
    ''' <summary>
    ''' Replace flex grid draw; dot dragged items, paint unconstrained cells, color and center controls
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub schedGrid_OwnerDrawCell(sender As Object, e As OwnerDrawCellEventArgs)
        ' this should never get called if there's no model for this grid
        Dim schedGrid = DirectCast(sender, C1FlexGrid)
        ' Fixed cells, and rows whose column 0 is not an option (area and "Unassigned" rows), use
        ' default drawing.
        If e.Col < schedGrid.Cols.Fixed OrElse e.Row < schedGrid.Rows.Fixed Then
            e.Handled = False
            Exit Sub
        End If

        Dim tecOpt = TryCast(schedGrid.Item(e.Row, 0), TechnologyOption)
        If tecOpt Is Nothing Then
            ' Super-tech row or header
            e.Handled = False
            Exit Sub
        Else
            DrawSuboptionCell(e, schedGrid, tecOpt)
            Return
        End If
    End Sub
    ''' <summary>
    ''' Draw a background and border for the fixed cells blocking a unit tech 
    ''' This allows us to draw the spans for the other cells in a row and size them appropriately
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="grid"></param>
    ''' <param name="tecOpt"></param>
    ''' <remarks></remarks>
    Private Sub DrawSuboptionCell(e As OwnerDrawCellEventArgs, grid As C1FlexGrid, tecOpt As TechnologyOption)
        Dim tSub = TryCast(grid.Item(e.Row, e.Col), TechnologySuboption)
        If tSub Is Nothing Then
            e.Handled = False
            Exit Sub
        End If

        Dim tSubIsBaselineDef = tSub.IsBaselineSuboption
        Dim tSubInnerTP = tSub.InnerTimeProvider
        ' True for the cell whose period starts where the suboption's own timeframe starts.
        Dim isLeftColOfTechInnerMap = (GetDateRange(grid, e.Col).Lower = tSubInnerTP.StartDate)

        ' Draw top cap on suboption definition column base cell, unless hidden behind fixed first col
        Dim topCap = If(tSubIsBaselineDef AndAlso isLeftColOfTechInnerMap,
                            UtilFuncs.RectangleCorners.TopLeft Or UtilFuncs.RectangleCorners.TopRight,
                            UtilFuncs.RectangleCorners.None)

        ' Draw bottom cap on last suboption definition column medium cell
        Dim mrgdBnds = grid.GetMergedRange(e.Row, e.Col) ' Always mergedranges for base tableau
        ' A bottom cap is drawn only when the merged span reaches the last column.
        Dim botCap = If(mrgdBnds.c2 = grid.Cols.Count - 1,
                            UtilFuncs.RectangleCorners.BottomLeft Or UtilFuncs.RectangleCorners.BottomRight,
                            UtilFuncs.RectangleCorners.None)

        ' Baseline suboptions are filled yellow, all others steel blue.
        Dim dCellTup = DrawGradientCell(e, Color.White, If(tSubIsBaselineDef, Color.LightYellow, Color.LightSteelBlue),
                                        topCap Or botCap)

        Dim dCellBnds = dCellTup.First
        Dim dCellGrPath = dCellTup.Second

        If _dSpace IsNot Nothing AndAlso
            tecOpt.IsSelected Then

            ' Shared model options take their flags and design-space submap from their parent
            ' option and its owner.
            Dim tecOptInfo = tecOpt, tecMap = _dSpace.SubMap(tecOpt.Owner)
            Dim sa = TryCast(tecOpt, SharedModelTechnologyOption)
            If sa IsNot Nothing Then
                tecOptInfo = sa.Parent
                tecMap = _dSpace.SubMap(tecOptInfo.Owner)
            End If

            If tecOptInfo.IsSingleUpdate Then
                Dim sOptMap = tecMap.SingleChoiceOptionDesignSpaceMap
                ' A single-update option that is constant in the design space has its whole cell
                ' hatched.
                Dim blnk = sOptMap.IsConstant(tecOptInfo)
                If blnk Then
                    'Single upgrade and eliminated
                    HatchArea(grid, e.Graphics, Color.MistyRose, Color.Transparent, dCellBnds)
                ElseIf isLeftColOfTechInnerMap Then
                    'Single upgrade and potential end date change
                    ' Always briefly check the range of date changes for the base suboption.
                    ' Hopefully the amount of time per chart is three or less with this small range.
                    Dim nch = sOptMap.TotalOptionChoiceIndices(sOptMap.OptionVariable(tecOptInfo))
                    Dim lastDt As Date = tSubInnerTP.EndDate
                    For vi = 0 To nch - 1
                        Dim chData As Pair(Of TechnologySuboption, Date) = sOptMap.GetOptionChoice(tecOptInfo, vi)
                        If chData.First Is tecOptInfo.BaselineSuboption Then Continue For ' Always ends at T_Now
                        lastDt = MathExt.Min(lastDt, chData.Second)
                        ' Scanning stops once a choice ends at the start date, because no end date
                        ' can be earlier.
                        If lastDt = tSubInnerTP.StartDate Then Exit For ' Eliminated or upgraded at T_Now
                    Next vi

                    If lastDt > tSubInnerTP.StartDate Then
                        'possible intermediate - hatch the base cell and intermediate cell
                        ' Both of those cells are adjacent on the left and slightly
                        ' separated from, but have the exact same top and bottom, as the end cell.
                        Dim curCol = tSubInnerTP.IncrementDate(lastDt, -1)
                        Dim colIdx = GetColOf(tSubInnerTP, grid, curCol)
                        Dim coRect = GetCellOnlyBounds(grid, dCellBnds.Top, dCellBnds.Height, 0)
                        coRect = Rectangle.Union(coRect, GetCellOnlyBounds(grid, dCellBnds.Top, dCellBnds.Height, colIdx))
                        HatchArea(grid, e.Graphics, Color.MistyRose, Color.Transparent, coRect)
                    End If
                End If
            Else

                Dim constFound = False
                Dim constRegion As New Rectangle
                Dim mergdSpan = (mrgdBnds.c2 - mrgdBnds.c1 + 1)
                Dim baseCellBnds = grid.GetCellRect(e.Row, e.Col)
                Dim relativeLeft = grid.Cols(e.Col).Left - baseCellBnds.Left

                ' Consecutive constant periods within the merged span join into one rectangle,
                ' which is hatched when a non-constant period ends it. For example, columns 3 and
                ' 4 constant and 5 not give one hatch over 3 and 4.
                For donChIdx = mrgdBnds.c1 To mrgdBnds.c2
                    Dim colDRng = GetDateRange(grid, donChIdx)
                    Dim col = grid.Cols(donChIdx)
                    Dim donIsConst = tecMap.MultiChoiceOptionDesignSpaceMap.IsConstant(tecOptInfo, colDRng.Lower)
                    If donIsConst AndAlso Not constFound Then
                        constRegion = GetCellOnlyBounds(grid, dCellBnds.Top, dCellBnds.Height, donChIdx)
                        constRegion.Location = New Point(constRegion.X - relativeLeft, constRegion.Top)
                    ElseIf donIsConst AndAlso constFound Then
                        Dim nextConstRgn = GetCellOnlyBounds(grid, dCellBnds.Top, dCellBnds.Height, donChIdx)
                        nextConstRgn.Location = New Point(nextConstRgn.X - relativeLeft, nextConstRgn.Top)
                        constRegion = Rectangle.Union(nextConstRgn, constRegion)
                        constRegion = Rectangle.Intersect(constRegion, dCellBnds)
                    ElseIf Not donIsConst AndAlso constFound Then
                        ' The region is already in view coordinates; HatchArea adds the scroll offset.
                        constRegion.Offset(-grid.ScrollPosition.X, 0)
                        HatchArea(grid, e.Graphics, Color.MistyRose, Color.Transparent, constRegion)
                        constRegion = Nothing
                    End If
                    constFound = donIsConst
                Next

                ' Paint the trailing eliminated area, if any
                If constFound Then
                    constRegion.Offset(-grid.ScrollPosition.X, 0)
                    HatchArea(grid, e.Graphics, Color.MistyRose, Color.Transparent, constRegion)
                End If
            End If

        End If

        e.Style.TextAlign = TextAlignEnum.CenterCenter

        ' The border and content are drawn after the fill and the hatching, so they stay on top.
        e.Graphics.DrawPath(BORDER_PEN, dCellGrPath)
        dCellGrPath.Dispose()
        e.DrawCell(DrawCellFlags.Content)

        ' Handled is required, or the grid paints its default cell over this drawing.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Return a cell bounds rectangle containing only the visual node of the cell
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="top"></param>
    ''' <param name="height"></param>
    ''' <param name="colIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCellOnlyBounds(grid As C1FlexGrid, top As Integer, height As Integer, colIndex As Integer) As Rectangle
        With grid.Cols(colIndex)
            Return New Rectangle(.Left, top, .Width, height)
        End With
    End Function


#End Region

    Private Sub ManageControls()
        cspControls.Visible = True
        tssExpandCollapse.Visible = True
        tsbExpandAll.Visible = True
        tsbCollapseAll.Visible = True
    End Sub

    Private Function DrawGradientCell(e As OwnerDrawCellEventArgs, c1 As Color, c2 As Color, Optional roundCorners As UtilFuncs.RectangleCorners = UtilFuncs.RectangleCorners.All) _
    As Pair(Of Rectangle, System.Drawing.Drawing2D.GraphicsPath)
        Dim dCellBnds = e.Bounds
        ' The fill is inset 10% at top and bottom. For example, a 34 px cell gives a 3 px inset
        ' and a 28 px bar.
        Dim yOfs = CInt(0.1 * e.Bounds.Height)
        If yOfs * 2 < dCellBnds.Height Then
            dCellBnds.Height -= 2 * yOfs
            dCellBnds.Y += yOfs
        End If
        Dim lgBrush As New Drawing2D.LinearGradientBrush(dCellBnds, c1, c2, Drawing2D.LinearGradientMode.Vertical)
        ' Corner radius is a quarter of the shorter side; for example, 40 by 28 gives 7.
        Dim radius As Single = 0.25F * Math.Min(dCellBnds.Width, dCellBnds.Height)
        Dim dCellGrPath = UtilFuncs.DrawRoundedRectangle(dCellBnds, radius, roundCorners)
        e.Graphics.FillPath(lgBrush, dCellGrPath)
        lgBrush.Dispose()

        Return Global.Common.Util.UtilFuncs.MakePair(dCellBnds, dCellGrPath)
    End Function

    Private Sub HatchArea(grid As C1FlexGrid, g As Graphics, c1 As Color, c2 As Color, bnds As Rectangle)
        Dim ofs = grid.ScrollPosition.X
        ' Shifts the rectangle by the horizontal scroll, and skips it when it lies wholly left of
        ' the view.
        bnds.Offset(ofs, 0)
        If bnds.Right < 0 Then
            Exit Sub
        End If

        ' Drawn on a transparent background so the gradient fill shows through the brick pattern.
        Dim hatchBrush As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.HorizontalBrick, c1, c2)
        g.FillRectangle(hatchBrush, bnds)
        hatchBrush.Dispose()
    End Sub

    Private Sub tsbExpandAll_Click(sender As Object, e As System.EventArgs) Handles tsbExpandAll.Click
        If _currGrid Is Nothing Then
            Exit Sub
        End If
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(_currGrid, True)
    End Sub

    Private Sub tsbCollapseAll_Click(sender As Object, e As System.EventArgs) Handles tsbCollapseAll.Click
        If _currGrid Is Nothing Then
            Exit Sub
        End If
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(_currGrid, True)
    End Sub

    ''' <summary>
    ''' Set wide column width so all content displays. Because it's possible that all the
    ''' content is narrower, narrow the grid down to the content if so.
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <remarks></remarks>
    Private Sub DistributeGridColumns(grid As C1FlexGrid)
        Dim rightEdg = grid.ClientRectangle.Right
        ' Right edge of the fixed column 0; the time columns share the space to its right.
        Dim contentRightEdge = grid.GetCellRect(0, 0, False).Right
        grid.BeginUpdate()
        Try
            With grid.Cols
                ' With no time columns this is skipped, which also avoids dividing by zero.
                If .Count > .Fixed Then
                    ' For example, client right 961, column 0 ending at 200 and 20 columns give
                    ' CInt(761 / 20) = 38, and the last column gets 37. CInt rounds half to even,
                    ' so the total can differ from the free width by up to half a pixel per
                    ' column.
                    Dim newWid = CInt(Math.Max(rightEdg - contentRightEdge, 0) / (.Count - .Fixed))
                    For cIdx As Integer = .Fixed To .Count - 2
                        .Item(cIdx).Width = newWid
                    Next
                    .Item(.Count - 1).Width = newWid - 1
                End If
            End With
        Finally
            grid.EndUpdate()
        End Try
        ' Fitting to width discards any zoom, so later resizes keep spreading the columns.
        _customWidth(grid) = False
    End Sub

    Private Shared ReadOnly Property IsUsable(con As Constraint) As Boolean
        Get
            Return con.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal AndAlso con.StringID <> "Total Probability"
        End Get
    End Property

    Private Sub tsbFit2Width_Click(sender As Object, e As System.EventArgs) Handles tsbFit2Width.Click
        If _currGrid Is Nothing Then
            Exit Sub
        End If
        DistributeGridColumns(_currGrid)
    End Sub

    Private Sub tsbCopySched_Click(sender As System.Object, e As System.EventArgs) Handles tsbCopySched.Click
        If _currGrid Is Nothing Then
            Exit Sub
        End If
        C1Common.FlexGrid.UtilFuncs.CopyGridToClipboard(_currGrid)
    End Sub

    Private Sub tsbPrintSched_Click(sender As System.Object, e As System.EventArgs) Handles tsbPrintSched.Click
        If _currGrid Is Nothing Then
            Exit Sub
        End If
        C1Common.FlexGrid.UtilFuncs.PrintGrid(_currGrid, PrintGridFlags.FitToPage Or PrintGridFlags.ShowPreviewDialog Or PrintGridFlags.ShowPageSetupDialog Or PrintGridFlags.ShowPrintDialog, "Grid", "", "")
    End Sub


#Region "Expand/Collapse Fixed Columns"
    Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        NeedIdleRefresh = True
    End Sub

    Private Sub ExpandFixedCols(grid As C1FlexGrid)
        ' Once a grid has been collapsed, its saved width replaces auto-sizing on every later
        ' expand.
        If _lastCol0Wdth.ContainsKey(grid) Then
            grid.Cols(0).Width = _lastCol0Wdth(grid)
        Else
            grid.AutoSizeCol(0)
        End If
        'Ensure cell image is correct
        grid.SetCellImage(0, 0, My.Resources.DataContainer_MovePreviousHS)
        If Not _customWidth(grid) Then
            DistributeGridColumns(grid)
        End If
        _fixedExpanded(grid) = True
    End Sub
    Private Sub CollapseFixedCols(grid As C1FlexGrid)
        ' Find the necessary point width from the width of the drawn image
        Dim indWdth = My.Resources.DataContainer_MovePreviousHS.Width
        _lastCol0Wdth(grid) = grid.Cols.Item(0).Width
        ' For example, a 16 px image gives a collapsed width of 18.
        grid.Cols.Item(0).Width = indWdth + 2
        grid.SetCellImage(0, 0, My.Resources.DataContainer_MoveNextHS)
        If Not _customWidth(grid) Then
            DistributeGridColumns(grid)
        End If
        _fixedExpanded(grid) = False
    End Sub
    ''' <summary>
    ''' Return True if the given control coordinates lie over the expand/collapse image
    ''' in the top-left fixed cell
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HitExpandImage(grid As C1FlexGrid, x As Integer, y As Integer) As Boolean
        ' With no time columns, the toggle is never hit.
        If grid.Cols.Count < 2 OrElse grid.Rows.Count < 1 Then
            Return False
        End If
        Dim hitInfo = grid.HitTest(x, y)
        If hitInfo.Row <> 0 OrElse hitInfo.Column <> 0 Then
            Return False
        Else
            Dim imgWdth = My.Resources.DataContainer_MovePreviousHS.Width
            Dim col0Right = grid.Cols(0).Right
            ' The image is right-aligned in column 0. For example, a right edge at 150 and a 16 px
            ' image give a hit zone from x = 134 to 149.
            Return x < col0Right AndAlso x >= (col0Right - imgWdth)
        End If
    End Function


#End Region
End Class
