' Hosts the partial class behind a tabbed constraints editor, with one metric grid per constraint
' category, a summary grid, and an "available" grid beside each category. The Microgrid property
' drives it: assigning a model swaps the per-constraint change handlers from the old microgrid and
' its site to the new ones, then reloads the metric lists that the grids are bound to in OnLoad.
' Validation runs row by row through TestConstraint, and each tab's icon shows the worst result in
' its grid. NavigateTo finds a given constraint's row by searching the grids in turn. Dispose
' closes the dropdown selectors and note editors and unhooks the handlers.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.Util
Imports Common.Windows
Imports C1.Win.C1SplitContainer
Imports Common.Threading
Imports Common.Logging.UtilFuncs
Imports C1.Win.C1Command
Imports C1.Win.C1SuperTooltip
Imports DRANONO

Partial Public Class ucEditMGConstraints
    Inherits MDTUserControl

#Region "Members"

    ' Objects for the various grids

#End Region

#Region "Properties"

    Public Overridable Property Microgrid As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(ByVal value As Microgrid)
            ' Assigning the same reference does nothing, so handlers are never added twice to one
            ' model. Handlers must be removed before the fields change, because the Remove methods
            ' read myMicrogrid and mySite. Assigning Nothing clears both fields through the
            ' null-conditional and leaves no handlers attached.
            If Not value Is myMicrogrid Then

                RemoveMicrogridHandlers()
                RemoveSiteHandlers()

                myMicrogrid = value
                mySite = myMicrogrid?.Site

                AddMicrogridHandlers()
                AddSiteHandlers()

                ' Runs after the new handlers are attached, so the lists are rebuilt from the
                ' model now being watched.
                ReloadMetricLists()
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The base indicators are updated first, and the same log then collects the row entries,
        ' so the caller gets one combined log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return Me.UpdateRowErrorIndicators(errLog)
    End Function

    Public Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' An ImageIndex of -1 shows no tab icon, the same value UpdateRowErrorIndicators sets for
        ' a tab whose grid gave an empty log.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridCostMetrics, True, False)
        Me.ctpCostMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridLoadMetrics, True, False)
        Me.ctpLoadMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridEffMetrics, True, False)
        Me.ctpEffMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridRenewMetrics, True, False)
        Me.ctpRenewMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridFaultMetrics, True, False)
        Me.ctpFaultMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridFuelMetrics, True, False)
        Me.ctpFuelMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridFootMetrics, True, False)
        Me.ctpFootMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridOpMetrics, True, False)
        Me.ctpOpMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridPFMetrics, True, False)
        Me.ctpPFMetrics.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridMissionMetrics, True, False)
        Me.ctpMissionMetrics.ImageIndex = -1
    End Sub

    Public Overridable Function NavigateTo(ByVal pData As Object) As Boolean
        Dim dat As Pair(Of String, UtilFuncs.BasicNavigation)

        ' Accepts only a Pair whose Second is an ObjectNavigation; any other payload returns False
        ' without touching the UI.
        If Not TypeOf pData Is Pair(Of String, UtilFuncs.BasicNavigation) Then Return False
        dat = DirectCast(pData, Pair(Of String, UtilFuncs.BasicNavigation))

        Dim objDat As UtilFuncs.ObjectNavigation = TryCast(dat.Second, UtilFuncs.ObjectNavigation)
        If objDat Is Nothing Then Return False

        ' Microgrid constraints are tried before site constraints. If the object is of neither
        ' type, control reaches the final False.
        Dim mCon As MicrogridConstraint = TryCast(objDat.Object, MicrogridConstraint)
        If Not (mCon Is Nothing) Then
            Return Me.TryNavigateToMGConstraint(mCon, objDat)
        End If

        Dim sCon As SiteConstraint = TryCast(objDat.Object, SiteConstraint)
        If Not (sCon Is Nothing) Then
            Return Me.TryNavigateToSiteConstraint(sCon, objDat)
        End If

        'Failed
        Return False
    End Function

    ''' <summary>
    ''' Validates data and updates error indicators for rows only.
    ''' </summary>
    ''' <param name="errLog">     Optional.  A <see cref="Log">Log</see> object to append any new entries
    '''     to; may be null.</param>
    ''' <returns>The provided <see cref="Log">Log</see> or a new instance if none was provided.</returns>
    Public Overridable Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Prepares errLog before any grid merges into it, since the per-grid helper calls
        ' errLog.Merge directly.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        UpdateRowErrorIndicators(Me.ctpCostMetrics, Me.gridCostMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpLoadMetrics, Me.gridLoadMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpEffMetrics, Me.gridEffMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpRenewMetrics, Me.gridRenewMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpFaultMetrics, Me.gridFaultMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpFuelMetrics, Me.gridFuelMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpFootMetrics, Me.gridFootMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpOpMetrics, Me.gridOpMetrics, errLog)
        UpdateRowErrorIndicators(Me.ctpPFMetrics, Me.gridPFMetrics, errLog)
        ' The mission grid's own log is kept so its tab icon can be set from that grid's entries
        ' alone, not from everything merged so far.
        Dim misTabLog As Log = UpdateRowErrorIndicators(Me.ctpMissionMetrics, Me.gridMissionMetrics, errLog)

        'Manual version for special constraints on sites with non-multi instance responses 
        Me.ctpMissionMetrics.ImageIndex = If(misTabLog.IsEmpty, -1, CInt(misTabLog.MostSeriousEntryCategory))

        ' Summary rows are marked with the same TestConstraint check, but this result is neither
        ' merged into errLog nor shown on a tab icon.
        C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of Constraint)(Me.gridSummary, AddressOf TestConstraint, True, False)

        Return errLog

    End Function

    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        Me.toolTip = newTip
    End Sub
#End Region

#Region "Event Consumers"

    ''' <summary>
    ''' Variable defined over all grids variables for pulldown menus and other options.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        If Not Me.DesignMode Then

            ' One enum-to-name map is built per enum and shared by every grid's column, so each
            ' grid shows the same display names.
            Dim stiffDict As Common.Collections.Dictionary(Of ResponseFunction.StiffnessLevel, String) = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ResponseFunction.StiffnessLevel)("Name")
            Me.gridCostMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridLoadMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridFuelMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridFaultMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridEffMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridRenewMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridFootMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridOpMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridPFMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridMissionMetrics.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict
            Me.gridSummary.Cols.Item("SingleValueLimitStiffness").DataMap = stiffDict

            Dim ImpTypeDict As Common.Collections.Dictionary(Of ImprovementType, String) = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")
            Me.gridCostMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridLoadMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridFuelMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridFaultMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridEffMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridRenewMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridFootMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridOpMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridPFMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridMissionMetrics.Cols.Item("ImprovementType").DataMap = ImpTypeDict
            Me.gridSummary.Cols.Item("ImprovementType").DataMap = ImpTypeDict

            ' Runs after the DataMaps are assigned and before any DataSource is set. Each call
            ' also registers a note editor that Dispose later closes.
            InitializeGrid(Me.gridCostMetrics)
            InitializeGrid(Me.gridLoadMetrics)
            InitializeGrid(Me.gridFuelMetrics)
            InitializeGrid(Me.gridFaultMetrics)
            InitializeGrid(Me.gridEffMetrics)
            InitializeGrid(Me.gridRenewMetrics)
            InitializeGrid(Me.gridFootMetrics)
            InitializeGrid(Me.gridOpMetrics)
            InitializeGrid(Me.gridPFMetrics)
            InitializeGrid(Me.gridMissionMetrics)
            InitializeGrid(Me.gridSummary)

            Me.cddcLoadTier.DropDownForm = Me._tierSelector
            Me.gridLoadMetrics.Cols.Item("LoadTierCol").Editor = Me.cddcLoadTier
            Me.cddcMissions.DropDownForm = Me._missionSelector
            Me.gridMissionMetrics.Cols.Item("MissionCol").Editor = Me.cddcMissions

            ' Fills the metric lists before they are bound below, so the grids first bind to the
            ' lists as loaded from the current model.
            Me.ReloadMetricLists()

            Me.gridCostMetrics.DataSource = Me.myCostMetrics
            Me.gridLoadMetrics.DataSource = Me.myLoadMetrics
            Me.gridFuelMetrics.DataSource = Me.myFuelMetrics
            Me.gridEffMetrics.DataSource = Me.myEffMetrics
            Me.gridRenewMetrics.DataSource = Me.myRenewMetrics
            Me.gridFootMetrics.DataSource = Me.myFootMetrics
            Me.gridOpMetrics.DataSource = Me.myOpMetrics
            Me.gridPFMetrics.DataSource = Me.myPFMetrics
            Me.gridMissionMetrics.DataSource = Me.myMissionMetrics

            Me.gridSummary.DataSource = Me._summaryList

            ' Loads the error icons into ilErrors, which supplies the images selected by the tab
            ' ImageIndex values set during validation.
            C1Common.UtilFuncs.InstallErrorIcons(Me.ilErrors)

            'Set source of addition grids
            Me.gridAvailLoadMetrics.DataSource = LOAD_CON_TYPES
            ' Each available grid lists constraint types for its category and is set up with
            ' different DefaultInitializeGrid flags from the editing grids.
            Me.gridAvailCostMetrics.DataSource = COST_CON_TYPES
            Me.gridAvailFuelMetrics.DataSource = FUEL_CON_TYPES
            Me.gridAvailEffMetrics.DataSource = EFF_CON_TYPES
            Me.gridAvailRenewMetrics.DataSource = RENEW_CON_TYPES
            Me.gridAvailFootMetrics.DataSource = FOOT_CON_TYPES
            Me.gridAvailOpMetrics.DataSource = OP_CON_TYPES
            Me.gridAvailPFMetrics.DataSource = PFLOW_CON_TYPES
            Me.gridAvailMissionMetrics.DataSource = MISSION_CON_TYPES

            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailLoadMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailCostMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailFuelMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailEffMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailRenewMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailFootMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailOpMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailPFMetrics, True, False)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailMissionMetrics, True, False)

            'register the cspAvailXMetrics panels so they may be shrunk/grown univerally
            Me._availPans.Add(Me.cspAvailCostMetrics)
            ' _availPans collects these split panels so they can be resized together.
            Me._availPans.Add(Me.cspAvailEffMetrics)
            Me._availPans.Add(Me.cspAvailFaultMetrics)
            Me._availPans.Add(Me.cspAvailFootMetrics)
            Me._availPans.Add(Me.cspAvailFuelMetrics)
            Me._availPans.Add(Me.cspAvailLoadMetrics)
            Me._availPans.Add(Me.cspAvailOpMetrics)
            Me._availPans.Add(Me.cspAvailRenewMetrics)
            Me._availPans.Add(Me.cspAvailPFMetrics)
            Me._availPans.Add(Me.cspAvailMissionMetrics)

            ' The fault tab is taken out of the tab control, but its grid is still validated,
            ' cleared and searched by the other methods.
            Me.cdtMain.TabPages.Remove(Me.ctpFaultMetrics)
            Me.cdtMain.ItemSize = New Size(35, 120)

        End If

    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The cleanup below runs after the base Dispose and only outside design mode, where the
        ' selectors and handlers were in use.
        MyBase.Dispose(disposing)

        If Not Me.DesignMode Then

            ' Get rid of all dropdown selectors
            Me._tierSelector.Close()
            ' The dropdown selectors are forms of their own, so each is closed here rather than
            ' left open after the control goes away.
            Me._missionSelector.Close()
            Me._missionFuncSelector.Close()
            ' Closes every note editor registered by InitializeGrid.
            For Each tie As FlexGridNoteEditorTie In Me._notesEditors
                tie.Close()
            Next

            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

            ' Detaches this control from every constraint it subscribed to, so the model objects
            ' no longer call back into a disposed control.
            Me.RemoveMicrogridHandlers()
            Me.RemoveSiteHandlers()

            Me.myMicrogrid = Nothing
            Me.mySite = Nothing

        End If
    End Sub


    Protected Overridable Sub AddMicrogridHandlers()
        If (Me.myMicrogrid IsNot Nothing) Then
            ' Applies AddConstraintHandlers to each microgrid constraint through the shared
            ' ExecuteForEach helper; with no microgrid nothing is subscribed.
            Common.Threading.UtilFuncs.ExecuteForEach(Of ModelConstraint)(myMicrogrid.Constraints, AddressOf AddConstraintHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub RemoveMicrogridHandlers()
        If (Me.myMicrogrid IsNot Nothing) Then
            ' Mirrors AddMicrogridHandlers over the same collection, so it must run while
            ' myMicrogrid still refers to the model whose handlers were added.
            Common.Threading.UtilFuncs.ExecuteForEach(Of ModelConstraint)(myMicrogrid.Constraints, AddressOf RemoveConstraintHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub AddSiteHandlers()
        If (Me.mySite IsNot Nothing) Then
            ' Site constraints are handled apart from microgrid constraints because mySite is a
            ' separate field taken from the microgrid's Site.
            Common.Threading.UtilFuncs.ExecuteForEach(Of SOSConstraint)(mySite.Constraints, AddressOf AddConstraintHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub RemoveSiteHandlers()
        If (Me.mySite IsNot Nothing) Then
            ' Must run before mySite is replaced; the Microgrid setter and Dispose both keep that
            ' order.
            Common.Threading.UtilFuncs.ExecuteForEach(Of SOSConstraint)(mySite.Constraints, AddressOf RemoveConstraintHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub AddConstraintHandlers(ByVal c As Constraint)
        ' Subscribes to changes of three named properties plus affiliated value events. The name
        ' list must stay identical to the one in RemoveConstraintHandlers or some subscriptions
        ' will never be removed.
        UtilFuncs.AddAllValueChangeEvents(Of ucEditMGConstraints, Constraint)(c, Me, "ImprovementType", "IsSelected", "SingleValueResponseData")
        UtilFuncs.AddAllAffiliatedValueEvents(Of ucEditMGConstraints, Constraint)(c, Me)
    End Sub

    Protected Overridable Sub RemoveConstraintHandlers(ByVal c As Constraint)
        ' Exact inverse of AddConstraintHandlers, with the same property names and the same
        ' affiliated events.
        UtilFuncs.RemoveAllValueChangeEvents(Of ucEditMGConstraints, Constraint)(c, Me, "ImprovementType", "IsSelected", "SingleValueResponseData")
        UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucEditMGConstraints, Constraint)(c, Me)
    End Sub

    Protected Overrides Sub OnUndoStackChanged()
        ' Commits any edit in progress in each metric grid when the undo stack changes. The
        ' summary grid is not included.
        Me.gridCostMetrics.FinishEditing()
        Me.gridLoadMetrics.FinishEditing()
        Me.gridFuelMetrics.FinishEditing()
        Me.gridFaultMetrics.FinishEditing()
        Me.gridEffMetrics.FinishEditing()
        Me.gridRenewMetrics.FinishEditing()
        Me.gridFootMetrics.FinishEditing()
        Me.gridOpMetrics.FinishEditing()
        Me.gridPFMetrics.FinishEditing()
        Me.gridMissionMetrics.FinishEditing()

    End Sub
#End Region

#Region "Private Functions"

    Private Function TryNavigateToSiteConstraint(ByVal con As SiteConstraint, ByVal objDat As UtilFuncs.ObjectNavigation) As Boolean
        ' Site constraints are looked for only in the mission grid; if no row there matches,
        ' navigation fails.
        If (Me.TryNavigateInto(Me.gridMissionMetrics, con, Me.ctpMissionMetrics, objDat.Actions)) Then Return True

        Return False

    End Function

    Private Function TryNavigateToMGConstraint(ByVal con As MicrogridConstraint, ByVal objDat As UtilFuncs.ObjectNavigation) As Boolean

        ' Grids are searched in a fixed order and the first grid holding the constraint wins. This
        ' includes the fault grid, whose tab is removed in OnLoad.
        If (Me.TryNavigateInto(Me.gridCostMetrics, con, Me.ctpCostMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridLoadMetrics, con, Me.ctpLoadMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridFaultMetrics, con, Me.ctpFaultMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridFuelMetrics, con, Me.ctpFuelMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridRenewMetrics, con, Me.ctpRenewMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridEffMetrics, con, Me.ctpEffMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridFootMetrics, con, Me.ctpFootMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridOpMetrics, con, Me.ctpOpMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridPFMetrics, con, Me.ctpPFMetrics, objDat.Actions)) Then Return True
        If (Me.TryNavigateInto(Me.gridMissionMetrics, con, Me.ctpMissionMetrics, objDat.Actions)) Then Return True

        Return False

    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Handles all grid info for basic input validation from this parts form
    ''' </summary>
    Private Shared Function TestConstraint(ByVal c As Constraint) As Log
        ' Runs the constraint's own usability check with no log passed in; the Log it returns
        ' drives both the row marker and the tab icon.
        Return c.VerifyUsability(Nothing)
    End Function

    Private Shared Function UpdateRowErrorIndicators(
                            ctp As C1DockingTabPage,
                            grid As C1FlexGrid,
                            errLog As Log) As Log
        ' Marks each row with the errors TestConstraint reports for the constraint bound to that
        ' row.
        Dim tabLog As Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of Constraint)(grid, AddressOf TestConstraint, True, False)

        ' Example: if the grid yields an empty log the icon is cleared (-1); otherwise the most
        ' serious entry category, converted to Integer, picks the image.
        ctp.ImageIndex = If(tabLog.IsEmpty, -1, CInt(tabLog.MostSeriousEntryCategory))
        errLog.Merge(tabLog)
        ' Returns the grid's own log, not errLog, so a caller can act on one grid's result, as the
        ' mission tab does.
        Return tabLog
    End Function

    ''' <summary>
    ''' Handles initializing the grid with the basic options.
    ''' </summary>
    Private Sub InitializeGrid(ByVal grid As C1FlexGrid)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(grid, True, True)
        ' Ties the "Notes" column to a note editor; the tie is kept in _notesEditors so Dispose
        ' can close it.
        Me._notesEditors.Add(New FlexGridNoteEditorTie(grid, "Notes"))
        ' Sizes the four shared columns by name, so every grid passed here must contain
        ' IsSelected, SingleValueRelativeImportance, SingleValueLimitStiffness and
        ' ImprovementType.
        grid.AutoSizeCol(grid.Cols.Item("IsSelected").Index)
        grid.AutoSizeCol(grid.Cols.Item("SingleValueRelativeImportance").Index)
        grid.AutoSizeCol(grid.Cols.Item("SingleValueLimitStiffness").Index)
        grid.AutoSizeCol(grid.Cols.Item("ImprovementType").Index)
    End Sub

    Private Function TryNavigateInto(ByVal grid As C1FlexGrid, ByVal toFind As Constraint, ByVal tab As C1DockingTabPage, ByVal actions As Integer) As Boolean
        Dim rows As RowCollection = grid.Rows
        ' Starts after the fixed header rows and matches by reference against the constraint bound
        ' to each row, so an equal but different instance is not found.
        For r As Integer = rows.Fixed To rows.Count - 1
            If (C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Constraint)(grid, r) Is toFind) Then
                ' Switches to the owning tab before navigating, so the selected row is on the
                ' visible page.
                Me.cdtMain.SelectedTab = tab
                ' Navigation takes a data-row index, so fixed rows are subtracted. For example,
                ' with one fixed row a match at grid row 3 is passed as row 2.
                Return UtilFuncs.NavigateToFlexGrid(grid, New UtilFuncs.C1FlexGridRowColNavigation(r - rows.Fixed, Nothing, actions))
            End If
        Next
        Return False
    End Function

#End Region

End Class
