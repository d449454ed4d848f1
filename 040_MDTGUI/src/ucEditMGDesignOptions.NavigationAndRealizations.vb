' Lets a microgrid design-options editor jump from a data object to its row in the right grid and
' tab, keep hosted "View/Edit" buttons in the options grid in step with bound rows, open modal
' editors for a bus and for an option's realizations, and fill the thermal-load grid's
' stored-configuration column from files on disk. NavigateToItem selects the owning option first,
' then hands the item to FindAndScroll over the bus-asset tabs or the design tabs. The
' realizations dialog works on its own undo stack, which is merged into this control's stack once
' the dialog closes. The stored-configuration combo is rebuilt before each edit of its column, and
' SetUnboundValue resolves the chosen text against the same list that rebuild fills.
Imports MDT.GUI.DataDisplayConstants
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports C1Common.FlexGrid
Imports System.Collections
Imports C1.Win.C1Command
Imports System.Collections.Generic
Imports System.IO
Imports Common.Entities.GUI
Imports Common.Identified
Imports Common.Tuples
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Windows
Imports Common.Units
Imports Common.Entities
Imports Common.Controls
Imports Common.Threading
Imports Common.Win32.Input


Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl


#Region "Properties and Variables"


#End Region 'Properties and Variables

#Region "Event Handlers"


#Region " Data Object Events "

    ''' <summary>
    ''' Detaches this control's handlers from a UPS before it stops being shown; a null UPS is
    ''' ignored. The name array is handed to the list-change helper as given.
    ''' </summary>
    Protected Overridable Sub RemoveUPSHandlers(ByVal ups As UninterruptiblePowerSupply)
        If ups IsNot Nothing Then
            RemoveUnreliableHandlers(ups)
            RemoveFragileHandlers(ups)

            UtilFuncs.RemoveAllListChangeEvents(ups, Me, New String() {"Specification"})
            UtilFuncs.RemoveAllAffiliatedValueEvents(ups, Me)
        End If
    End Sub

    ''' <summary>
    ''' Pairs with RemoveLoadSectionHandlers, so each load section attached here should later be
    ''' passed there once; both ignore a null section.
    ''' </summary>
    Protected Overridable Sub AddLoadSectionHandlers(ByVal ls As ILoadSection)
        If ls IsNot Nothing Then
            UtilFuncs.AddAllAffiliatedValueEvents(ls, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveLoadSectionHandlers(ByVal ls As ILoadSection)
        If ls IsNot Nothing Then
            UtilFuncs.RemoveAllAffiliatedValueEvents(ls, Me)
        End If
    End Sub

#End Region 'Data Object Event Handlers

#Region " Other Event Handlers "


#End Region 'Other Event Handlers

#End Region 'Event Handlers

#Region "Methods"

#Region " Overridden Methods "


    ''' <summary>
    ''' After the base handling, any cell still being edited in a grid registered through
    ''' InitializeGrid is finished.
    ''' </summary>
    Protected Overrides Sub OnUndoStackChanged()
        MyBase.OnUndoStackChanged()

        DoFinishEditingAllGrids()
    End Sub


#End Region 'Overridden Methods

#Region " Private Methods "

    ''' <summary>
    ''' Returns True when the item is recognised and shown. The casts are tried in order: design
    ''' option, bus option, then grid component. A bus option returns True even when it has no
    ''' owning option, while a grid component whose ComplexOption is not a MicrogridDesignOption
    ''' returns False. Bus entities are searched only in the bus-asset tabs and return False if not
    ''' found there; they never fall through to the design-level grids.
    ''' </summary>
    Private Function NavigateToItem(ByVal item As Object) As Boolean
        Dim opt As MicrogridDesignOption = TryCast(item, MicrogridDesignOption)
        If opt IsNot Nothing Then
            SelectOption(opt)
            Return True
        End If

        Dim bOpt As BusDesignOption = TryCast(item, BusDesignOption)
        If bOpt IsNot Nothing Then
            opt = bOpt.MicrogridDesignOption
            If opt IsNot Nothing Then
                SelectOption(opt)
            End If

            UtilFuncs.SelectAndScrollToRow(gridBusOpts, bOpt)
            Return True
        End If

        Dim grComp As IGridComponent = TryCast(item, IGridComponent)
        If grComp IsNot Nothing Then
            opt = TryCast(grComp.ComplexOption, MicrogridDesignOption)
            If opt Is Nothing Then
                Return False
            Else
                ' Selects the owning option first; the recursive call's result is not used.
                NavigateToItem(opt)
            End If

            Dim eBus As IBusEntity = TryCast(item, IBusEntity)
            If eBus IsNot Nothing Then
                ' Selects the bus-option row for the entity's bus and shows the bus-options tab
                ' before the asset tabs are searched.
                UtilFuncs.SelectAndScrollToRow(gridBusOpts, opt.BusOptions(eBus.Bus))
                cdtDes.SelectedTab = cdtpBusOpts

                ' The first grid that holds the item wins, so the order of these checks decides
                ' which tab is shown.
                If FindAndScroll(item, cdtpDGens, cdtBusAssets, gridDGens) Then Return True
                If FindAndScroll(item, cdtpNGGens, cdtBusAssets, gridNGGens) Then Return True
                If FindAndScroll(item, cdtpPGens, cdtBusAssets, gridPGens) Then Return True
                If FindAndScroll(item, cdtpSGens, cdtBusAssets, gridSGens) Then Return True
                If FindAndScroll(item, cdtpWGens, cdtBusAssets, gridWGens) Then Return True
                If FindAndScroll(item, cdtpHGens, cdtBusAssets, gridHGens) Then Return True
                If FindAndScroll(item, cdtpBats, cdtBusAssets, gridBats) Then Return True
                If FindAndScroll(item, cdtpUPSs, cdtBusAssets, gridUPSs) Then Return True
                If FindAndScroll(item, cdtpInvs, cdtBusAssets, gridInverters) Then Return True
                If FindAndScroll(item, cdtpLoads, cdtBusAssets, gridLoadSects) Then Return True
                Return False
            End If

            ' Non-bus components are looked for in the tabs of the main design docking tab.
            If FindAndScroll(item, cdtpLines, cdtDes, gridLines) Then Return True
            If FindAndScroll(item, cdtpTrans, cdtDes, gridTransformers) Then Return True
            If FindAndScroll(item, cdtpSwitches, cdtDes, gridSwitches) Then Return True
            If FindAndScroll(item, cdtpDTanks, cdtDes, gridDTanks) Then Return True
            If FindAndScroll(item, cdtpPTanks, cdtDes, gridPTanks) Then Return True
            If FindAndScroll(item, cdtpNodes, cdtDes, gridNodes) Then Return True
            If FindAndScroll(item, cdtpThermLoads, cdtDes, gridThermLoads) Then Return True
            If FindAndScroll(item, cdtpLineBreaks, cdtDes, gridNodeInserts) Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Scans the non-fixed rows and compares each bound item by reference, so a different object
    ''' with equal values does not match. With one fixed row and five rows in all, indices 1 to 4
    ''' are checked. On a hit it shows the given tab page in the given docking tab, then selects and
    ''' scrolls to the row.
    ''' </summary>
    Private Function FindAndScroll(ByVal item As Object, ByVal tp As C1DockingTabPage, ByVal cdt As C1DockingTab,
                                   ByVal grid As C1FlexGrid) As Boolean
        With grid.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim it As Object = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Object)(.Item(i))
                If it IsNot Nothing AndAlso it Is item Then
                    cdt.SelectedTab = tp
                    UtilFuncs.SelectAndScrollToRow(grid, it)
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' A null bus is ignored. The modal dialog gets the parent's subform utilities and is disposed
    ''' by the Using block when it closes; the bus-options grid is then repainted so changed values
    ''' appear.
    ''' </summary>
    Private Sub EditBus(ByVal b As Bus)
        If b Is Nothing Then Exit Sub

        Dim newStack As New UndoStack
        Dim parentUtils As SubformUtilities = UtilFuncs.GetParentSubformUtilites(Me)
        Using frmSetProps As New frmSetBusProperties(b, parentUtils)
            frmSetProps.ShowDialog()
        End Using

        gridBusOpts.Invalidate()
    End Sub

    ''' <summary>
    ''' Repaints the options grid when an option reports that its previous realizations no longer
    ''' hold.
    ''' </summary>
    Private Sub mdo_PreviousRealizationsInvalidated(ByVal sender As IComplexOption, ByVal evt As EventArgs)
        gridDesOpts.Invalidate()
    End Sub

    Private Sub DoFinishEditingAllGrids()
        For Each tie As FlexGridNoteEditorTie In _notesBinders
            tie.Grid.FinishEditing()
        Next
    End Sub

    ''' <summary>
    ''' The added and removed events share one handler, while the after and canceled events go to
    ''' the generic property handlers. RemoveRealizationHandlers detaches exactly the same six
    ''' pairs, so the two must be kept matched; attaching twice without removing would run each
    ''' handler twice.
    ''' </summary>
    Private Sub AddRealizationHandlers(ByVal toMDO As MicrogridDesignOption)
        If toMDO Is Nothing Then Return

        AddHandler toMDO.AddedTabooRealization, AddressOf mdo_AddedRemovedTabooRealization
        AddHandler toMDO.AfterAddingTabooRealization, AddressOf entity_AfterChangingProp
        AddHandler toMDO.AddTabooRealizationCanceled, AddressOf entity_ChangePropCanceled
        AddHandler toMDO.RemovedTabooRealization, AddressOf mdo_AddedRemovedTabooRealization
        AddHandler toMDO.AfterRemovingTabooRealization, AddressOf entity_AfterChangingProp
        AddHandler toMDO.RemoveTabooRealizationCanceled, AddressOf entity_ChangePropCanceled
    End Sub

    Private Sub RemoveRealizationHandlers(ByVal toMDO As MicrogridDesignOption)
        If toMDO Is Nothing Then Return

        RemoveHandler toMDO.AddedTabooRealization, AddressOf mdo_AddedRemovedTabooRealization
        RemoveHandler toMDO.AfterAddingTabooRealization, AddressOf entity_AfterChangingProp
        RemoveHandler toMDO.AddTabooRealizationCanceled, AddressOf entity_ChangePropCanceled
        RemoveHandler toMDO.RemovedTabooRealization, AddressOf mdo_AddedRemovedTabooRealization
        RemoveHandler toMDO.AfterRemovingTabooRealization, AddressOf entity_AfterChangingProp
        RemoveHandler toMDO.RemoveTabooRealizationCanceled, AddressOf entity_ChangePropCanceled
    End Sub

    ''' <summary>
    ''' Rebuilds the stored-configuration list before that column's editor opens, so files added to
    ''' the directory since the last edit appear.
    ''' </summary>
    Private Sub gridThermLoads_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridThermLoads.BeforeEdit

        Dim ind As Integer = gridThermLoads.Cols("StoredConfigCol").Index
        If e.Col = ind Then
            ReloadStoredThermalDataComboData()
        End If
    End Sub

    ''' <summary>
    ''' "&lt;None&gt;" clears the load's configuration. Any other text is matched against the
    ''' StringIDs loaded by the last ReloadStoredThermalDataComboData; with no match, nothing
    ''' changes.
    ''' </summary>
    Private Sub gridThermLoads_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridThermLoads.SetUnboundValue

        Dim tl As ThermalLoad = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ThermalLoad)(gridThermLoads, e.Row)
        If tl Is Nothing Then Return

        If e.Value.ToString() = "<None>" Then
            tl.StoredConfiguration = Nothing
            Exit Sub
        End If

        Dim selCfg As StoredTierLoadConfiguration = Nothing
        For Each cfg As StoredTierLoadConfiguration In _knownStoredThermalConfigs
            If cfg.StringID = e.Value.ToString() Then
                selCfg = cfg
                Exit For
            End If
        Next

        If selCfg IsNot Nothing Then
            Dim restCrs As System.Windows.Forms.Cursor = Cursor
            Me.Cursor = Cursors.WaitCursor
            Try
                ' The configuration is assigned only when loading logs no errors, but any
                ' non-empty log is shown, so warnings still appear after a successful load.
                Dim log As Log = selCfg.LoadConfigurationData(Nothing, True)
                If Not log.HasErrors Then tl.StoredConfiguration = selCfg
                If Not log.IsEmpty Then MMStoredThermalConfigReadFailed.Show(log)
            Finally
                ' The Finally restores the earlier cursor even if loading throws.
                Me.Cursor = restCrs
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Supplies the two unbound columns: the average-load column shows the second value of
    ''' LoadValues, and the stored-configuration column shows the configuration object. Other
    ''' columns, and rows with no bound load, are left untouched.
    ''' </summary>
    Private Sub gridThermLoads_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridThermLoads.GetUnboundValue

        Dim tl As ThermalLoad = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ThermalLoad)(gridThermLoads, e.Row)
        Dim avgCol As Integer = gridThermLoads.Cols("AvgLoadCol").Index
        If tl IsNot Nothing AndAlso e.Col = avgCol Then
            e.Value = tl.LoadValues.Second
        End If

        Dim storeCol As Integer = gridThermLoads.Cols("StoredConfigCol").Index
        If tl IsNot Nothing AndAlso e.Col = storeCol Then
            e.Value = tl.StoredConfiguration
        End If
    End Sub

    ''' <summary>
    ''' Clears the known list, then builds one configuration per *.msrd file in the directory, in
    ''' the order GetFiles returns them. The combo text starts with "&lt;None&gt;" and joins IDs
    ''' with pipes: for files with IDs A and B it becomes "&lt;None&gt;|A|B|" and is trimmed to
    ''' "&lt;None&gt;|A|B"; with no files it is just "&lt;None&gt;".
    ''' </summary>
    Private Sub ReloadStoredThermalDataComboData()
        Dim dirName As String = StoredThermalProfileDataDirectory
        _knownStoredThermalConfigs.Clear()
        Dim profFiles As String() = Directory.GetFiles(dirName, "*.msrd")

        Dim ComboStr As String = "<None>|"
        For Each fileName As String In profFiles
            Dim cfg As New StoredTierLoadConfiguration(fileName)
            _knownStoredThermalConfigs.Add(cfg)
            ComboStr = ComboStr & cfg.StringID & "|"
        Next
        ComboStr = ComboStr.Trim("|"c)

        Dim col As Column = gridThermLoads.Cols("StoredConfigCol")
        ' Assigns the list only when the text differs, so an unchanged list leaves the column as
        ' it is.
        If col.ComboList <> ComboStr Then col.ComboList = ComboStr
        col = Nothing
    End Sub

    ''' <summary>
    ''' Runs the common property-change handling, then repaints the BusStringID column so the new
    ''' name shows.
    ''' </summary>
    Private Sub bus_ChangedStringID(ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        entity_ChangedProp_ForAll(sender, args)
        gridBusOpts.Cols("BusStringID").Invalidate()
    End Sub

    ''' <summary>
    ''' Links each grid to its property-description constant; twenty grids are mapped, one entry per
    ''' grid.
    ''' </summary>
    Private Sub BuildPropDescMap()
        _descPropMap.Add(gridBats, BAT_PROP_DESC)
        _descPropMap.Add(gridBusOpts, BUS_OPT_PROP_DESC)
        _descPropMap.Add(gridDesOpts, OPT_PROP_DESC)
        _descPropMap.Add(gridDGens, DGEN_PROP_DESC)
        _descPropMap.Add(gridPGens, PGEN_PROP_DESC)
        _descPropMap.Add(gridLines, LINE_PROP_DESC)
        _descPropMap.Add(gridLoadSects, LOAD_PROP_DESC)
        _descPropMap.Add(gridThermLoads, TL_PROP_DESCS)
        _descPropMap.Add(gridNGGens, NGGEN_PROP_DESC)
        _descPropMap.Add(gridNodeInserts, INSERT_PROP_DESC)
        _descPropMap.Add(gridNodes, NODE_PROP_DESC)
        _descPropMap.Add(gridSGens, SGEN_PROP_DESC)
        _descPropMap.Add(gridTransformers, TRANS_PROP_DESC)
        _descPropMap.Add(gridUPSs, UPS_PROP_DESC)
        _descPropMap.Add(gridWGens, WGEN_PROP_DESC)
        _descPropMap.Add(gridHGens, HGEN_PROP_DESC)
        _descPropMap.Add(gridSwitches, SWITCH_PROP_DESC)
        _descPropMap.Add(gridDTanks, DTANK_PROP_DESC)
        _descPropMap.Add(gridPTanks, PTANK_PROP_DESC)
        _descPropMap.Add(gridInverters, INV_PROP_DESC)

    End Sub

    ''' <summary>
    ''' Applies the default grid setup, then ties a notes editor to the "Notes" column; these ties
    ''' are the list DoFinishEditingAllGrids walks.
    ''' </summary>
    Private Sub InitializeGrid(ByVal grid As C1FlexGrid)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(grid, True, True)
        _notesBinders.Add(New FlexGridNoteEditorTie(grid, "Notes"))
    End Sub


    ''' <summary>
    ''' Rebinds the options grid to the microgrid's design options, passing the empty-source
    ''' constant and the sort-applied callback for this item type.
    ''' </summary>
    Private Sub RebindOptionGrid()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridDesOpts, myMicrogrid.DesignOptions, EMPTY_OPT_SRC, AddressOf list_SortApplied(Of MicrogridDesignOption))
    End Sub

    Private Sub LoadViewRealizationButtons()
        ' The buttons on the grid come off before one goes on each option row, since a hosted button keeps its row.
        For i As Integer = gridDesOpts.Controls.Count - 1 To 0 Step -1
            Dim hc As HostedControlManager(Of Button) = TryCast(gridDesOpts.Controls(i).Tag, HostedControlManager(Of Button))
            If hc IsNot Nothing Then hc.Detach()
        Next
        With gridDesOpts.Rows
            For i As Integer = .Fixed To .Count - 1
                If .Item(i).DataSource IsNot Nothing Then
                    LoadViewRealizationButton(i)
                End If
            Next
        End With
    End Sub

    Private Sub LoadViewRealizationButton(ByVal forRow As Integer)
        'this thing is dependent upon the row and column remaining constant once it's been added to the row.

        Dim views As Integer = gridDesOpts.Cols("Realizations").Index
        ' The button is placed in the "Realizations" cell of the given row. Its manager is kept
        ' only in its Tag, which is where the click handler and FindButtonHost read the row back
        ' from.
        Dim newbtn As New Button
        newbtn.Text = "View/Edit"
        AddHandler newbtn.Click, AddressOf btnViewRealization_Click
        newbtn.Tag = New HostedControlManager(Of Button)(gridDesOpts, newbtn, forRow, views, 1, 1, -1)
    End Sub

    ''' <summary>
    ''' Detaches the button of every row that has lost its bound item; rows that still have one keep
    ''' theirs.
    ''' </summary>
    Private Sub ValidateViewRealizationButtons()
        Dim views As Integer = gridDesOpts.Cols("Realizations").Index

        With gridDesOpts.Rows
            For i As Integer = .Fixed To .Count - 1
                If .Item(i).DataSource Is Nothing Then
                    Dim b As HostedControlManager(Of Button) = FindButtonHost(i)
                    If b IsNot Nothing Then b.Detach()
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the manager of the first hosted button whose row index matches, or Nothing when that
    ''' row has no button.
    ''' </summary>
    Private Function FindButtonHost(ByVal forRow As Integer) As HostedControlManager(Of Button)
        For Each c As Object In gridDesOpts.Controls
            Dim btn As Button = TryCast(c, Button)
            If btn IsNot Nothing Then
                Dim hc As HostedControlManager(Of Button) = TryCast(btn.Tag, HostedControlManager(Of Button))
                If hc IsNot Nothing AndAlso hc.RowIndex = forRow Then
                    Return hc
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Ignores senders that are not buttons or that carry no manager. The dialog gets a fresh undo
    ''' stack but shares this control's change saver, change detector and UI configuration.
    ''' </summary>
    Private Sub btnViewRealization_Click(sender As Object, args As EventArgs)
        Dim btn As Button = TryCast(sender, Button)
        If btn Is Nothing Then Return

        Dim hc As HostedControlManager(Of Button) = TryCast(btn.Tag, HostedControlManager(Of Button))
        If hc Is Nothing Then Return

        Dim opt As MicrogridDesignOption = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of MicrogridDesignOption)(gridDesOpts, hc.RowIndex)
        Dim stack As New UndoStack()
        Dim subformUtil As New SubformUtilities(stack, Me.SubformUtilities.ChangeSaver, Me.SubformUtilities.ChangeDetector,
                                                Nothing, Me.SubformUtilities.UIConfiguration)

        ' Removing before the handlers are added again keeps them from being attached twice to an
        ' option that already had them. The error-check handlers added here are removed again
        ' before the dialog opens.
        RemoveRealizationHandlers(opt)
        'in case any entity has gotten put on by accident.
        AddHandler opt.AddedTabooRealization, AddressOf entity_ChangedProp_ForErrors
        AddHandler opt.RemovedTabooRealization, AddressOf entity_ChangedProp_ForErrors

        Using frmEdit As New frmDesignOptRealizations(opt, Nothing, subformUtil)
            ' This control's undo stack is off while the dialog runs, and its earlier state is
            ' restored in the Finally even if the dialog throws.
            Dim wasEn As Boolean = UndoStack.Enabled
            'do it this way, it doesn't include the error checking functionality that handling it otherwise will
            UndoStack.Enabled = False
            'in case any entity has gotten put on by accident.
            RemoveHandler opt.AddedTabooRealization, AddressOf entity_ChangedProp_ForErrors
            RemoveHandler opt.RemovedTabooRealization, AddressOf entity_ChangedProp_ForErrors
            AddRealizationHandlers(opt)
            Try
                frmEdit.ShowDialog()
            Finally
                UndoStack.Enabled = wasEn
            End Try

            ' Marks the control for an error check once the dialog closes, whether or not anything
            ' changed.
            NeedsErrorCheck = True
        End Using
        ' Redo entries are dropped from the dialog's stack before it is merged into this control's
        ' stack.
        stack.ClearRedos()
        UndoStack.Merge(stack)

        ' Only the EnumeratedSize cell of the edited row is repainted.
        Dim ecInd As Integer = gridDesOpts.Cols("EnumeratedSize").Index
        gridDesOpts.Invalidate(hc.RowIndex, ecInd)
    End Sub

    ''' <summary>
    ''' These four helpers share one RebindGrid call shape: the grid, its empty-source constant, and
    ''' a selector that picks the option's collection (lines, transformers, diesel tanks or propane
    ''' tanks).
    ''' </summary>
    Private Sub RebindLineGrid()
        RebindGrid(gridLines, EMPTY_LINE_SRC, Function(mdo) mdo.Lines)
    End Sub

    Private Sub RebindTransGrid()
        RebindGrid(gridTransformers, EMPTY_TRANS_SRC, Function(mdo) mdo.Transformers)
    End Sub

    Private Sub RebindDTankGrid()
        RebindGrid(gridDTanks, EMPTY_DTANK_SRC, Function(mdo) mdo.DieselTanks)
    End Sub

    Private Sub RebindPTankGrid()
        RebindGrid(gridPTanks, EMPTY_PTANK_SRC, Function(mdo) mdo.PropaneTanks)
    End Sub

#End Region 'Private Methods

#End Region 'Methods

End Class
