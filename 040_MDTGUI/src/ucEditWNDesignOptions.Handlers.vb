Imports System.ComponentModel.DataAnnotations

Imports Common.Databinding
Imports Common.Collections
Imports Common.Events

Imports MDT.Entities
Imports MDT.Entities.GUI

Imports DRANONO.GUI.Controls
Imports DRANONO.GUI

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1Common.FlexGrid
Imports Common.Entities.GUI

Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

#Region " Dependency Rules "

    ''' <summary>
    ''' Subscribes option-level events first, then the taboo realization events, then every child
    ''' already in the lists. A Nothing option is ignored. .NET events keep each added delegate, so
    ''' calling this twice for one option without RemoveOptionHandlers in between makes every
    ''' handler run twice.
    ''' </summary>
    Protected Overridable Sub AddOptionHandlers(ByVal wdo As WaterNetworkDesignOption)
        If wdo Is Nothing Then Return

        AddAllAffiliatedValueEvents(wdo, Me)
        ' The names pick which child lists report list changes to this control. The same array is
        ' passed in RemoveOptionHandlers, and the two must stay identical so that unsubscribing
        ' matches subscribing.
        AddAllListChangeEvents(wdo, Me, New String() {"WaterPump", "WaterValve", "WaterPipe", "WaterJunction", "WaterReservoir", "WaterStorageTank"})

        'deal with added/removed children
        AddHandler wdo.AddedWaterPump, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPump))(AddressOf wdo_AddedPump)
        AddHandler wdo.RemovedWaterPump, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPump))(AddressOf wdo_RemovedPump)
        AddHandler wdo.AddedWaterValve, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterValve))(AddressOf wdo_AddedValve)
        AddHandler wdo.RemovedWaterValve, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterValve))(AddressOf wdo_RemovedValve)
        AddHandler wdo.AddedWaterPipe, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPipe))(AddressOf wdo_AddedPipe)
        AddHandler wdo.RemovedWaterPipe, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPipe))(AddressOf wdo_RemovedPipe)
        AddHandler wdo.AddedWaterStorageTank, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterStorageTank))(AddressOf wdo_AddedTank)
        AddHandler wdo.RemovedWaterStorageTank, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterStorageTank))(AddressOf wdo_RemovedTank)
        AddHandler wdo.AddedWaterJunction, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterJunction))(AddressOf wdo_AddedJunction)
        AddHandler wdo.RemovedWaterJunction, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterJunction))(AddressOf wdo_RemovedJunction)
        AddHandler wdo.AddedWaterReservoir, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterReservoir))(AddressOf wdo_AddedReservoir)
        AddHandler wdo.RemovedWaterReservoir, New Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterReservoir))(AddressOf wdo_RemovedReservoir)

        'add handlers to all realizations
        AddRealizationHandlers(wdo)

        'add handlers to rezes, pumps, tanks
        For Each p As WaterPump In wdo.Pumps
            ' The loops only cover children present right now. Children added later get their
            ' handlers through wdo_AddedPump and the other Added* handlers wired above.
            AddPumpHandlers(p)
        Next

        For Each t As WaterStorageTank In wdo.Tanks
            AddTankHandlers(t)
        Next

        For Each v As WaterValve In wdo.Valves
            AddValveHandlers(v)
        Next

        For Each p As WaterPipe In wdo.Pipes
            AddWaterPipeHandlers(p)
        Next

        For Each r As WaterJunction In wdo.Junctions
            AddJunctionHandlers(r)
        Next

        For Each r As WaterReservoir In wdo.Reservoirs
            AddReservoirHandlers(r)
        Next

    End Sub

    ''' <summary>
    ''' Undoes AddOptionHandlers group by group and must be called before an option is dropped or
    ''' replaced. Otherwise the option keeps delegates pointing at this control. Unlike the Add
    ''' method, there is no Nothing check, and wdo.Pumps is read, so the caller must pass a real
    ''' option.
    ''' </summary>
    Protected Overridable Sub RemoveOptionHandlers(ByVal wdo As WaterNetworkDesignOption)
        RemoveAllAffiliatedValueEvents(wdo, Me)
        RemoveAllListChangeEvents(wdo, Me, New String() {"WaterPump", "WaterValve", "WaterPipe", "WaterJunction", "WaterReservoir", "WaterStorageTank"})

        'deal with added/removed children
        RemoveHandler wdo.AddedWaterPump, AddressOf wdo_AddedPump
        RemoveHandler wdo.RemovedWaterPump, AddressOf wdo_RemovedPump
        RemoveHandler wdo.AddedWaterValve, AddressOf wdo_AddedValve
        RemoveHandler wdo.RemovedWaterValve, AddressOf wdo_RemovedValve
        RemoveHandler wdo.AddedWaterPipe, AddressOf wdo_AddedPipe
        RemoveHandler wdo.RemovedWaterPipe, AddressOf wdo_RemovedPipe
        RemoveHandler wdo.AddedWaterStorageTank, AddressOf wdo_AddedTank
        RemoveHandler wdo.RemovedWaterStorageTank, AddressOf wdo_RemovedTank
        RemoveHandler wdo.AddedWaterJunction, AddressOf wdo_AddedJunction
        RemoveHandler wdo.RemovedWaterJunction, AddressOf wdo_RemovedJunction
        RemoveHandler wdo.AddedWaterReservoir, AddressOf wdo_AddedReservoir
        RemoveHandler wdo.RemovedWaterReservoir, AddressOf wdo_RemovedReservoir

        ' The taboo realization handlers are removed with the same delegate targets used in
        ' AddRealizationHandlers.
        RemoveRealizationHandlers(wdo)

        ' Only children still in the lists are visited here. A child removed earlier has already
        ' been unsubscribed by the matching wdo_Removed* handler.
        For Each p As WaterPump In wdo.Pumps
            RemovePumpHandlers(p)
        Next

        For Each t As WaterStorageTank In wdo.Tanks
            RemoveTankHandlers(t)
        Next

        For Each v As WaterValve In wdo.Valves
            RemoveValveHandlers(v)
        Next

        For Each p As WaterPipe In wdo.Pipes
            RemoveWaterPipeHandlers(p)
        Next

        For Each r As WaterJunction In wdo.Junctions
            RemoveJunctionHandlers(r)
        Next

        For Each r As WaterReservoir In wdo.Reservoirs
            RemoveReservoirHandlers(r)
        Next

    End Sub

    ''' <summary>
    ''' Serves both the add and the remove event for taboo realizations. The EnumeratedSize column
    ''' is invalidated so it repaints with the new list, and the change is then passed on to the
    ''' general property-change handler.
    ''' </summary>
    Protected Sub wdo_AddedRemovedTabooRealization(ByVal sender As IComplexOption, ByVal args As ModifiedListWithUndoEventArgs(Of String))
        Me.gridDesOpts.Cols("EnumeratedSize").Invalidate()
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub


    ''' <summary>
    ''' Each Added/Removed child handler passes args.Item to the matching per-type Add/Remove
    ''' method. A Nothing item falls through the guard in that method.
    ''' </summary>
    Protected Sub wdo_AddedPump(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
        AddPumpHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedPump(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
        RemovePumpHandlers(args.Item)
    End Sub

    Protected Sub wdo_AddedValve(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve))
        AddValveHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedValve(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve))
        RemoveValveHandlers(args.Item)
    End Sub

    Protected Sub wdo_AddedPipe(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
        AddWaterPipeHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedPipe(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
        RemoveWaterPipeHandlers(args.Item)
    End Sub

    Protected Sub wdo_AddedTank(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank))
        AddTankHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedTank(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank))
        RemoveTankHandlers(args.Item)
    End Sub

    Protected Sub wdo_AddedJunction(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterJunction))
        AddJunctionHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedJunction(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterJunction))
        RemoveJunctionHandlers(args.Item)
    End Sub

    Protected Sub wdo_AddedReservoir(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
        AddReservoirHandlers(args.Item)
    End Sub

    Protected Sub wdo_RemovedReservoir(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
        RemoveReservoirHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Pumps, valves, pipes and storage tanks get the same four subscriptions: unreliable, fragile,
    ''' list changes on Specification, and affiliated values. Junctions and reservoirs get only
    ''' affiliated values.
    ''' </summary>
    Protected Overridable Sub AddPumpHandlers(ByVal t As WaterPump)
        If t Is Nothing Then Return
        AddUnreliableHandlers(t)
        AddFragileHandlers(t)
        AddAllListChangeEvents(t, Me, New String() {"Specification"})
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Must remove exactly the set added in AddPumpHandlers, or the pump keeps calling into this
    ''' control.
    ''' </summary>
    Protected Overridable Sub RemovePumpHandlers(ByVal t As WaterPump)
        If t Is Nothing Then Return
        RemoveUnreliableHandlers(t)
        RemoveFragileHandlers(t)
        RemoveAllListChangeEvents(t, Me, New String() {"Specification"})
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Propane tanks get only the Specification list events and affiliated values, with no
    ''' unreliable or fragile handlers.
    ''' </summary>
    Protected Overridable Sub AddPropaneTankHandlers(ByVal t As PropaneTank)
        If t Is Nothing Then Exit Sub
        AddAllListChangeEvents(t, Me, New String() {"Specification"})
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemovePropaneTankHandlers(ByVal t As PropaneTank)
        If t Is Nothing Then Exit Sub
        RemoveAllListChangeEvents(t, Me, New String() {"Specification"})
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Nodes get affiliated value events only.
    ''' </summary>
    Protected Overridable Sub AddNodeHandlers(ByVal t As Node)
        If t Is Nothing Then Exit Sub

        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemoveNodeHandlers(ByVal t As Node)
        If t Is Nothing Then Exit Sub

        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Same subscription set as pumps, so the grids react the same way to valve edits.
    ''' </summary>
    Protected Overridable Sub AddValveHandlers(ByVal sw As WaterValve)
        If sw Is Nothing Then Exit Sub
        AddUnreliableHandlers(sw)
        AddFragileHandlers(sw)
        AddAllListChangeEvents(sw, Me, New String() {"Specification"})
        AddAllAffiliatedValueEvents(sw, Me)
    End Sub

    ''' <summary>
    ''' Mirror of AddValveHandlers. Keep the two lists of calls identical when either one changes.
    ''' </summary>
    Protected Overridable Sub RemoveValveHandlers(ByVal sw As WaterValve)
        If sw Is Nothing Then Exit Sub
        RemoveUnreliableHandlers(sw)
        RemoveFragileHandlers(sw)
        RemoveAllListChangeEvents(sw, Me, New String() {"Specification"})
        RemoveAllAffiliatedValueEvents(sw, Me)

    End Sub

    ''' <summary>
    ''' Same subscription set as pumps and valves, applied to each pipe.
    ''' </summary>
    Protected Overridable Sub AddWaterPipeHandlers(ByVal p As WaterPipe)
        If p Is Nothing Then Exit Sub
        AddUnreliableHandlers(p)
        AddFragileHandlers(p)
        AddAllListChangeEvents(p, Me, New String() {"Specification"})
        AddAllAffiliatedValueEvents(p, Me)
    End Sub

    Protected Overridable Sub RemoveWaterPipeHandlers(ByVal p As WaterPipe)
        If p Is Nothing Then Exit Sub
        RemoveUnreliableHandlers(p)
        RemoveFragileHandlers(p)
        RemoveAllListChangeEvents(p, Me, New String() {"Specification"})
        RemoveAllAffiliatedValueEvents(p, Me)
    End Sub

    ''' <summary>
    ''' Same subscription set as pumps, applied to storage tanks.
    ''' </summary>
    Protected Overridable Sub AddTankHandlers(ByVal t As WaterStorageTank)
        If t Is Nothing Then Exit Sub
        AddUnreliableHandlers(t)
        AddFragileHandlers(t)
        AddAllListChangeEvents(t, Me, New String() {"Specification"})
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemoveTankHandlers(ByVal t As WaterStorageTank)
        If t Is Nothing Then Exit Sub
        RemoveUnreliableHandlers(t)
        RemoveFragileHandlers(t)
        RemoveAllListChangeEvents(t, Me, New String() {"Specification"})
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Junctions carry no Specification list and no unreliable or fragile handlers here, only
    ''' affiliated values.
    ''' </summary>
    Protected Overridable Sub AddJunctionHandlers(ByVal t As WaterJunction)
        If t Is Nothing Then Exit Sub
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemoveJunctionHandlers(ByVal t As WaterJunction)
        If t Is Nothing Then Exit Sub
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Reservoirs, like junctions, get affiliated value events only.
    ''' </summary>
    Protected Overridable Sub AddReservoirHandlers(ByVal t As WaterReservoir)
        If t Is Nothing Then Exit Sub
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemoveReservoirHandlers(ByVal t As WaterReservoir)
        If t Is Nothing Then Exit Sub
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' After the base class handles the undo stack change, every grid registered through
    ''' InitializeGrid ends any edit in progress. Grids that never went through InitializeGrid are
    ''' not touched.
    ''' </summary>
    Protected Overrides Sub OnUndoStackChanged()
        MyBase.OnUndoStackChanged()
        'I HATE how I have to have this!!!  kludge.. MDT pts are working fine, D'OH!
        Me.DoFinishEditingAllGrids()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Walks the non-fixed rows and compares each bound item by reference. On the first match it
    ''' selects the tab page, scrolls the grid to that row and returns True. For example, with Fixed
    ''' = 1 and Count = 5, rows 1 through 4 are checked. If nothing matches it returns False and
    ''' leaves the selected tab unchanged.
    ''' </summary>
    Private Function FindAndScroll(ByVal item As Object, ByVal tp As C1DockingTabPage, ByVal cdt As C1DockingTab, ByVal grid As C1FlexGrid) As Boolean
        Dim g As RowCollection = grid.Rows
        Dim iFirst As Integer = g.Fixed
        For i As Integer = iFirst To g.Count - 1
            Dim o As Object = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Object)(g(i))
            ' Is tests identity, so an equal but different object does not match.
            If o IsNot Nothing AndAlso o Is item Then
                ' The tab is selected before scrolling so the grid being scrolled is the visible
                ' one.
                cdt.SelectedTab = tp
                UtilFuncs.SelectAndScrollToRow(grid, o)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Repaints the whole options grid so values that depend on earlier realizations are drawn
    ''' again.
    ''' </summary>
    Private Sub mdo_PreviousRealizationsInvalidated(ByVal sender As IComplexOption, ByVal evt As System.EventArgs)
        Me.gridDesOpts.Invalidate()
    End Sub

    ''' <summary>
    ''' Reaches only grids that have a FlexGridNoteEditorTie in _notesBinders.
    ''' </summary>
    Private Sub DoFinishEditingAllGrids()
        For Each b As FlexGridNoteEditorTie In _notesBinders
            b.Grid.FinishEditing()
        Next
    End Sub

    ''' <summary>
    ''' The added and removed taboo realization events share one handler. The After* and *Canceled
    ''' events go to the generic entity handlers, typed on IComplexOption.
    ''' </summary>
    Private Sub AddRealizationHandlers(ByVal toWDO As WaterNetworkDesignOption)
        If toWDO Is Nothing Then Return

        AddHandler toWDO.AddedTabooRealization, New Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String))(AddressOf wdo_AddedRemovedTabooRealization)
        AddHandler toWDO.AfterAddingTabooRealization, AddressOf Me.entity_AfterChangingProp(Of IComplexOption)
        AddHandler toWDO.AddTabooRealizationCanceled, AddressOf Me.entity_ChangePropCanceled(Of IComplexOption)
        AddHandler toWDO.RemovedTabooRealization, New Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String))(AddressOf wdo_AddedRemovedTabooRealization)
        AddHandler toWDO.AfterRemovingTabooRealization, AddressOf Me.entity_AfterChangingProp(Of IComplexOption)
        AddHandler toWDO.RemoveTabooRealizationCanceled, AddressOf Me.entity_ChangePropCanceled(Of IComplexOption)
    End Sub

    Private Sub RemoveRealizationHandlers(ByVal toWDO As WaterNetworkDesignOption)
        If toWDO Is Nothing Then Return

        ' A new delegate built here still removes the earlier subscription, because delegate
        ' equality compares target and method rather than the delegate instance.
        RemoveHandler toWDO.AddedTabooRealization, New Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String))(AddressOf wdo_AddedRemovedTabooRealization)
        RemoveHandler toWDO.AfterAddingTabooRealization, AddressOf Me.entity_AfterChangingProp(Of IComplexOption)
        RemoveHandler toWDO.AddTabooRealizationCanceled, AddressOf Me.entity_ChangePropCanceled(Of IComplexOption)
        RemoveHandler toWDO.RemovedTabooRealization, New Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String))(AddressOf wdo_AddedRemovedTabooRealization)
        RemoveHandler toWDO.AfterRemovingTabooRealization, AddressOf Me.entity_AfterChangingProp(Of IComplexOption)
        RemoveHandler toWDO.RemoveTabooRealizationCanceled, AddressOf Me.entity_ChangePropCanceled(Of IComplexOption)
    End Sub

    ''' <summary>
    ''' Keys each grid to the description constant for the entity type it shows, so lookups can
    ''' start from the grid.
    ''' </summary>
    Private Sub BuildPropDescMap()
        _descPropMap.Add(Me.gridDesOpts, OPT_PROP_DESC)
        _descPropMap.Add(Me.gridPumps, PUMP_PROP_DESC)
        _descPropMap.Add(Me.gridPipes, PIPE_PROP_DESC)
        _descPropMap.Add(Me.gridValves, VALVE_PROP_DESC)

        _descPropMap.Add(Me.gridTanks, TANK_PROP_DESC)
        _descPropMap.Add(Me.gridReservoirs, RESERVOIR_PROP_DESC)
        _descPropMap.Add(Me.gridJunctions, JUNCTION_PROP_DESC)
    End Sub

    ''' <summary>
    ''' Applies the default grid setup and ties a note editor to the "Notes" column. Storing the tie
    ''' in _notesBinders is what lets DoFinishEditingAllGrids reach this grid later.
    ''' </summary>
    Private Sub InitializeGrid(ByVal grid As C1FlexGrid)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(grid, True, True)

        'add note editing to the grid
        Dim tie As New FlexGridNoteEditorTie(grid, "Notes")
        _notesBinders.Add(tie)
    End Sub

    Private Sub RebindOptionGrid()
        ' Binds the options grid to the network's design options. EMPTY_OPT_SRC and
        ' list_SortApplied are handed to RebindGrid.
        Me.gridDesOpts.RebindGrid(Me.myWaterNet.DesignOptions, EMPTY_OPT_SRC, AddressOf Me.list_SortApplied)
    End Sub

    ''' <summary>
    ''' Only rows bound to an item get a button, so fixed rows and unbound rows stay empty.
    ''' </summary>
    Private Sub LoadViewRealizationButtons()
        Dim rows As C1.Win.C1FlexGrid.RowCollection = Me.gridDesOpts.Rows
        For i As Integer = rows.Fixed To rows.Count - 1
            If rows.Item(i).DataSource IsNot Nothing Then LoadViewRealizationButton(i)
        Next
    End Sub

    ''' <summary>
    ''' The button is hosted over the one cell at forRow in the Realizations column. Its
    ''' HostedControlManager is stored in btn.Tag, which is how FindButtonHost finds it again.
    ''' </summary>
    Private Sub LoadViewRealizationButton(ByVal forRow As Integer)
        Dim col As Integer = gridDesOpts.Cols("Realizations").Index
        Dim btn As Button = New Button()
        btn.Text = "View/Edit"
        AddHandler btn.Click, AddressOf Me.btnViewRealization_Click
        btn.Tag = New HostedControlManager(Of Button)(gridDesOpts, btn, forRow, col, 1, 1)
    End Sub

    ''' <summary>
    ''' Goes over the options grid rows and detaches the hosted button from any row that no longer
    ''' has a bound item. For each such row, only the first host FindButtonHost returns is detached.
    ''' </summary>
    Private Sub ValidateViewRealizationButtons()
        Dim col As Integer = gridDesOpts.Cols("Realizations").Index
        Dim rows As C1.Win.C1FlexGrid.RowCollection = Me.gridDesOpts.Rows
        For i As Integer = rows.Fixed To rows.Count - 1
            If rows.Item(i).DataSource Is Nothing Then
                'remove any if there, because they are messing with the data source shtuff, calling invis rows VERRRY bad news...!!!
                Dim btn As HostedControlManager(Of Button) = FindButtonHost(i)
                If (btn IsNot Nothing) Then btn.Detach()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches the options grid's child controls for a Button whose Tag is a HostedControlManager
    ''' with a matching RowIndex. It returns the first such host, or Nothing when none matches.
    ''' Buttons whose Tag is anything else are skipped.
    ''' </summary>
    Private Function FindButtonHost(ByVal forRow As Integer) As HostedControlManager(Of Button)
        For Each c As Control In Me.gridDesOpts.Controls
            Dim b As Button = TryCast(c, Button)
            If b IsNot Nothing Then
                Dim bc As HostedControlManager(Of Button) = TryCast(b.Tag, HostedControlManager(Of Button))
                If bc IsNot Nothing AndAlso bc.RowIndex = forRow Then
                    Return bc
                End If
            End If
        Next
        Return Nothing
    End Function


#End Region

#Region "Description Maps"

#End Region

#Region " Fields "

#End Region

End Class
