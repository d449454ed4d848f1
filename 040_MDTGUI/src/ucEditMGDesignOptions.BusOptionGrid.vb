' Keeps the child equipment grids in step with the row selected in the bus design option grid, and
' feeds the grids' unbound columns. Changing the bus option selection rebinds every child grid
' through RebindBusOptionGrid, with a lambda that picks the matching collection from the selected
' BusDesignOption. When no bound option is selected, each grid is bound to its empty placeholder
' list and disabled. Key presses in the child grids are routed the same way: the selected option
' in the owning grid supplies the keyed collection that copy, paste and delete act on. Microgrid
' design option add, remove and move events push undo packs and set NeedsErrorCheck, and
' transformer drags and sorts act on the underlying collection rather than on the grid rows.
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Windows.Forms
Imports MDT.AC
Imports MDT.Entities
Imports MDT.Reliability
Imports MDT.Reliability.Simulation

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region " Editing init methods and fields"

#Region " Field init methods and fields "

#Region " Grid Mgnt  "

#Region " Public to Private (C1Grids setup) "

#Region " Bus Opts "

    ''' <summary>
    ''' Rebinds all ten child grids first, so each one shows either the new option's collections or
    ''' its empty source. Only after that does it enable or disable them as a group, based on
    ''' whether a bound option is selected.
    ''' </summary>
    Private Sub gridBusOpts_SelChange(sender As Object, e As EventArgs) Handles gridBusOpts.SelChange
        Me.RebindDGenGrid()
        Me.RebindPGenGrid()
        Me.RebindNGGenGrid()
        Me.RebindWGenGrid()
        Me.RebindHGenGrid()
        Me.RebindSGenGrid()
        Me.RebindBatGrid()
        Me.RebindInverterGrid()
        Me.RebindUPSGrid()
        Me.RebindLoadGrid()

        ' False when the selected row does not resolve to a BusDesignOption, for example when
        ' nothing is selected. The child grids are then disabled, so they cannot be edited while
        ' they show only the empty placeholder lists.
        Dim addName As Boolean = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)(Me.gridBusOpts) IsNot Nothing
        Me.gridDGens.Enabled = addName
        Me.gridPGens.Enabled = addName
        Me.gridNGGens.Enabled = addName
        Me.gridWGens.Enabled = addName
        Me.gridHGens.Enabled = addName
        Me.gridSGens.Enabled = addName
        Me.gridBats.Enabled = addName
        Me.gridInverters.Enabled = addName
        Me.gridUPSs.Enabled = addName
        Me.gridLoadSects.Enabled = addName
    End Sub

    ''' <summary>
    ''' Shared rebinding routine for each bus option child grid. It reads the selected
    ''' BusDesignOption from gridBusOpts and uses bindListExt to get that option's collection of
    ''' EntityT. It then passes the result, the empty source, and the control's list_SortApplied
    ''' handler for EntityT to RebindGrid.
    ''' </summary>
    Private Sub RebindBusOptionGrid(Of EntityT)(
        ByVal grid As C1FlexGrid,
        ByVal emptySource As Common.Collections.IList(Of EntityT),
        ByVal bindListExt As Func(Of BusDesignOption, Common.Collections.IList(Of EntityT))
    )
        Dim rowItem As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)(Me.gridBusOpts)

        ' Starts from the empty placeholder, so the grid gets a real list even when no option is
        ' selected and bindListExt is never invoked.
        Dim src As Common.Collections.IList(Of EntityT) = emptySource
        If rowItem IsNot Nothing Then
            src = bindListExt.Invoke(rowItem)
        End If
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of EntityT)(grid, src, emptySource,
                             AddressOf Me.list_SortApplied(Of EntityT))
    End Sub

    ''' <summary>
    ''' Each Rebind*Grid method only supplies the grid, its empty placeholder and the property of
    ''' BusDesignOption that the grid lists. To add a new equipment grid, follow this pattern and
    ''' also add it to gridBusOpts_SelChange.
    ''' </summary>
    Private Sub RebindDGenGrid()
        Me.RebindBusOptionGrid(Of DieselGenerator)(Me.gridDGens, EMPTY_DGEN_SRC,
                                            Function(bdo As BusDesignOption) _
                                                bdo.DieselGenerators)
    End Sub

    Private Sub RebindPGenGrid()
        Me.RebindBusOptionGrid(Of PropaneGenerator)(Me.gridPGens, EMPTY_PGEN_SRC,
                                                   Function(bdo As BusDesignOption) _
                                                       bdo.PropaneGenerators)
    End Sub

    Private Sub RebindNGGenGrid()
        Me.RebindBusOptionGrid(Of NaturalGasGenerator)(Me.gridNGGens, EMPTY_NGGEN_SRC,
                                                      Function(bdo As BusDesignOption) _
                                                          bdo.NaturalGasGenerators)
    End Sub

    Private Sub RebindWGenGrid()
        Me.RebindBusOptionGrid(Of WindGenerator)(Me.gridWGens, EMPTY_WGEN_SRC,
                                                 Function(bdo As BusDesignOption) _
                                                     bdo.WindGenerators)
    End Sub

    Private Sub RebindHGenGrid()
        Me.RebindBusOptionGrid(Of HydroGenerator)(Me.gridHGens, EMPTY_HGEN_SRC,
                                                 Function(bdo As BusDesignOption) _
                                                     bdo.HydroGenerators)
    End Sub

    Private Sub RebindSGenGrid()
        Me.RebindBusOptionGrid(Of SolarGenerator)(Me.gridSGens, EMPTY_SGEN_SRC,
                                                  Function(bdo As BusDesignOption) _
                                                      bdo.SolarGenerators)
    End Sub

    Private Sub RebindBatGrid()
        Me.RebindBusOptionGrid(Of Battery)(Me.gridBats, EMPTY_BAT_SRC,
                                            Function(bdo As BusDesignOption) _
                                                bdo.Batteries)
    End Sub

    Private Sub RebindInverterGrid()
        Me.RebindBusOptionGrid(Of Inverter)(Me.gridInverters, EMPTY_INV_SRC,
                                            Function(bdo As BusDesignOption) _
                                                bdo.Inverters)
    End Sub

    Private Sub RebindUPSGrid()
        Me.RebindBusOptionGrid(Of UninterruptiblePowerSupply)(Me.gridUPSs, EMPTY_UPS_SRC,
                                                Function(bdo As BusDesignOption) _
                                                    bdo.UninterruptiblePowerSupplies)
    End Sub

    ''' <summary>
    ''' Load sections are bound through the ILoadSection interface rather than a concrete class, so
    ''' the grid's columns must use members available on that interface.
    ''' </summary>
    Private Sub RebindLoadGrid()
        Me.RebindBusOptionGrid(Of ILoadSection)(Me.gridLoadSects, EMPTY_LOAD_SRC,
                                                Function(bdo As BusDesignOption) _
                                                    bdo.LoadSections)
    End Sub

    ''' <summary>
    ''' BusStringID is an unbound column. Its text comes from the Bus of the row's option, reached
    ''' through BusEntity, and is shown as an empty string when the option has no bus. Rows with no
    ''' bound item, and all other columns, are left to the grid's normal handling.
    ''' </summary>
    Private Sub gridBusOpts_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridBusOpts.GetUnboundValue
        Dim rowItem As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of BusDesignOption)(Me.gridBusOpts, e.Row)
        If rowItem IsNot Nothing Then
            ' The column index is looked up by name on each call, so renaming the column key in
            ' the designer would break this lookup.
            Dim col As Integer = Me.gridBusOpts.Cols("BusStringID").Index
            If e.Col = col Then
                e.Value = If(DirectCast(rowItem, BusEntity).Bus Is Nothing,
                             String.Empty, DirectCast(rowItem, BusEntity).Bus.StringID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes an edited BusStringID back to the option's Bus. When the option has no bus, the typed
    ''' value is not stored anywhere and the cell will show an empty string again on the next read.
    ''' </summary>
    Private Sub gridBusOpts_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridBusOpts.SetUnboundValue
        Dim rowItem As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of BusDesignOption)(Me.gridBusOpts, e.Row)
        If rowItem IsNot Nothing Then
            Dim col As Integer = Me.gridBusOpts.Cols("BusStringID").Index
            If e.Col = col Then
                Dim bus As Bus = DirectCast(rowItem, BusEntity).Bus
                If bus IsNot Nothing Then
                    bus.StringID = e.Value.ToString()
                End If
            End If
        End If
    End Sub

#End Region

#End Region

#End Region

#End Region

#Region " Control event handlers "

#Region " buttons "

#Region " design options "

    ''' <summary>
    ''' A newly added design option gets its event handlers attached before its undo pack is pushed.
    ''' The view realization buttons are then reloaded, because the set of options has changed.
    ''' </summary>
    Private Sub myMicrogrid_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddedDesignOption
        Me.AddOptionHandlers(args.Item)

        Me.NeedsErrorCheck = True

        Me.UndoStack.Push(args.UndoPack)
        'Set view realization button, if applicable
        Me.LoadViewRealizationButtons()
    End Sub

    ''' <summary>
    ''' Shows the reasons the add was refused, under the MMAddFailed message. NeedsErrorCheck is
    ''' still set, so a refused add also triggers an error recheck.
    ''' </summary>
    Private Sub myMicrogrid_AddDesignOptionCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddDesignOptionCanceled

        Me.DisplayCancellationReasons(args, MMAddFailed)

        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Mirrors the added handler: RemoveOptionHandlers undoes what AddOptionHandlers attached. The
    ''' realization buttons are validated here instead of reloaded.
    ''' </summary>
    Private Sub myMicrogrid_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
        Me.RemoveOptionHandlers(args.Item)

        Me.NeedsErrorCheck = True

        Me.UndoStack.Push(args.UndoPack)
        'Set view realization button, if applicable
        Me.ValidateViewRealizationButtons()
    End Sub

    Private Sub myMicrogrid_RemoveDesignOptionCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemoveDesignOptionCanceled

        Me.DisplayCancellationReasons(args, MMRemoveFailed)

        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' A reorder of design options is treated like any other property change, so the generic change
    ''' handler updates the display.
    ''' </summary>
    Private Sub myMicrogrid_MovedDesignOption(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.MovedDesignOption
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary>
    ''' A refused move goes through the same generic cancellation path used for refused property
    ''' changes.
    ''' </summary>
    Private Sub myMicrogrid_MoveDesignOptionCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.MoveDesignOptionCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

#End Region

#End Region

#Region " Grids "

#Region " Option Grids "

#Region " Micro Options (Design Options) "

    ''' <summary>
    ''' The grid's own row drag is always cancelled; the move is made on the selected design
    ''' option's Transformers collection instead. Grid rows are turned into list indices by
    ''' subtracting the fixed rows. For example, with one fixed header row, dragging grid row 3 to
    ''' position 1 calls Move(2, 0).
    ''' </summary>
    Private Sub gridTransformers_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTransformers.BeforeDragRow
        'It should be unnecessary to save the row prior to performing the move, but do so anyways. (First, this
        ' enables catching an error if the move cannot be done until the item is correctly populated and saved.
        ' Second, saving will also result in the re-display of the design option row due to the changed property,
        ' updating it for the current entity array in Microgrid.Entities.
        Dim mgDesOpt As MicrogridDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of MicrogridDesignOption)(Me.gridDesOpts)
        ' Without a selected design option there is no collection to move within, so the drag is
        ' cancelled and nothing changes.
        If mgDesOpt Is Nothing Then
            'Should occur rarely, but since the grid is unbound, must check
            e.Cancel = True
            Return
        End If

        'Using information from e, move the object referred to in e 
        e.Cancel = True
        ' Rows.Fixed counts the header rows, which have no list item behind them.
        Dim fixedRows As Integer = Me.gridTransformers.Rows.Fixed
        mgDesOpt.Transformers.Move(e.Row - fixedRows, e.Position - fixedRows)
    End Sub

    ''' <summary>
    ''' Before a transformer sort, BeforeGridSort is given the _transformerSortUndo field, the word
    ''' "transformer" and the sorted column's caption. AfterSort reads the same field, so this
    ''' handler must run first and the two must share that field.
    ''' </summary>
    Private Sub gridTransformers_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTransformers.BeforeSort
        UtilFuncs.BeforeGridSort(Of Transformer)(Me.gridTransformers,
                                                 Me._transformerSortUndo,
                                                 "transformer",
                                                 Me.gridTransformers.Cols(e.Col).Caption)
    End Sub
    ''' <summary>
    ''' Completes the sort using the _transformerSortUndo state prepared in BeforeSort.
    ''' </summary>
    Private Sub gridTransformers_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTransformers.AfterSort
        Me.AfterGridSort(Of Transformer)(Me.gridTransformers, Me._transformerSortUndo)
    End Sub

#End Region

#Region " KeyDown Event "

    ''' <summary>
    ''' Common key handler for the grids that list items belonging to a selected option. It finds
    ''' the selected option in optGrid, gets its keyed collection through bindListExt, and offers
    ''' the key to HandleCopyPaste first. If that does not handle it and the key is Delete, it
    ''' deletes the selected rows of kdGrid from the collection. The key counts as handled only when
    ''' at least one item was removed.
    ''' </summary>
    Private Sub KeyDownOptionGrid(Of OptionT As Entity, EntityT As Entity)(
                ByVal optGrid As C1FlexGrid,
                ByVal kdGrid As C1FlexGrid,
                ByVal bindListExt As Func(Of OptionT, IKeyedCollectionWithUndo(Of Guid, EntityT)),
                ByVal e As KeyEventArgs,
                ByVal entTypeName As String
            )
        Dim optRowItem As OptionT = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of OptionT)(optGrid)
        ' With no option selected, the key is left unhandled and passes on to the grid.
        If optRowItem IsNot Nothing Then
            Dim src As IKeyedCollectionWithUndo(Of Guid, EntityT) = bindListExt.Invoke(optRowItem)
            Me.HandleCopyPaste(Of EntityT)(kdGrid, src, entTypeName, e)
            If Not e.Handled AndAlso e.KeyCode = Keys.Delete Then
                ' The option's type and ID string is passed to describe which option the deleted
                ' items came from.
                e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, EntityT)(kdGrid, src, entTypeName,
                                                           optRowItem.GetTypeAndIDString(), Nothing, False) > 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' The switch, node, node insertion and transformer grids use the microgrid design option grid
    ''' as their owner. The generator, battery, UPS and inverter grids below use the bus option grid
    ''' instead.
    ''' </summary>
    Private Sub gridSwitches_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSwitches.KeyDown
        Me.KeyDownOptionGrid(Of MicrogridDesignOption, Switch)(Me.gridDesOpts, Me.gridSwitches,
                                                                Function(mdo As MicrogridDesignOption) mdo.Switches,
                                                                e, "Switch")
    End Sub

    Private Sub gridNodes_KeyDown(sender As Object, e As KeyEventArgs) Handles gridNodes.KeyDown
        Me.KeyDownOptionGrid(Of MicrogridDesignOption, Node)(Me.gridDesOpts, Me.gridNodes,
                                                              Function(mdo As MicrogridDesignOption) mdo.Nodes,
                                                              e, "Node")
    End Sub

    Private Sub gridNodeInserts_KeyDown(sender As Object, e As KeyEventArgs) Handles gridNodeInserts.KeyDown
        Me.KeyDownOptionGrid(Of MicrogridDesignOption, MicrogridDesignOptionNodeInsertion)(Me.gridDesOpts, Me.gridNodeInserts,
                                                                                   Function(mdo As MicrogridDesignOption) mdo.NodeInsertions,
                                                                                   e, "Node Insertion")
    End Sub

    Private Sub gridTransformers_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTransformers.KeyDown
        Me.KeyDownOptionGrid(Of MicrogridDesignOption, Transformer)(Me.gridDesOpts, Me.gridTransformers,
                                                                    Function(mdo As MicrogridDesignOption) mdo.Transformers,
                                                                    e, "Transformer")
    End Sub

#End Region

#Region " Solo Options "

    ''' <summary>
    ''' Bus option equipment grids differ only in entity type, collection property and the display
    ''' name used in messages.
    ''' </summary>
    Private Sub gridDGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridDGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, DieselGenerator)(Me.gridBusOpts, Me.gridDGens,
                                                                   Function(bdo As BusDesignOption) bdo.DieselGenerators,
                                                                   e, "Diesel Generator")
    End Sub

    Private Sub gridPGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, PropaneGenerator)(Me.gridBusOpts, Me.gridPGens,
                                                                   Function(bdo As BusDesignOption) bdo.PropaneGenerators,
                                                                   e, "Propane Generator")
    End Sub

    Private Sub gridNGGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridNGGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, NaturalGasGenerator)(Me.gridBusOpts, Me.gridNGGens,
                                                                       Function(bdo As BusDesignOption) bdo.NaturalGasGenerators,
                                                                       e, "Natural Gas Generator")
    End Sub

    Private Sub gridSGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, SolarGenerator)(Me.gridBusOpts, Me.gridSGens,
                                                                 Function(bdo As BusDesignOption) bdo.SolarGenerators,
                                                                 e, "Solar Generator")
    End Sub

    Private Sub gridWGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridWGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, WindGenerator)(Me.gridBusOpts, Me.gridWGens,
                                                                Function(bdo As BusDesignOption) bdo.WindGenerators,
                                                                e, "Wind Generator")
    End Sub

    Private Sub gridHGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridHGens.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, HydroGenerator)(Me.gridBusOpts, Me.gridHGens,
                                                                 Function(bdo As BusDesignOption) bdo.HydroGenerators,
                                                                 e, "Hydro Generator")
    End Sub

    Private Sub gridBats_KeyDown(sender As Object, e As KeyEventArgs) Handles gridBats.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, Battery)(Me.gridBusOpts, Me.gridBats,
                                                          Function(bdo As BusDesignOption) bdo.Batteries,
                                                          e, "Battery")
    End Sub

    Private Sub gridUPSs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridUPSs.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, UninterruptiblePowerSupply)(Me.gridBusOpts, Me.gridUPSs,
                                                                             Function(bdo As BusDesignOption) bdo.UninterruptiblePowerSupplies,
                                                                             e, "UPS")
    End Sub

    Private Sub gridInverters_KeyDown(sender As Object, e As KeyEventArgs) Handles gridInverters.KeyDown
        Me.KeyDownOptionGrid(Of BusDesignOption, Inverter)(Me.gridBusOpts, Me.gridInverters,
                                                          Function(bdo As BusDesignOption) bdo.Inverters,
                                                          e, "Inverter")
    End Sub

#End Region

#End Region

#Region " GetUnboundCellValue "

#Region " Failure Mode/Fragility Curve "

    ''' <summary>
    ''' Tries the failure mode column first and then the fragility curve column. OrElse stops at the
    ''' first one that fills the cell, and the result is True only when one of them did.
    ''' </summary>
    Private Function GetGridUnrelUnboundValue(ByVal grid As C1FlexGrid,
                                              ByVal e As UnboundValueEventArgs) As Boolean
        Return (Me.GetGridFailModeUnboundValue(grid, e) OrElse
                Me.GetGridFragCurveUnboundValue(grid, e))
    End Function

    ''' <summary>
    ''' Returns False when the row has no IUnreliable item or the column is not FailModes, so the
    ''' caller can try other columns. The cell text is built from the item's FailureModes.
    ''' </summary>
    Private Function GetGridFailModeUnboundValue(ByVal grid As C1FlexGrid,
                                                 ByVal e As UnboundValueEventArgs) As Boolean
        Dim col As Integer = grid.Cols("FailModes").Index
        Dim rowItem As IUnreliable(Of FailureMode) = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IUnreliable(Of FailureMode))(grid, e.Row)

        If rowItem Is Nothing Then
            Return False
        End If

        If e.Col = col Then
            e.Value = GetFailModeCellText(rowItem.FailureModes)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works the same way as the failure mode lookup, but for IFragile items and the FragCurves
    ''' column.
    ''' </summary>
    Private Function GetGridFragCurveUnboundValue(ByVal grid As C1FlexGrid,
                                                  ByVal e As UnboundValueEventArgs) As Boolean
        Dim col As Integer = grid.Cols("FragCurves").Index
        Dim rowItem As IFragile = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IFragile)(grid, e.Row)

        If rowItem Is Nothing Then
            Return False
        End If

        If e.Col = col Then
            e.Value = GetFragCurveCellText(rowItem.FragilityCurves)
            Return True
        End If
        Return False
    End Function
#End Region

#Region " Specification Column(s) "

    ''' <summary>
    ''' Fills the two specification columns for any entity that has specifications. The
    ''' Specifications column shows the StringID of the only spec when there is one, or a count such
    ''' as "3 Specification Options" when there are three. With no specs, the value is left unset
    ''' but True is still returned, so callers do not go on to try other columns. The baseline
    ''' column shows BaselineSpecification directly.
    ''' </summary>
    Private Shared Function GetGridSpecColUnboundValue(Of SpecT As Specification, EntityT As ISpecified(Of SpecT))(
            ByVal grid As C1FlexGrid,
            ByVal e As UnboundValueEventArgs
        ) As Boolean
        ' Both columns are looked up by key, so every grid passed here must define
        ' SpecificationsCol and BaselineSpecCol.
        Dim specCol As Integer = grid.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = grid.Cols("BaselineSpecCol").Index

        Dim ent As EntityT = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EntityT)(grid, e.Row)
        If ent Is Nothing Then
            Return False
        End If

        If e.Col = specCol Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, SpecT) = ent.Specifications
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
            Return True
        ElseIf e.Col = baseSpecCol Then
            e.Value = ent.BaselineSpecification
            Return True
        End If
        Return False
    End Function

#End Region

#Region " Solo Options "

    ''' <summary>
    ''' Specification columns are tried first, and only when they do not fill the cell is the
    ''' failure mode or fragility curve column tried. The result of that second lookup is not needed
    ''' here.
    ''' </summary>
    Private Sub gridSwitches_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSwitches.GetUnboundValue
        If Not GetGridSpecColUnboundValue(Of SwitchSpec, Switch)(Me.gridSwitches, e) Then
            Me.GetGridUnrelUnboundValue(Me.gridSwitches, e)
        End If
    End Sub

#End Region

#End Region

#End Region

#End Region

#Region " Private to Public (file setters/getters, others?) "

#Region " Transformers "

    ''' <summary>
    ''' Uses the same two-step lookup as the switches grid, with TransformerSpec as the
    ''' specification type.
    ''' </summary>
    Private Sub gridTransformers_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridTransformers.GetUnboundValue
        If Not GetGridSpecColUnboundValue(Of TransformerSpec, Transformer)(Me.gridTransformers, e) Then
            Me.GetGridUnrelUnboundValue(Me.gridTransformers, e)
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
