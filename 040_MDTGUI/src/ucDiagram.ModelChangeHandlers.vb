' Keeps the diagram control in step with its model and drives its docked panels and toolbar. Model
' events for buses, lines, generators, tanks, design options and switches do not redraw anything
' directly: they set flags such as NeedsRebuild, NeedsPathReload, NeedsVoltAreaReload and
' NeedsSubGridReload, and most of them also push their event args onto the undo stack. Adding an
' item attaches handlers to it and removing one detaches them, so the Add and Remove routines must
' stay mirror images. The layout routines put the docking tabs back in a fixed order and then hide
' docks that hold no tab pages. Lookups at the end find the solver run that holds results for the
' current upgrade configuration.
Imports System.ComponentModel
Imports C1.Util.Win
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Extensions
Imports Common.Logging
Imports Common.Threading
Imports Common.Util
Imports Common.Windows.Forms.UtilFuncs
Imports C1Common.FlexGrid
Imports C1Common.Forms
Imports MDT.GUI.UtilFuncs
Imports Northwoods.Go
Imports Northwoods.Go.Layout
Imports DRANONO

Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Console Event Hookups"

    Public Sub AddSiteHandlers()
        If Not mySite Is Nothing Then 'The site may not yet be defined
            ' The site may have no node groups yet; each group that is present gets its
            ' affiliated-value events attached with this control as the listener.
            Common.Threading.UtilFuncs.ExecuteForEach(Of SiteNodeGroup)(mySite.NodeGroups, Sub(b) UtilFuncs.AddAllAffiliatedValueEvents(b, Me), 500)
        End If
    End Sub

    Public Sub RemoveSiteHandlers()
        If Not mySite Is Nothing Then 'The site may not yet be defined
            ' Mirror of AddSiteHandlers; it must detach from the same groups that were attached,
            ' or stale groups would keep calling into this control.
            Common.Threading.UtilFuncs.ExecuteForEach(Of SiteNodeGroup)(mySite.NodeGroups, Sub(b) UtilFuncs.RemoveAllAffiliatedValueEvents(b, Me), 500)
        End If
    End Sub


    Protected Sub AddMicrogridRealizationHandlers()
        ' Without a realization there is nothing to attach to, so calling this on a plain design
        ' diagram does nothing.
        If _mgr Is Nothing Then Exit Sub
        For Each r In _mgr.BusRealizations
            AddBusRealizationHandlers(r)
        Next
        ' Nodes, switches, transformers, thermal loads and both tank kinds share AddNodeHandlers,
        ' while lines need AddLineHandlers; RemoveMicrogridRealizationHandlers must walk the same
        ' collections with the matching Remove calls.
        For Each nod In _mgr.Nodes
            AddNodeHandlers(nod)
        Next
        For Each nod In _mgr.Lines
            AddLineHandlers(nod)
        Next
        For Each nod In _mgr.Switches
            AddNodeHandlers(nod)
        Next
        For Each nod In _mgr.Transformers
            AddNodeHandlers(nod)
        Next
        For Each nod In _mgr.ThermalLoads
            AddNodeHandlers(nod)
        Next
        For Each nod In _mgr.DieselTanks
            AddNodeHandlers(nod)
        Next
        For Each nod In _mgr.PropaneTanks
            AddNodeHandlers(nod)
        Next
    End Sub 'AddMicrogridRealizationHandlers

    Protected Sub RemoveMicrogridRealizationHandlers()
        ' Walks exactly the collections that AddMicrogridRealizationHandlers walks, so every
        ' subscription made there is undone here.
        If _mgr Is Nothing Then Exit Sub
        For Each r In _mgr.BusRealizations
            RemoveBusRealizationHandlers(r)
        Next
        For Each nod In _mgr.Nodes
            RemoveNodeHandlers(nod)
        Next
        For Each nod In _mgr.Lines
            RemoveLineHandlers(nod)
        Next
        For Each nod In _mgr.Switches
            RemoveNodeHandlers(nod)
        Next
        For Each nod In _mgr.Transformers
            RemoveNodeHandlers(nod)
        Next
        For Each nod In _mgr.ThermalLoads
            RemoveNodeHandlers(nod)
        Next
        For Each nod In _mgr.DieselTanks
            RemoveNodeHandlers(nod)
        Next
        For Each nod In _mgr.PropaneTanks
            RemoveNodeHandlers(nod)
        Next
    End Sub 'RemoveMicrogridRealizationHandlers

    ''' <summary>
    ''' Generic handler shared by the list-added events of several entity kinds; the constraint
    ''' requires INode, while OnRemovedItem only requires ILocated.
    ''' </summary>
    Protected Sub OnAddedItem(Of SenderT, ItemT As {IEntity, INode})(sender As SenderT, args As ModifiedListWithUndoEventArgs(Of ItemT))
        NeedsRebuild = True
        ' Recording the undo before attaching handlers means the added item's own events are only
        ' heard from this point on.
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
        AddNodeHandlers(args.Item)
    End Sub 'OnAddedItem

    Protected Sub OnRemovedItem(Of SenderT, ItemT As {ILocated, IEntity})(sender As SenderT, args As ModifiedListWithUndoEventArgs(Of ItemT))
        NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
        RemoveNodeHandlers(args.Item)
    End Sub 'OnRemovedItem

    ''' <summary>
    ''' The generator handlers below all follow one pattern: flag a rebuild, record the undo, then
    ''' attach or detach the generator-specific handlers.
    ''' </summary>
    Protected Overridable Sub OnBusAddedDieselGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGenerator))
        NeedsRebuild = True
        PushUndo(args)
        AddDieselGeneratorHandlers(args.Item)
    End Sub 'OnBusAddedDieselGenerator

    Protected Overridable Sub OnBusRemovedDieselGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGenerator))
        NeedsRebuild = True
        PushUndo(args)
        RemoveDieselGeneratorHandlers(args.Item)
    End Sub 'OnBusRemovedDieselGenerator

    Protected Overridable Sub OnBusAddedPropaneGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator))
        NeedsRebuild = True
        PushUndo(args)
        AddPropaneGeneratorHandlers(args.Item)
    End Sub 'OnBusAddedPropaneGenerator

    Protected Overridable Sub OnBusRemovedPropaneGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator))
        NeedsRebuild = True
        PushUndo(args)
        RemovePropaneGeneratorHandlers(args.Item)
    End Sub 'OnBusRemovedPropaneGenerator

    Protected Overridable Sub OnBusAddedNaturalGasGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))
        NeedsRebuild = True
        PushUndo(args)
        AddNaturalGasGeneratorHandlers(args.Item)
    End Sub 'OnBusAddedNaturalGasGenerator

    Protected Overridable Sub OnBusRemovedNaturalGasGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))
        NeedsRebuild = True
        PushUndo(args)
        RemoveNaturalGasGeneratorHandlers(args.Item)
    End Sub 'OnBusRemovedNaturalGasGenerator

    Protected Overridable Sub OnAddedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles myMicrogrid.AddedBus
        ' A new bus can change paths, voltage areas and subgrids, so all three reloads are flagged
        ' along with the rebuild.
        NeedsRebuild = True
        AddBusHandlers(args.Item)
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnAddedBus

    Protected Overridable Sub OnRemovedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles myMicrogrid.RemovedBus
        RemoveBusHandlers(args.Item)
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnRemovedBus

    Protected Overridable Sub myMicrogrid_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddedDesignOption
        AddMicrogridDesignOptionHandlers(args.Item)
        NeedsRebuild = True
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        ' Adding any design option is enough to need the complex-options tab, so it is shown at
        ' once without counting.
        ShowComplexOptionsTab = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'myMicrogrid_AddedDesignOption

    Protected Overridable Sub OnRemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
        RemoveMicrogridDesignOptionHandlers(args.Item)
        NeedsRebuild = True
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        ' Recomputed from the count rather than set to False, so the tab stays visible while other
        ' design options exist; if TotalNumberDesignOptions reports 0, the tab is hidden.
        ShowComplexOptionsTab = (TotalNumberDesignOptions > 0)
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnRemovedDesignOption

    Protected Overridable Sub OnDieselGeneratorAddedTank(gen As DieselGenerator, args As ModifiedListWithUndoEventArgs(Of DieselTank))
        ' Tank changes only alter what is drawn when tanks are shown, but the undo entry is
        ' recorded either way.
        If ShowDieselTanks Then NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnDieselGeneratorAddedTank

    Protected Overridable Sub OnDieselGeneratorRemovedTank(gen As DieselGenerator, args As ModifiedListWithUndoEventArgs(Of DieselTank))
        If ShowDieselTanks Then NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnDieselGeneratorRemovedTank

    Protected Overridable Sub OnPropaneGeneratorAddedTank(gen As PropaneGenerator, args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        If ShowPropaneTanks Then NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnPropaneGeneratorAddedTank

    Protected Overridable Sub OnPropaneGeneratorRemovedTank(gen As PropaneGenerator, args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        If ShowPropaneTanks Then NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'OnPropaneGeneratorRemovedTank

    ''' <summary>
    ''' Only a redraw is flagged here; unlike the list handlers, no undo entry is pushed.
    ''' </summary>
    Protected Overridable Sub OnGeneratorChangedThermalLoad(Of GenT)(gen As GenT, args As ModifiedValueWithUndoEventArgs(Of ThermalLoad))
        NeedsRebuild = True
    End Sub

    Protected Overridable Sub OnLineChangedNode(sender As Line, args As ModifiedValueWithUndoEventArgs(Of IMicrogridNode))
        ' Moving a line's end node changes the network's connectivity, so paths are reloaded and
        ' their error checks are flagged to run again.
        NeedsRebuild = True
        NeedsPathReload = True
        NeedsPathErrorChecks = True
    End Sub 'OnLineChangedNode

    Protected Overridable Sub OnPipeChangedNode(sender As WaterPipe, args As ModifiedValueWithUndoEventArgs(Of IWaterNode))
        ' Water pipes do not take part in electrical paths, so only a rebuild is needed.
        NeedsRebuild = True
    End Sub 'OnPipeChangedNode

    Protected Overridable Sub myMicrogrid_AddedLine(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Line)) Handles myMicrogrid.AddedLine
        AddLineHandlers(args.Item)
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'myMicrogrid_AddedLine

    Protected Overridable Sub myMicrogrid_RemovedLine(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Line)) Handles myMicrogrid.RemovedLine
        RemoveLineHandlers(args.Item)
        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True
        NeedsRebuild = True
        PushUndo(args) 'call and bubble-up which will add the base event args to the undo-stack
    End Sub 'myMicrogrid_RemovedLine

    Protected Overridable Function UpdateAllPathErrors() As Log
        ' A realization diagram skips path testing and gets an empty log back; in that case the
        ' Paths tab image is left as it was.
        If Not _mgr Is Nothing Then Return New Log
        ' Each path row is run through TestPath, and the combined log is returned so callers can
        ' also report it.
        Dim errLog = gridPaths.UpdateRowErrors(Function(p As Path) TestPath(p), True, False)
        ' The tab icon index is the most serious log category cast to an integer, and an empty log
        ' clears it with -1, so the icon shows the worst problem found.
        cdtpPaths.ImageIndex = If(errLog.IsEmpty, -1, CType(errLog.MostSeriousEntryCategory, Integer))
        Return errLog
    End Function 'UpdateAllPathErrors


    Protected Overridable Function UpdateAllVoltageAreaErrors() As Log
        ' Same pattern as the path check, but it is not skipped for realizations.
        Dim errLog = gridVoltageAreas.UpdateRowErrors(Function(v As VoltageArea) TestVoltageArea(v), True, False)
        cdtpVoltageAreas.ImageIndex = If(errLog.IsEmpty, -1, CType(errLog.MostSeriousEntryCategory, Integer))
        Return errLog
    End Function 'UpdateAllVoltageAreaErrors

    ''' <summary>Encapsulates the conversion from the view (eg the control) to the document (eg the diagram itself, not including scaling) coordinates</summary>
    Protected Function ConvertViewToDoc(pt As PointF) As PointF
        ' CInt rounds fractional coordinates to whole pixels before converting, using banker's
        ' rounding (10.6 becomes 11, 2.5 becomes 2), so sub-pixel positions are lost.
        Return gvDiagram.ConvertViewToDoc(New Point(CInt(pt.X), CInt(pt.Y)))
    End Function 'ConvertViewToDoc
    ''' <summary>Encapsulates the conversion from the document (eg the diagram itself, not including scaling) to the view (eg the control) coordinates</summary>
    Protected Function ConvertDocToView(pt As PointF) As PointF
        ' Uses the same rounding as ConvertViewToDoc, so a round trip through both can move a
        ' point by up to a pixel on each axis.
        Return gvDiagram.ConvertDocToView(New Point(CInt(pt.X), CInt(pt.Y)))
    End Function 'ConvertDocToView

    Private Sub myMicrogrid_OnNetworkSimplified(sender As Microgrid, args As Microgrid.SimplifyNetworkEventArgs) Handles myMicrogrid.OnNetworkSimplified
        Dim msg As String = String.Empty
        ' A request that removed no routes still reports back, so the user can tell that the
        ' simplification ran.
        If args.NumRoutesRemoved = 0 Then
            msg = "Simplification of the network of " + myMicrogrid.GetTypeAndIDString + " was requested but no paths were found that could be simplified."
        Else
            ' Builds a list of the bus, node and line removal counts for the summary message.
            Dim removalStr As String = MakeItemList(False, (args.NumBussesRemoved, "bus"), (args.NumNodesRemoved, "node"), (args.NumLinesRemoved, "line"))
            msg = "The network of " + myMicrogrid.GetTypeAndIDString + " was simplified.  " + MakePluralPhrase("path", args.NumRoutesRemoved, False, True) + " " + WereOrWas(CDbl(args.NumRoutesRemoved)) + " simplified with the removal of " + removalStr + "."
        End If
        MsgBox(msg, MsgBoxStyle.OkOnly, "Network Simplification")
    End Sub 'myMicrogrid_OnNetworkSimplified

#End Region 'Console Event Hookups

#Region "Command Dock Logic"

    Private Sub ManageCommandDock()
        ' The control dock shows while at least one of its two panels is wanted; hiding both hides
        ' the dock.
        ccdControls.Visible = ShowOverview OrElse ShowProperties
    End Sub 'ManageCommandDock

#End Region

#Region "Setting Subs"

    Private Sub settings_PropertyChanged(who As Object, args As PropertyChangedEventArgs)
        Select Case args.PropertyName
            Case "UseNullDiagramNodeImage"
                ' Walks every object in the diagram document; the null-conditional makes
                ' non-MDTGoNode objects give Nothing, which If treats as False, so only blank
                ' MDTGoNodes reset their image.
                For Each obj As GoObject In gvDiagram.Document
                    Dim myGoNode As MDTGoNode = TryCast(obj, MDTGoNode)
                    If myGoNode?.IsBlank Then myGoNode.ResetImage()
                Next
        End Select
    End Sub 'settings_PropertyChanged

#End Region

#Region "Grid Subs"

    Private Sub btnShowGrid_CheckedChanged(sender As Object, e As EventArgs) Handles btnShowGrid.CheckedChanged
        ' Grid visibility is the inverse of the button's Checked state, and the stored ShowGrid
        ' entry follows the grid: checking the button hides the grid and saves False.
        gvDiagram.Grid.Visible = Not btnShowGrid.Checked
        If Not _config Is Nothing Then _config.ConfigurationEntry("ShowGrid") = Not btnShowGrid.Checked
    End Sub 'btnShowGrid_CheckedChanged

#End Region

#Region "Undo Subs"

    Private Sub myUndoStack_BeforeUndo(sender As Common.Undoing.UndoStack, e As Common.Undoing.UndoableEventArgs) Handles myUndoStack.BeforeUndo, myUndoStack.BeforeRedo
        ' Turns off the convert prompt for the whole undo or redo; both the undo and the redo
        ' events are routed here.
        _doPromptConvert = False
    End Sub 'myUndoStack_BeforeUndo

    Private Sub myUndoStack_AfterUndo(sender As Common.Undoing.UndoStack, e As Common.Undoing.UndoableEventArgs) Handles myUndoStack.AfterUndo, myUndoStack.AfterRedo
        ' Turns the prompt back on once the undo or redo finishes; the two handlers must stay
        ' paired, or the prompt would stay off.
        _doPromptConvert = True
    End Sub 'myUndoStack_AfterUndo

#End Region

#Region "Unit System Subs"


    ''' <summary>
    ''' Kept as an empty hook so callers can invoke it without effect.
    ''' </summary>
    Private Sub ReloadUnitSystemCombo()
        'Nothing to do
    End Sub 'ReloadUnitSystemCombo


#End Region

#Region "Switch Subs"


    Private Sub OnSwitchChangedDefaultState(sender As Switch, args As ModifiedValueWithUndoEventArgs(Of Switch.DefaultStateEnum))
        ' A switch's default state changes which routes are open, so paths reload but the drawing
        ' itself is not rebuilt.
        NeedsPathReload = True
    End Sub 'OnSwitchChangedDefaultState

#End Region


    Private Sub gridVoltageAreas_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridVoltageAreas.GetUnboundValue
        ' The column index is looked up by name on each call, so reordering the columns does not
        ' break this handler.
        Dim voltageCol As Integer = gridVoltageAreas.Cols("VoltageCol").Index
        If e.Col = voltageCol Then
            Dim v As System.Numerics.Complex = gridVoltageAreas.GetBoundRowItem(Of VoltageArea)(e.Row).Voltage
            ' A voltage area that spans differing voltages shows text instead of a complex number.
            If MDT.UtilFuncs.IsMixedVoltage(v) Then
                e.Value = "Mixed Voltages"
            Else
                e.Value = v
            End If
        End If 'col is voltage
    End Sub 'gridVoltageAreas_GetUnboundValue

#Region "Toolstrip Subs"

    Private Sub tsbSimplifyNetwork_Click(sender As Object, e As EventArgs) Handles tsbSimplifyNetwork.Click
        ' A results diagram shows a solved run, so its network is not changed; the outcome is
        ' reported through myMicrogrid_OnNetworkSimplified.
        If IsResultsDiagram Then Exit Sub
        myMicrogrid.SimplifyNetwork()
    End Sub

    Private Sub tsbZoomSelection_Click(sender As Object, e As EventArgs) Handles tsbZoomSelection.Click
        gvDiagram.ScrollSelectionIntoView()
    End Sub

    Private Sub tsbResetLayout_Click(sender As Object, e As EventArgs) Handles tsbResetLayout.Click
        ' The toolbar reset and the initial layout share one routine, so both give the same
        ' arrangement.
        ResetDiagramFormLayout()
    End Sub 'tsbResetLayout

#End Region

#Region "Form Layout Logic"

    Private Sub ResetDiagramFormLayout()
        ManageCommandDock()
        ' The property tabs are rebuilt first, because their visibility flags decide which pages
        ' exist when empty docks are checked at the end.
        ResetPropertyTabsLayout()
        ' Path resistance columns are hidden only for DC powerflow.
        ShowPathResistanceColumns = (myPRMSets.PowerflowType <> PRMSettings.PowerflowTypeEnum.DC)
        ccdControls.Controls.Add(cdtOverview)
        ' The overview dock is emptied before the overview and properties tabs are added back in a
        ' known order.
        ccdControls.Controls.Clear()
        cdtpOverview.Visible = True
        cdtOverview.Visible = True
        cdtOverview.Location = New Point(0, 0)
        cdtOverview.Dock = DockStyle.None
        cdtOverview.Size = New Size(cdtOverview.Width, 303)
        cdtOverview.TabPages.Add(cdtpOverview)
        cdtProperties.Visible = True
        cdtpProperties.Visible = True
        cdtProperties.TabPages.Add(cdtpProperties)
        ccdControls.Controls.Add(cdtOverview)
        ccdControls.Controls.Add(cdtProperties)
        ' The properties tab is placed directly under the overview, whose height is fixed at 303
        ' just above.
        cdtProperties.Location = New Point(0, cdtOverview.Bottom)
        cdtProperties.SelectedTab = cdtpProperties
        cdtProperties.AutoHiding = False
        cdtOverview.AutoHiding = False

        ' The Contains checks keep repeated resets from adding the dependency and find-nodes pages
        ' twice.
        If Not cdtDeps.TabPages.Contains(cdtpDependencies) Then cdtDeps.TabPages.Add(cdtpDependencies)
        If Not cdtDeps.TabPages.Contains(cdtpFindNodes) Then cdtDeps.TabPages.Add(cdtpFindNodes)
        cdtDeps.SelectedTab = cdtpDependencies
        ' Removing and re-adding docks the tab fresh in its container whether or not it was
        ' already there.
        ccdDeps.Controls.Remove(cdtDeps)
        ccdDeps.Controls.Add(cdtDeps)
        cdtDeps.Size = New Size(cdtDeps.Width, 200)
        cdtDeps.Visible = True
        cdtDeps.AutoHiding = True
        ccdDeps.Visible = True

        'Hide any command docks that do not contain visible docking tabs
        HideEmptyCommandDocks(Me)
    End Sub 'ResetDiagramFormLayout

    Private Sub ResetPropertyTabsLayout()
        Dim tpgs As C1.Win.C1Command.C1DockingTabPages = cdtProperties.TabPages
        ' Clearing and re-adding in one fixed order gives the same tab sequence on every reset;
        ' the Show flags below then choose which pages appear.
        If tpgs.Count > 0 Then tpgs.Clear()
        tpgs.Add(cdtpProperties)
        tpgs.Add(cdtpComplexOptions)
        tpgs.Add(cdtpGroupBoxProps)
        tpgs.Add(cdtpPreDefLoads)
        tpgs.Add(cdtpVarSel)
        tpgs.Add(cdtpVariables)
        tpgs.Add(cdtpPaths)
        tpgs.Add(cdtpVoltageAreas)
        tpgs.Add(cdtpSubGrids)
        ShowComplexOptionsTab = (TotalNumberDesignOptions > 0)
        ShowGroupBoxPropertiesTab = (myMicrogrid.NodeGroups.Count > 0)
        ' Predefined loads and the variable summary are offered only when the diagram has no
        ' realization.
        ShowPreDefLoadsTab = (_mgr Is Nothing)
        ShowVariableSelectionTab = IsResultsDiagram
        ShowVariableSummaryTab = (_mgr Is Nothing)
        ' The subgrid list is flagged for reload because its tab was just re-added.
        NeedsSubGridReload = True
    End Sub 'ResetPropertyTabsLayout

    Private Sub HideEmptyCommandDocks(cont As Control)
        Dim dock As C1.Win.C1Command.C1CommandDock = TryCast(cont, C1.Win.C1Command.C1CommandDock)
        If Not dock Is Nothing Then
            ' Starts as True and is cleared by the first child that is not a docking tab or that
            ' has pages, so a dock with no children at all is hidden.
            Dim containsNoVisibleTabs As Boolean = True
            For Each ctrl As Control In dock.Controls
                Dim tab As C1.Win.C1Command.C1DockingTab = TryCast(ctrl, C1.Win.C1Command.C1DockingTab)
                If tab Is Nothing Then
                    containsNoVisibleTabs = False
                    Exit For
                End If
                If tab.TabPages.Count > 0 Then containsNoVisibleTabs = False : Exit For
            Next
            ' This only ever hides docks; it never makes one visible again.
            If containsNoVisibleTabs Then dock.Visible = False
        Else
            ' Anything that is not a command dock is searched recursively, so nested docks
            ' anywhere under the control are found.
            For Each ctrl As Control In cont.Controls
                HideEmptyCommandDocks(ctrl)
            Next
        End If
    End Sub 'HideEmptyCommandDocks

#End Region

#Region "DesignOption Subs"

    Private ReadOnly Property TotalNumberDesignOptions As Integer
        Get
            Dim total As Integer = 0
            ' Gives 0 when no microgrid is loaded, so the tab-visibility checks that use it stay
            ' valid before loading.
            If Not myMicrogrid Is Nothing Then total += myMicrogrid.DesignOptions.Count
            Return total
        End Get
    End Property

    Private Sub mdo_ChangedColor(sender As IComplexOption, args As ModifiedValueWithUndoEventArgs(Of Color))
        ' A design option's colour change only repaints the items it owns, with no rebuild and no
        ' undo entry.
        ColorComplexOption(sender)
    End Sub 'mdo_ChangedColor

    ''' <summary>Checks the specified nodes and links and verifies that the specified attachment ports are correct and makes sure that no link has two link ports attached to the same MicrogridNode with the same side, angle, and distance.  This method is meant to be applied after the creation of a link or to correct inappropriate link ports.</summary>
    Private Sub AdjustPorts(inList As IEnumerable(Of Object))
        'First set all attachment points to valid values, which will also avoid any exact attachment point collisions
        For Each nodOrLink In inList
            ' First pass: each item is handled as a node, a link, or neither; for items that are
            ' neither, the overload with no arguments is called.
            Dim nod As GoNode = TryCast(nodOrLink, GoNode)
            If nod IsNot Nothing Then
                AdjustLinePorts(nod)
            Else
                Dim lnk As IGoLink = TryCast(nodOrLink, IGoLink)
                If lnk IsNot Nothing Then
                    AdjustLinePorts(lnk)
                Else : AdjustLinePorts()
                End If
            End If
        Next
        'Now find and fix all duplicate links
        Dim prs As New Common.Collections.HashSet(Of IGoLink)(10)
        ' Second pass: only MDTGoNode items are searched, and a link in the list is reached only
        ' through the nodes it attaches to; prs is shared across all nodes so duplicates can be
        ' found between them.
        For Each obj In inList
            Dim myNode As MDTGoNode = TryCast(obj, MDTGoNode)
            If myNode Is Nothing Then Continue For
            For Each lnk As IGoLink In myNode.Links
                ManageDuplicateLinePorts(lnk, prs)
            Next
        Next
    End Sub 'AdjustPorts

#End Region

#Region "Log/Highlighting Subs"

#End Region

#Region "Results Diagram Command Logic"

    Private ReadOnly Property HasPowerflowResults As Boolean
        Get
            ' True only when a matching solver run exists and its settings compute powerflow; a
            ' missing run counts as having no results.
            Dim sri = FindCurrentSRI()
            If sri Is Nothing OrElse Not sri.PRMSettings.WillComputePowerflow Then Return False Else Return True
        End Get
    End Property

    Private Function FindCurrentSRI() As SolverRunInfo
        Return FindSRI(_upgConfig)
    End Function 'FindCurrentSRI

    Private Shared Function GetConfigEntry(Of EntT)(dgConfig As CustomSavedData, name As String, [default] As EntT) As EntT
        ' A missing entry returns the default; an entry that exists with the wrong type fails in
        ' CType instead of falling back.
        Dim obj As Object = dgConfig.ConfigurationEntry(name)
        If obj Is Nothing Then Return [default]
        Return CType(obj, EntT)
    End Function


    Private Function FindSRI(upgConfig As DRANONO.SOSUpgradeConfiguration) As SolverRunInfo
        ' Returns the first solver run whose data holds a configuration keyed by this upgrade's
        ' GUID, checking every run, list and item in order; it gives Nothing when none matches.
        For Each sri In CurrentViewManager.SolverRunInfos
            For Each lst In sri.AllData.AllData
                For Each id In lst
                    If id.Configurations.ContainsKey(upgConfig.GUID) Then Return sri
                Next
            Next
        Next
        Return Nothing
    End Function 'FindSRI



#End Region

End Class 'ucDiagram
