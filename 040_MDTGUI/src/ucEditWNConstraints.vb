' Edits the metrics (constraints) attached to a water network and to that network's site. The
' WaterNetwork setter moves the per-constraint event subscriptions from the old network and site
' to the new ones. It then refills two typed display lists (demand and cost) and a combined
' summary list, each bound to a grid. Two more grids list prototype metrics that the shared
' constructor registers once; double-clicking one, or using the context menu, creates a constraint
' and adds it to the water network. The network's AddedConstraint event then updates the lists,
' the undo stack and the error flag, while row deletions in the metric grids are redirected to the
' network's own collection.
Imports System.ComponentModel

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Imports C1Common.FlexGrid

Imports DRANONO
Imports DRANONO.GUI.Controls

''' <summary>
''' A <see cref="UserControl"/> that provides a GUI for viewing and editing
''' a collection of <see cref="WaterNetwork.Prototype">water network metrics</see> within a <see cref="ModelWorkspace"/>
''' </summary>
Partial Public Class ucEditWNConstraints
    Inherits MDTUserControl

    Private Shared ReadOnly EMPTY_COST_CON_SRC As New UIDObservableKeyedBindingList(Of MDTModelCostConstraint)
    Private Shared ReadOnly EMPTY_DEMAND_CON_SRC As New UIDObservableKeyedBindingList(Of WaterNetworkDemandConstraint)
    ''' <summary>
    ''' Tooltip text keyed by grid column name, shared by every grid through conGrid_MouseMove; the
    ''' shared constructor fills it once.
    ''' </summary>
    Private Shared ReadOnly CON_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Prototype lists shown in the available-metric grids; they stay Nothing until RegisterMGCon
    ''' creates them on first registration, so the cost list ends up with two prototypes and the
    ''' demand list with one.
    ''' </summary>
    Private Shared ReadOnly COST_CON_TYPES As BindingList(Of WaterNetworkConstraint.Prototype)
    Private Shared ReadOnly DEMAND_CON_TYPES As BindingList(Of WaterNetworkConstraint.Prototype)

    ''' <summary>
    ''' Registration order sets the row order in the available grids; each call passes the display
    ''' units and whether a larger (Maximize) or smaller (Minimize) value is better.
    ''' </summary>
    Shared Sub New()
        Dim conRowDesc As New Dictionary(Of String, String)
        conRowDesc.Add("IsSelected", "Whether or not this metric is selected for inclusion in the model.")
        conRowDesc.Add("Units", "The units that describe the value of this metric.")
        conRowDesc.Add("ImprovementType", "The direction of improvement for the metric.")
        conRowDesc.Add("SingleValueLimit", "The worst acceptable value for this metric.")
        conRowDesc.Add("SingleValueObjective", "The goal value of this metric.")
        conRowDesc.Add("SingleValueRelativeImportance", "The importance of this metrics satisfaction relative to all other metrics.")
        conRowDesc.Add("SingleValueLimitStiffness", "The rigidity that should be applied to the limit.")
        conRowDesc.Add("LoadTierCol", WaterNetworkDemandConstraint.LoadTierDescription)
        CON_PROP_DESC = conRowDesc
        ' Generic entity column descriptions are added to the same dictionary after the
        ' metric-specific ones.
        UtilFuncs.AddEntityColumnDescriptions(CON_PROP_DESC, "metric")

        RegisterMGCon(Of MDT.PRM.WaterAvailabilityConstraint)(DEMAND_CON_TYPES, "%", DRANONO.ImprovementType.Maximize)
        RegisterMGCon(Of MDTWaterNetworkCostConstraint)(COST_CON_TYPES, Driver.Units.Dollar.ToUnitString(), DRANONO.ImprovementType.Minimize)
        RegisterMGCon(Of MDT.PRM.WaterNetworkOperationalCostConstraint)(COST_CON_TYPES, "Dollars/Year", DRANONO.ImprovementType.Minimize)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " BINDING PROPERTIES AND FIELDS "

    Public Overridable Property WaterNetwork As WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(ByVal value As WaterNetwork)
            ' Assigning the same instance does nothing. Otherwise handlers come off the old
            ' network's and site's constraints before the fields change, because the Remove
            ' methods read the current fields; the new site is always taken from the new network.
            If value IsNot myWaterNet Then
                RemoveWaterNetworkHandlers()
                RemoveSiteHandlers()
                myWaterNet = value
                ' Setting Nothing clears both references. ReloadMetricLists then empties the
                ' display lists and the summary.
                mySite = myWaterNet?.Site
                AddWaterNetworkHandlers()
                AddSiteHandlers()
                ReloadMetricLists()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive constraint add, remove and cancel
    ''' events for whichever network is current.
    ''' </summary>
    Private WithEvents myWaterNet As WaterNetwork


    Private WithEvents mySite As Site

    ''' <summary>
    ''' Display lists bound to the cost and load grids; they hold the model's own constraint
    ''' objects, so edits in those grids change the model directly.
    ''' </summary>
    Private WithEvents myDemandMetrics As New ObservableBindingListWithUndo(Of WaterNetworkDemandConstraint)
    Private WithEvents myCostMetrics As New ObservableBindingListWithUndo(Of WaterNetworkCostConstraint)

    ''' <summary>
    ''' Water network constraints followed by site constraints; gridSummary_MouseDoubleClick depends
    ''' on this order to map a row back to its constraint.
    ''' </summary>
    Private ReadOnly _summaryList As New BindingList(Of DRANONO.Constraint)
    ''' <summary>
    ''' One drop-down form reused for every LoadTierCol edit; it is given the allowed tiers and the
    ''' current tier each time it opens.
    ''' </summary>
    Private ReadOnly _tierSelector As New ucLoadTierSelector

    Private ReadOnly _availPans As New List(Of C1.Win.C1SplitContainer.C1SplitterPanel)(10)
    ''' <summary>
    ''' Keeps the FlexGridNoteEditorTie objects created by InitializeGrid referenced for the
    ''' control's lifetime.
    ''' </summary>
    Private ReadOnly _notesEditors As New List(Of FlexGridNoteEditorTie)(10)

#End Region

#Region "  OVERRIDES  "

    ''' <summary>
    '''  Overriden to account for any sub-<see cref="IEntity"/> error logs.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Base indicators come first, then row-level problems are merged into the same log, so the
        ' caller gets one combined log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Overriden to clear out any sub-<see cref="IEntity"/> errors.
    ''' </summary>
    Public Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Row errors and the tab icon are both reset; ImageIndex -1 shows no icon.
        ClearRowErrors(gridCostMetrics, True, False)
        ctpCostMetrics.ImageIndex = -1
        ClearRowErrors(gridLoadMetrics, True, False)
        ctpLoadMetrics.ImageIndex = -1
    End Sub

    Public Overridable Function NavigateTo(pData As Object) As Boolean
        ' Only a Pair whose second element is an ObjectNavigation carrying a
        ' WaterNetworkConstraint is handled; the string part is ignored, and any other input
        ' returns False.
        If TypeOf pData Is Pair(Of String, UtilFuncs.BasicNavigation) Then
            Dim pairDat As Pair(Of String, UtilFuncs.BasicNavigation) = DirectCast(pData, Pair(Of String, UtilFuncs.BasicNavigation))

            Dim objDat As UtilFuncs.ObjectNavigation = TryCast(pairDat.Second, UtilFuncs.ObjectNavigation)

            If objDat Is Nothing Then Return False

            Dim newWn As WaterNetworkConstraint = TryCast(objDat.Object, WaterNetworkConstraint)
            If newWn IsNot Nothing Then
                Return TryNavigateToWNConstraint(newWn, objDat)
            End If
        End If

        Return False
    End Function


#End Region

#Region "  PRIVATE METHODS  "

    Private Function TryNavigateToWNConstraint(ByVal con As WaterNetworkConstraint,
                                    ByVal objDat As UtilFuncs.ObjectNavigation) As Boolean
        ' The cost grid is searched before the load grid; the first grid holding the same instance
        ' has its tab selected and wins.
        If TryNavigateInto(gridCostMetrics, con, ctpCostMetrics, objDat.Actions) Then
            Return True
        ElseIf TryNavigateInto(gridLoadMetrics, con, ctpLoadMetrics, objDat.Actions) Then
            Return True
        End If

        Return False
    End Function
#End Region

    Public Overridable Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Results from the two tab grids are merged into errLog; the summary grid's rows are
        ' marked, but its log is not merged.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        UpdateRowErrorIndicators(ctpCostMetrics, gridCostMetrics, errLog)
        UpdateRowErrorIndicators(ctpLoadMetrics, gridLoadMetrics, errLog)
        UpdateRowErrors(Of DRANONO.Constraint)(gridSummary, AddressOf TestConstraint, True, False)
        Return errLog
    End Function

    Private Shared Function UpdateRowErrorIndicators(ctp As C1.Win.C1Command.C1DockingTabPage, grid As C1.Win.C1FlexGrid.C1FlexGrid, errLog As Log) As Log
        ' Each bound row is tested with TestConstraint. An empty log clears the tab icon;
        ' otherwise the most serious category, as an integer, selects the icon from the error
        ' image list installed in OnLoad.
        Dim myLog As Log = UpdateRowErrors(Of DRANONO.Constraint)(grid, AddressOf TestConstraint, True, False)
        ctp.ImageIndex = If(myLog.IsEmpty, -1, CInt(myLog.MostSeriousEntryCategory))
        errLog.Merge(myLog)
        Return myLog
    End Function


    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        ' conGrid_MouseMove shows tooltips through this field, so the new tooltip takes effect on
        ' the next mouse move.
        toolTip = newTip
    End Sub

#Region " AFFILIATED OBJECT HANDLERS "


#End Region '/ AFFILIATED OBJECT HANDLERS

#Region " OVERRIDES "

    ''' <summary>
    ''' Institutes an orderly load sequence:  everything is initialized here.  Do not wire to Load event.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Skipped in the designer, where no model exists. The data maps make enum columns show
        ' names instead of numeric values.
        If Not Me.DesignMode Then
            Dim stiffnessMap As Dictionary(Of DRANONO.ResponseFunction.StiffnessLevel, String) = GetEnumDataMap(Of DRANONO.ResponseFunction.StiffnessLevel)("Name")
            gridCostMetrics.Cols("SingleValueLimitStiffness").DataMap = stiffnessMap
            gridLoadMetrics.Cols("SingleValueLimitStiffness").DataMap = stiffnessMap
            gridSummary.Cols("SingleValueLimitStiffness").DataMap = stiffnessMap

            Dim improvementMap As Dictionary(Of DRANONO.ImprovementType, String) = GetEnumDataMap(Of DRANONO.ImprovementType)("Name")
            gridCostMetrics.Cols("ImprovementType").DataMap = improvementMap
            gridLoadMetrics.Cols("ImprovementType").DataMap = improvementMap
            gridSummary.Cols("ImprovementType").DataMap = improvementMap

            ' Both metric grids get the default setup plus a notes editor on their Notes column;
            ' only the load grid also gets the tier drop-down editor.
            InitializeGrid(gridCostMetrics)

            InitializeGrid(gridLoadMetrics)
            cddcLoadTier.DropDownForm = _tierSelector
            gridLoadMetrics.Cols("LoadTierCol").Editor = cddcLoadTier

            ' Lists are filled before they are bound, so the grids first bind to already populated
            ' lists.
            ReloadMetricLists()

            gridCostMetrics.DataSource = myCostMetrics
            gridLoadMetrics.DataSource = myDemandMetrics
            gridSummary.DataSource = _summaryList
            C1Common.UtilFuncs.InstallErrorIcons(ilErrors)

            ' The available grids bind directly to the shared prototype lists, so every instance
            ' of this control shows the same prototypes.
            gridAvailLoadMetrics.DataSource = DEMAND_CON_TYPES
            gridAvailCostMetrics.DataSource = COST_CON_TYPES

            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailLoadMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailCostMetrics, True, False)

            _availPans.Add(cspAvailCostMetrics)
            _availPans.Add(cspAvailDemandMetrics)
        End If
    End Sub

    Protected Overridable Sub AddWaterNetworkHandlers()
        If myWaterNet IsNot Nothing Then
            ' Subscribes to each constraint already in the network; constraints added later are
            ' subscribed in myWaterNet_AddedConstraint.
            For Each con As ModelConstraint In myWaterNet.Constraints
                AddConstraintHandlers(con)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Must run while myWaterNet still points at the old network, as the setter ensures, or the old
    ''' constraints stay subscribed to this control.
    ''' </summary>
    Protected Overridable Sub RemoveWaterNetworkHandlers()
        If myWaterNet IsNot Nothing Then
            For Each con As ModelConstraint In myWaterNet.Constraints
                RemoveConstraintHandlers(con)
            Next
        End If
    End Sub

    Protected Overridable Sub AddSiteHandlers()
        If mySite IsNot Nothing Then
            For Each con As SOSConstraint In mySite.Constraints
                AddConstraintHandlers(con)
            Next
        End If
    End Sub

    Protected Overridable Sub RemoveSiteHandlers()
        If mySite IsNot Nothing Then
            For Each con As SOSConstraint In mySite.Constraints
                RemoveConstraintHandlers(con)
            Next
        End If
    End Sub

    Protected Overridable Sub AddConstraintHandlers(ByVal c As DRANONO.Constraint)
        ' Listens for affiliated value changes and for changes to the three named properties;
        ' RemoveConstraintHandlers uses the same names so that every subscription is undone.
        AddAllAffiliatedValueEvents(Of ucEditWNConstraints, DRANONO.Constraint)(c, Me)
        AddAllValueChangeEvents(Of ucEditWNConstraints, DRANONO.Constraint)(c, Me, "ImprovementType", "IsSelected", "SingleValueResponseData")
    End Sub

    Protected Overridable Sub RemoveConstraintHandlers(ByVal c As DRANONO.Constraint)
        RemoveAllAffiliatedValueEvents(Of ucEditWNConstraints, DRANONO.Constraint)(c, Me)
        RemoveAllValueChangeEvents(Of ucEditWNConstraints, DRANONO.Constraint)(c, Me, "ImprovementType", "IsSelected", "SingleValueResponseData")
    End Sub

    Protected Overrides Sub OnUndoStackChanged()
        ' Ends any in-progress cell edit in the two metric grids, so an open editor does not keep
        ' showing a value that the undo stack has just changed.
        gridCostMetrics.FinishEditing()
        gridLoadMetrics.FinishEditing()
    End Sub

#End Region

    Private Shared Function TestConstraint(c As DRANONO.Constraint) As Log
        ' VerifyUsability is called with Nothing; the returned log drives the row and tab error
        ' indicators.
        Return c.VerifyUsability(Nothing)
    End Function

    Private Sub InitializeGrid(grid As C1.Win.C1FlexGrid.C1FlexGrid)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(grid, True, True)
        ' The tie is stored in _notesEditors so it stays referenced while the grid lives.
        _notesEditors.Add(New FlexGridNoteEditorTie(grid, "Notes"))
    End Sub

    Private Function TryNavigateInto(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal toFind As DRANONO.Constraint, _
                                    ByVal tab As C1.Win.C1Command.C1DockingTabPage, ByVal actions As Integer) As Boolean
        With grid.Rows
            ' Compares each data row's bound item by reference. The navigation index excludes
            ' header rows: with one fixed row, a match at grid row 3 navigates to data row 2.
            For i As Integer = .Fixed To .Count - 1
                If GetBoundRowItem(Of DRANONO.Constraint)(grid, i) Is toFind Then
                    cdtMain.SelectedTab = tab
                    Return UtilFuncs.NavigateToFlexGrid(grid, New UtilFuncs.C1FlexGridRowColNavigation(i - .Fixed, Nothing, actions))
                End If
            Next
        End With

        Return False
    End Function

    Private Sub OnRemovingConstraint(con As WaterNetworkConstraint, args As ReasonedCancelEventArgs)
        ' Runs when a row is deleted from a metric grid. If the network owns the constraint, the
        ' list removal is cancelled with an informational reason and the constraint is removed
        ' from the network instead. The network's RemovedConstraint event then drops it from the
        ' display list and records the undo pack. Constraints not keyed in the network are not
        ' redirected.
        With myWaterNet.Constraints
            If .ContainsKey(con.GUID) Then
                args.CancelWithReason("Removal handled by the microgrid.", LogCategories.Information)
                .Remove(con)
            End If
        End With
    End Sub

    Private Sub myDemandMetrics_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of WaterNetworkDemandConstraint)) _
                                Handles myDemandMetrics.RemovingItem
        OnRemovingConstraint(args.Item, args)
    End Sub
    Private Sub myCostMetrics_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of WaterNetworkCostConstraint)) _
                                Handles myCostMetrics.RemovingItem
        OnRemovingConstraint(args.Item, args)
    End Sub


    ''' <summary>
    ''' With a network, both lists are refilled from the network's constraints and then the site's,
    ''' and the summary is rebuilt; this branch assumes the network has a Site. Without a network,
    ''' every list is emptied.
    ''' </summary>
    Private Sub ReloadMetricLists()
        If myWaterNet IsNot Nothing Then
            ' BeginUpdate suspends redrawing while the lists refill; EndUpdate sits in Finally so
            ' redrawing resumes even if filling throws.
            gridCostMetrics.BeginUpdate()
            gridLoadMetrics.BeginUpdate()
            Try
                ' RemovingItem handlers are detached around Clear, so any RemovingItem raised
                ' while clearing cannot reach OnRemovingConstraint, which would remove the
                ' constraints from the water network itself.
                RemoveAllMetricCollectionHandlers()
                myCostMetrics.Clear()
                myDemandMetrics.Clear()
                AddAllMetricCollectionHandlers()
                For Each con As ModelConstraint In myWaterNet.Constraints
                    AddConstraintToMetricList(con)
                Next
                For Each con As SOSConstraint In mySite.Constraints
                    AddConstraintToMetricList(con)
                Next
            Finally
                gridCostMetrics.EndUpdate()
                gridLoadMetrics.EndUpdate()
            End Try

            RebuildSummaryList()
        Else
            RemoveAllMetricCollectionHandlers()
            myCostMetrics.Clear()
            myDemandMetrics.Clear()
            AddAllMetricCollectionHandlers()
            _summaryList.Clear()
        End If
    End Sub

    Private Sub AddAllMetricCollectionHandlers()
        AddHandler myCostMetrics.RemovingItem, AddressOf myCostMetrics_RemovingItem
        AddHandler myDemandMetrics.RemovingItem, AddressOf myDemandMetrics_RemovingItem
    End Sub

    Private Sub RemoveAllMetricCollectionHandlers()
        RemoveHandler myCostMetrics.RemovingItem, AddressOf myCostMetrics_RemovingItem
        RemoveHandler myDemandMetrics.RemovingItem, AddressOf myDemandMetrics_RemovingItem
    End Sub

    ''' <summary>
    ''' Adds con only when it is a ConT; the Boolean result lets callers try one list after another.
    ''' </summary>
    Private Shared Function TryAddConstraint(Of ConT As DRANONO.Constraint)(con As DRANONO.Constraint, col As ICollection(Of ConT)) As Boolean
        Dim specCon As ConT = TryCast(con, ConT)

        If specCon IsNot Nothing Then
            col.Add(specCon)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub AddConstraintToMetricList(con As DRANONO.Constraint)
        ' The demand type is tried first, so a constraint of both kinds goes only into the demand
        ' list; one of neither kind goes into no list but still appears in the summary.
        If Not TryAddConstraint(Of WaterNetworkDemandConstraint)(con, myDemandMetrics) Then
            TryAddConstraint(Of WaterNetworkCostConstraint)(con, myCostMetrics)
        End If
    End Sub

    Private Shared Function TryRemoveConstraint(Of ConT As DRANONO.Constraint)(con As DRANONO.Constraint, col As ICollection(Of ConT)) As Boolean
        Dim specCon As ConT = TryCast(con, ConT)

        If specCon IsNot Nothing Then
            col.Remove(specCon)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub RemoveConstraintFromMetricList(con As DRANONO.Constraint)
        ' Uses the same type order as AddConstraintToMetricList, so a constraint is removed from
        ' the list it was added to.
        If Not TryRemoveConstraint(Of WaterNetworkDemandConstraint)(con, myDemandMetrics) Then
            TryRemoveConstraint(Of WaterNetworkCostConstraint)(con, myCostMetrics)
        End If
    End Sub

    Private Sub cddcLoadTier_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcLoadTier.BeforeDropDownOpen
        ' Limits the selector to the load tiers the network uses and preselects the tier of the
        ' current row's constraint.
        _tierSelector.AllowedTiers = myWaterNet.UsedLoadTiers

        Dim r As Integer = gridLoadMetrics.Row
        Dim con As WaterNetworkDemandConstraint = GetBoundRowItem(Of WaterNetworkDemandConstraint)(gridLoadMetrics, r)
        _tierSelector.SelectedLoadTier = con.LoadTier
    End Sub

    Private Sub cddcLoadTier_DropDownOpened(sender As Object, e As EventArgs) Handles cddcLoadTier.DropDownOpened
        ' Moves focus into the selector once it is visible, so keyboard input reaches it.
        _tierSelector.GrabFocus()
    End Sub

    Private Sub cddcLoadTiers_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcLoadTier.DropDownClosed
        Dim tierCol As Integer = gridLoadMetrics.Cols("LoadTierCol").Index
        Dim r As Integer = gridLoadMetrics.Row
        Dim c As Integer = gridLoadMetrics.Col


        ' Acts only when the drop-down closes on LoadTierCol. The chosen tier is written straight
        ' to the constraint. The cell text then comes from calling the GetUnboundValue handler
        ' directly and becomes the editor value, so the cell shows the new tier's StringID.
        If c = tierCol Then
            Dim con As WaterNetworkDemandConstraint = GetBoundRowItem(Of WaterNetworkDemandConstraint)(gridLoadMetrics, r)

            If con IsNot Nothing AndAlso c = tierCol Then
                con.LoadTier = _tierSelector.SelectedLoadTier
                Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
                gridLoadMetrics_GetUnboundValue(gridLoadMetrics, args)
                cddcLoadTier.Value = args.Value
            End If
        End If
    End Sub

    Private Sub gridLoadMetrics_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLoadMetrics.GetUnboundValue
        ' LoadTierCol is unbound: its text is the row constraint's tier StringID, or an empty
        ' string when there is no tier. Other columns, and rows without a demand constraint, keep
        ' the grid's own value.
        Dim tierCol As Integer = gridLoadMetrics.Cols("LoadTierCol").Index
        Dim con As WaterNetworkDemandConstraint = GetBoundRowItem(Of WaterNetworkDemandConstraint)(gridLoadMetrics, e.Row)

        If con IsNot Nothing AndAlso e.Col = tierCol Then
            Dim tier As LoadTier = con.LoadTier
            e.Value = If(tier Is Nothing, String.Empty, tier.StringID)
        End If
    End Sub


    Private Sub ResetCellFormats(conGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Both value columns must exist. Each row bound to a ResponseFunction gets a new style of
        ' its own, so each metric shows its limit and objective in its own format.
        If conGrid.Cols.Contains("SingleValueLimit") AndAlso conGrid.Cols.Contains("SingleValueObjective") Then
            Dim svlCol As Integer = conGrid.Cols("SingleValueLimit").Index
            Dim svoCol As Integer = conGrid.Cols("SingleValueObjective").Index

            For i As Integer = conGrid.Rows.Fixed To conGrid.Rows.Count
                Dim rf As DRANONO.ResponseFunction = GetBoundRowItem(Of DRANONO.ResponseFunction)(conGrid, i)

                If rf IsNot Nothing Then
                    Dim conFormat As String = rf.PreferredFormat
                    ' In .NET numeric formatting \% is a literal percent sign, while % multiplies
                    ' by 100: a preferred format of 0.0\% becomes 0.0%, so a stored 0.5 shows as
                    ' 50.0% rather than 0.5%.
                    conFormat = conFormat.Replace("\%", "%")

                    Dim valueCellStyle As C1.Win.C1FlexGrid.CellStyle = conGrid.Styles.Add("")
                    valueCellStyle.Format = conFormat
                    conGrid.SetCellStyle(i, svlCol, valueCellStyle)
                    conGrid.SetCellStyle(i, svoCol, valueCellStyle)
                End If
            Next
        End If
    End Sub

    Private Sub conGrid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridCostMetrics.MouseMove, _
                                                                                    gridLoadMetrics.MouseMove, _
                                                                                    gridAvailCostMetrics.MouseMove, _
                                                                                    gridAvailLoadMetrics.MouseMove, _
                                                                                     gridSummary.MouseMove

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If grid IsNot Nothing Then
            ' One handler serves all five grids; any FlexGrid sender looks up the hovered column's
            ' text in CON_PROP_DESC.
            C1Common.UtilFuncs.HandleAllToolTip(grid, CON_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        End If
    End Sub


    ''' <summary>
    ''' Subscribes, adds to the matching display list, flags errors for re-checking and records the
    ''' undo pack. The summary is rebuilt rather than appended to, so network constraints stay ahead
    ''' of site constraints.
    ''' </summary>
    Private Sub myWaterNet_AddedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myWaterNet.AddedConstraint
        AddConstraintHandlers(args.Item)
        AddConstraintToMetricList(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        RebuildSummaryList()
    End Sub
    ''' <summary>
    ''' Removing just this item from the summary keeps the remaining order intact, so no rebuild is
    ''' needed.
    ''' </summary>
    Private Sub myWaterNet_RemovedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myWaterNet.RemovedConstraint
        RemoveConstraintHandlers(args.Item)
        RemoveConstraintFromMetricList(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        _summaryList.Remove(args.Item)
    End Sub
    ''' <summary>
    ''' Reports the reasons carried by a cancelled add or removal through
    ''' DisplayCancellationReasons.
    ''' </summary>
    Private Sub myWaterNet_AddConstraintCanceled(sender As Model, args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myWaterNet.AddConstraintCanceled
        DisplayCancellationReasons(args)
    End Sub
    Private Sub myWaterNet_RemoveConstraintCanceled(sender As Model, args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myWaterNet.RemoveConstraintCanceled
        DisplayCancellationReasons(args)
    End Sub

    ''' <summary>
    ''' Requires both a network and a site. Example: with 3 network constraints and 2 site
    ''' constraints, summary rows 0 to 2 are the network's and rows 3 and 4 are the site's.
    ''' </summary>
    Private Sub RebuildSummaryList()
        _summaryList.Clear()

        For Each mCon As ModelConstraint In myWaterNet.Constraints
            _summaryList.Add(mCon)
        Next

        For Each sCon As SOSConstraint In mySite.Constraints
            _summaryList.Add(sCon)
        Next
    End Sub

    ''' <summary>
    ''' Same steps as the network's handler; the rebuild keeps site constraints after network
    ''' constraints.
    ''' </summary>
    Private Sub mySite_AddedConstraint(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySite.AddedConstraint
        AddConstraintHandlers(args.Item)
        AddConstraintToMetricList(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        RebuildSummaryList()
    End Sub
    Private Sub mySite_RemovedConstraint(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySite.RemovedConstraint
        RemoveConstraintHandlers(args.Item)
        RemoveConstraintFromMetricList(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        _summaryList.Remove(args.Item)
    End Sub
    Private Sub mySite_AddConstraintCanceled(sender As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySite.AddConstraintCanceled
        DisplayCancellationReasons(args)
    End Sub
    Private Sub mySite_RemoveConstraintCanceled(sender As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySite.RemoveConstraintCanceled
        DisplayCancellationReasons(args)
    End Sub

#Region " ADD TO GRID LIST "
    ''' <summary>
    ''' The clicked row comes from a hit test; AddWaterNetMetricToChosen rejects header rows and
    ''' out-of-range rows, so clicks outside the data do nothing.
    ''' </summary>
    Private Sub wnProtoGrid_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridAvailLoadMetrics.MouseDoubleClick, gridAvailCostMetrics.MouseDoubleClick
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        If grid IsNot Nothing Then
            Dim hti As C1.Win.C1FlexGrid.HitTestInfo = grid.HitTest(e.Location)
            AddWaterNetMetricToChosen(grid, hti.Row)
        End If
    End Sub

    Private Sub AddWaterNetMetricToChosen(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal r As Integer)
        With grid.Rows
            If r >= .Fixed AndAlso r < .Count Then
                Dim proto As WaterNetworkConstraint.Prototype = GetBoundRowItem(Of WaterNetworkConstraint.Prototype)(grid, r)

                If proto IsNot Nothing Then
                    Dim con As WaterNetworkConstraint
                    ' The name is generated from the prototype's StringID, with the existing
                    ' constraints passed in for comparison. The constraint is only added to the
                    ' network; the lists, summary and undo stack are updated by
                    ' myWaterNet_AddedConstraint.
                    Dim tempName As String = GenerateTempName(Of ModelConstraint)(proto.StringID, 1, myWaterNet.Constraints, True, False)
                    con = proto.CreateImpl(myWaterNet)
                    con.StringID = tempName
                    myWaterNet.Constraints.Add(con)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Site counterpart: builds a SiteConstraint from the row's prototype and adds it to the site,
    ''' whose AddedConstraint event then updates the lists.
    ''' </summary>
    Private Sub AddSiteMetricToChosen(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal r As Integer)
        With grid.Rows
            If r >= .Fixed AndAlso r < .Count Then
                Dim proto As SiteConstraint.Prototype = GetBoundRowItem(Of SiteConstraint.Prototype)(grid, r)

                If proto IsNot Nothing Then
                    Dim con As SiteConstraint
                    Dim tempName As String = GenerateTempName(Of SOSConstraint)(proto.StringID, 1, mySite.Constraints, True, False)
                    con = proto.CreateImpl(mySite)
                    con.StringID = tempName
                    mySite.Constraints.Add(con)
                End If
            End If
        End With
    End Sub


    Private Sub cmsItemAddToChosen_Click(sender As Object, e As EventArgs) Handles cmsItemAddToChosen.Click
        ' Uses the grid the context menu was opened on and that grid's current row, not the row
        ' under the mouse.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TryCast(cmsAddMetric.SourceControl, C1.Win.C1FlexGrid.C1FlexGrid)
        If grid IsNot Nothing Then AddWaterNetMetricToChosen(grid, grid.Row)
    End Sub

#End Region

    ''' <summary>
    ''' ByRef lets the shared constructor's first call create the ReadOnly list. The name comes from
    ''' GetDisplayName on the type, and each prototype uses the Internal evaluation mode.
    ''' </summary>
    Private Shared Sub RegisterMGCon(Of ConT)(ByRef into As BindingList(Of WaterNetworkConstraint.Prototype), ByVal units As String, ByVal impType As DRANONO.ImprovementType)
        Dim conTy As Type = GetType(ConT)
        Dim conName As String = GetDisplayName(conTy, "DisplayName")

        If into Is Nothing Then into = New BindingList(Of WaterNetworkConstraint.Prototype)
        into.Add(New WaterNetworkConstraint.Prototype(conTy, conName, units, impType, DRANONO.ResponseFunction.EvaluationModeEnum.Internal))
    End Sub

    ''' <summary>
    ''' Same pattern as RegisterMGCon, but for site prototypes.
    ''' </summary>
    Private Shared Sub RegisterSiteCon(Of ConT)(ByRef into As BindingList(Of SiteConstraint.Prototype), ByVal units As String, ByVal impType As DRANONO.ImprovementType)
        Dim conTy As Type = GetType(ConT)
        Dim conName As String = GetDisplayName(conTy, "DisplayName")

        If into Is Nothing Then into = New BindingList(Of SiteConstraint.Prototype)
        into.Add(New SiteConstraint.Prototype(conTy, conName, units, impType, DRANONO.ResponseFunction.EvaluationModeEnum.Internal))
    End Sub

#Region " SUMMARY GO TO OBJECT "
    Private Sub gridSummary_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridSummary.MouseDoubleClick
        ' Maps a summary row back to a constraint using RebuildSummaryList's order. Example: with
        ' one fixed row and 3 network constraints, clicking grid row 5 gives index 4; that is past
        ' the network's 3, so site constraint 1 is used.
        Dim hit As C1.Win.C1FlexGrid.HitTestInfo = gridSummary.HitTest(e.Location)
        Dim r As Integer = hit.Row
        Dim f As Integer = gridSummary.Rows.Fixed

        If r < gridSummary.Rows.Count AndAlso r >= f Then
            Dim index As Integer = r - f
            Dim con As Object = Nothing

            If index < myWaterNet.Constraints.Count Then
                con = myWaterNet.Constraints(index)
            Else
                index -= myWaterNet.Constraints.Count
                con = mySite.Constraints(index)
            End If

            ' The index passed on is the position within whichever collection was chosen.
            ' NavigateTo ignores the string and acts only if the object is a
            ' WaterNetworkConstraint found in the cost or load grid.
            Dim objDat As New UtilFuncs.ObjectNavigation(con, index)
            NavigateTo(New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", objDat))
        End If
    End Sub
#End Region

End Class
