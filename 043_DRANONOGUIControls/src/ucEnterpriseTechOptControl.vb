' A user control that lists technology options from the selected system of systems and its
' selected models in a grid, lets the user check options, and narrows the list with user-built
' text filters. Selection changes and filter-list changes set NeedsOptionListRefresh and
' NeedIdleRefresh. RefreshContents then rebuilds _allOptions through the filters and reapplies
' checkboxes from _checkedOptions, dropping checks on options no longer listed. Checkbox clicks
' keep _checkedOptions in step with the grid. The upgrade-map helpers pick a provider from the
' current solution by the option owner's type.
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports TMO.UnitDateRangeMaps
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Databinding
Imports Common.Events

Partial Public Class ucEnterpriseTechOptControl
    Inherits ucViewManaged

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        InitializeComponent()
    End Sub

#Region "  Get Updating "

    ''' <summary>
    ''' Starts True so the first RefreshContents builds the list. It is set again by selection and
    ''' filter changes and cleared only after a rebuild.
    ''' </summary>
    Protected Property NeedsOptionListRefresh As Boolean = True

    Public Overrides Sub RefreshContents()
        '  Rebuilding the structure recreates the leaf nodes.  We assume
        '  that the other data sources aren't changing in this event
        '  Otherwise, other Refreshes would have to be triggered from here,
        '  which creates more event handling overhead and complicates the code
        If NeedsOptionListRefresh Then
            ' Order matters: ResetOptionChecks reads the rows just bound and prunes
            ' _checkedOptions against the freshly filled _allOptions, so it must follow the
            ' rebuild.
            RebuildStructureGrid()
            ResetOptionChecks()
            NeedsOptionListRefresh = False
        End If
    End Sub

#End Region

#Region "	Designer	"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' In design mode no data binding or comparer registration happens, so the designer never
        ' touches the option lists.
        If DesignMode Then Return
        gridOptions.DataSource = _allOptions
        AddHandler gridOptionFilters.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        ' Registers a comparer for the Owner property, keyed by the shared OWNER_PROP descriptor;
        ' OnDisposed unregisters the same key.
        _allOptions.RegisterComparer(OWNER_PROP, StringIdentifiedComparer(Of IEntity).INSTANCE)
        gridOptionFilters.DataSource = myOptFilters
        ManageAddFilterButton()
        ' Selecting the first item in each combo raises SelectedValueChanged, which re-evaluates
        ' the Add Filter button with non-empty selections.
        comboColumn.SelectedIndex = 0
        comboContainment.SelectedIndex = 0
        comboShowOrHide.SelectedIndex = 0
        NeedIdleRefresh = True
        NeedsOptionListRefresh = True
    End Sub

    Protected Overrides Sub OnDisposed(e As EventArgs)
        MyBase.OnDisposed(e)
        ' Removes the comparer registered in OnLoad under the same descriptor key.
        _allOptions.UnregisterComparer(OWNER_PROP)
        myOptFilters = Nothing
    End Sub

#End Region

#Region "  Collections  "

    ''' <summary>
    ''' The options currently listed, after filtering, as rebuilt by RebuildStructureGrid.
    ''' </summary>
    Protected ReadOnly Property AllOptions As IReadOnlyList(Of TechnologyOption)
        Get
            Return _allOptions
        End Get
    End Property

    ''' <summary>
    ''' The user's checked options; after ResetOptionChecks it holds only options also in
    ''' AllOptions.
    ''' </summary>
    Protected ReadOnly Property CheckedOptions As IReadOnlyList(Of TechnologyOption)
        Get
            Return _checkedOptions
        End Get
    End Property

    Private ReadOnly _allOptions As New UIDObservableKeyedBindingList(Of TechnologyOption)
    Private ReadOnly _checkedOptions As New UIDObservableKeyedBindingList(Of TechnologyOption)

#End Region

#Region "  Upgrades Maps  "

    Protected Function GetUpgradeMapProvider(tecOpt As TechnologyOption) As IUpgradeMapProvider
        Dim owner As IEntity = tecOpt.Owner
        Dim sos As SystemOfSystems = TryCast(owner, SystemOfSystems)
        '  Handle the no current solution case
        Dim solutionConfig As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        ' The solution is checked before the owner type, so with no current solution every option
        ' yields Nothing.
        If solutionConfig Is Nothing Then Return Nothing
        ' A system-of-systems owner uses the solution configuration itself. A Model owner uses
        ' that model's configuration, and any other owner gets Nothing.
        If sos IsNot Nothing Then Return solutionConfig
        Dim ownerModel As Model = TryCast(owner, Model)
        If ownerModel Is Nothing Then Return Nothing
        Return solutionConfig.ModelUpgradeConfig(ownerModel)
    End Function

    Protected Function GetUpgradeMaps(tecOpt As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption)
        Dim provider As IUpgradeMapProvider = GetUpgradeMapProvider(tecOpt)
        ' Yields Nothing when no provider could be resolved for the option's owner.
        Return If(provider Is Nothing, Nothing, provider.GetBaseUpgradeMap(tecOpt))
    End Function

#End Region

#Region "  Filters  "

    ''' <summary>
    ''' Declared WithEvents so myOptFilters_ListChanged can react to filters being added, removed or
    ''' cleared.
    ''' </summary>
    Private WithEvents myOptFilters As New BindingList(Of IOptionFilter)

    Private Function ApplyOptionFilters(tecOpt As TechnologyOption) As Boolean
        ' Filters combine with AND: one rejecting filter hides the option. An empty list shows
        ' every option.
        For Each filter As IOptionFilter In myOptFilters
            If Not filter.ShowOption(tecOpt) Then Return False
        Next
        Return True
    End Function

    Protected Interface IOptionFilter

        Function ShowOption(tecOpt As TechnologyOption) As Boolean

        ReadOnly Property Description As String

    End Interface
    ''' <summary>
    ''' Matches combo texts literally. Any show/hide text other than "Show Only" acts as hide, and
    ''' any containment text other than "Starts With" or "Ends With" acts as contains.
    ''' </summary>
    Protected Class OptionFilter
        Implements IOptionFilter

        Private _showOrHide As String
        Private _startContainOrEnd As String
        Private _column As String
        Private _filterTxt As String

        Function ShowOption(tecOpt As TechnologyOption) As Boolean Implements IOptionFilter.ShowOption
            Dim descriptionTagIsTrue As Boolean = _showOrHide = "Show Only"
            ' The "Option Name" column tests the option's StringID; any other column value tests
            ' the owner's StringID. The string tests are case-sensitive.
            Dim columnToFilterBy As String = If(_column = "Option Name", tecOpt.StringID, tecOpt.Owner.StringID)
            Dim isContained As Boolean = False
            Select Case _startContainOrEnd
                Case "Starts With"
                    isContained = columnToFilterBy.StartsWith(_filterTxt)
                Case "Ends With"
                    isContained = columnToFilterBy.EndsWith(_filterTxt)
                Case Else
                    isContained = columnToFilterBy.Contains(_filterTxt)
            End Select
            ' These four checks amount to returning isContained = descriptionTagIsTrue. For
            ' example, "Show Only" with a match returns True, while hide mode with a match returns
            ' False.
            If isContained AndAlso Not descriptionTagIsTrue Then Return False
            If Not isContained AndAlso descriptionTagIsTrue Then Return False
            If isContained AndAlso descriptionTagIsTrue Then Return True
            If Not isContained AndAlso Not descriptionTagIsTrue Then Return True
        End Function

        ReadOnly Property Description As String Implements IOptionFilter.Description
            Get
                Return ToString()
            End Get
        End Property

        ''' <summary>
        ''' Value equality over all four settings. BindingList.Contains relies on it in
        ''' ManageAddFilterButton to block adding an identical filter twice.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim filter As OptionFilter = TryCast(obj, OptionFilter)
            If filter Is Nothing Then Return False
            Return filter._filterTxt = _filterTxt AndAlso filter._column = _column AndAlso
                filter._showOrHide = _showOrHide AndAlso filter._startContainOrEnd = _startContainOrEnd
        End Function

        Public Overrides Function ToString() As String
            ' Example: "Show Only options for which the Option Name Starts With the text "abc".",
            ' which serves as the filter's Description.
            Return _showOrHide & " options for which the " & _column & " " & _startContainOrEnd & " the text """ & _filterTxt & """."
        End Function

        Sub New(ByVal showOrHide As String, ByVal startContainOrEnd As String, ByVal column As String, ByVal filterText As String)
            _showOrHide = showOrHide
            _startContainOrEnd = startContainOrEnd
            _column = column
            _filterTxt = filterText
        End Sub

    End Class

    '  Rebuilding the structure recreates the leaf nodes.  We cannot determine
    '  selection sets so frequently, so we only do this here
    Private Sub RebuildStructureGrid()
        ' EndUpdate sits in Finally, so grid redrawing resumes even on the early return when the
        ' control is not configured. Clearing first leaves an empty grid in that case.
        gridOptions.BeginUpdate()
        Try
            _allOptions.Clear()
            If Not IsConfigured() Then Return

            Dim sos As SystemOfSystems = myViewMgr.SystemOfSystems
            '  System Of Systems
            If myViewMgr.IsSelected(sos) Then
                ' System-of-systems options are listed only when the view manager reports the
                ' system of systems itself as selected.
                For Each tecOpt As SOSTechnologyOption In sos.SelectedTechnologyOptions
                    If ApplyOptionFilters(tecOpt) Then _allOptions.Add(tecOpt)
                Next
            End If

            '  Models
            For Each selModel As Model In sos.SelectedModels
                ' Only models the view manager reports as selected contribute their local options.
                If myViewMgr.IsSelected(selModel) Then
                    For Each tecOpt As ModelTechnologyOption In selModel.SelectedLocalTechnologyOptions
                        If ApplyOptionFilters(tecOpt) Then _allOptions.Add(tecOpt)
                    Next
                End If
            Next
        Finally
            gridOptions.EndUpdate()
        End Try
    End Sub

    '  Rebuilding is event consuming
    Private Sub ResetOptionChecks()
        ' Detaching the handler keeps SetCellCheck from re-entering gridOptions_CellChecked, which
        ' would edit _checkedOptions and request refreshes while checks are merely being restored.
        RemoveHandler gridOptions.CellChecked, AddressOf gridOptions_CellChecked

        With gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim row As TechnologyOption = GetBoundRowItem(Of TechnologyOption)(gridOptions, i)
                If row Is Nothing Then
                    '  Should not happen here
                    Continue For
                End If
                ' Column 1 holds the checkbox. Its state comes from membership in _checkedOptions,
                ' not from row position.
                gridOptions.SetCellCheck(i, 1, If(_checkedOptions.Contains(row),
                                                  CheckEnum.Checked, CheckEnum.Unchecked))
            Next
        End With

        AddHandler gridOptions.CellChecked, AddressOf gridOptions_CellChecked

        ' Stale entries are collected first and removed afterwards, so _checkedOptions is not
        ' modified while it is being enumerated. An option hidden by a filter loses its check
        ' here.
        Dim badKeys As New List(Of TechnologyOption)(_checkedOptions.Count)
        For Each tecOpt In _checkedOptions
            If Not _allOptions.Contains(tecOpt) Then badKeys.Add(tecOpt)
        Next
        For Each tecOpt In badKeys
            _checkedOptions.Remove(tecOpt)
        Next

        ManageClearChecksButton()
    End Sub

#End Region

#Region "  Handlers  "
    Private Sub gridOptions_AfterSort(sender As Object, e As SortColEventArgs) Handles gridOptions.AfterSort
        ' Sorting moves rows, so checks are reapplied per bound item.
        ResetOptionChecks()
    End Sub

    Private Sub gridOptions_CellChecked(sender As Object, e As RowColEventArgs) Handles gridOptions.CellChecked
        Dim row As TechnologyOption = GetBoundRowItem(Of TechnologyOption)(gridOptions, e.Row)
        If row Is Nothing Then Return

        If gridOptions.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked Then
            ' The Contains guard prevents duplicate entries; any state other than Checked removes
            ' the option.
            If Not _checkedOptions.Contains(row) Then _checkedOptions.Add(row)
        Else
            _checkedOptions.Remove(row)
        End If
        NeedIdleRefresh = True
        ManageClearChecksButton()
    End Sub

    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.AddedSelectedStructure
        ' Structure selection changes the set of listed options, so a full rebuild is requested.
        NeedsOptionListRefresh = True
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.RemovedSelectedStructure
        NeedsOptionListRefresh = True
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        ' A solution change leaves the option list alone and requests only an idle refresh.
        NeedIdleRefresh = True
    End Sub

#End Region

#Region "  Button Manager  "

    Private Sub btnAddFilter_Click(sender As Object, e As EventArgs) Handles btnAddFilter.Click
        Dim filter As OptionFilter = BuildFilter()
        If filter IsNot Nothing Then
            myOptFilters.Add(filter)
        End If
    End Sub

    Private Function BuildFilter() As OptionFilter
        Dim showOrHide As Object = comboShowOrHide.SelectedItem
        ' Returns Nothing when any combo has no selection or the trimmed text is blank, which
        ' keeps the Add Filter button disabled.
        If showOrHide Is Nothing Then Return Nothing
        Dim column As Object = comboColumn.SelectedItem
        If column Is Nothing Then Return Nothing
        Dim containmentType As Object = comboContainment.SelectedItem
        If containmentType Is Nothing Then Return Nothing
        Dim showOrHideAsString As String = showOrHide.ToString()
        Dim columnNameAsString As String = column.ToString()
        Dim containmentTypeAsString As String = containmentType.ToString()
        Dim filterString As String = txtFilterString.Text.Trim()
        If String.IsNullOrEmpty(filterString) Then Return Nothing
        Return New OptionFilter(showOrHideAsString, containmentTypeAsString, columnNameAsString, filterString)
    End Function

    '  Since we show filters already applied too, we can get the same string twice as possible filters
    Private Sub ManageAddFilterButton()
        Dim filter As OptionFilter = BuildFilter()
        ' Disabled when no valid filter can be built or an equal filter, by OptionFilter.Equals,
        ' is already in the list.
        btnAddFilter.Enabled = filter IsNot Nothing AndAlso Not myOptFilters.Contains(filter)
    End Sub

    Private Sub filterCombo_KeyUp(sender As Object, e As KeyEventArgs) Handles comboShowOrHide.KeyUp, comboColumn.KeyUp, comboContainment.KeyUp
        ' Enter in any filter combo adds the filter when the button allows it, mirroring the text
        ' box.
        If e.KeyCode = Keys.Enter Then
            If btnAddFilter.Enabled Then
                btnAddFilter_Click(btnAddFilter, EventArgs.Empty)
            End If
        End If
    End Sub

    Private Sub txtFilterString_KeyUp(sender As Object, e As KeyEventArgs) Handles txtFilterString.KeyUp
        '  If the enter key is pressed and the filter is valid, then add it. Otherwise,
        '  we'll possibly select the entire text.
        If e.KeyCode = Keys.Enter Then
            If btnAddFilter.Enabled Then
                btnAddFilter_Click(btnAddFilter, EventArgs.Empty)
                ' Selecting the text lets the next typing replace the filter string that was just
                ' added.
                txtFilterString.SelectAll()
            End If
        Else
            ' Other keys change the text, so the button state is recomputed on each key release.
            ManageAddFilterButton()
        End If
    End Sub

    Private Sub txtFilterString_Validated(sender As Object, e As EventArgs) Handles txtFilterString.Validated
        ManageAddFilterButton()
    End Sub

    Private Sub myOptFilters_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles myOptFilters.ListChanged
        ' Only additions, deletions and resets, including Clear, change which options pass, so
        ' these alone trigger a rebuild.
        If e.ListChangedType = ListChangedType.ItemAdded OrElse
            e.ListChangedType = ListChangedType.ItemDeleted OrElse
            e.ListChangedType = ListChangedType.Reset Then
            NeedsOptionListRefresh = True
            NeedIdleRefresh = True
            ManageAddFilterButton()
        End If
    End Sub

    Private Sub btnClearChecks_Click(sender As Object, e As EventArgs) Handles btnClearChecks.Click
        ' ResetOptionChecks after clearing unchecks every row, with the grid handler detached.
        _checkedOptions.Clear()
        ResetOptionChecks()
        NeedIdleRefresh = True
    End Sub

    Private Sub ManageClearChecksButton()
        ' Enabled only while at least one option is checked.
        btnClearChecks.Enabled = _checkedOptions Is Nothing OrElse _checkedOptions.Count > 0
    End Sub

    Private Sub filterCombo_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboShowOrHide.SelectedValueChanged, comboColumn.SelectedValueChanged, comboContainment.SelectedValueChanged
        ManageAddFilterButton()
    End Sub

    Private Sub btnClearFilters_Click(sender As Object, e As EventArgs) Handles btnClearFilters.Click
        myOptFilters.Clear()
    End Sub
#End Region

#Region "  Grid Unbound  "

    ''' <summary>
    ''' Shared descriptor for TechnologyOption.Owner, used as the comparer registration key.
    ''' </summary>
    Private Shared ReadOnly OWNER_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(TechnologyOption)).Item("Owner")

    Private Sub gridOptions_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridOptions.GetUnboundValue
        '  Owner is not bound to the grid, so we manually populate it here
        If e.Col = gridOptions.Cols("OwnerCol").Index Then
            Dim tecOpt As TechnologyOption = GetBoundRowItem(Of TechnologyOption)(gridOptions, e.Row)
            e.Value = If(tecOpt Is Nothing, Nothing, tecOpt.Owner?.StringID)
        End If
    End Sub

#End Region


End Class
