' Connects the custom drop-down controls on this editor's C1FlexGrid grids to the selector and
' editor controls they host. When a drop-down opens, its editor gets focus. Some editors also get
' context first, such as the selected design option or bus option, and the current row item's
' present value. When a drop-down closes, the handler acts only if the grid's current column is
' the one that drop-down serves. It either writes the editor's choice to the current row's bound
' item and invalidates the row, or rebuilds the cell text by calling the grid's own
' GetUnboundValue handler and copying the result into the drop-down's Value. Tank replacements are
' grouped in an UndoPack. The two BeforeEdit helpers report whether the fail-mode or fragility
' editor was prepared for a cell.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Undoing
Imports MDT.UserRoles

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region " DropDown Events "


#Region " Diesel Generators "

    ''' <summary>
    ''' Gives the selector the design option selected in gridDesOpts so it has the context for its
    ''' thermal loads, focuses it, then preselects the thermal load of the diesel generator in
    ''' gridDGens' current row. If no design option row is bound, the selector is left as it was.
    ''' </summary>
    Private Sub cddcDGenThermalLoad_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcDGenThermalLoad.DropDownOpened
        Dim MGDesignOption = GetBoundRowItem(Of MicrogridDesignOption)(gridDesOpts, gridDesOpts.Row)
        If MGDesignOption IsNot Nothing Then
            Dim dieselGen = GetBoundRowItem(Of DieselGenerator)(gridDGens, gridDGens.Row)
            _dgThermLoadSelector.MicrogridDesignOption = MGDesignOption
            _dgThermLoadSelector.GrabFocus()
            _dgThermLoadSelector.SelectedThermalLoad = dieselGen.ThermalLoad
        End If
    End Sub

    ''' <summary>
    ''' Writes the selector's choice to the diesel generator of the current row, but only while the
    ''' current column is ThermalLoad. For example, if ThermalLoad is column 5 and the cursor is in
    ''' column 3, nothing changes. The selection is read first, then the cell edit is ended with
    ''' FinishEditing(True), and then the value is assigned.
    ''' </summary>
    Private Sub cddcDGenThermalLoad_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
               Handles cddcDGenThermalLoad.DropDownClosed
        Dim ThermalLoadseCol = gridDGens.Cols("ThermalLoad").Index
        Dim col = gridDGens.Col
        If col = ThermalLoadseCol Then
            Dim row = gridDGens.Row
            Dim dieselGen = GetBoundRowItem(Of DieselGenerator)(gridDGens, row)
            If dieselGen IsNot Nothing Then
                Dim ThermalLoad = _dgThermLoadSelector.SelectedThermalLoad
                gridDGens.FinishEditing(True)
                If col = ThermalLoadseCol Then dieselGen.ThermalLoad = ThermalLoad
                ' Invalidating the row makes the grid redraw the cell with the newly assigned
                ' load.
                gridDGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Diesel Generators

#Region " Propane Generators "

    ''' <summary>
    ''' Same steps as the diesel generator handler, for the propane generator row in gridPGens,
    ''' using its own selector.
    ''' </summary>
    Private Sub cddcPGenThermalLoad_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcPGenThermalLoad.DropDownOpened
        Dim MGDesignOption = GetBoundRowItem(Of MicrogridDesignOption)(gridDesOpts, gridDesOpts.Row)
        If MGDesignOption IsNot Nothing Then
            Dim PropGen = GetBoundRowItem(Of PropaneGenerator)(gridPGens, gridPGens.Row)
            _pgThermLoadSelector.MicrogridDesignOption = MGDesignOption
            _pgThermLoadSelector.GrabFocus()
            _pgThermLoadSelector.SelectedThermalLoad = PropGen.ThermalLoad
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen load to the propane generator in the current row only when the ThermalLoad
    ''' column is current, then redraws that row.
    ''' </summary>
    Private Sub cddcPGenThermalLoad_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
               Handles cddcPGenThermalLoad.DropDownClosed
        Dim ThermalLoadseCol = gridPGens.Cols("ThermalLoad").Index
        Dim col = gridPGens.Col
        If col = ThermalLoadseCol Then
            Dim row = gridPGens.Row
            Dim PropGen = GetBoundRowItem(Of PropaneGenerator)(gridPGens, row)
            If PropGen IsNot Nothing Then
                Dim ThermalLoad = _pgThermLoadSelector.SelectedThermalLoad
                gridPGens.FinishEditing(True)
                If col = ThermalLoadseCol Then PropGen.ThermalLoad = ThermalLoad
                gridPGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Propane Generators

#Region " Natural Gas Generators "

    ''' <summary>
    ''' Gives the natural gas selector the selected design option, focuses it, and preselects the
    ''' current generator's thermal load.
    ''' </summary>
    Private Sub cddcNGGenThermalLoad_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcNGGenThermalLoad.DropDownOpened
        Dim MGDesignOption = GetBoundRowItem(Of MicrogridDesignOption)(gridDesOpts, gridDesOpts.Row)
        If MGDesignOption IsNot Nothing Then
            Dim NGGen = GetBoundRowItem(Of NaturalGasGenerator)(gridNGGens, gridNGGens.Row)
            _ngThermLoadSelector.MicrogridDesignOption = MGDesignOption
            _ngThermLoadSelector.GrabFocus()
            _ngThermLoadSelector.SelectedThermalLoad = NGGen.ThermalLoad
        End If
    End Sub

    ''' <summary>
    ''' Applies the natural gas selector's choice to the generator in gridNGGens' current row when
    ''' ThermalLoad is the current column, then redraws the row.
    ''' </summary>
    Private Sub cddcNGGenThermalLoad_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
               Handles cddcNGGenThermalLoad.DropDownClosed
        Dim ThermalLoadseCol = gridNGGens.Cols("ThermalLoad").Index
        Dim col = gridNGGens.Col
        If col = ThermalLoadseCol Then
            Dim row = gridNGGens.Row
            Dim NGGen = GetBoundRowItem(Of NaturalGasGenerator)(gridNGGens, row)
            If NGGen IsNot Nothing Then
                Dim ThermalLoad = _ngThermLoadSelector.SelectedThermalLoad
                gridNGGens.FinishEditing(True)
                If col = ThermalLoadseCol Then NGGen.ThermalLoad = ThermalLoad
                gridNGGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Natural Gas Generators

#Region " UPSs "

    ''' <summary>
    ''' Runs before opening so the list can be vetoed. Without a selected bus design option there is
    ''' nothing to list, so opening is cancelled. Otherwise the allowed sections are one combined
    ''' view of the option's own load sections followed by its bus's load sections.
    ''' </summary>
    Private Sub cddcLoadSect_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) _
        Handles cddcLoadSect.BeforeDropDownOpen

        Dim busOpt = GetSelectedBoundRowItem(Of BusDesignOption)(gridBusOpts)
        If busOpt Is Nothing Then
            e.Cancel = True
        Else
            Dim allowedLoadSects = Common.Collections.UtilFuncs.MakeMultiCollectionView(Of ILoadSection)(
                busOpt.LoadSections, busOpt.Bus.LoadSections)
            _sectSelector.AllowedSections = allowedLoadSects
            ' The owner column is turned on because sections from two owners, the design option
            ' and the bus, appear in one list.
            _sectSelector.ShowOwnerColumn = True

            ' Preselects the load section currently assigned to the UPS in gridUPSs' current row.
            Dim ups = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, gridUPSs.Row)
            _sectSelector.SelectedLoadSection = ups.LoadSection
        End If
    End Sub

    ''' <summary>
    ''' Only focus is needed here; the list and selection were prepared in BeforeDropDownOpen.
    ''' </summary>
    Private Sub cddcLoadSect_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcLoadSect.DropDownOpened

        _sectSelector.GrabFocus()
    End Sub

    ''' <summary>
    ''' Stores the chosen load section on the UPS of the current row when LoadSectionCol is current,
    ''' and leaves at once if the row has no bound UPS.
    ''' </summary>
    Private Sub cddcLoadSects_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcLoadSect.DropDownClosed
        Dim loadSectCol As Integer = gridUPSs.Cols("LoadSectionCol").Index
        Dim row As Integer = gridUPSs.Row
        Dim col As Integer = gridUPSs.Col

        If col = loadSectCol Then
            Dim ups = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, row)
            If ups Is Nothing Then Exit Sub

            If col = loadSectCol Then ups.LoadSection = _sectSelector.SelectedLoadSection

            ' The grid's unbound-value handler is called directly with an empty value so the cell
            ' text is built exactly as the grid would build it. The result replaces the
            ' drop-down's stale Value.
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridUPSs_GetUnboundValue(gridUPSs, args)
            cddcLoadSect.Value = args.Value
        End If
    End Sub

#End Region 'UPSs


#Region " Fail Modes "


    ''' <summary>
    ''' Called with any C1FlexGrid as sender. It returns True only when the cell is in the FailModes
    ''' column and its row is bound to an IUnreliable(Of FailureMode), after handing that item to
    ''' the fail-mode editor. A sender that isn't a C1FlexGrid yields False and changes nothing.
    ''' </summary>
    Private Function fmGrid_BeforeEdit_For_FailModes( _
           ByVal sender As Object, ByVal e As RowColEventArgs) As Boolean

        Dim fg = TryCast(sender, C1FlexGrid)

        If fg Is Nothing Then Return False

        Dim failModesCol = fg.Cols("FailModes").Index

        Dim Unreliable = GetBoundRowItem(Of IUnreliable(Of FailureMode))(fg, e.Row)
        If Unreliable Is Nothing Then
            ' Cancel is set to the comparison result, so an unbound row blocks editing only in the
            ' FailModes column. This assignment also overwrites any earlier Cancel value with
            ' False for other columns. For example, with FailModes at index 4, e.Col 4 cancels and
            ' e.Col 2 does not.
            e.Cancel = e.Col = failModesCol

            Return False
        End If

        ' A bound row in a column other than FailModes falls through to False without touching the
        ' editor.
        If failModesCol = e.Col Then
            _fmEditor.Unreliable = Unreliable
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same contract as the fail-mode helper, for the FragCurves column. It returns True only after
    ''' the row's IFragile item has been handed to the fragility curve editor.
    ''' </summary>
    Private Function fmGrid_BeforeEdit_For_FragCurves( _
           ByVal sender As Object, ByVal e As RowColEventArgs) As Boolean

        Dim fg = TryCast(sender, C1FlexGrid)

        If fg Is Nothing Then Return False

        Dim fragCurvesCol = fg.Cols("FragCurves").Index

        Dim Fragile = GetBoundRowItem(Of IFragile)(fg, e.Row)
        If Fragile Is Nothing Then
            ' Blocks editing of the FragCurves cell when the row has no IFragile item, and sets
            ' Cancel to False in any other column.
            e.Cancel = e.Col = fragCurvesCol

            Return False
        End If

        If fragCurvesCol = e.Col Then
            _fcEditor.Fragile = Fragile
            Return True
        End If

        Return False
    End Function

#End Region 'Fail Modes

#Region " Branches "

    ''' <summary>
    ''' Focuses the transformer spec editor when its drop-down opens.
    ''' </summary>
    Private Sub cddcTransSpecs_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcTransSpecs.DropDownOpened
        _tSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' One drop-down serves both the Specifications and BaselineSpec columns. Nothing is written to
    ''' the transformer here; the drop-down's Value is only refreshed from
    ''' gridTransformers_GetUnboundValue for the current cell.
    ''' </summary>
    Private Sub cddcTransSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcTransSpecs.DropDownClosed
        Dim row = gridTransformers.Row
        Dim col = gridTransformers.Col

        Dim specsCol = gridTransformers.Cols("SpecificationsCol").Index
        Dim baselineCol = gridTransformers.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridTransformers_GetUnboundValue(gridTransformers, args)
            cddcTransSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the switch spec editor when its drop-down opens.
    ''' </summary>
    Private Sub cddcSwitchSpecs_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcSwitchSpecs.DropDownOpened

        _swSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the drop-down text for either switch spec column by rebuilding the current cell's
    ''' unbound value. Any other column is ignored.
    ''' </summary>
    Private Sub cddcSwitchSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcSwitchSpecs.DropDownClosed
        Dim row = gridSwitches.Row
        Dim col = gridSwitches.Col

        Dim specsCol = gridSwitches.Cols("SpecificationsCol").Index
        Dim baselineCol = gridSwitches.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridSwitches_GetUnboundValue(gridSwitches, args)
            cddcSwitchSpecs.Value = args.Value
        End If
    End Sub

#End Region 'Branches


#Region " Diesel Tanks "

    ''' <summary>
    ''' Focuses the diesel tank spec editor.
    ''' </summary>
    Private Sub cddcDTankSpecs_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcDTankSpecs.DropDownOpened
        _dtSpecEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' For the Specifications or BaselineSpec column of gridDTanks, copies the cell's freshly
    ''' computed unbound value into the drop-down.
    ''' </summary>
    Private Sub cddcDTankSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcDTankSpecs.DropDownClosed
        Dim row = gridDTanks.Row
        Dim col = gridDTanks.Col

        Dim specsCol = gridDTanks.Cols("SpecificationsCol").Index
        Dim baselineCol = gridDTanks.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridDTanks_GetUnboundValue(gridDTanks, args)
            cddcDTankSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the diesel tank picker.
    ''' </summary>
    Private Sub cddcDTanks_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcDTanks.DropDownOpened
        _dTankEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Replaces the tanks of the diesel generator in the current row with the picker's selections
    ''' when TanksCol is current. The tank list lives on the generator, so gridDGens is used, not
    ''' gridDTanks.
    ''' </summary>
    Private Sub cddcDTanks_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
            Handles cddcDTanks.DropDownClosed
        Dim row = gridDGens.Row
        Dim col = gridDGens.Col

        If col = gridDGens.Cols("TanksCol").Index Then
            Dim dgen = GetBoundRowItem(Of DieselGenerator)(gridDGens, row)

            If dgen IsNot Nothing Then
                ' The Clear and every Add share one sequential UndoPack, so a single undo restores
                ' the whole previous tank list. The pack's description names the generator by type
                ' and ID.
                Dim pack = New UndoPack("Change the diesel tanks of " &
                                           dgen.GetTypeAndIDString(),
                                        Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

                ' Every existing tank is removed before the selections are added. For example, {A,
                ' B} with selections {B, C} becomes {B, C} after the steps Clear, Add B, Add C. An
                ' empty selection leaves the generator with no tanks.
                dgen.Tanks.Clear(pack)
                For Each dt As DieselTank In _dTankEditor.Selections
                    dgen.Tanks.Add(dt, pack)
                Next

                ' Rebuilds the TanksCol cell text so the drop-down shows the new tank list.
                Dim args = New UnboundValueEventArgs(row, col, Nothing)
                gridDGens_GetUnboundValue(gridDGens, args)
                cddcDTanks.Value = args.Value
            End If
        End If
    End Sub

#End Region 'Diesel Tanks

#Region " Propane Tanks "

    ''' <summary>
    ''' Focuses the propane tank spec editor.
    ''' </summary>
    Private Sub cddcPTankSpecs_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcPTankSpecs.DropDownOpened
        _ptSpecEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Refreshes the drop-down text for the propane tank spec columns from the grid's unbound-value
    ''' handler.
    ''' </summary>
    Private Sub cddcPTankSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcPTankSpecs.DropDownClosed
        Dim row = gridPTanks.Row
        Dim col = gridPTanks.Col

        Dim specsCol = gridPTanks.Cols("SpecificationsCol").Index
        Dim baselineCol = gridPTanks.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridPTanks_GetUnboundValue(cdtpPTanks, args)
            cddcPTankSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the propane tank picker.
    ''' </summary>
    Private Sub cddcPTanks_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcPTanks.DropDownOpened
        _pTankEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Mirrors the diesel tank handler. When TanksCol is current, the propane generator's tanks are
    ''' cleared and refilled from the picker under one sequential UndoPack.
    ''' </summary>
    Private Sub cddcPTanks_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
            Handles cddcPTanks.DropDownClosed
        Dim row = gridPGens.Row
        Dim col = gridPGens.Col

        If col = gridPGens.Cols("TanksCol").Index Then
            Dim pgen = GetBoundRowItem(Of PropaneGenerator)(gridPGens, row)

            If pgen IsNot Nothing Then
                Dim pack = New UndoPack("Change the propane tanks of " &
                                            pgen.GetTypeAndIDString(),
                                        Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

                pgen.Tanks.Clear(pack)
                For Each pt As PropaneTank In _pTankEditor.Selections
                    pgen.Tanks.Add(pt, pack)
                Next

                ' Recomputes the tank cell's text so the drop-down reflects the replaced list.
                Dim args = New UnboundValueEventArgs(row, col, Nothing)
                gridPGens_GetUnboundValue(gridPGens, args)
                cddcPTanks.Value = args.Value
            End If
        End If
    End Sub

#End Region 'Propane Tanks

#Region " Fail Modes "

    ''' <summary>
    ''' Focuses the fail-mode editor that BeforeEdit_For_FailModes prepared.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcFailModes.DropDownOpened

        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' The grid is taken from the drop-down's Parent rather than a fixed field, so the handler
    ''' works in whichever C1FlexGrid currently hosts the control. A parent that isn't a grid, or a
    ''' column other than FailModes, leaves the text unchanged.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcFailModes.DropDownClosed
        Dim fg = TryCast(cddcFailModes.Parent, C1FlexGrid)

        If fg IsNot Nothing _
        AndAlso fg.Col = fg.Cols("FailModes").Index Then
            cddcFailModes.Text = GetFailModeCellText(fg, fg.Row)
        End If
    End Sub

    ''' <summary>
    ''' Focuses the fragility curve editor that BeforeEdit_For_FragCurves prepared.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcFragCurves.DropDownClosed
        Dim fg = TryCast(cddcFragCurves.Parent, C1FlexGrid)
        If fg IsNot Nothing Then
            Dim fgCol = fg.Col
            Dim fragCurvesCol As Integer = fg.Cols("FragCurves").Index
        End If
    End Sub

#End Region 'Fail Modes

#Region " Generators "

    ''' <summary>
    ''' Focuses the diesel generator spec editor.
    ''' </summary>
    Private Sub cddcDGenSpecs_DropDownOpened(sender As Object, e As EventArgs) _
               Handles cddcDGenSpecs.DropDownOpened
        _dgSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' For either spec column of gridDGens, replaces the drop-down's Value with the cell text
    ''' computed by gridDGens_GetUnboundValue.
    ''' </summary>
    Private Sub cddcDGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcDGenSpecs.DropDownClosed
        Dim row = gridDGens.Row
        Dim col = gridDGens.Col

        Dim specsCol = gridDGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridDGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridDGens_GetUnboundValue(gridDGens, args)
            cddcDGenSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the propane generator spec drop-down from gridPGens_GetUnboundValue when a spec
    ''' column is current.
    ''' </summary>
    Private Sub cddcPGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
               Handles cddcPGenSpecs.DropDownClosed
        Dim row = gridPGens.Row
        Dim col = gridPGens.Col

        Dim specsCol = gridPGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridPGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridPGens_GetUnboundValue(gridPGens, args)
            cddcPGenSpecs.Value = args.Value
        End If
    End Sub


    ''' <summary>
    ''' Focuses the natural gas generator spec editor.
    ''' </summary>
    Private Sub cddcNGGenSpecs_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcNGGenSpecs.DropDownOpened
        _ngSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the natural gas spec drop-down from the grid's unbound-value handler for either
    ''' spec column.
    ''' </summary>
    Private Sub cddcNGGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcNGGenSpecs.DropDownClosed
        Dim row = gridNGGens.Row
        Dim col = gridNGGens.Col

        Dim specsCol = gridNGGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridNGGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridNGGens_GetUnboundValue(gridNGGens, args)
            cddcNGGenSpecs.Value = args.Value
        End If
    End Sub

#Region " Wind Generators "

    ''' <summary>
    ''' Focuses the wind generator spec editor.
    ''' </summary>
    Private Sub cddcWGenSpecs_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcWGenSpecs.DropDownOpened
        _wgSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the wind spec drop-down text for the Specifications or BaselineSpec column of
    ''' gridWGens.
    ''' </summary>
    Private Sub cddcWGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcWGenSpecs.DropDownClosed
        Dim row = gridWGens.Row
        Dim col = gridWGens.Col

        Dim specsCol = gridWGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridWGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridWGens_GetUnboundValue(gridWGens, args)
            cddcWGenSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the wind resource editor and preselects the resource of the wind generator in the
    ''' current row. No design option context is passed here, unlike the thermal load selectors.
    ''' </summary>
    Private Sub cddcWResources_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcWResources.DropDownOpened
        Dim windGen = GetBoundRowItem(Of WindGenerator)(gridWGens, gridWGens.Row)
        _wgWResourceEditor.GrabFocus()
        _wgWResourceEditor.SelectedWindResource = windGen.WindResource
    End Sub

    ''' <summary>
    ''' Assigns the chosen wind resource to the current row's wind generator only while the
    ''' WindResource column is current. It ends the cell edit first and redraws the row afterwards.
    ''' </summary>
    Private Sub cddcWResources_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcWResources.DropDownClosed
        Dim windResCol = gridWGens.Cols("WindResource").Index
        Dim row = gridWGens.Row
        Dim col = gridWGens.Col
        If col = windResCol Then
            Dim windGen = GetBoundRowItem(Of WindGenerator)(gridWGens, row)
            If windGen IsNot Nothing Then
                Dim windRes = _wgWResourceEditor.SelectedWindResource
                gridWGens.FinishEditing(True)
                If col = windResCol Then windGen.WindResource = windRes
                gridWGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Wind Generators

#Region " Hydro Generators "

    ''' <summary>
    ''' Focuses the hydro generator spec editor.
    ''' </summary>
    Private Sub cddcHGenSpecs_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcHGenSpecs.DropDownOpened
        _hgSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the hydro spec drop-down text from gridHGens_GetUnboundValue for either spec
    ''' column.
    ''' </summary>
    Private Sub cddcHGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcHGenSpecs.DropDownClosed
        Dim row = gridHGens.Row
        Dim col = gridHGens.Col

        Dim specsCol = gridHGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridHGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridHGens_GetUnboundValue(gridHGens, args)
            cddcHGenSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the hydro resource editor and preselects the current hydro generator's resource.
    ''' </summary>
    Private Sub cddcHResources_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcHResources.DropDownOpened
        Dim hydroGen = GetBoundRowItem(Of HydroGenerator)(gridHGens, gridHGens.Row)
        _hgHResourceEditor.GrabFocus()
        _hgHResourceEditor.SelectedHydroResource = hydroGen.HydroResource
    End Sub

    ''' <summary>
    ''' Stores the chosen hydro resource on the current row's generator when the HydroResource
    ''' column is current, then invalidates the row so it redraws.
    ''' </summary>
    Private Sub cddcHResources_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcHResources.DropDownClosed
        Dim hydroResCol = gridHGens.Cols("HydroResource").Index
        Dim row = gridHGens.Row
        Dim col = gridHGens.Col
        If col = hydroResCol Then
            Dim hydroGen = GetBoundRowItem(Of HydroGenerator)(gridHGens, row)
            If hydroGen IsNot Nothing Then
                Dim hydroRes = _hgHResourceEditor.SelectedHydroResource
                gridHGens.FinishEditing(True)
                If col = hydroResCol Then hydroGen.HydroResource = hydroRes
                gridHGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Hydro Generators

#Region " Solar Generators "

    ''' <summary>
    ''' Focuses the solar generator spec editor.
    ''' </summary>
    Private Sub cddcSGenSpecs_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcSGenSpecs.DropDownOpened
        _sgSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the solar spec drop-down text for the Specifications or BaselineSpec column of
    ''' gridSGens.
    ''' </summary>
    Private Sub cddcSGenSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcSGenSpecs.DropDownClosed
        Dim row = gridSGens.Row
        Dim col = gridSGens.Col

        Dim specsCol = gridSGens.Cols("SpecificationsCol").Index
        Dim baselineCol = gridSGens.Cols("BaselineSpecCol").Index

        If col = specsCol _
        OrElse col = baselineCol Then
            Dim args = New UnboundValueEventArgs(row, col, Nothing)
            gridSGens_GetUnboundValue(gridSGens, args)
            cddcSGenSpecs.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Focuses the solar resource editor and preselects the solar resource of the generator in
    ''' gridSGens' current row.
    ''' </summary>
    Private Sub cddcSResources_DropDownOpened(sender As Object, e As EventArgs) _
                Handles cddcSResources.DropDownOpened
        Dim solGen = GetBoundRowItem(Of SolarGenerator)(gridSGens, gridSGens.Row)
        _sgSResourceEditor.GrabFocus()
        _sgSResourceEditor.SelectedSolarResource = solGen.SolarResource
    End Sub

    ''' <summary>
    ''' Applies the chosen solar resource to the current row's generator only in the SolarResource
    ''' column. It ends the edit before assigning and redraws the row afterwards.
    ''' </summary>
    Private Sub cddcSResources_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
                Handles cddcSResources.DropDownClosed
        Dim solarResCol = gridSGens.Cols("SolarResource").Index
        Dim row = gridSGens.Row
        Dim col = gridSGens.Col
        If col = solarResCol Then
            Dim solGen = GetBoundRowItem(Of SolarGenerator)(gridSGens, row)
            If solGen IsNot Nothing Then
                Dim solarres = _sgSResourceEditor.SelectedSolarResource
                gridSGens.FinishEditing(True)
                If col = solarResCol Then solGen.SolarResource = solarres
                gridSGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

#End Region 'Solar Generators

#End Region ' Generators

#Region " Storage "


#Region " Batteries "


    ''' <summary>
    ''' Focuses the battery spec editor when its drop-down opens.
    ''' </summary>
    Private Sub cddcBatSpecs_DropDownOpened(sender As Object, e As EventArgs) _
            Handles cddcBatSpecs.DropDownOpened
        _batSpecEditor.GrabFocus()
    End Sub

#End Region 'Batteries

#End Region 'Storage


#End Region ' DropDown Events


End Class
