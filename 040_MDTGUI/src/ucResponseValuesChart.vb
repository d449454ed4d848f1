' Charts two chosen response values against the items of a parameter study: the specifications of
' the varied technology option, or the realizations of a complex microgrid design option, listed
' in a grid beside the chart. When the view manager changes, the control finds the varied option
' in the first solver run and maps each specification or realization to the site upgrade
' configuration the solver produced for it. It then seeds the two response-value drop-downs from
' one of those configurations, binds the matching grid and loads the chart. Sorting, filtering,
' dragging rows and changing a drop-down only raise a flag, and an Application.Idle handler
' rebuilds the chart from the visible grid rows. Each chart point's x value is its row position,
' and the x-axis labels keep the full item name for tooltips.
Imports Common.Collections
Imports Common.Identified
Imports System.ComponentModel
Imports Common.Databinding
Imports C1.Win.C1FlexGrid
Imports Common.Entities
Imports System.Reflection

Public Class ucResponseValuesChart
    Inherits DRANONO.GUI.Controls.ucViewManaged

#Region " Data "
#Region " Grid Data "

    ''' <summary>
    ''' The varied option chosen by InitVarTechnologyOption. Its runtime type picks the path: a
    ''' MicrogridDesignOptionOption leads to the realization grid and map, and any other type leads
    ''' to the specification grid and map. While it is Nothing, neither map is filled and no grid is
    ''' rebound.
    ''' </summary>
    Private _varTechOption As DRANONO.TechnologyOption

    '-------------------------------------------------------------------
    Private MustInherit Class SpecComparerBase
        Implements Common.Collections.IDirectionAwareComparer(Of Specification)

        Protected _sortDir As SortFlags

        Public Sub New(ByVal sortDir As SortFlags)
            _sortDir = sortDir
        End Sub

        Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection Implements Common.Collections.IDirectionAwareComparer(Of Specification).Direction
            Get
                ' Only an exact SortFlags.Descending value reports Descending. Every other flag
                ' value reports Ascending.
                Return If(_sortDir = SortFlags.Descending, ListSortDirection.Descending, ListSortDirection.Ascending)
            End Get
        End Property

        Protected Function DirTransformed(ByVal val As Integer) As Integer
            ' Example: comparing 5 with 3 gives 1. For a descending sort this becomes -1, so 5 is
            ' placed before 3.
            Return If(_sortDir = SortFlags.Descending, -1, 1) * val
        End Function

        Public MustOverride Function Compare(ByVal x As Specification, ByVal y As Specification) As Integer Implements System.Collections.Generic.IComparer(Of Specification).Compare
    End Class

    '-------------------------------------------------------------------
    Private Class SpecCapacityComparer
        Inherits SpecComparerBase

        Public Sub New(ByVal sortDir As SortFlags)
            MyBase.New(sortDir)
        End Sub

        ''' <summary>
        ''' Both values are read by reflection through GetCapacity. A Nothing specification, or one
        ''' whose type has no Capacity property, counts as 0 and so sorts among the zeros.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As Specification, ByVal y As Specification) As Integer
            Dim spec_x_cap As Double = GetCapacity(x)
            Dim spec_y_cap As Double = GetCapacity(y)
            Return DirTransformed(spec_x_cap.CompareTo(spec_y_cap))
        End Function
    End Class

    '-------------------------------------------------------------------
    Private Class SpecMaxChargeRateComparer
        Inherits SpecComparerBase

        Public Sub New(ByVal sortDir As SortFlags)
            MyBase.New(sortDir)
        End Sub

        ''' <summary>
        ''' Same scheme as the capacity comparer, using the MaxChargeRate property. A missing
        ''' property or a Nothing item counts as 0.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As Specification, ByVal y As Specification) As Integer
            Dim spec_x_maxChargeRate As Double = GetMaxChargeRate(x)
            Dim spec_y_maxChargeRate As Double = GetMaxChargeRate(y)
            Return DirTransformed(spec_x_maxChargeRate.CompareTo(spec_y_maxChargeRate))
        End Function
    End Class
    '-------------------------------------------------------------------
    Private Class SpecMaxDischargeRateComparer
        Inherits SpecComparerBase

        Public Sub New(ByVal sortDir As SortFlags)
            MyBase.New(sortDir)
        End Sub

        ''' <summary>
        ''' Same scheme, using the MaxDischargeRate property. A missing property or a Nothing item
        ''' counts as 0.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As Specification, ByVal y As Specification) As Integer
            Dim spec_x_maxDischargeRate As Double = GetMaxDischargeRate(x)
            Dim spec_y_maxDischargeRate As Double = GetMaxDischargeRate(y)
            Return DirTransformed(spec_x_maxDischargeRate.CompareTo(spec_y_maxDischargeRate))
        End Function
    End Class

    Private Class SpecEnergyCapacityComparer
        Inherits SpecComparerBase

        Public Sub New(ByVal sortDir As SortFlags)
            MyBase.New(sortDir)
        End Sub

        ''' <summary>
        ''' Same scheme, using the EnergyCapacity property. A missing property or a Nothing item
        ''' counts as 0.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As Specification, ByVal y As Specification) As Integer
            Dim spec_x_energyCapacity As Double = GetEnergyCapacity(x)
            Dim spec_y_energyCapacity As Double = GetEnergyCapacity(y)
            Return DirTransformed(spec_x_energyCapacity.CompareTo(spec_y_energyCapacity))
        End Function
    End Class

#End Region

#End Region

#Region " Declares "

#End Region

#Region " Data Access "

    ''' <summary>
    ''' Shared empty list. OnLoad binds it to the grid before any data exists, and RebindGrid
    ''' receives it as the second source argument. Nothing in this class adds to it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As List(Of Specification) = New List(Of Specification)
    ''' <summary>
    ''' Maps each specification to the first site upgrade configuration found using it.
    ''' InitSpecSiteUpgradeConfigMap fills it, LoadConstraintDataSet reads one entry per charted
    ''' item, and GetFirstSiteUpgradeConfig seeds the selectors from it. This class only adds
    ''' entries and never removes them.
    ''' </summary>
    ReadOnly _specSiteUpgradeConfigMap As Common.Databinding.UIDDictionary(Of Specification, SiteUpgradeConfiguration) = New Common.Databinding.UIDDictionary(Of Specification, SiteUpgradeConfiguration)(8)
    ''' <summary>
    ''' Shared empty list for the realization grid, used in the same way as EMPTY_SPEC_SRC.
    ''' </summary>
    Private Shared ReadOnly EMPTY_REALIZATION_SRC As List(Of MicrogridDesignOptionRealization) = New List(Of MicrogridDesignOptionRealization)
    ''' <summary>
    ''' Realization counterpart of the specification map. It is keyed by the realization's StringID
    ''' rather than by the object, so the lookups in LoadConstraintDataSet go through item.StringID.
    ''' </summary>
    ReadOnly _realSiteUpgradeConfigMap As Common.Collections.Dictionary(Of String, SiteUpgradeConfiguration) = New Common.Collections.Dictionary(Of String, SiteUpgradeConfiguration)(8)

#End Region

#Region " Methods "

    ''' <summary>
    ''' Left empty. Chart refreshes go through the NeedChartUpdate flag and the idle handler
    ''' instead.
    ''' </summary>
    Public Overrides Sub RefreshContents()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The base load runs first, and the grids are configured before anything is bound to them.
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSpecs, True, True)
        ' The four value columns stay hidden here. ManageColumnVisibility shows each one later,
        ' only when the varied entity's specification type has that property.
        CType(gridSpecs.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).Visible = False
        CType(gridSpecs.Cols("Capacity"), C1.Win.C1FlexGrid.RowCol).Visible = False
        CType(gridSpecs.Cols("MaxChargeRate"), C1.Win.C1FlexGrid.RowCol).Visible = False
        CType(gridSpecs.Cols("MaxDischargeRate"), C1.Win.C1FlexGrid.RowCol).Visible = False
        CType(gridSpecs.Cols("EnergyCapacity"), C1.Win.C1FlexGrid.RowCol).Visible = False

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridRealizations, True, True)
        CType(gridRealizations.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).Visible = False


        ' Creating the selectors here also marks the control as loaded. OnViewManagerChanged
        ' checks _respValSelectorY1 for Nothing to decide whether to go on.
        _respValSelectorY1 = New ucResponseValueSelector()
        _respValSelectorY2 = New ucResponseValueSelector()

        cddcRespValY1.DropDownForm = _respValSelectorY1
        cddcRespValY2.DropDownForm = _respValSelectorY2

        ' Binding the empty lists now gives both grids their columns and registers
        ' list_SortApplied before real data arrives.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf list_SortApplied)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridRealizations, EMPTY_REALIZATION_SRC, EMPTY_REALIZATION_SRC, AddressOf list_SortApplied)
        ' The idle handler performs the deferred chart rebuild. me_Disposed removes this handler.
        AddHandler Application.Idle, AddressOf application_Idle
        If myViewMgr IsNot Nothing Then OnViewManagerChanged(Nothing) ' a manager given before this control was shown
    End Sub

    ''' <summary>
    ''' The order of calls matters. The varied option must be known before either map is filled. The
    ''' maps must be filled before the drop-downs are seeded, because GetFirstSiteUpgradeConfig
    ''' reads them. The chart comes last, because LoadConstraintDataSet reads the selectors'
    ''' selections and both maps.
    ''' </summary>
    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As DRANONO.ResultViewManager)
        MyBase.OnViewManagerChanged(prevMgr)
        If _respValSelectorY1 Is Nothing Then Return ' not loaded yet (a hidden tab): OnLoad comes back here
        InitVarTechnologyOption()
        InitSpecSiteUpgradeConfigMap()
        InitRealizationSiteUpgradeConfigMap()
        InitializeResponseValueComboBoxes()

        InitializeChartAndGrid()

    End Sub


    ''' <summary>
    ''' Callback handed to RebindGrid for either grid's list. It only raises the flag, so several
    ''' changes in one message burst lead to a single redraw.
    ''' </summary>
    Protected Overridable Sub list_SortApplied(Of T)(ByVal who As ISortable(Of T), ByVal args As EventArgs)
        Me.NeedChartUpdate = True
    End Sub

    Protected Sub InitializeResponseValueComboBoxes()
        ' Any configuration from the maps is enough to seed the selectors, and the specification
        ' map is preferred. When both maps are empty, the drop-downs keep no value and no
        ' ValueChanged handlers are attached.
        Dim vSiteUpgradeConfig As SiteUpgradeConfiguration = GetFirstSiteUpgradeConfig()
        If vSiteUpgradeConfig IsNot Nothing Then

            Me._respValSelectorY1.SiteUpgradeConfig = vSiteUpgradeConfig
            Me._respValSelectorY2.SiteUpgradeConfig = vSiteUpgradeConfig

            ' The drop-down text is set to the first selection's full name. An empty selection
            ' leaves the drop-down untouched.
            If _respValSelectorY1.Selections.Count > 0 Then
                cddcRespValY1.Value = _respValSelectorY1.Selections.First().CompleteName()
            End If

            If _respValSelectorY2.Selections.Count > 0 Then
                cddcRespValY2.Value = _respValSelectorY2.Selections.First().CompleteName()
            End If
            ' Changing either drop-down only raises the flag. The handlers are attached only on
            ' the branch where a configuration exists.
            AddHandler cddcRespValY1.ValueChanged, AddressOf responseVar_SelectedIndexChanged
            AddHandler cddcRespValY2.ValueChanged, AddressOf responseVar_SelectedIndexChanged
        End If
    End Sub

    Private Sub application_Idle(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Application.Idle fires each time the message queue empties. The chart is therefore
        ' rebuilt at most once per idle pass, and only when something flagged a change. The
        ' designer is excluded, and the flag is cleared after the rebuild.
        If Not Me.DesignMode AndAlso Me.NeedChartUpdate Then
            Me.UpdateChartFromGrid()
            Me.NeedChartUpdate = False
        End If
    End Sub
    ''' <summary>
    ''' Drop-down forms for the first and second y series. They stay Nothing until OnLoad creates
    ''' them.
    ''' </summary>
    Private _respValSelectorY1 As ucResponseValueSelector
    Private _respValSelectorY2 As ucResponseValueSelector


#Region " Event Handlers "

#End Region

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Application.Idle is a shared event. Without this RemoveHandler it would keep a reference
        ' to this control and keep calling application_Idle after disposal.
        RemoveHandler Application.Idle, AddressOf application_Idle
        RemoveHandler cddcRespValY1.ValueChanged, AddressOf responseVar_SelectedIndexChanged
        RemoveHandler cddcRespValY2.ValueChanged, AddressOf responseVar_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Shows a hidden value column only if the varied entity's baseline specification type has a
    ''' public, non-indexed property named propName, or named colName when propName is Nothing. A
    ''' column that is already visible returns at once, so a column shown once stays shown. When the
    ''' option is not a ModelEntityOptionBase, or its entity is not an ISpecifiedBase, nothing
    ''' changes. Example: a specification type with Capacity but no MaxChargeRate shows the Capacity
    ''' column and keeps MaxChargeRate hidden.
    ''' </summary>
    Private Sub ManageColumnVisibility(ByVal colName As String, Optional ByVal propName As String = Nothing)

        If gridSpecs.Cols(colName).Visible Then
            Return
        End If

        Dim casted As ModelEntityOptionBase = TryCast(Me._varTechOption, ModelEntityOptionBase)
        If casted Is Nothing Then
            Return
        End If

        Dim casted_specBase As ISpecifiedBase = TryCast(casted.BaseEntity, ISpecifiedBase)
        If casted_specBase Is Nothing Then
            Return
        End If

        Dim specType As System.Type = casted_specBase.BaseBaselineSpecification.GetType()

        ' System.Type.EmptyTypes restricts the lookup to properties without index parameters.
        If specType.GetProperty(If(propName, colName), System.Type.EmptyTypes) Is Nothing Then
            Return
        End If

        gridSpecs.Cols(colName).Visible = True
    End Sub

    Private Sub RebindSpecGrid(ByVal src As UIDObservableKeyedBindingList(Of Specification))
        ' Rebinding passes list_SortApplied again, so sorting the new list also raises the chart
        ' flag.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridSpecs, src, EMPTY_SPEC_SRC, AddressOf list_SortApplied)

        ' The ID column is resized for the new data after the rebind.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        ' Each call checks its column on its own, so the order of these calls does not matter.
        ManageColumnVisibility("Capacity")
        ManageColumnVisibility("MaxChargeRate")
        ManageColumnVisibility("MaxDischargeRate")
        ManageColumnVisibility("EnergyCapacity")

    End Sub

    ''' <summary>
    ''' Realization counterpart of RebindSpecGrid. The realization grid has no extra value columns
    ''' to manage.
    ''' </summary>
    Private Sub RebindRealizationGrid(ByVal src As UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization))
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridRealizations, src, EMPTY_REALIZATION_SRC, AddressOf list_SortApplied)
        gridRealizations.AutoSizeCol(gridRealizations.Cols("StringID").Index)
    End Sub

    Private Sub grid_AfterDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) _
        Handles gridSpecs.AfterDragRow, gridRealizations.AfterDragRow
        ' The chart places items in the grid's row order, so a dragged row changes the x order and
        ' needs a redraw.
        Me.NeedChartUpdate = True
    End Sub

    ''' <summary>
    ''' The four value columns are unbound and filled by GetUnboundValue, so this handler sorts the
    ''' bound list itself with the matching comparer. Setting e.Handled stops the grid's own sort.
    ''' Other columns fall through to the grid's default sort. When the data source is not an
    ''' ISortable of Specification, nothing is done here.
    ''' </summary>
    Private Sub gridSpecs_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridSpecs.BeforeSort

        Dim grid As C1FlexGrid = gridSpecs
        Dim gridData As ISortable(Of Specification) = TryCast(grid.DataSource, ISortable(Of Specification))
        If gridData Is Nothing Then
            Return
        End If

        Dim capacityColInd As Integer = gridSpecs.Cols("Capacity").Index
        Dim maxChargeRateColInd As Integer = gridSpecs.Cols("MaxChargeRate").Index
        Dim maxDischargeRateColInd As Integer = gridSpecs.Cols("MaxDischargeRate").Index
        Dim energyCapInd As Integer = gridSpecs.Cols("EnergyCapacity").Index

        If e.Col = capacityColInd Then
            ' e.Order is passed through as the comparer's SortFlags. Sorting the list triggers
            ' list_SortApplied, which raises the chart flag.
            gridData.Sort(New SpecCapacityComparer(e.Order), SortType.Default)
            e.Handled = True
        ElseIf e.Col = maxChargeRateColInd Then
            gridData.Sort(New SpecMaxChargeRateComparer(e.Order), SortType.Default)
            e.Handled = True
        ElseIf e.Col = maxDischargeRateColInd Then
            gridData.Sort(New SpecMaxDischargeRateComparer(e.Order), SortType.Default)
            e.Handled = True
        ElseIf e.Col = energyCapInd Then
            gridData.Sort(New SpecEnergyCapacityComparer(e.Order), SortType.Default)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The grid asks for each unbound cell. The row is mapped to its bound specification, and the
    ''' value is read by reflection. Columns other than the four value columns are left unset.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue

        Dim grid As C1FlexGrid = gridSpecs

        Dim capacityColInd As Integer = grid.Cols("Capacity").Index
        Dim maxChargeRateColInd As Integer = grid.Cols("MaxChargeRate").Index
        Dim maxDischargeRateColInd As Integer = grid.Cols("MaxDischargeRate").Index
        Dim energyCapColInd As Integer = grid.Cols("EnergyCapacity").Index
        ' When a row has no bound item, s is Nothing and the getters below return 0.
        Dim s As Specification = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Specification)(Me.gridSpecs, e.Row)
        If e.Col = capacityColInd Then
            e.Value = GetCapacity(s)
        ElseIf e.Col = maxChargeRateColInd Then
            e.Value = GetMaxChargeRate(s)
        ElseIf e.Col = maxDischargeRateColInd Then
            e.Value = GetMaxDischargeRate(s)
        ElseIf e.Col = energyCapColInd Then
            e.Value = GetEnergyCapacity(s)
        End If

    End Sub
    ''' <summary>
    ''' Looks up a public, non-indexed property by name on the specification's runtime type, so
    ''' subclasses with different property sets are handled without casts. A Nothing specification
    ''' or a missing property gives 0. DirectCast to Double succeeds only when the property returns
    ''' a Double.
    ''' </summary>
    Private Shared Function GetPropertyValue(ByVal ofSpec As Specification, ByVal propName As String) As Double
        If ofSpec Is Nothing Then
            Return 0
        End If
        Dim prop As PropertyInfo = ofSpec.GetType().GetProperty(propName, System.Type.EmptyTypes)
        If prop Is Nothing Then
            Return 0
        End If

        Return DirectCast(prop.GetValue(ofSpec), Double)
    End Function

    Private Shared Function GetCapacity(ByVal ofSpec As Specification) As Double
        ' Each of these name strings must match both the specification property and the grid
        ' column name used in OnLoad, BeforeSort and GetUnboundValue.
        Return GetPropertyValue(ofSpec, "Capacity")
    End Function

    Private Shared Function GetMaxChargeRate(ByVal ofSpec As Specification) As Double
        Return GetPropertyValue(ofSpec, "MaxChargeRate")
    End Function

    Private Shared Function GetMaxDischargeRate(ByVal ofSpec As Specification) As Double
        Return GetPropertyValue(ofSpec, "MaxDischargeRate")
    End Function

    Private Shared Function GetEnergyCapacity(ByVal ofSpec As Specification) As Double
        Return GetPropertyValue(ofSpec, "EnergyCapacity")
    End Function
    ''' <summary>
    ''' The choice is made in the order the dictionary enumerates its values. The result is used
    ''' only to give the selectors a configuration from which to build their choices.
    ''' </summary>
    Private Function GetFirstSiteUpgradeConfig() As SiteUpgradeConfiguration
        If _specSiteUpgradeConfigMap.Count <> 0 Then
            Return _specSiteUpgradeConfigMap.Values.First()
        ElseIf _realSiteUpgradeConfigMap.Count <> 0 Then
            Return _realSiteUpgradeConfigMap.Values.First()
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Only the first solver run is scanned. The varied option is taken from the microgrid whose
    ''' model holds technology options (the one studied), from the first suboption whose
    ''' usability probability is 1 at its time provider's start date.
    ''' </summary>
    Private Sub InitVarTechnologyOption()

        ' Only the first solver run's data is scanned. It is walked as iteration data lists, then
        ' iteration data, then the configurations inside each item.
        Dim currentIterationDataSet As DRANONO.IterationDataSet = myViewMgr.SolverRunInfos(0).Solver.AllData
        For Each iterationDataList In currentIterationDataSet.AllData
            For Each iterationData As DRANONO.IterationData In iterationDataList
                For Each maxUpgradeConfigList As SiteUpgradeConfiguration In iterationData.Configurations
                    ' The model taken is the first one in the configuration that owns any local
                    ' technology options.
                    Dim maxModel As DRANONO.Model = maxUpgradeConfigList.ModelUpgradeConfigs.Keys.FirstOrDefault(Function(m) m.LocalTechnologyOptions.Count > 0)
                    Dim techOptionColl As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, DRANONO.ModelTechnologyOption) = maxModel.LocalTechnologyOptions
                    For Each techOption As DRANONO.ModelTechnologyOption In techOptionColl
                        For Each baseOption As DRANONO.TechnologySuboption In techOption.Suboptions
                            ' A suboption counts as varied when its usability probability at its
                            ' own time provider's start date is exactly 1.
                            If (baseOption.UsabilityProbability(baseOption.InnerTimeProvider.StartDate) = 1) Then
                                _varTechOption = baseOption.Option
                                ' This Exit For leaves only the suboption loop.
                                Exit For
                            End If
                        Next
                        ' This Exit For leaves only the technology-option loop. The outer loops
                        ' keep going, so each later configuration can set the field again.
                        If _varTechOption IsNot Nothing Then

                            Exit For
                        End If
                    Next
                Next
            Next
        Next

    End Sub

    Private Function GetSpecifications() As UIDObservableKeyedBindingList(Of Specification)
        ' Returns Nothing on the realization path, so InitializeChartAndGrid falls through to
        ' GetRealizations.
        If _varTechOption Is Nothing OrElse TypeOf _varTechOption Is MicrogridDesignOptionOption Then
            Return Nothing
        End If

        ' The Entity property is looked up on the direct base type of the option's runtime type,
        ' not on the runtime type itself. If it is missing, no specification list is produced.
        Dim casted_entityProp As PropertyInfo = _varTechOption.GetType().BaseType.GetProperty("Entity", System.Type.EmptyTypes)
        If casted_entityProp Is Nothing Then
            Return Nothing
        End If

        Dim casted_entity As ISpecifiedBase = TryCast(casted_entityProp.GetValue(_varTechOption), ISpecifiedBase)
        If casted_entity IsNot Nothing Then
            ' The entity's BaseSpecifications are wrapped in a new binding list that the
            ' specification grid binds to and sorts.
            Return New UIDObservableKeyedBindingList(Of Specification)(casted_entity.BaseSpecifications, 0, SortType.Default)
        Else
            Return Nothing
        End If

    End Function

    Private Function GetRealizations() As UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization)

        ' Only a MicrogridDesignOptionOption has realizations to list. Any other option type
        ' returns Nothing.
        Dim mgOption As MicrogridDesignOptionOption = TryCast(_varTechOption, MicrogridDesignOptionOption)
        If mgOption Is Nothing Then
            Return Nothing
        End If

        ' Enumerates the design option's realizations with the argument False and wraps them in a
        ' new binding list for the realization grid.
        Return New UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization)(mgOption.DesignOption.EnumerateFull(False), 0, SortType.Default)


    End Function
    
    Private Sub responseVar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Shared by both drop-downs. A changed response value only raises the flag, and the chart
        ' is rebuilt on the next idle pass.
        Me.NeedChartUpdate = True
    End Sub

    Private Sub InitializeChartAndGrid()
        ' At most one path rebinds. Specifications come only from a non-design option, and
        ' realizations only from a design option. When neither yields a list, both grids and the
        ' chart keep what they showed before.
        Dim vSpecifications As UIDObservableKeyedBindingList(Of Specification) = GetSpecifications()
        If vSpecifications IsNot Nothing Then
            Me.RebindSpecGrid(vSpecifications)
            Me.UpdateSpecChart(vSpecifications)
        End If
        If vSpecifications Is Nothing Then
            Dim vRealization As UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization) = GetRealizations()
            If vRealization IsNot Nothing Then
                Me.RebindRealizationGrid(vRealization)
                Me.UpdateRealizationChart(vRealization)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the chart from the rows the grid currently shows, in their displayed order.
    ''' Filtered-out rows drop off the chart, and sorting or dragging rows reorders the x positions.
    ''' Rows without a bound item, such as the header, are skipped.
    ''' </summary>
    Private Sub UpdateChartFromGrid()
        Dim gridSource = Me.gridSpecs.DataSource

        Dim filteredList As UIDObservableKeyedBindingList(Of Specification) = New UIDObservableKeyedBindingList(Of Specification)
        For Each gridRow As Row In Me.gridSpecs.Rows
            If gridRow.IsVisible AndAlso gridRow.DataSource IsNot Nothing Then
                filteredList.Add(CType(gridRow.DataSource, Specification))
            End If
        Next

        ' When no row qualifies, the chart keeps its previous data.
        If filteredList.Count > 0 Then
            Me.UpdateSpecChart(filteredList)
        End If

        ' Both grids are walked on each rebuild. The grid still bound to its empty placeholder
        ' list yields no rows, so only the grid on the active path redraws the chart.
        gridSource = Me.gridRealizations.DataSource
        Dim filteredRealizationList As UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization) = New UIDObservableKeyedBindingList(Of MicrogridDesignOptionRealization)(8, SortType.Default)
        For Each gridRow As Row In Me.gridRealizations.Rows
            If gridRow.IsVisible AndAlso gridRow.DataSource IsNot Nothing Then
                filteredRealizationList.Add(CType(gridRow.DataSource, MicrogridDesignOptionRealization))
            End If
        Next

        If filteredRealizationList.Count > 0 Then
            Me.UpdateRealizationChart(filteredRealizationList)
        End If

    End Sub
    ''' <summary>
    ''' Fills the realization map on the design-option path only. For each configuration, it takes
    ''' the realization that the realized site's first microgrid realization selected for the design
    ''' option, and keys it by StringID.
    ''' </summary>
    Private Sub InitRealizationSiteUpgradeConfigMap()

        Dim mgOption As MicrogridDesignOptionOption = TryCast(_varTechOption, MicrogridDesignOptionOption)
        If mgOption Is Nothing Then
            Return
        End If

        Dim currentIterationDataSet As DRANONO.IterationDataSet = myViewMgr.SolverRunInfos(0).Solver.AllData
        For Each iterationDataList In currentIterationDataSet.AllData
            For Each iterationData As DRANONO.IterationData In iterationDataList
                For Each maxUpgradeConfigList In iterationData.Configurations
                    Dim maxUpgradeConfig As SiteUpgradeConfiguration = maxUpgradeConfigList
                    Dim maxModelUpgradeConfig As DRANONO.ModelUpgradeConfiguration = maxUpgradeConfig.ModelUpgradeConfigs.Values.FirstOrDefault()
                    Dim realization As MicrogridDesignOptionRealization = maxUpgradeConfig.RealizedSite.MicrogridRealizations(0).DesignOptionSelection(mgOption.DesignOption)
                    ' The first configuration seen wins for each ID. Example: configurations
                    ' choosing realizations A, B, A give A mapped to the first configuration and B
                    ' to the second.
                    If Not _realSiteUpgradeConfigMap.ContainsKey(realization.StringID) Then _realSiteUpgradeConfigMap.Add(realization.StringID, maxUpgradeConfig)
                Next
            Next
        Next


    End Sub

    ''' <summary>
    ''' Fills the specification map on the non-design path. For each configuration, it finds the
    ''' specification the realized microgrid uses for the varied entity, and maps it to that
    ''' configuration.
    ''' </summary>
    Private Sub InitSpecSiteUpgradeConfigMap()

        If _varTechOption Is Nothing OrElse TypeOf _varTechOption Is MicrogridDesignOptionOption Then
            Return
        End If

        Dim currentIterationDataSet As DRANONO.IterationDataSet = myViewMgr.SolverRunInfos(0).Solver.AllData
        For Each iterationDataList In currentIterationDataSet.AllData
            For Each iterationData As DRANONO.IterationData In iterationDataList
                For Each maxUpgradeConfigList In iterationData.Configurations
                    Dim maxUpgradeConfig As SiteUpgradeConfiguration = maxUpgradeConfigList
                    Dim maxModelUpgradeConfig As DRANONO.ModelUpgradeConfiguration = maxUpgradeConfig.ModelUpgradeConfigs.Values.FirstOrDefault()

                    ' The entity is read by reflection from the option's base type, the same way
                    ' GetSpecifications reads it.
                    Dim varTechOptionEntity As Object = _varTechOption.GetType().BaseType.GetProperty("Entity").GetValue(_varTechOption)
                    ' The entity must be an IMicrogridEntity. Its microgrid selects the microgrid
                    ' realization inside this configuration's realized site.
                    Dim newRealization As MicrogridRealization = maxUpgradeConfig.RealizedSite(DirectCast(varTechOptionEntity, IMicrogridEntity).Microgrid)
                    Dim spec As Specification = Nothing

                    ' Tanks, lines, switches and transformers are looked up on the microgrid
                    ' realization. When the realization does not contain the entity, the driver's
                    ' matching Null specification is used. A configuration without the entity
                    ' therefore still gets an entry under that specification.
                    If TypeOf (varTechOptionEntity) Is DieselTank Then
                        spec = Driver.INSTANCE.NullDieselTankSpec
                        Dim casted As DieselTank = CType(varTechOptionEntity, DieselTank)
                        If newRealization.DieselTanks.Contains(casted) Then
                            spec = newRealization.GetDieselTankSpecification(casted)
                        End If
                    ElseIf TypeOf (varTechOptionEntity) Is PropaneTank Then
                        spec = Driver.INSTANCE.NullPropaneTankSpec
                        Dim casted As PropaneTank = CType(varTechOptionEntity, PropaneTank)
                        If newRealization.PropaneTanks.Contains(casted) Then
                            spec = newRealization.GetPropaneTankSpecification(casted)
                        End If
                    ElseIf TypeOf (varTechOptionEntity) Is Line Then
                        spec = Driver.INSTANCE.NullLineSpec
                        Dim casted As Line = CType(varTechOptionEntity, Line)
                        If newRealization.Lines.Contains(casted) Then
                            spec = newRealization.GetLineSpecification(casted)
                        End If
                    ElseIf TypeOf (varTechOptionEntity) Is Switch Then
                        spec = Driver.INSTANCE.NullSwitchSpec
                        Dim casted As Switch = CType(varTechOptionEntity, Switch)
                        If newRealization.Switches.Contains(casted) Then
                            spec = newRealization.GetSwitchSpecification(casted)
                        End If
                    ElseIf TypeOf (varTechOptionEntity) Is Transformer Then
                        spec = Driver.INSTANCE.NullTransformerSpec
                        Dim casted As Transformer = CType(varTechOptionEntity, Transformer)
                        If newRealization.Transformers.Contains(casted) Then
                            spec = newRealization.GetTransformerSpecification(casted)
                        End If
                    End If
                    ' spec is still Nothing only when the entity matched none of the
                    ' microgrid-level types above. The first configuration seen wins for each
                    ' specification.
                    If spec IsNot Nothing Then
                        If Not _specSiteUpgradeConfigMap.ContainsKey(spec) Then _specSiteUpgradeConfigMap.Add(spec, maxUpgradeConfig)
                    Else
                        ' Bus-level entities are looked up on the realization of the bus they sit
                        ' on. The same rule applies: contained means the realization's
                        ' specification, otherwise the driver's Null specification.
                        Dim generator As IBusEntity = TryCast(varTechOptionEntity, IBusEntity)
                        If generator IsNot Nothing Then
                            Dim busReal As BusRealization = newRealization.BusRealization(generator.Bus)
                            If TypeOf (varTechOptionEntity) Is NaturalGasGenerator Then
                                spec = Driver.INSTANCE.NullNaturalGasGeneratorSpec
                                Dim casted As NaturalGasGenerator = CType(varTechOptionEntity, NaturalGasGenerator)
                                If busReal.NaturalGasGenerators.Contains(casted) Then
                                    spec = busReal.GetNaturalGasGeneratorSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is WindGenerator Then
                                spec = Driver.INSTANCE.NullWindGeneratorSpec
                                Dim casted As WindGenerator = CType(varTechOptionEntity, WindGenerator)
                                If busReal.WindGenerators.Contains(casted) Then
                                    spec = busReal.GetWindGeneratorSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is SolarGenerator Then
                                spec = Driver.INSTANCE.NullSolarGeneratorSpec
                                Dim casted As SolarGenerator = CType(varTechOptionEntity, SolarGenerator)
                                If busReal.SolarGenerators.Contains(casted) Then
                                    spec = busReal.GetSolarGeneratorSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is UninterruptiblePowerSupply Then
                                spec = Driver.INSTANCE.NullUPSSpec
                                Dim casted As UninterruptiblePowerSupply = CType(varTechOptionEntity, UninterruptiblePowerSupply)
                                If busReal.UninterruptiblePowerSupplies.Contains(casted) Then
                                    spec = busReal.GetUPSSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is Inverter Then
                                spec = Driver.INSTANCE.NullInverterSpec
                                Dim casted As Inverter = CType(varTechOptionEntity, Inverter)
                                If busReal.Inverters.Contains(casted) Then
                                    spec = busReal.GetInverterSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is DieselGenerator Then
                                spec = Driver.INSTANCE.NullDieselGeneratorSpec
                                Dim casted As DieselGenerator = CType(varTechOptionEntity, DieselGenerator)
                                If busReal.DieselGenerators.Contains(casted) Then
                                    spec = busReal.GetDieselGeneratorSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is PropaneGenerator Then
                                spec = Driver.INSTANCE.NullPropaneGeneratorSpec
                                Dim casted As PropaneGenerator = CType(varTechOptionEntity, PropaneGenerator)
                                If busReal.PropaneGenerators.Contains(casted) Then
                                    spec = busReal.GetPropaneGeneratorSpecification(casted)
                                End If
                            ElseIf TypeOf (varTechOptionEntity) Is Battery Then
                                spec = Driver.INSTANCE.NullBatterySpec
                                Dim casted As Battery = CType(varTechOptionEntity, Battery)
                                If busReal.Batteries.Contains(casted) Then
                                    spec = busReal.GetBatterySpecification(casted)
                                End If
                            End If
                            ' Entity types outside both lists leave spec as Nothing and add no
                            ' entry.
                            If spec IsNot Nothing Then
                                If Not _specSiteUpgradeConfigMap.ContainsKey(spec) Then _specSiteUpgradeConfigMap.Add(spec, maxUpgradeConfig)
                            End If
                        End If
                    End If
                Next
            Next
        Next


    End Sub

    ''' <summary>
    ''' Builds one x entry per item, in list order. Items without a configuration or a value get
    ''' Double.NaN so both y lists match the labels. The axis names and units come from the last
    ''' item with a configuration.
    ''' </summary>
    Private Sub LoadConstraintDataSet(Of ItemT As IStringIdentified)(ByVal xAxisLabels As IReadOnlyList(Of ItemT))
        ' The two y lists are kept the same length as the x labels. LoadFullDataSet indexes all
        ' three lists by position.
        Dim yValues As IList(Of Double) = New List(Of Double)
        Dim y2Values As IList(Of Double) = New List(Of Double)
        Dim yAxisName As String = String.Empty
        Dim y2AxisName As String = String.Empty
        Dim yUnitDisp As String = Nothing
        Dim y2UnitDisp As String = Nothing
        Dim itemCount As Integer = 0

        For Each item As ItemT In xAxisLabels
            Dim upgradeConfig As SiteUpgradeConfiguration = Nothing
            ' Specifications are looked up by object and realizations by StringID, matching how
            ' each map was keyed.
            If TypeOf (item) Is Specification Then
                upgradeConfig = _specSiteUpgradeConfigMap.Item(TryCast(item, Specification))
            ElseIf TypeOf (item) Is MicrogridDesignOptionRealization Then
                upgradeConfig = _realSiteUpgradeConfigMap.Item(item.StringID)
            End If
            If upgradeConfig IsNot Nothing Then

                ' Only the first selection of each selector is charted.
                Dim yRV As ucResponseValueSelector.ResponseValue = _respValSelectorY1.Selections.First()
                Dim y2RV As ucResponseValueSelector.ResponseValue = _respValSelectorY2.Selections.First()
                yAxisName = yRV.CompleteName()
                y2AxisName = y2RV.CompleteName()
                ' AddYValue can append nothing, for example for an index-based kind whose
                ' selection is not an IndexResponseValue. The padding below covers that case as
                ' well as a missing configuration.
                Me.AddYValue(yRV, upgradeConfig, yValues)
                Me.AddYValue(y2RV, upgradeConfig, y2Values)
                yUnitDisp = yRV.Units
                y2UnitDisp = y2RV.Units
            End If
            ' Example with three items where the second has no configuration: after item 1,
            ' yValues is [v1]. Item 2 pads to [v1, NaN], and item 3 gives [v1, NaN, v3].
            itemCount += 1
            While yValues.Count < itemCount
                yValues.Add(Double.NaN)
            End While
            While y2Values.Count < itemCount
                y2Values.Add(Double.NaN)
            End While
        Next

        ' The header is set first, then the labels (the items' StringIDs in list order) and both
        ' series are loaded in one batch.
        Me.SetChartTitle()
        Call Me.LoadFullDataSet(New List(Of String)(From o In xAxisLabels Select o.StringID), yAxisName, y2AxisName, yValues, y2Values)


        ' Leading whitespace is removed before the units are compared.
        yUnitDisp = yUnitDisp?.TrimStart()
        y2UnitDisp = y2UnitDisp?.TrimStart()
        ' Dollar units get the general numeric format. Units starting with "%" get the percentage
        ' format, which matches the division by 100 in AddYValue. Any other unit leaves the axis
        ' format as it was set before.
        If (yUnitDisp IsNot Nothing) AndAlso (yUnitDisp.Equals(Driver.Units.Dollar.PluralName)) Then
            Me.chrtRespVals.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
        ElseIf (yUnitDisp IsNot Nothing) AndAlso (yUnitDisp.StartsWith("%")) Then
            Me.chrtRespVals.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericPercentage
        End If

        If (y2UnitDisp IsNot Nothing) AndAlso (y2UnitDisp.Equals(Driver.Units.Dollar.PluralName)) Then
            Me.chrtRespVals.ChartArea.AxisY2.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
        ElseIf (y2UnitDisp IsNot Nothing) AndAlso (y2UnitDisp.StartsWith("%")) Then
            Me.chrtRespVals.ChartArea.AxisY2.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericPercentage
        End If

    End Sub

    ''' <summary>
    ''' Builds the chart header from the varied entity. A model entity option uses its entity's
    ''' type-and-ID text, and a design option uses its StringID.
    ''' </summary>
    Private Sub SetChartTitle()
        Dim varTechOptionEntityName As String = String.Empty
        Dim modelEntityOption As ModelEntityOptionBase = TryCast(Me._varTechOption, ModelEntityOptionBase)
        If modelEntityOption IsNot Nothing Then
            If (modelEntityOption IsNot Nothing) AndAlso (modelEntityOption.BaseEntity IsNot Nothing) Then
                varTechOptionEntityName = modelEntityOption.BaseEntity.GetTypeAndIDString()
            End If
        ElseIf TypeOf (_varTechOption) Is MicrogridDesignOptionOption Then
            varTechOptionEntityName = "complex design option " & _varTechOption.StringID
        End If
        ' Example: an entity text of X gives "Parameter Study for X". Empty text gives just
        ' "Parameter Study".
        Dim yAxisTitle As String = "Parameter Study" & If(String.IsNullOrEmpty(varTechOptionEntityName), String.Empty, " for " + varTechOptionEntityName)
        chrtRespVals.Header.Text = yAxisTitle
    End Sub

    ''' <summary>
    ''' Appends at most one value to yValues for the given response value and configuration. The
    ''' index-based kinds append nothing when the selection is not an IndexResponseValue or the
    ''' statistics are Nothing, and LoadConstraintDataSet pads those gaps with NaN.
    ''' </summary>
    Private Sub AddYValue(ByVal rv As ucResponseValueSelector.ResponseValue,
                    ByVal siteUpgradeConfig As SiteUpgradeConfiguration, ByVal yValues As IList(Of Double))

        Dim rl As SiteRealization = siteUpgradeConfig.RealizedSite
        ' The varied option must be a ModelTechnologyOption whose Model is a Microgrid, otherwise
        ' these DirectCasts throw. The result picks this microgrid's realization within the
        ' configuration's realized site.
        Dim ml As MicrogridRealization = rl(DirectCast(DirectCast(_varTechOption, DRANONO.ModelTechnologyOption).Model, Microgrid))
        Dim ps As PowerUtilityStatistics = rl.PowerUtilityStatistics

        Select Case rv.Type
            Case ucResponseValueSelector.ResponseValueEnum.CONSTRAINT

                Dim upgradeConfigs As IReadOnlyDictionary(Of DRANONO.Model, DRANONO.ModelUpgradeConfiguration) = siteUpgradeConfig.ModelUpgradeConfigs
                ' A configuration without model upgrade configurations cannot supply a constraint
                ' response, so an exception is thrown.
                If upgradeConfigs.Count = 0 Then
                    Throw New ApplicationException()
                End If

                Dim casted As ucResponseValueSelector.IndexResponseValue = TryCast(rv, ucResponseValueSelector.IndexResponseValue)
                If casted IsNot Nothing Then
                    ' The selection's Index picks the constraint within the varied model's upgrade
                    ' configuration. The charted value is that constraint's singular response
                    ' value.
                    Dim upgradeConfig As DRANONO.ModelUpgradeConfiguration = upgradeConfigs(DirectCast(_varTechOption, DRANONO.ModelTechnologyOption).Model)
                    Dim respConstraint As DRANONO.Constraint = upgradeConfig.Constraints(casted.Index)
                    Dim val As Double = upgradeConfig.Response(respConstraint).SingularValue
                    ' Percent values are scaled to fractions so that the percentage axis format
                    ' shows them correctly. Example: a response of 95 with units "%" becomes 0.95,
                    ' shown as 95%.
                    If respConstraint.Units.StartsWith("%") Then
                        val /= 100
                    End If
                    yValues.Add(val)
                End If

            Case ucResponseValueSelector.ResponseValueEnum.FIXED_COST
                yValues.Add(Convert.ToDouble(ml.Microgrid.FixedCost))

            Case ucResponseValueSelector.ResponseValueEnum.VARIABLE_COST
                ' Variable cost is total minus fixed. Example: a total of 1500 and a fixed cost of
                ' 1000 give 500.
                yValues.Add(Convert.ToDouble(ml.TotalCost - ml.Microgrid.FixedCost))

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_COST
                yValues.Add(Convert.ToDouble(ml.TotalCost))

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_DIESEL_GENERATION
                yValues.Add(ml.FixedDieselGeneration)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_PROPANE_GENERATION
                yValues.Add(ml.FixedPropaneGeneration)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_NATURAL_GAS_GENERATION
                yValues.Add(ml.FixedNaturalGasGeneration)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_SOLAR_GENERATION
                yValues.Add(ml.FixedSolarGeneration)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_WIND_GENERATION
                yValues.Add(ml.FixedWindGeneration)


            Case ucResponseValueSelector.ResponseValueEnum.DIESEL_FUEL_USE_MIN
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.DieselUse.Min)

            Case ucResponseValueSelector.ResponseValueEnum.DIESEL_FUEL_USE_MAX
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.DieselUse.Max)

            Case ucResponseValueSelector.ResponseValueEnum.DIESEL_FUEL_USE_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.DieselUse.Mean)

            ' The rate is the total load served divided by the number of outage-duration samples,
            ' then divided by the mean diesel use. Example: load 1200 over 4 samples gives 300,
            ' and a mean use of 150 gives 2.0. A mean use of 0 or less charts 0.
            Case ucResponseValueSelector.ResponseValueEnum.DIESEL_FUEL_USE_RATE
                Dim stats As GridStatistics = ml.GridStatistics
                Dim count As UInt64 = ps.OutageDuration.Count
                Dim loadPerYear As Double = stats.TotalLoadServed / count
                Dim rateOfUse As Double = If((stats.DieselUse.Mean > 0.0), (loadPerYear / stats.DieselUse.Mean), 0.0)
                yValues.Add(rateOfUse)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_DIESEL_EFFICIENCY
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallDieselEfficiency)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_DIESEL_UTILIZATION
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallDieselUtilization)

            Case ucResponseValueSelector.ResponseValueEnum.PROPANE_FUEL_USE_MIN
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.PropaneUse.Min)

            Case ucResponseValueSelector.ResponseValueEnum.PROPANE_FUEL_USE_MAX
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.PropaneUse.Max)

            Case ucResponseValueSelector.ResponseValueEnum.PROPANE_FUEL_USE_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.PropaneUse.Mean)

            ' Same rate formula as diesel, using propane use.
            Case ucResponseValueSelector.ResponseValueEnum.PROPANE_FUEL_USE_RATE
                Dim stats As GridStatistics = ml.GridStatistics
                Dim count As UInt64 = ps.OutageDuration.Count
                Dim loadPerYear As Double = stats.TotalLoadServed / count
                Dim rateOfUse As Double = If((stats.PropaneUse.Mean > 0.0), (loadPerYear / stats.PropaneUse.Mean), 0.0)
                yValues.Add(rateOfUse)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_PROPANE_EFFICIENCY
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallPropaneEfficiency)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_PROPANE_UTILIZATION
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallPropaneUtilization)

            Case ucResponseValueSelector.ResponseValueEnum.NATURAL_GAS_USE_MIN
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.NaturalGasUse.Min)

            Case ucResponseValueSelector.ResponseValueEnum.NATURAL_GAS_USE_MAX
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.NaturalGasUse.Max)

            Case ucResponseValueSelector.ResponseValueEnum.NATURAL_GAS_USE_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.NaturalGasUse.Mean)

            ' Same rate formula as diesel, using natural gas use.
            Case ucResponseValueSelector.ResponseValueEnum.NATURAL_GAS_USE_RATE
                Dim stats As GridStatistics = ml.GridStatistics
                Dim count As UInt64 = ps.OutageDuration.Count
                Dim loadPerYear As Double = stats.TotalLoadServed / count
                Dim rateOfUse As Double = If((stats.NaturalGasUse.Mean > 0.0), (loadPerYear / stats.NaturalGasUse.Mean), 0.0)
                yValues.Add(rateOfUse)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_NATURAL_GAS_EFFICIENCY
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallNaturalGasEfficiency)

            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_NATURAL_GAS_UTILIZATION
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.OverallNaturalGasUtilization)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_WEIGHT
                yValues.Add(ml.TotalWeight)

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_VOLUME
                yValues.Add(ml.TotalVolume)


            Case ucResponseValueSelector.ResponseValueEnum.LOAD_AGGREGATED_MIN
                ' The load tuple is read as First for the minimum, Second for the average and
                ' Third for the maximum, across these three cases.
                Dim statPair As Common.Tuples.Tuple(Of Double, Double, Double) = ml.FixedLoadValues
                yValues.Add(statPair.First)

            Case ucResponseValueSelector.ResponseValueEnum.LOAD_AGGREGATED_MAX
                Dim statPair As Common.Tuples.Tuple(Of Double, Double, Double) = ml.FixedLoadValues
                yValues.Add(statPair.Third)

            Case ucResponseValueSelector.ResponseValueEnum.LOAD_AGGREGATED_AVERAGE
                Dim statPair As Common.Tuples.Tuple(Of Double, Double, Double) = ml.FixedLoadValues
                yValues.Add(statPair.Second)

            ' The selection's Index picks which entry of the availability and load-served
            ' statistics is charted.
            Case ucResponseValueSelector.ResponseValueEnum.OVERALL_ENERGY_AVAILABILITY
                Dim casted As ucResponseValueSelector.IndexResponseValue = TryCast(rv, ucResponseValueSelector.IndexResponseValue)
                If casted IsNot Nothing Then
                    Dim stats As ILoadedStatistics = ml.GridStatistics
                    If stats IsNot Nothing Then
                        yValues.Add(stats.TotalEnergyAvailability(casted.Index))
                    End If
                End If

            Case ucResponseValueSelector.ResponseValueEnum.TOTAL_LOAD_SERVED
                Dim casted As ucResponseValueSelector.IndexResponseValue = TryCast(rv, ucResponseValueSelector.IndexResponseValue)
                If casted IsNot Nothing Then
                    Dim stats As ILoadedStatistics = ml.GridStatistics
                    If stats IsNot Nothing Then
                        yValues.Add(stats.TotalLoadServed(casted.Index).Sum)
                    End If
                End If

            Case ucResponseValueSelector.ResponseValueEnum.LOAD_NOT_SERVED
                Dim casted As ucResponseValueSelector.IndexResponseValue = TryCast(rv, ucResponseValueSelector.IndexResponseValue)
                If casted IsNot Nothing Then
                    Dim stats As ILoadedStatistics = ml.GridStatistics
                    If stats IsNot Nothing Then
                        yValues.Add(stats.TotalLoadNotServed(casted.Index).Sum)
                    End If
                End If

            Case ucResponseValueSelector.ResponseValueEnum.SPINNING_RESERVE_MIN
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.SpinningReserve.Min)

            Case ucResponseValueSelector.ResponseValueEnum.SPINNING_RESERVE_MAX
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.SpinningReserve.Max)

            Case ucResponseValueSelector.ResponseValueEnum.SPINNING_RESERVE_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.SpinningReserve.Mean)

            Case ucResponseValueSelector.ResponseValueEnum.SOLAR_APPLIED_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.SolarGenerated.Mean)

            Case ucResponseValueSelector.ResponseValueEnum.WIND_APPLIED_AVERAGE
                Dim stats As GridStatistics = ml.GridStatistics
                yValues.Add(stats.WindGenerated.Mean)

            ' Kinds not listed above chart 0.
            Case Else
                yValues.Add(0.0)

        End Select

    End Sub

    Private Sub LoadFullDataSet(ByVal xLabels As IList(Of String), ByVal yAxisName As String, ByVal y2AxisName As String, _
    ByVal yValues As IList(Of Double), ByVal y2Values As IList(Of Double))

        ' BeginUpdate and EndUpdate bracket all changes, so the chart redraws once.
        Me.chrtRespVals.BeginUpdate()

        ' Series 0 of group 0 is drawn against the Y axis, and series 0 of group 1 against Y2. The
        ' ShowTooltip handler relies on the same group numbering.
        Dim y_cds As C1.Win.C1Chart.ChartDataSeries = Me.chrtRespVals.ChartGroups.Group0.ChartData.SeriesList(0)
        Dim y2_cds As C1.Win.C1Chart.ChartDataSeries = Me.chrtRespVals.ChartGroups.Group1.ChartData.SeriesList(0)


        Dim y_xData As C1.Win.C1Chart.ChartDataArray = y_cds.X
        Dim y_yData As C1.Win.C1Chart.ChartDataArray = y_cds.Y
        Dim y2_xData As C1.Win.C1Chart.ChartDataArray = y2_cds.X
        Dim y2_yData As C1.Win.C1Chart.ChartDataArray = y2_cds.Y
        Dim xAxis As C1.Win.C1Chart.Axis = Me.chrtRespVals.ChartArea.AxisX
        Dim yAxis As C1.Win.C1Chart.Axis = Me.chrtRespVals.ChartArea.AxisY
        Dim y2Axis As C1.Win.C1Chart.Axis = Me.chrtRespVals.ChartArea.AxisY2

        y_xData.Clear()
        y_yData.Clear()
        y2_xData.Clear()
        y2_yData.Clear()
        xAxis.ValueLabels.Clear()
        ' Each point array is sized to the label count before the indexed writes. Both y lists
        ' must hold at least that many entries, which the NaN padding ensures.
        y_cds.PointData.Length = xLabels.Count
        y2_cds.PointData.Length = xLabels.Count
        y_cds.Label = yAxisName
        yAxis.Text = yAxisName
        y2_cds.Label = y2AxisName
        y2Axis.Text = y2AxisName
        Dim tField As Integer = 0
        For Each item As String In xLabels
            ' Each label's NumericValue equals its position, so it sits under the points whose x
            ' is that position. ShowTooltip finds labels by this value. Labels are cut to 125
            ' pixels in the axis font. Example: labels A and B get x values 0 and 1.
            xAxis.ValueLabels.Add(New TrimmedLabel(item, xAxis.Font, 125) With {.NumericValue = tField})

            y_xData(tField) = tField
            y2_xData(tField) = tField
            y_yData(tField) = yValues(tField)
            y2_yData(tField) = y2Values(tField)
            tField = tField + 1
        Next

        Me.chrtRespVals.EndUpdate()
    End Sub

    Private Sub UpdateSpecChart(ByVal specs As IList(Of Specification))
        ' Sets the x-axis title for this path, loads the data, then raises the specification grid
        ' above the realization grid in z-order.
        Me.chrtRespVals.ChartArea.AxisX.Text = "Specifications"

        Call Me.LoadConstraintDataSet(specs)
        Me.gridSpecs.BringToFront()
    End Sub

    Private Sub UpdateRealizationChart(ByVal realizations As IList(Of MicrogridDesignOptionRealization))
        ' Realization counterpart of UpdateSpecChart.
        Me.chrtRespVals.ChartArea.AxisX.Text = "Realizations"

        Call Me.LoadConstraintDataSet(realizations)
        Me.gridRealizations.BringToFront()
    End Sub

    ''' <summary>
    ''' Filtering changes which rows are visible, and so which items UpdateChartFromGrid charts.
    ''' </summary>
    Private Sub gridSpecs_AfterFilter(ByVal s As Object, ByVal e As EventArgs) Handles gridSpecs.AfterFilter
        Me.NeedChartUpdate = True
    End Sub

    Private Sub gridRealizations_AfterFilter(ByVal s As Object, ByVal e As EventArgs) Handles gridRealizations.AfterFilter
        Me.NeedChartUpdate = True
    End Sub

    ''' <summary>
    ''' The realization grid has no custom sort handler, so the redraw is triggered from the grid's
    ''' own AfterSort.
    ''' </summary>
    Private Sub gridRealizations_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRealizations.AfterSort
        Me.NeedChartUpdate = True
    End Sub

    Private Sub gridRealizations_MouseEnterCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRealizations.MouseEnterCell
        ' Tooltips are shown only over the StringID column. Row 0 is the header row.
        If Me.gridRealizations.Cols("StringID").Index <> e.Col OrElse e.Row = 0 Then
            Return
        End If
        Dim realization As MicrogridDesignOptionRealization = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of MicrogridDesignOptionRealization)(gridRealizations, e.Row)
        ' The tooltip holds the text that the realization writes about itself.
        Me.toolTip.SetToolTip(gridRealizations, realization.WriteText(0, 100, Nothing, False, True).ToString())
    End Sub

    Private Sub gridRealizations_MouseLeaveCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRealizations.MouseLeaveCell
        Me.toolTip.Hide(Me)
    End Sub

    ''' <summary>
    ''' Moves focus into the selector as soon as its drop-down opens.
    ''' </summary>
    Private Sub cddcRespValY1_DropDownOpened(sender As Object, e As EventArgs) Handles cddcRespValY1.DropDownOpened
        _respValSelectorY1.GrabFocus()
    End Sub

    Private Sub cddcRespValY2_DropDownOpened(sender As Object, e As EventArgs) Handles cddcRespValY2.DropDownOpened
        _respValSelectorY2.GrabFocus()
    End Sub

    Private Sub cddcRespValY1_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcRespValY1.DropDownClosed
        ' On close, the drop-down shows the first selection's full name. Setting Value raises
        ' ValueChanged, and through it the chart flag, once the handlers are attached. An empty
        ' selection leaves the old value.
        Dim rvSelections As IReadOnlyCollection(Of ucResponseValueSelector.ResponseValue) = _respValSelectorY1.Selections
        If rvSelections.Count() > 0 Then
            cddcRespValY1.Value = rvSelections.FirstOrDefault()?.CompleteName()
        End If
        rvSelections = Nothing
    End Sub

    Private Sub cddcRespValY2_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcRespValY2.DropDownClosed
        ' Same as the Y1 close handler, for the second selector.
        Dim rvSelections As IReadOnlyCollection(Of ucResponseValueSelector.ResponseValue) = _respValSelectorY2.Selections
        If rvSelections.Count() > 0 Then
            cddcRespValY2.Value = rvSelections.FirstOrDefault()?.CompleteName()
        End If
        rvSelections = Nothing
    End Sub


#End Region

#Region " Constructors "
    Public Sub New()
        ' The flag is cleared before the designer builds the controls.
        Me.NeedChartUpdate = False
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Custom Constructor
    ''' </summary>
    Public Sub New(ByVal viewMgr As DRANONO.ResultViewManager)
        ' The view manager is handed to the base. OnLoad later calls OnViewManagerChanged when a
        ' manager is already present.
        MyBase.New(viewMgr)

        Me.NeedChartUpdate = False

        ' This call is required by the designer.
        InitializeComponent()

    End Sub


#End Region

#Region " Helper Objects "

#Region " Trimmed Label "

    ''' <summary>
    ''' X-axis label cut to a pixel width, with an ellipsis. It keeps the untrimmed text in
    ''' FullLabel for the chart tooltips.
    ''' </summary>
    Private Class TrimmedLabel
        Inherits C1.Win.C1Chart.ValueLabel
        Private _FullLabel As String
        Public ReadOnly Property FullLabel() As String
            Get
                Return Me._FullLabel
            End Get
        End Property

        ''' <summary>
        ''' Makes a proportional first guess, then trims one character at a time until the text
        ''' fits. Example: a 40-character label measuring 250 pixels against a limit of 125 is cut
        ''' to 20 characters, then shortened while it is still wider than 125. The ellipsis is added
        ''' after measuring, so its width is not counted against the limit.
        ''' </summary>
        Private Function TrimLabel(ByVal lab As String, ByVal forFont As System.Drawing.Font, ByVal toSizePix As Integer, _
                                   Optional ByVal addEllipsis As Boolean = True) As String
            Dim curSizePix As Integer = Me.MeasureText(lab, forFont)
            If curSizePix <= toSizePix Then
                Return lab
            End If
            Dim lab2Meas As String = lab
            Dim pctCutOff As Double = 1.0 - toSizePix / curSizePix
            lab2Meas = lab2Meas.Substring(0, CInt((1.0 - pctCutOff) * lab2Meas.Length))
            ' The length check stops the loop at an empty string.
            While (Me.MeasureText(lab2Meas, forFont) > toSizePix) AndAlso (lab2Meas.Length > 0)
                lab2Meas = lab2Meas.Substring(0, lab2Meas.Length - 1)
            End While

            If addEllipsis Then
                lab2Meas += "..."
            End If
            Return lab2Meas
        End Function

        Private Function MeasureText(ByVal txt As String, ByVal txtFont As System.Drawing.Font) As Integer
            ' TextRenderer measures with GDI, and only the width is used.
            Return TextRenderer.MeasureText(txt, txtFont).Width
        End Function

        Public Sub New(ByVal fullTxt As String, ByVal forFont As System.Drawing.Font, ByVal maxWidth As Integer)
            Me._FullLabel = fullTxt
            ' The axis shows the trimmed text, while FullLabel keeps the original.
            Me.Text = Me.TrimLabel(fullTxt, forFont, maxWidth)
        End Sub

    End Class

#End Region


#End Region

#Region " Methods "


    ''' <summary>
    ''' Backing field for NeedChartUpdate. Events set it, and application_Idle reads and clears it
    ''' on the UI thread.
    ''' </summary>
    Private _NeedChartUpdate As Boolean

    Private Property NeedChartUpdate() As Boolean
        Get
            Return Me._NeedChartUpdate
        End Get
        Set(ByVal value As Boolean)


            Me._NeedChartUpdate = value

        End Set
    End Property

    ''' <summary>
    ''' Picks the selector by chart group: 0 for the Y series and 1 for Y2. It then finds the x-axis
    ''' label whose NumericValue equals the point's index. The tooltip is that label's full text
    ''' followed by the selected value's units. No tooltip is set when there is no selection or no
    ''' matching label.
    ''' </summary>
    Private Sub chrtRespVals_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) _
        Handles chrtRespVals.ShowTooltip
        Dim selectedResponseValue As ucResponseValueSelector.ResponseValue = Nothing
        If e.GroupIndex = 0 Then
            selectedResponseValue = Me._respValSelectorY1.Selections().FirstOrDefault()
        ElseIf e.GroupIndex = 1 Then
            selectedResponseValue = Me._respValSelectorY2.Selections().FirstOrDefault()
        End If
        Dim chtGrp As C1.Win.C1Chart.ChartGroup = Me.chrtRespVals.ChartGroups(e.GroupIndex)
        If selectedResponseValue Is Nothing Then
            Return
        End If

        Dim units As String = selectedResponseValue.Units
        Dim vlColl As C1.Win.C1Chart.ValueLabelsCollection = Me.chrtRespVals.ChartArea.AxisX.ValueLabels
        Dim vl As C1.Win.C1Chart.ValueLabel = Nothing
        For Each valLab As C1.Win.C1Chart.ValueLabel In vlColl
            If valLab.NumericValue = e.PointIndex Then
                vl = valLab
                Exit For
            End If
        Next
        If vl Is Nothing Then
            Return
        End If

        Dim trimmedLab As TrimmedLabel = TryCast(vl, TrimmedLabel)
        units.TrimStart()
        ' The full label is used for trimmed labels, and the plain label text otherwise.
        Dim fullText As String = If(trimmedLab Is Nothing, vl.Text, trimmedLab.FullLabel) + units
        e.TooltipText = fullText
    End Sub

    Private Sub chrtRespVals_MouseMove(sender As Object, e As MouseEventArgs) Handles chrtRespVals.MouseMove
        ' The tooltip is cleared on every move and set again only while the pointer is over an
        ' x-axis label. Labels that are not TrimmedLabel yield Nothing. When several label
        ' rectangles contain the point, the last one wins.
        toolTip.SetToolTip(chrtRespVals, String.Empty)
        Dim vlColl As C1.Win.C1Chart.ValueLabelsCollection = Me.chrtRespVals.ChartArea.AxisX.ValueLabels
        For Each valLab As C1.Win.C1Chart.ValueLabel In vlColl
            If valLab.Rectangle.Contains(e.Location) Then
                Me.toolTip.SetToolTip(Me.chrtRespVals, TryCast(valLab, TrimmedLabel)?.FullLabel)
            End If
        Next
    End Sub


#End Region


End Class
