Imports System.Drawing.Drawing2D
Imports Common.Collections
Imports Common.Contexts
Imports Common.Databinding
Imports Common.Events
Imports Common.Tuples
Imports Common.Type
Imports Debug = System.Diagnostics.Debug
Imports MultiObjectiveVisualization.ParallelCoordinates
Imports Common.Util
Imports System.Runtime.CompilerServices
Imports Common.Exceptions

Partial Public Class ucResponseFuncPCC
    Inherits ucViewManaged

#Region "Fields"

#Region "Controls"

    ''' <summary>
    ''' Selection filter shared through the manager's SelectionFilters. It is reused when the
    ''' manager already holds one, and otherwise created from this control's current selection.
    ''' </summary>
    Private WithEvents mySelFilter As SelectionFilter

    ''' <summary>
    ''' Colour filter that mirrors the control's colour scheme into the manager. It also stores the
    ''' scheme so ReloadPCC can reinstall it after the axes and lines are rebuilt.
    ''' </summary>
    Private WithEvents myColorFilter As ColorFilter

#End Region

#Region "Data sources"

    ''' <summary>
    ''' Supplies the ResponseSet for a configuration and response function. Both the line vertices
    ''' and the AxisFilter tests read values through it, and IsConfigured is false while it is
    ''' Nothing.
    ''' </summary>
    Private _respSetExt As IResponseSetExtractor


    ''' <summary>
    ''' Maps each axis to the AxisFilter for its brushed range. An entry can exist while its filter
    ''' is absent from the manager's VisibilityFilters, for example when the axis is maximized. So
    ''' an entry here marks a filter as owned by this control, not as active, and IsMyFilter relies
    ''' on that.
    ''' </summary>
    Private ReadOnly _axFilters As New Dictionary(Of Axis, AxisFilter)(100)

#End Region

#Region "ViewMgr"

#End Region

#Region "Axis"


    ''' <summary>
    ''' Axis captured in BeforeRemoveAxis, because after removal its index no longer resolves to it.
    ''' AfterRemoveAxis uses it to drop the axis filter, and RemoveAxisCanceled clears it.
    ''' </summary>
    Private _ax2Rem As Axis = Nothing

#End Region

#Region "Private view members"

    ''' <summary>
    ''' Axis indices queued for removal at idle time. They are kept in descending order so that
    ''' removing one index never shifts another index still waiting.
    ''' </summary>
    Private ReadOnly _axes2Remove As New List(Of Int32)(10)

    ''' <summary>
    ''' Visibility filter holding the configurations of the lines that were selected when "view only
    ''' selected" was used.
    ''' </summary>
    Private WithEvents mySelVisFilter As SelectionVisibilityFilter

    ''' <summary>
    ''' Translucent band colours (alpha 75 of 255) drawn behind the axes. The paint handler takes
    ''' one per response function group and wraps around after five groups.
    ''' </summary>
    Private Shared COLORS As Color() = {Color.FromArgb(75, Color.LightBlue),
                                        Color.FromArgb(75, Color.LightGreen),
                                        Color.FromArgb(75, Color.LightCyan),
                                        Color.FromArgb(75, Color.LightPink),
                                        Color.FromArgb(75, Color.LightGray)}

#End Region 'Private view members

#End Region 'Fields

#Region "Constructors"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters here. The extractor is stored before discovery, and the filters are found or
    ''' created after InitializeComponent so that they can read the control's lines and scheme.
    ''' Passing True installs a reused colour scheme straight away.
    ''' </summary>
    Public Sub New(viewMgr As ResultViewManager, respSetExtractor As IResponseSetExtractor)
        MyBase.New(viewMgr)

        InitializeComponent()

        _respSetExt = respSetExtractor

        DiscoverSelectionFilter()
        DiscoverAxisFilters()
        DiscoverColorFilter(True)
        DiscoverSelectionVisibilityFilter()
    End Sub

#End Region 'Constructors

#Region "Properties"

#Region "Data sources"
    ''' <summary>
    ''' Hidden from the designer's property grid. Setting it only flags an idle refresh; the axes
    ''' and lines are rebuilt later, not inside the setter.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property ResponseSetExtractor As IResponseSetExtractor
        Get
            Return _respSetExt
        End Get
        Set(value As IResponseSetExtractor)
            _respSetExt = value
            Me.NeedIdleRefresh = True
        End Set
    End Property


#End Region 'Data sources

#Region "Filters"
#End Region 'Filters

#End Region 'Properties

#Region "Methods"


#Region "Controls"

    ''' <summary>
    ''' Full rebuild of axes, lines and colour scheme. It returns early once the control is
    ''' disposed, so a late idle refresh does not touch released controls.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        If Me.IsDisposed Then
            Return
        End If

        ReloadPCC()
    End Sub

#End Region 'Controls

#Region "Base Control event handlers"


#End Region 'Base Control event handlers

#Region "ucViewManaged event handlers"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Defers the first build to idle time, after the base load has run.
        Me.NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Releases references to the shared filters and the extractor after the base disposal. The
    ''' axis filters are only forgotten here; they are not removed from the manager.
    ''' </summary>
    Protected Overrides Sub OnDisposed(e As EventArgs)
        MyBase.OnDisposed(e)

        Me.mySelFilter = Nothing
        myColorFilter = Nothing
        Me.mySelVisFilter = Nothing
        _respSetExt = Nothing
        _axFilters.Clear()

    End Sub


    ''' <summary>
    ''' Rediscovers every filter for the new manager before handing on to the base. The colour
    ''' scheme is not installed here (False); only the line colours are pulled from a reused filter,
    ''' and the next reload installs the scheme.
    ''' </summary>
    Protected Overrides Sub OnViewManagerChanged(prevMgr As ResultViewManager)
        DiscoverSelectionFilter()

        DiscoverColorFilter(False)

        DiscoverAxisFilters()
        DiscoverSelectionVisibilityFilter()

        MyBase.OnViewManagerChanged(prevMgr)
    End Sub

#End Region 'ucViewManaged event handlers

#Region "Reload methods"

    ''' <summary>
    ''' Axes come first because ReloadData builds each line's vertices from the axis tags. The
    ''' colour scheme comes last because it refers to an axis by index and to line colours that only
    ''' exist after both reloads. Redraw is saved, switched off for the batch, and restored in
    ''' Finally even when a step throws.
    ''' </summary>
    Protected Sub ReloadPCC()
        If Not Me.IsConfigured OrElse Me.IsDisposed Then
            Return
        End If

        Dim prevRedraw As Boolean = Me.pccRespFuncs.Redraw(True)

        Me.pccRespFuncs.Redraw(True) = False

        Try
            ReloadAxes()

            ReloadData()

            If Me.myColorFilter IsNot Nothing Then
                Me.myColorFilter.InstallSchemeInfo(Me, Me.pccRespFuncs)
            End If

        Catch ex As Exception
            Throw
        Finally
            Me.pccRespFuncs.Redraw(prevRedraw) = prevRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the axis set from scratch. This control's filters are taken out of the manager
    ''' before the axes are cleared. Selection events and filtering stay suspended while axes are
    ''' added, so no filter or selection pass runs over a half-built axis list.
    ''' </summary>
    Protected Sub ReloadAxes()
        If Not Me.IsConfigured OrElse Me.IsDisposed Then
            Return
        End If

        Dim prevRedraw As Boolean = Me.pccRespFuncs.Redraw(True)

        Me.pccRespFuncs.Redraw(True) = False

        Me.pccRespFuncs.SuspendSelectionEvents()
        Me.pccRespFuncs.SuspendFiltering()

        Me.pccRespFuncs.BeginLoadingAxes()

        Try
            ClearAllAxisFilters()

            Me.pccRespFuncs.Clear()

            If Me.myViewMgr Is Nothing Then
                Return
            End If

            ' The system's whole date range. Single-value axes carry it in their tag in place of a
            ' selected period.
            Dim allRFGps As IReadOnlyList(Of ResponseFunctionGroup) = Me.myViewMgr.AllResponseFunctionGroups
            Dim selTimePers As IListWithUndo(Of DateRange) = Me.myViewMgr.SelectedTimePeriods
            Dim sys As DateRange = Me.myViewMgr.SystemOfSystems.DateRange

            For Each rfGp As ResponseFunctionGroup In allRFGps
                For Each rf As ResponseFunction In rfGp.ResponseFunctions
                    ' Skips a function that is not selected, or whose owning structure is not
                    ' selected in the manager. CountAxes applies the same test, so the background
                    ' bands line up with the axes created here.
                    If Not rf.IsSelected OrElse Me.myViewMgr Is Nothing OrElse Not Me.myViewMgr.IsSelected(Me.myViewMgr.FindStructure(rf)) Then
                        Continue For
                    End If
                    ' Adds one per-period axis per selected time period. Example: with two periods
                    ' selected and all three kinds shown, a function yields two per-period axes,
                    ' two cumulative axes and one single-value axis, five in total.
                    If Me.ckbShowPerPeriod.Checked AndAlso rf.UsePeriodResponses Then
                        For Each tp As DateRange In selTimePers
                            Dim perAx As Axis = Me.pccRespFuncs.Axes.Add()
                            perAx.Caption = """" & rf.StringID & """ of " & rf.Owner.GetTypeAndIDString() & ": Per-Period in " & tp.ToString()
                            ' This tag layout is read by ReloadData, GetResponseValue, AxisFilter
                            ' and the time-period handlers: the function, a kind code ("P", "C" or
                            ' "S"), and the date range.
                            perAx.Tag = MakeTuple(rf, "P", tp)

                            perAx.AutoScale = True

                            perAx.DecimalPrecision = 15
                        Next tp
                    End If
                    If Me.ckbShowCumulative.Checked AndAlso rf.UseCumulativeResponses Then
                        For Each tp As DateRange In selTimePers
                            Dim cumAx As Axis = Me.pccRespFuncs.Axes.Add()
                            cumAx.Caption = """" & rf.StringID & """ of " & rf.Owner.GetTypeAndIDString() & ": Cumulative in " & tp.ToString()
                            cumAx.Tag = MakeTuple(rf, "C", tp)
                            cumAx.AutoScale = True

                            cumAx.DecimalPrecision = 15
                        Next tp
                    End If
                    If Me.ckbShowSingVal.Checked AndAlso rf.UseSingleValueResponse Then
                        Dim singAx As Axis = Me.pccRespFuncs.Axes.Add()
                        singAx.Caption = """" & rf.StringID & """ of " & rf.Owner.GetTypeAndIDString() & ": Single Value"
                        singAx.Tag = MakeTuple(rf, "S", sys)
                        singAx.AutoScale = True

                        singAx.DecimalPrecision = 15
                    End If
                Next rf
            Next rfGp

            ' Re-attaches any AxisFilter still in the manager whose axis data equals a new axis
            ' tag, which restores that axis's range.
            DiscoverAxisFilters()
        Finally
            Me.pccRespFuncs.EndLoadingAxes()

            ' Filtering resumes before selection events. RemoveFilterOnUpdate is switched off
            ' while selection events resume, so a selection change raised then with no lines
            ' selected does not remove the shared selection filter from the manager. It is
            ' switched back on right after.
            Me.pccRespFuncs.ResumeFiltering(True)
            If Me.mySelFilter IsNot Nothing Then
                Me.mySelFilter.RemoveFilterOnUpdate = False
            End If
            Me.pccRespFuncs.ResumeSelectionEvents(True)
            If Me.mySelFilter IsNot Nothing Then
                Me.mySelFilter.RemoveFilterOnUpdate = True
            End If

            Me.pccRespFuncs.Redraw(prevRedraw) = prevRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the lines: one per configuration of each solver run in AllCurrentViewSolutions,
    ''' with a vertex per axis read through the extractor, so the axes must already be loaded.
    ''' Example: two runs with three and four configurations give seven lines, each with as many
    ''' vertices as there are axes.
    ''' </summary>
    Protected Sub ReloadData()
        If Not Me.IsConfigured OrElse Me.IsDisposed Then
            Return
        End If

        Me.pccRespFuncs.SuspendFiltering()
        Me.pccRespFuncs.SuspendSelectionEvents()

        Me.pccRespFuncs.BeginLoadingData()

        Try
            Me.pccRespFuncs.Lines.Clear()

            If Me.myViewMgr Is Nothing Then
                Return
            End If

            Dim selSols As IReadOnlyDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)) = Me.myViewMgr.AllCurrentViewSolutions

            For Each kvp As KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)) In selSols
                For Each sySa As SOSUpgradeConfiguration In kvp.Value
                    Dim newL As Line = Me.pccRespFuncs.Lines.Add()

                    newL.Tag = MakeTuple(kvp.Key, sySa)
                    For Each ax As Axis In Me.pccRespFuncs.Axes
                        Dim axDat As Tuple(Of ResponseFunction, String, DateRange) = ax.Tag

                        ' The response set is fetched per axis because it depends on the axis's
                        ' response function as well as on the configuration.
                        Dim respSet As ResponseSet = _respSetExt.ResponseSet(sySa, axDat.First)

                        newL.Vertices(ax.Index) = GetResponseValue(respSet, axDat)
                    Next ax

                    ' Applies width, colour, visibility and selection from the manager to the new
                    ' line.
                    Me.ResetLineProps(newL)
                Next sySa
            Next kvp
        Finally
            Me.pccRespFuncs.EndLoadingData()
            ' Runs after the data load but before filtering resumes, so ranges are set against the
            ' new values. An axis whose filter is active in the manager gets that filter's range
            ' back; every other axis is widened to its data.
            MaximizeRangesRespectFilters()
            Me.pccRespFuncs.ResumeFiltering(True)
            Me.pccRespFuncs.ResumeSelectionEvents(False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the extractor requirement to the base configuration check. Every reload method returns
    ''' early while this is false.
    ''' </summary>
    Protected Overrides ReadOnly Property IsConfigured As Boolean
        Get
            Return MyBase.IsConfigured AndAlso (_respSetExt IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Applies the axis removals queued by the removed-time-period handler. The indices were sorted
    ''' descending there, so with queued indices 3 and 1, axis 3 goes first and index 1 still points
    ''' at the right axis. The queue is cleared only after the loop.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle()
        If _axes2Remove.Count > 0 Then
            Dim prevRedraw As Boolean = Me.pccRespFuncs.Redraw(True)
            Me.pccRespFuncs.Redraw(True) = False
            Me.pccRespFuncs.BeginLoadingData()
            Try
                For Each axInd As Int32 In _axes2Remove
                    Me.pccRespFuncs.Axes.Remove(axInd)
                Next axInd
            Finally
                Me.pccRespFuncs.EndLoadingData()
                Me.pccRespFuncs.Redraw(prevRedraw) = prevRedraw
            End Try
            _axes2Remove.Clear()
        End If

        MyBase.OnApplicationIdle()
    End Sub

#End Region 'Reload methods

#Region "Filtering methods"

#Region "Awareness of external filter changes"

    ''' <summary>
    ''' Current-solution changes and all the metadata events re-read width, colour, visibility and
    ''' selection for every line.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        ResetLineProps()
    End Sub

    Private Sub myViewMgr_MetadataChange(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.BulkPointMetadataChange,
                                                                                                 myViewMgr.PointMetadataChanged,
                                                                                                 myViewMgr.PointMetadataPropertyAdded,
                                                                                                 myViewMgr.PointMetadataPropertyChanged,
                                                                                                 myViewMgr.PointMetadataPropertyRemoved,
                                                                                                 myViewMgr.BulkRunInfoMetadataChange,
                                                                                                 myViewMgr.RunInfoMetadataChanged,
                                                                                                 myViewMgr.RunInfoMetadataPropertyAdded,
                                                                                                 myViewMgr.RunInfoMetadataPropertyChanged,
                                                                                                 myViewMgr.RunInfoMetadataPropertyRemoved
        ResetLineProps()
    End Sub

    ''' <summary>
    ''' For each axis, the range of an attached filter is kept only while that filter is still in
    ''' the manager's VisibilityFilters. A missing entry, a missing manager or a removed filter all
    ''' lead to the full data range.
    ''' </summary>
    Private Sub MaximizeRangesRespectFilters()
        For Each ax As Axis In Me.pccRespFuncs.Axes
            Dim contFilt As AxisFilter = Nothing
            If Not _axFilters.TryGetValue(ax, contFilt) OrElse Me.myViewMgr Is Nothing OrElse Not Me.myViewMgr.VisibilityFilters.Contains(contFilt) Then
                Me.pccRespFuncs.MaximizeAxisRange(ax)
            Else
                ax.SetBottomTop(contFilt.Bottom, contFilt.Top)
            End If
        Next ax

    End Sub

    ''' <summary>
    ''' Counts the axes that ReloadAxes creates for one group, using the same skip rule and checkbox
    ''' tests; only the count matters, not the order. Example: one shown function with cumulative
    ''' and single value on and three periods selected counts 3 + 1 = 4. It expects a manager to be
    ''' set.
    ''' </summary>
    Private Function CountAxes(rfGp As ResponseFunctionGroup) As Int32
        Dim selTimePers As IListWithUndo(Of DateRange) = Me.myViewMgr.SelectedTimePeriods

        Dim cnt As Int32 = 0
        For Each rf As ResponseFunction In rfGp.ResponseFunctions
            If Not rf.IsSelected OrElse Not Me.myViewMgr.IsSelected(Me.myViewMgr.FindStructure(rf)) Then
                Continue For
            End If
            If Me.ckbShowCumulative.Checked AndAlso rf.UseCumulativeResponses Then
                cnt += selTimePers.Count
            End If
            If Me.ckbShowPerPeriod.Checked AndAlso rf.UsePeriodResponses Then
                cnt += selTimePers.Count
            End If
            If Me.ckbShowSingVal.Checked AndAlso rf.UseSingleValueResponse Then
                cnt += 1
            End If
        Next rf

        Return cnt
    End Function

    ''' <summary>
    ''' Removes every filter this control owns from the manager, then forgets them all. It expects a
    ''' manager to be set.
    ''' </summary>
    Private Sub ClearAllAxisFilters()
        For Each flt As AxisFilter In _axFilters.Values
            Me.myViewMgr.VisibilityFilters.Remove(flt)
        Next flt

        _axFilters.Clear()
    End Sub

    ''' <summary>
    ''' Creates a filter for each current axis from its tag and range. Dictionary.Add throws if an
    ''' axis already has an entry.
    ''' </summary>
    Private Sub CreateAllAxisFilters()
        For Each ax As Axis In Me.pccRespFuncs.Axes
            Me._axFilters.Add(ax, New AxisFilter(CreateAxisFilterIDString(ax), ax.Tag, ax.Bottom, ax.Top, Me._respSetExt))
        Next
    End Sub

    ''' <summary>
    ''' When a filter owned by this control is removed from the manager, its axis is widened to the
    ''' full range. The map entry is kept, so re-adding the same filter finds its axis again.
    ''' </summary>
    Private Sub myViewMgr_RemovedVisibilityFilter(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter
        Dim myFilt As AxisFilter = TryCast(args.Item, AxisFilter)
        If myFilt Is Nothing Then
            Return
        End If
        For Each kvp As KeyValuePair(Of Axis, AxisFilter) In _axFilters
            If kvp.Value Is myFilt Then
                Me.pccRespFuncs.MaximizeAxisRange(kvp.Key)
                Exit For
            End If
        Next kvp
    End Sub

    ''' <summary>
    ''' Filters of other types are ignored, and so are AxisFilters whose axis data matches no axis
    ''' here.
    ''' </summary>
    Private Sub myViewMgr_AddedVisibilityFilter(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedVisibilityFilter
        Dim myFilt As AxisFilter = TryCast(args.Item, AxisFilter)
        If myFilt Is Nothing Then
            Return
        End If
        For Each ax As Axis In Me.pccRespFuncs.Axes
            If TryAttachFilterToAxis(myFilt, ax) Then
                ' A filter this control already held (re-added, e.g. by undo) gets its range back.
                Me.pccRespFuncs.SuspendFiltering()
                Try
                    ax.SetBottomTop(myFilt.Bottom, myFilt.Top)
                Finally
                    Me.pccRespFuncs.ResumeFiltering(False)
                End Try
                Me.ResetLineVisibilities()
                Exit For
            End If
        Next ax
    End Sub

    ''' <summary>
    ''' Searches the manager's colour filters and keeps the first ColorFilter found. The field is
    ''' not reset first, so a filter already held stays when the manager has none. A new filter
    ''' captures the control's current scheme in its constructor; a reused one can push its stored
    ''' scheme into the control, and then recolours the lines from its mapping.
    ''' </summary>
    Private Sub DiscoverColorFilter(Optional installScheme As Boolean = True)
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        For Each flt As ResultViewManager.IColorFilter In Me.myViewMgr.ColorFilters
            Dim mine As ColorFilter = TryCast(flt, ColorFilter)
            If mine IsNot Nothing Then
                myColorFilter = mine
                Exit For
            End If
        Next flt
        If Me.myColorFilter Is Nothing Then
            myColorFilter = New ColorFilter(Me.pccRespFuncs, Me.myViewMgr)
        Else
            If installScheme Then
                Me.myColorFilter.InstallSchemeInfo(Me, Me.pccRespFuncs)
            End If
            Me.myColorFilter.UpdatePCCSols(Me.pccRespFuncs, Me.myViewMgr)
        End If
    End Sub

    ''' <summary>
    ''' Same search pattern for the "view only selected" filter. A new one is only created here, not
    ''' added; pccRespFuncs_OnViewOnlySelected adds it to the manager when it is used.
    ''' </summary>
    Private Sub DiscoverSelectionVisibilityFilter()
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        For Each flt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
            Dim theFlt As SelectionVisibilityFilter = TryCast(flt, SelectionVisibilityFilter)

            If theFlt IsNot Nothing Then
                Me.mySelVisFilter = theFlt
                Exit For
            End If
        Next flt

        If Me.mySelVisFilter Is Nothing Then
            Me.mySelVisFilter = New SelectionVisibilityFilter("Selected Solutions of Response Function PCC")
        End If
    End Sub

    ''' <summary>
    ''' Reuses the first SelectionFilter in the manager and syncs the line selection from the
    ''' manager. A new filter publishes the control's current selection through its constructor, or
    ''' stays out of the manager when nothing is selected.
    ''' </summary>
    Private Sub DiscoverSelectionFilter()
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        For Each flt As ResultViewManager.ISolutionFilter In Me.myViewMgr.SelectionFilters
            Dim theFlt As SelectionFilter = TryCast(flt, SelectionFilter)

            If theFlt IsNot Nothing Then
                Me.mySelFilter = theFlt
                Me.mySelFilter.UpdatePCCSols(Me.pccRespFuncs, Me.myViewMgr)
                Exit For
            End If
        Next flt
        If Me.mySelFilter Is Nothing Then
            Me.mySelFilter = New SelectionFilter(Me.pccRespFuncs, Me.myViewMgr)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without a manager or when the manager has no visibility filters. Otherwise each
    ''' axis gets the first AxisFilter whose data matches its tag.
    ''' </summary>
    Private Sub DiscoverAxisFilters()
        If Me.myViewMgr Is Nothing OrElse Me.myViewMgr.VisibilityFilters.Count = 0 Then
            Return
        End If
        For Each ax As Axis In Me.pccRespFuncs.Axes
            DiscoverAxisFilter(ax)
        Next ax
    End Sub

    Private Sub DiscoverAxisFilter(forAxis As Axis)
        For Each flt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
            If TryAttachFilterToAxis(flt, forAxis) Then
                Exit For
            End If
        Next flt
    End Sub

    ''' <summary>
    ''' Returns True when the filter already is, or now becomes, this axis's filter. A
    ''' non-AxisFilter, or axis data that differs from the axis tag, returns False. Matching data on
    ''' an axis that already holds a different filter throws. On success the axis takes the filter's
    ''' bottom and top with filtering suspended, and the filter is recorded in _axFilters.
    ''' </summary>
    Private Function TryAttachFilterToAxis(filter As ResultViewManager.ISolutionFilter,
                                           ax As Axis) As Boolean
        Dim axFilt As AxisFilter = TryCast(filter, AxisFilter)
        If axFilt Is Nothing Then
            Return False
        End If

        Dim resFilt As AxisFilter = Nothing
        If _axFilters.TryGetValue(ax, resFilt) AndAlso (resFilt Is filter) Then
            Return True
        End If

        Dim axDat As Tuple(Of ResponseFunction, String, DateRange) = ax.Tag

        If Not axDat.Equals(axFilt.AxisData) Then
            Return False

        Else
            If resFilt IsNot Nothing Then
                Throw New Common.Exceptions.ApplicationError("Attempt to attach axis filter """ & filter.ToString() & """ to an axis that is already attached to a filter.")
            End If
            Me.pccRespFuncs.SuspendFiltering()
            Try
                ax.SetBottomTop(axFilt.Bottom, axFilt.Top)
                _axFilters(ax) = axFilt

                Return True
            Finally
                Me.pccRespFuncs.ResumeFiltering(False)
            End Try
        End If
    End Function

#End Region 'Awareness of external filter changes

#Region "Capturing filter changes"

#Region "Updating Filters"


    ''' <summary>
    ''' Makes every line visible before the control filters, so the filter pass starts from a full
    ''' set. AfterFilter then settles visibility from the manager.
    ''' </summary>
    Private Sub pccRespFuncs_BeforeFilter(sender As Object, e As AxisFilterEventArgs) Handles pccRespFuncs.BeforeFilter
        For Each ln As Line In Me.pccRespFuncs.Lines
            ln.Visible(True) = True
        Next ln
    End Sub

    ''' <summary>
    ''' An axis index of -1 means the filter change covers all axes. Final visibility comes from the
    ''' manager's IsVisible, which depends on all its visibility filters, not just this axis's
    ''' range.
    ''' </summary>
    Private Sub pccRespFuncs_AfterFilter(sender As Object, e As AxisFilterEventArgs) Handles pccRespFuncs.AfterFilter
        If e.Axis = -1 Then
            For Each ax As Axis In Me.pccRespFuncs.Axes
                OnAfterFilter(ax, e.ViewChanged)
            Next ax
        Else
            OnAfterFilter(Me.pccRespFuncs.Axes(e.Axis), e.ViewChanged)
        End If
        ResetLineVisibilities()
    End Sub

    ''' <summary>
    ''' Turns the axis's brushed range into manager state. An axis without a filter gets one only
    ''' when it is not maximized. A maximized axis has its filter removed from the manager;
    ''' otherwise the filter's bounds are synced and the filter is added if it is absent. Example:
    ''' brushing an axis to [2, 5] yields a filter that keeps configurations with values from 2 to 5
    ''' inclusive.
    ''' </summary>
    Private Sub OnAfterFilter(ax As Axis, viewChanged As Boolean)
        Dim attFilt As AxisFilter = Nothing

        If Not _axFilters.TryGetValue(ax, attFilt) Then
            If ax.IsMaximized Then
                Return
            End If
            attFilt = New AxisFilter(CreateAxisFilterIDString(ax), ax.Tag, ax.Bottom, ax.Top, _respSetExt)
            _axFilters.Add(ax, attFilt)

        End If

        If Not viewChanged Then
            ' While viewChanged is False, the VisibilityFilterUpdated handler is detached around
            ' the update and reattached below, so updates raised here do not reach it.
            RemoveHandler myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_UpdatedVisibilityFilters
        End If

        If ax.IsMaximized Then
            Me.myViewMgr.VisibilityFilters.Remove(attFilt)
        Else
            If (attFilt.Top <> ax.Top) OrElse (attFilt.Bottom <> ax.Bottom) Then
                attFilt.BeginUpdate()
                attFilt.Top = ax.Top
                attFilt.Bottom = ax.Bottom
                attFilt.EndUpdate(True)

            End If
            If Not Me.myViewMgr.VisibilityFilters.Contains(attFilt) Then
                ' The AddedVisibilityFilter handler is detached around this Add, so the control's
                ' own addition does not go back through TryAttachFilterToAxis and reset the axis
                ' range the filter was just taken from.
                RemoveHandler Me.myViewMgr.AddedVisibilityFilter,
                              AddressOf myViewMgr_AddedVisibilityFilter

                Me.myViewMgr.VisibilityFilters.Add(attFilt)

                AddHandler Me.myViewMgr.AddedVisibilityFilter, AddressOf myViewMgr_AddedVisibilityFilter
            End If
        End If

        If Not viewChanged Then
            AddHandler Me.myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_UpdatedVisibilityFilters
        End If

        ' The name is rebuilt every time so it shows the current range.
        attFilt.StringID = CreateAxisFilterIDString(ax)
    End Sub

    ''' <summary>
    ''' Example: an axis captioned "Cost" with bottom 10 and top 20 gives "Cost outside range [10,
    ''' 20]".
    ''' </summary>
    Private Shared Function CreateAxisFilterIDString(forAx As Axis) As String
        Return forAx.Caption & " outside range [" & forAx.Bottom & ", " & forAx.Top & "]"
    End Function

#End Region 'Updating Filters

#Region "Color Scheme Changes"

    ''' <summary>
    ''' Rebuilds the colour filter from the control's new scheme, then keeps its manager membership
    ''' in step: the filter is removed for None and added, if missing, for any other scheme.
    ''' </summary>
    Private Sub pccRespFuncs_AfterColorSchemeApplied(sender As Object, e As AxisEventArgs) Handles pccRespFuncs.AfterColorSchemeApplied
        If Me.myColorFilter Is Nothing Then
            Return
        End If

        Me.myColorFilter.UpdateFilterSols(Me.pccRespFuncs, Me.myViewMgr)

        If Me.pccRespFuncs.ColorScheme = ParallelCoordinateControl.ColorSchemes.None Then
            Me.myViewMgr.ColorFilters.Remove(Me.myColorFilter)
        ElseIf Not Me.myViewMgr.ColorFilters.Contains(Me.myColorFilter) Then
            Me.myViewMgr.ColorFilters.Add(Me.myColorFilter)
        End If
    End Sub

#End Region 'Color Scheme Changes

#Region "Axes changes"

    Private Sub pccRespFuncs_BeforeRemoveAxis(sender As Object, e As AxisCancelEventArgs) Handles pccRespFuncs.BeforeRemoveAxis
        _ax2Rem = Me.pccRespFuncs.Axes(e.Axis)
    End Sub

    ''' <summary>
    ''' The filter is created from the axis's current range but is not added to the manager;
    ''' OnAfterFilter adds it once the axis is brushed. An axis without a tag gets no filter.
    ''' </summary>
    Private Sub pccRespFuncs_AfterAddAxis(sender As Object, e As AxisEventArgs) Handles pccRespFuncs.AfterAddAxis
        Dim addedAx As Axis = Me.pccRespFuncs.Axes(e.Axis)
        Dim existFilt As AxisFilter = Nothing
        If _axFilters.TryGetValue(addedAx, existFilt) Then
            Return 'An axis can have this event raised for it multiple times.  We'll only listen to the first one.
        End If

        Dim axDat As Tuple(Of ResponseFunction, String, DateRange) = addedAx.Tag
        If axDat Is Nothing Then
            Return
        End If

        _axFilters.Add(addedAx, New AxisFilter(CreateAxisFilterIDString(addedAx), axDat, addedAx.Bottom, addedAx.Top, _respSetExt))
    End Sub

    ''' <summary>
    ''' Drops the removed axis's filter from both the map and the manager.
    ''' </summary>
    Private Sub pccRespFuncs_AfterRemoveAxis(sender As Object, e As AxisEventArgs) Handles pccRespFuncs.AfterRemoveAxis

        If _ax2Rem IsNot Nothing Then
            Dim axFilter As AxisFilter = Nothing
            If Not _axFilters.TryGetValue(_ax2Rem, axFilter) Then
                Return
            End If
            _axFilters.Remove(_ax2Rem)
            myViewMgr.VisibilityFilters.Remove(axFilter)
            _ax2Rem = Nothing
        End If

    End Sub

    Private Sub pccRespFuncs_RemoveAxisCanceled(sender As Object, e As AxisEventArgs) Handles pccRespFuncs.RemoveAxisCanceled
        _ax2Rem = Nothing
    End Sub

#End Region 'Axes changes

#End Region 'Capturing filter changes

#Region "Responding to filter changes"

    ''' <summary>
    ''' A change in the selected runs rebuilds the lines at once; the axes stay as they are.
    ''' </summary>
    Private Sub myViewMgr_ChangedSelectedRunInfos(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
        ReloadData()
    End Sub


    ''' <summary>
    ''' Only filters that this control does not own trigger a visibility reset. These events also
    ''' reach the attach and detach handlers above, so both handlers run for each event.
    ''' </summary>
    Private Sub myViewMgr_AddedRemovedVisibilityFilters(sender As ResultViewManager,
                                                        args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter, myViewMgr.AddedVisibilityFilter
        If Not Me(args.Item) Then
            Me.ResetLineVisibilities()
        End If
    End Sub

    Private Sub myViewMgr_UpdatedVisibilityFilters(sender As ResultViewManager,
                                                   args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.VisibilityFilterUpdated
        If Not Me(args.Value) Then
            Me.ResetLineVisibilities()
        End If
    End Sub

    ''' <summary>
    ''' This is a default property, so Me(filter) asks whether an AxisFilter belongs to this
    ''' control, that is, whether it is among the _axFilters values. The overload for colour filters
    ''' compares against myColorFilter.
    ''' </summary>
    Protected Default ReadOnly Property IsMyFilter(filter As ResultViewManager.ISolutionFilter) As Boolean
        Get
            Dim iFilt As AxisFilter = TryCast(filter, AxisFilter)
            Return (iFilt IsNot Nothing) AndAlso _axFilters.ContainsValue(iFilt)
        End Get
    End Property

    Protected Default ReadOnly Property IsMyFilter(filter As ResultViewManager.IColorFilter) As Boolean
        Get
            Return filter Is Me.myColorFilter
        End Get

    End Property

    ''' <summary>
    ''' Redraw is off while every line is re-evaluated, then restored.
    ''' </summary>
    Private Sub ResetLineVisibilities()
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        Dim prevRedraw As Boolean = Me.pccRespFuncs.Redraw(True)

        Me.pccRespFuncs.Redraw(True) = False
        Try
            For Each ln As Line In Me.pccRespFuncs.Lines
                Me.ResetLineVisibility(ln)
            Next ln
        Finally
            Me.pccRespFuncs.Redraw(prevRedraw) = prevRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Visibility comes only from the manager. ResetLineVisibilities does not use the returned
    ''' value.
    ''' </summary>
    Private Function ResetLineVisibility(l As Line) As Boolean
        Dim sySa As SOSUpgradeConfiguration = CType(l.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second

        Dim newVis As Boolean = Me.myViewMgr.IsVisible(sySa)
        l.Visible(True) = newVis
        Return newVis
    End Function


#End Region 'Responding to filter changes

#Region "Line drawing"


#End Region 'Line drawing

#End Region 'Filtering methods

#End Region 'Methods


#Region "Line properties"

    ''' <summary>
    ''' Changes to selection or highlight filters that this control does not own re-read every
    ''' line's display properties.
    ''' </summary>
    Private Sub myViewMgr_AddedRemovedFilters(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedSelectionFilter, myViewMgr.AddedSelectionFilter, myViewMgr.RemovedHighlightFilter, myViewMgr.AddedHighlightFilter
        If Not Me(args.Item) Then
            Me.ResetLineProps()
        End If
    End Sub
    Private Sub myViewMgr_UpdatedFilters(sender As ResultViewManager, args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.SelectionFilterUpdated, myViewMgr.HighlightFilterUpdated
        If Not Me(args.Value) Then
            Me.ResetLineProps()
        End If
    End Sub
    Private Sub myViewMgr_AddedColorFilters(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.AddedColorFilter
        If Not Me(args.Item) Then
            Me.ResetLineProps()
        End If
    End Sub
    ''' <summary>
    ''' Removing or moving a colour filter always refreshes the lines, with no ownership check.
    ''' </summary>
    Private Sub myViewMgr_RemovedColorFilters(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.RemovedColorFilter, myViewMgr.MovedColorFilter
        Me.ResetLineProps()
    End Sub
    Private Sub myViewMgr_UpdatedColorFilters(sender As ResultViewManager, args As SingleValueEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.ColorFilterUpdated
        If Not Me(args.Value) Then
            Me.ResetLineProps()
        End If
    End Sub

#Region "Filter change responses"

    ''' <summary>
    ''' When this control's selection filter is removed from the manager, both the control's
    ''' selection and the filter's set are emptied so they stay in agreement.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectionFilter(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedSelectionFilter
        If args.Item Is Me.mySelFilter Then
            Me.pccRespFuncs.ClearSelection()
            Me.mySelFilter.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the "view only selected" set from the selected lines within one update, then adds
    ''' the filter to the manager if needed. The manager's added-filter event then resets line
    ''' visibility, hiding the other lines.
    ''' </summary>
    Private Sub pccRespFuncs_OnViewOnlySelected(sender As Object, e As EventArgs) Handles pccRespFuncs.OnViewOnlySelected
        Me.mySelVisFilter.BeginUpdate()
        Try
            Me.mySelVisFilter.Clear()

            For Each ln As Line In Me.pccRespFuncs.SelectedLines
                Dim sySa As SOSUpgradeConfiguration = CType(ln.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second

                Me.mySelVisFilter.Add(sySa)
            Next ln
        Finally
            Me.mySelVisFilter.EndUpdate(True)
        End Try

        With Me.myViewMgr.VisibilityFilters
            If Not .Contains(Me.mySelVisFilter) Then
                .Add(Me.mySelVisFilter)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Leaves "view only selected": the filter leaves the manager and its set is emptied, so a
    ''' later use starts from nothing.
    ''' </summary>
    Private Sub pccRespFuncs_OnViewAllInRange(sender As Object, e As EventArgs) Handles pccRespFuncs.OnViewAllInRange
        Me.myViewMgr.VisibilityFilters.Remove(Me.mySelVisFilter)
        Me.mySelVisFilter.Clear()
    End Sub

#End Region 'Filter change responses

#Region "Selection change response"

    ''' <summary>
    ''' Pushes the control's selection into the selection filter, then reselects the lines from the
    ''' manager, so the control shows the manager's resulting selection.
    ''' </summary>
    Private Sub pccRespFuncs_SelectionChanged(sender As Object, e As EventArgs) Handles pccRespFuncs.SelectionChanged
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        Me.mySelFilter.UpdateFilterSols(Me.pccRespFuncs, Me.myViewMgr)
        mySelFilter.UpdatePCCSols(Me.pccRespFuncs, Me.myViewMgr)
    End Sub

    ''' <summary>
    ''' Makes the selected line's solution the manager's current solution for its run, with -1 as
    ''' the second index argument. Nothing happens when no line is selected.
    ''' </summary>
    Private Sub mySelFilter_Updated(sender As ResultViewManager.ISolutionFilter, args As EventArgs) Handles mySelFilter.Updated
        Dim selLine As Line = Me.pccRespFuncs.SelectedLine
        If selLine Is Nothing Then
            Return
        End If

        Dim solData As Tuple(Of SolverRunInfo, SOSUpgradeConfiguration) = selLine.Tag
        Me.myViewMgr.CurrentSolution(solData.First, -1) = solData.Second
    End Sub

#End Region 'Selection change response

#Region "Get line properties"

    ''' <summary>
    ''' Selection events are suspended so that setting Selected on each line does not feed back
    ''' through SelectionChanged. They resume with False.
    ''' </summary>
    Private Sub ResetLineProps()
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        Dim prevRedraw As Boolean = Me.pccRespFuncs.Redraw(True)

        Me.pccRespFuncs.Redraw(True) = False
        Me.pccRespFuncs.SuspendSelectionEvents()
        Try
            For Each ln As Line In Me.pccRespFuncs.Lines
                Me.ResetLineProps(ln)
            Next ln
        Finally
            Me.pccRespFuncs.Redraw(prevRedraw) = prevRedraw
            Me.pccRespFuncs.ResumeSelectionEvents(False)
        End Try
    End Sub

    ''' <summary>
    ''' Width comes from the display weight. CInt rounds halves to even, so a weight of 2.5 gives
    ''' width 2 and 3.5 gives width 4.
    ''' </summary>
    Private Sub ResetLineProps(l As Line)
        Dim solData As Tuple(Of SolverRunInfo, SOSUpgradeConfiguration) = l.Tag
        Dim runInf As SolverRunInfo = solData.First
        Dim sySa As SOSUpgradeConfiguration = solData.Second

        Dim dispProp As SolutionDisplayProperties = Me.myViewMgr.DisplayProperties(sySa, runInf)

        l.Width = CInt(1.0F * dispProp.Weight)
        l.Color = dispProp.Color
        l.Visible(True) = Me.myViewMgr.IsVisible(sySa)
        l.Selected = Me.myViewMgr.IsSelected(sySa)
    End Sub

#End Region 'Get line properties

#Region "Main panel drawing stuff"

    ''' <summary>
    ''' Draws one translucent band per response function group behind its axes, spanning the first
    ''' axis's vertical extent. It needs at least two axes to measure the axis spacing.
    ''' </summary>
    Private Sub pccRespFuncs_PaintMainPanel(sender As Object, args As PaintEventArgs) Handles pccRespFuncs.PaintMainPanel
        If Me.myViewMgr Is Nothing OrElse (Me.pccRespFuncs.Axes.Count() < 2) Then
            Return
        End If

        Dim yOffs As Int32 = pccRespFuncs.MainPanelYOffset
        Dim xOffs As Int32 = pccRespFuncs.ScrollPosition.X

        Dim rfGps As IReadOnlyList(Of ResponseFunctionGroup) = Me.myViewMgr.AllResponseFunctionGroups
        Dim ymin As Int32 = Me.pccRespFuncs.AxisYPosition(0, Me.pccRespFuncs.Axes(0).UpperBound) - yOffs
        Dim ymax As Int32 = Me.pccRespFuncs.AxisYPosition(0, Me.pccRespFuncs.Axes(0).LowerBound) - yOffs
        ' The spacing between the first two axes; every band width assumes even spacing.
        Dim axWidth As Int32 = Me.pccRespFuncs.AxisXPosition(1) - Me.pccRespFuncs.AxisXPosition(0)

        Dim myBackColor As Color = Color.FromArgb(75, Color.LightBlue)
        ' Bands start at the scroll position and follow one another. Example: with an axis spacing
        ' of 80 and groups of 2 and 3 axes, the bands are 160 and 240 wide, and the second starts
        ' where the first ends.
        Dim prevXMax As Int32 = xOffs
        Dim colorCounter As Int32 = 0
        For Each rg As ResponseFunctionGroup In rfGps
            Dim rgWidth As Int32 = CountAxes(rg) * axWidth
            Dim curXMax As Int32 = prevXMax + rgWidth
            ' Only the visible part of a band is drawn, clipped to 0 and to the control width.
            If (curXMax > 0) AndAlso (prevXMax < Me.pccRespFuncs.Width) Then
                Using rgBrush As New SolidBrush(COLORS(colorCounter))
                    Dim x1 As Int32 = Math.Max(prevXMax, 0)
                    Dim x2 As Int32 = Math.Min(curXMax, Me.pccRespFuncs.Width)
                    args.Graphics.FillRectangle(rgBrush, New Rectangle(x1, ymin, x2 - x1, ymax - ymin))
                End Using
            End If

            prevXMax += rgWidth
            ' Advances for every group, including groups with no axes, so each group's colour
            ' depends only on its position in the list.
            colorCounter = (colorCounter + 1) Mod COLORS.Length

            If prevXMax >= Me.pccRespFuncs.Width Then
                Exit For
            End If
        Next rg
    End Sub

#End Region 'Main panel drawing stuff

#End Region 'Line properties


#Region "Checkbox Handlers"

    ''' <summary>
    ''' Any of the three value-kind checkboxes triggers a full rebuild at idle time.
    ''' </summary>
    Private Sub ckbShowPerPeriod_CheckedChanged(sender As Object, e As EventArgs) Handles ckbShowSingVal.CheckedChanged, ckbShowPerPeriod.CheckedChanged, ckbShowCumulative.CheckedChanged
        Me.NeedIdleRefresh = True
    End Sub

#End Region

#Region "Selected TP Events"
    ''' <summary>
    ''' Time periods only affect per-period and cumulative axes, so no refresh is needed when both
    ''' are unchecked.
    ''' </summary>
    Private Sub myViewMgr_AddedSelectedTimePeriod(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod
        If Not Me.ckbShowPerPeriod.Checked AndAlso Not Me.ckbShowCumulative.Checked Then
            Return
        End If

        Me.NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Rather than rebuilding, this queues the axes for the removed period for removal at idle
    ''' time. Matching is by date range alone, so a single-value axis, whose tag holds the system
    ''' range, is also queued when that range equals the removed period.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectedTimePeriod(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.RemovedSelectedTimePeriod
        If Not Me.ckbShowPerPeriod.Checked AndAlso Not Me.ckbShowCumulative.Checked Then
            Return
        End If

        For Each ax As Axis In Me.pccRespFuncs.Axes
            Dim axDat As Tuple(Of ResponseFunction, String, DateRange) = ax.Tag
            If args.Item = axDat.Third Then
                _axes2Remove.Add(ax.Index)
            End If
        Next ax

        If _axes2Remove.Count > 0 Then
            ' Sort followed by Reverse gives descending order. Example: queued indices 1, 4, 2
            ' become 4, 2, 1.
            _axes2Remove.Sort()
            _axes2Remove.Reverse()
        End If
    End Sub
#End Region 'Selected TP events

#Region "Structure type selection changes"

    ''' <summary>
    ''' Structure selection decides which response functions get axes, so the axes are rebuilt at
    ''' idle time.
    ''' </summary>
    Private Sub myViewMgr_AddedSelectedStructure(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_RemovedSelectedStructure(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.RemovedSelectedStructure
        Me.NeedIdleRefresh = True
    End Sub

#End Region 'Structure type selection changes

#Region "Helper Methods"

    ''' <summary>
    ''' Reads one axis value for a configuration: the per-period or cumulative value at the tag's
    ''' date range, or the single value. Any other kind code throws ApplicationError.
    ''' </summary>
    Private Shared Function GetResponseValue(fromSet As ResponseSet, axDat As Tuple(Of ResponseFunction, String, DateRange)) As Double
        Dim rf As ResponseFunction = FindResponseFunc(axDat.First, fromSet)
        Dim valType As String = axDat.Second
        Dim tp As DateRange = axDat.Third

        Dim resp As Response = fromSet.Response(rf)

        If valType = "P" Then
            Return resp.PeriodValues(tp)
        ElseIf valType = "C" Then
            Return resp.CumulativeValues(tp)
        ElseIf valType = "S" Then
            Return resp.SingularValue
        Else
            Throw New Common.Exceptions.ApplicationError("Unknown axis data type """ & valType & """.  Unable to get axis response value.")
        End If
    End Function

    ''' <summary>
    ''' Maps the axis function to the matching instance in the given response set. It checks
    ''' constraints first, then suboption dependencies, comparing with NonGUIDEquals, and returns
    ''' Nothing when neither list matches.
    ''' </summary>
    Private Shared Function FindResponseFunc(sameAs As ResponseFunction, respSet As ResponseSet) As ResponseFunction
        For Each con As Constraint In respSet.Constraints
            If con.NonGUIDEquals(sameAs) Then
                Return con
            End If
        Next con

        For Each dep As SuboptionDependency In respSet.SuboptionDependencies
            If dep.NonGUIDEquals(sameAs) Then
                Return dep
            End If
        Next dep

        Return Nothing
    End Function

#End Region

#Region "Nested type: AxisFilter"

    ''' <summary>
    ''' Visibility filter for one axis range. It reads the configuration's response value through
    ''' the extractor on each test rather than from line vertices, so it can test any configuration
    ''' the extractor serves, drawn here or not.
    ''' </summary>
    Private Class AxisFilter
        Inherits ResultViewManager.BasicSolutionFilter

        Private _respSetExt As IResponseSetExtractor
        Private _axDat As Tuple(Of ResponseFunction, String, DateRange)

        Private _bottom As Double
        Private _top As Double


        ''' <summary>
        ''' The setters raise Updated only on a real change, so writing the same value raises
        ''' nothing.
        ''' </summary>
        Public Property Top As Double
            Get
                Return _top
            End Get
            Set(value As Double)
                If value = _top Then
                    Return
                End If

                _top = value
                RaiseUpdatedEvent()
            End Set
        End Property
        Public Property Bottom As Double
            Get
                Return _bottom
            End Get
            Set(value As Double)
                If value = _bottom Then
                    Return
                End If

                _bottom = value
                RaiseUpdatedEvent()
            End Set
        End Property

        ''' <summary>
        ''' Compared with an axis tag to decide which axis this filter belongs to.
        ''' </summary>
        Public ReadOnly Property AxisData As Tuple(Of ResponseFunction, String, DateRange)
            Get
                Return _axDat
            End Get
        End Property

        ''' <summary>
        ''' Keeps a configuration when its value lies within [Bottom, Top], with both ends
        ''' inclusive. Example: with bottom 2 and top 5, values 2 and 5 pass and 5.01 fails.
        ''' </summary>
        Public Overrides Default ReadOnly Property Filter(config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim respSet As ResponseSet = _respSetExt.ResponseSet(config, _axDat.First)
                Dim respVal As Double = GetResponseValue(respSet, _axDat)

                Return (respVal >= _bottom) AndAlso (respVal <= _top)
            End Get
        End Property

        Public Sub New(name As String,
                       axDat As Tuple(Of ResponseFunction, String, DateRange),
                       bottom As Double,
                       top As Double,
                       respSetExt As IResponseSetExtractor)

            MyBase.New(name, "")

            _axDat = axDat
            _bottom = bottom
            _top = top
            _respSetExt = respSetExt
        End Sub

    End Class

#End Region

#Region "Nested type: SelectionFilter"

    ''' <summary>
    ''' Holds the configurations of the lines selected in this control, and is shared through the
    ''' manager's SelectionFilters.
    ''' </summary>
    Private Class SelectionFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter

        Private _remFilter As Boolean

        ''' <summary>
        ''' When False, an update with no selected lines leaves the filter in the manager.
        ''' ReloadAxes turns it off while it resumes selection events.
        ''' </summary>
        Public Property RemoveFilterOnUpdate As Boolean
            Get
                Return _remFilter
            End Get
            Set(value As Boolean)
                _remFilter = value
            End Set
        End Property
#Region "Filter updating"

        ''' <summary>
        ''' With no selected lines, the filter is removed from the manager if RemoveFilterOnUpdate
        ''' is set, and its contents are left as they are. Otherwise it is cleared and refilled from
        ''' the selected lines, skipping configurations the manager already reports as selected, and
        ''' EndUpdate is told whether anything changed. The name is refreshed in both cases.
        ''' </summary>
        Public Sub UpdateFilterSols(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            If forPCC.SelectedLines.Count = 0 Then
                If _remFilter Then
                    forMgr.SelectionFilters.Remove(Me)
                End If
            Else
                Me.BeginUpdate()

                Dim somethingChanged As Boolean = Me.Clear()

                For Each ln As Line In forPCC.SelectedLines
                    Dim sySa As SOSUpgradeConfiguration = CType(ln.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second

                    If forMgr.IsSelected(sySa) Then
                        Continue For
                    End If

                    somethingChanged = somethingChanged Or Me.Add(sySa)

                Next ln

                Me.EndUpdate(somethingChanged)

                If Not forMgr.SelectionFilters.Contains(Me) Then
                    forMgr.SelectionFilters.Add(Me)
                End If
            End If

            UpdateStringID()
        End Sub

        ''' <summary>
        ''' Sets every line's selection from the manager. Selection events are suspended so this
        ''' does not feed back into UpdateFilterSols.
        ''' </summary>
        Public Sub UpdatePCCSols(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            forPCC.SuspendSelectionEvents()
            Try
                forPCC.ClearSelection()

                For Each ln As Line In forPCC.Lines
                    Dim sySa As SOSUpgradeConfiguration = CType(ln.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second

                    ln.Selected = forMgr.IsSelected(sySa)
                Next ln
            Finally
                forPCC.ResumeSelectionEvents(False)
            End Try
        End Sub


        Private Sub UpdateStringID()
            ' Example: three held configurations give "Selected Lines of Response Function PCC
            ' (3)".
            Me.StringID = $"Selected Lines of Response Function PCC ({Me.Configurations.Count})"
        End Sub

#End Region

        ''' <summary>
        ''' Starts with removal on update enabled, then captures the control's current selection.
        ''' </summary>
        Public Sub New(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            MyBase.New("Selected Lines of Response Function PCC",
                       "Filters out any solution not in the accumulated set of specific solutions.")

            _remFilter = True

            UpdateFilterSols(forPCC, forMgr)
        End Sub

    End Class

#End Region

#Region "Nested type: ColorFilter"


    ''' <summary>
    ''' Colour filter that mirrors the control's colour scheme into the manager and remembers that
    ''' scheme, so it can be reinstalled into the control after a rebuild.
    ''' </summary>
    Private Class ColorFilter
        Inherits ResultViewManager.SpecificSolutionColorFilter

        Private _schemeInfo As New SchemeInfo
#Region "Filter updating"

        ''' <summary>
        ''' Rebuilds the per-solution colour mapping from the control; EndUpdate(False) follows the
        ''' Clear. None removes the filter from the manager. A constant colour is recorded and
        ''' Updated is raised. Colour-axis and gradient schemes record the axis index and map each
        ''' line's configuration to its current colour. Each line must carry a distinct
        ''' configuration, because Dictionary.Add throws on a repeat.
        ''' </summary>
        Public Overloads Sub UpdateFilterSols(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            If forMgr Is Nothing Then
                Return
            End If

            Me.BeginUpdate()

            Me.Clear()

            Me.EndUpdate(False)

            _schemeInfo.Clear()

            _schemeInfo.Scheme = forPCC.ColorScheme

            Select Case forPCC.ColorScheme
                Case ParallelCoordinateControl.ColorSchemes.None
                    forMgr.ColorFilters.Remove(Me)

                Case ParallelCoordinateControl.ColorSchemes.ConstantColor
                    _schemeInfo.Color1 = forPCC.ConstantSchemeColor
                    RaiseUpdatedEvent()

                Case ParallelCoordinateControl.ColorSchemes.ColorAxis,
                     ParallelCoordinateControl.ColorSchemes.Gradient
                    _schemeInfo.Axis = forPCC.ColorAxis.Index

                    Dim slnToClr As New Dictionary(Of SOSUpgradeConfiguration, Color)(forPCC.Lines.Count)

                    For Each ln As Line In forPCC.Lines
                        Dim sySa As SOSUpgradeConfiguration = CType(ln.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
                        slnToClr.Add(sySa, ln.Color)
                    Next ln

                    Me.Add(slnToClr)
            End Select

            ' A gradient also keeps both end colours so that InstallSchemeInfo can restore them.
            If forPCC.ColorScheme = ParallelCoordinateControl.ColorSchemes.Gradient Then
                _schemeInfo.Color1 = forPCC.GradientSchemeColor1
                _schemeInfo.Color2 = forPCC.GradientSchemeColor2
            End If
        End Sub

        ''' <summary>
        ''' Recolours each line from the stored mapping with redraw off.
        ''' </summary>
        Public Overloads Sub UpdatePCCSols(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            Dim prevRedraw As Boolean = forPCC.Redraw(True)

            forPCC.Redraw(True) = False

            Try
                For Each ln As Line In forPCC.Lines
                    Dim sySa As SOSUpgradeConfiguration = CType(ln.Tag, Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second

                    ln.Color = Me.Colors(sySa)
                Next ln
            Finally
                forPCC.Redraw(prevRedraw) = prevRedraw
            End Try
        End Sub

        ''' <summary>
        ''' Under a constant scheme every solution gets the same colour; otherwise the per-solution
        ''' mapping applies.
        ''' </summary>
        Public Overrides Default ReadOnly Property Color(solInfo As ResultViewManager.SolutionInfo) As Color
            Get
                If _schemeInfo.Scheme = ParallelCoordinateControl.ColorSchemes.ConstantColor Then
                    Return _schemeInfo.Color1
                End If
                Return MyBase.Color(solInfo)
            End Get
        End Property

        ''' <summary>
        ''' Pushes the stored scheme back into the control. The AfterColorSchemeApplied handler is
        ''' detached meanwhile, so setting the scheme does not rebuild this filter from the control
        ''' partway through; it is reattached in Finally. The colour axis is set first, and only
        ''' when the stored index still exists: a stored axis 4 with three axes leaves the control's
        ''' colour axis as it is.
        ''' </summary>
        Public Sub InstallSchemeInfo(uc As ucResponseFuncPCC, forPCC As ParallelCoordinateControl)
            If _schemeInfo Is Nothing Then
                Return
            End If

            Dim prevRedraw As Boolean = forPCC.Redraw(True)
            forPCC.Redraw(True) = False

            RemoveHandler forPCC.AfterColorSchemeApplied, AddressOf uc.pccRespFuncs_AfterColorSchemeApplied

            Try
                Select Case _schemeInfo.Scheme
                    Case ParallelCoordinateControl.ColorSchemes.ColorAxis,
                         ParallelCoordinateControl.ColorSchemes.Gradient
                        If _schemeInfo.Axis >= 0 AndAlso _schemeInfo.Axis < forPCC.Axes.Count Then
                            forPCC.ColorAxis = forPCC.Axes(_schemeInfo.Axis)
                        End If
                End Select

                forPCC.ColorScheme = _schemeInfo.Scheme

                Select Case _schemeInfo.Scheme
                    Case ParallelCoordinateControl.ColorSchemes.ConstantColor
                        forPCC.ConstantSchemeColor = _schemeInfo.Color1

                    Case ParallelCoordinateControl.ColorSchemes.Gradient
                        forPCC.GradientSchemeColor1 = _schemeInfo.Color1
                        forPCC.GradientSchemeColor2 = _schemeInfo.Color2

                End Select
            Finally
                AddHandler forPCC.AfterColorSchemeApplied, AddressOf uc.pccRespFuncs_AfterColorSchemeApplied
                forPCC.Redraw(prevRedraw) = prevRedraw
            End Try
        End Sub

#End Region

        Public Sub New(forPCC As ParallelCoordinateControl, forMgr As ResultViewManager)
            MyBase.New("Response Function PCC Color Scheme",
                       "Applies the color mapped to each point in the contained mapping.  For any solution not mapped, the return is an empty color.")

            UpdateFilterSols(forPCC, forMgr)
        End Sub

        ''' <summary>
        ''' Snapshot of the control's scheme: the scheme itself, up to two colours, and the colour
        ''' axis index, which is -1 after Clear.
        ''' </summary>
        Private Class SchemeInfo
            Public Scheme As ParallelCoordinateControl.ColorSchemes
            Public Color1 As System.Drawing.Color
            Public Color2 As System.Drawing.Color
            Public Axis As Int32

            Public Sub Clear()
                Scheme = ParallelCoordinateControl.ColorSchemes.None
                Color1 = System.Drawing.Color.Empty
                Color2 = System.Drawing.Color.Empty
                Axis = -1
            End Sub

        End Class
    End Class

#End Region

#Region "Nested type: SelectionVisibilityFilter"

    ''' <summary>
    ''' Adds only a constructor. The "view only selected" handlers fill and clear its set.
    ''' </summary>
    Private Class SelectionVisibilityFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter

        Public Sub New(name As String)
            MyBase.New(name,
                       "Filters out any solution not in the accumulated set of specific solutions.")
        End Sub

    End Class

#End Region

End Class
