' Runs the right-click copy-down menus on the equipment grids of a bus design option. The Opening
' handlers decide whether a grid's menu may appear. The Click handlers copy the chosen fields from
' one item to every later item of the same kind. Each Click handler takes the item bound to the
' grid's current row and the bus option selected in gridBusOpts, finds that item's position in the
' option's matching collection, and tests named columns against the selected column span. Each
' matching column is copied through a helper or a direct property setter, and every change goes
' into one UndoPack built for that click.
Imports C1.Win.C1FlexGrid
Imports Common.DataValidation

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl


#Region " Grids : Copy Down Handlers "


    ''' <summary>
    ''' Copies the diesel generator fields whose columns fall inside the grid selection from the
    ''' current row's generator to each generator after it in the bus option's DieselGenerators
    ''' list. The row range of the selection plays no part: the source is the current row, and the
    ''' targets are all later items in the list.
    ''' </summary>
    Private Sub cmsItemCopyDownDGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownDGens.Click

        ' Only the selection's column bounds c1 and c2 are read. They decide which fields are
        ' copied.
        Dim selRange As CellRange = Me.gridDGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridDGens.Cols("SpecificationsCol").Index
        ' Columns are looked up by name, so renaming a grid column would break its lookup here.
        Dim iDCSCol As Integer = Me.gridDGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridDGens.Cols("FailModes").Index
        Dim iTanksCol As Integer = Me.gridDGens.Cols("TanksCol").Index
        Dim iNetworkedCol As Integer = Me.gridDGens.Cols("Networked").Index
        Dim iNotesCol As Integer = Me.gridDGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridDGens.Cols("FragCurves").Index

        ' The source item is the one bound to gridDGens.Row, the grid's current row, not the first
        ' row of the selection.
        Dim diesGen As DieselGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGenerator)((Me.gridDGens), Me.gridDGens.Row)
        ' The bus option selected in gridBusOpts owns the generator list. Later rows are taken
        ' from this list, not from the grid's display order.
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' "Below" means a higher index in this collection. If the source is the last item, every
        ' copy loop below runs from Count to Count - 1, so it does nothing.
        Dim iDGenIndex As Integer = bdoOption.DieselGenerators.IndexOf(diesGen)

        ' One pack collects every change made by this click, so all the copied fields are recorded
        ' as a single step whose description names the source item. It uses the Sequential
        ' behaviour, and changes are added in the order of the If blocks below.
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + diesGen.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        ' A column is copied when its index lies between c1 and c2 inclusive. For example, with a
        ' selection spanning columns 3 to 6, a Notes column at 5 is copied and a column at 7 is
        ' not.
        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            ' Specifications, baseline spec, failure modes, fragility curves and tanks go through
            ' helpers that take the whole list and the source index. Each helper is given the same
            ' undo pack.
            CopySpecsDown(Of DieselGeneratorSpec, DieselGenerator)(bdoOption.DieselGenerators, iDGenIndex, True, undos)
        End If
        ' Unlike the other helpers, CopyBaselineSpecDown takes no Boolean argument.
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of DieselGeneratorSpec, DieselGenerator)(bdoOption.DieselGenerators, iDGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.DieselGenerators, iDGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.DieselGenerators, iDGenIndex, True, undos)
        End If
        If selRange.c1 <= iTanksCol AndAlso selRange.c2 >= iTanksCol Then
            ' Tanks are copied with the diesel-specific helper. The propane grid calls
            ' CopyPropaneTanksDown instead.
            CopyDieselTanksDown(bdoOption.DieselGenerators, iDGenIndex, True, undos)
        End If

        ' Networked and Notes are simple properties, so they are set directly on each later item.
        ' The undo pack is passed to the setter, so each assignment is recorded in it.
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            ' The loop starts one past the source, so the source item itself is never rewritten.
            For iGenIndex As Integer = iDGenIndex + 1 To bdoOption.DieselGenerators.Count - 1
                bdoOption.DieselGenerators(iGenIndex).Networked(undos) = diesGen.Networked
            Next
        End If

        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iGenIndex As Integer = iDGenIndex + 1 To bdoOption.DieselGenerators.Count - 1
                bdoOption.DieselGenerators(iGenIndex).Notes(undos) = diesGen.Notes
            Next
        End If


    End Sub


    ''' <summary>
    ''' Cancels the propane grid's context menu unless CheckShouldCopyDown approves this grid, and
    ''' also when the selection ends at or left of the StringID column.
    ''' </summary>
    Private Sub cmsPGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPGens.Opening

        ' The column test runs only when the shared check has already allowed the menu. A cancel
        ' from that check is never overridden back to False.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridPGens)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridPGens.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridPGens.Cols("StringID").Index Then
                ' For example, if StringID is at index 2, a selection spanning columns 1 to 2 has
                ' c2 = 2, so the menu is hidden. A selection spanning columns 2 to 4 still shows
                ' it.
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same copy-down as for diesel generators, applied to bdoOption.PropaneGenerators. It uses the
    ''' same column names and the propane spec type.
    ''' </summary>
    Private Sub cmsItemCopyDownPGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownPGens.Click

        Dim selRange As CellRange = Me.gridPGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridPGens.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridPGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridPGens.Cols("FailModes").Index
        Dim iTanksCol As Integer = Me.gridPGens.Cols("TanksCol").Index
        Dim iNetworkedCol As Integer = Me.gridPGens.Cols("Networked").Index
        Dim iNotesCol As Integer = Me.gridPGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridPGens.Cols("FragCurves").Index

        ' The source is the propane generator bound to the current row. Its fields are the values
        ' written into each later generator.
        Dim pGen As PropaneGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of PropaneGenerator)((Me.gridPGens), Me.gridPGens.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' IndexOf locates the source in the option's propane list. The copy loops start at the
        ' index after it.
        Dim iPGenIndex As Integer = bdoOption.PropaneGenerators.IndexOf(pGen)

        ' All changes from this click share this pack. Its description is built from the source's
        ' type-and-ID string.
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + pGen.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of PropaneGeneratorSpec, PropaneGenerator)(bdoOption.PropaneGenerators, iPGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of PropaneGeneratorSpec, PropaneGenerator)(bdoOption.PropaneGenerators, iPGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.PropaneGenerators, iPGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.PropaneGenerators, iPGenIndex, True, undos)
        End If
        ' Tanks use CopyPropaneTanksDown here, matching the propane generator type. The Boolean
        ' and undo pack are passed as in the other helper calls.
        If selRange.c1 <= iTanksCol AndAlso selRange.c2 >= iTanksCol Then
            CopyPropaneTanksDown(bdoOption.PropaneGenerators, iPGenIndex, True, undos)
        End If

        ' Each later generator's Networked value is set to the source's value through the
        ' undo-aware setter.
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            For iGenIndex As Integer = iPGenIndex + 1 To bdoOption.PropaneGenerators.Count - 1
                bdoOption.PropaneGenerators(iGenIndex).Networked(undos) = pGen.Networked
            Next
        End If

        ' Notes are copied the same way, so any later generator's existing notes are overwritten
        ' by the source's notes.
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iGenIndex As Integer = iPGenIndex + 1 To bdoOption.PropaneGenerators.Count - 1
                bdoOption.PropaneGenerators(iGenIndex).Notes(undos) = pGen.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gate for the inverter grid's context menu. It uses the same shared check followed by the
    ''' StringID column test as the generator grids.
    ''' </summary>
    Private Sub cmsInverters_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsInverters.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridInverters)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridInverters.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridInverters.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for inverters. It handles specifications, baseline spec, failure modes, fragility
    ''' curves and notes. No tanks or Networked column is read for this grid.
    ''' </summary>
    Private Sub cmsItemCopyDownInverters_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownInverters.Click

        Dim selRange As CellRange = Me.gridInverters.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridInverters.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridInverters.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridInverters.Cols("FailModes").Index
        Dim iNotesCol As Integer = Me.gridInverters.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridInverters.Cols("FragCurves").Index

        ' The inverter on the current row is the source for every copied field.
        Dim selInverter As Inverter = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Inverter)((Me.gridInverters), Me.gridInverters.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' Although named iGenIndex, this is the inverter's position in bdoOption.Inverters. Copies
        ' go to the items after it.
        Dim iGenIndex As Integer = bdoOption.Inverters.IndexOf(selInverter)

        ' The undo description says "inverters below" to match this grid. Otherwise the pack is
        ' built exactly as in the generator handlers.
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + selInverter.GetTypeAndIDString + " down to all inverters below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of InverterSpec, Inverter)(bdoOption.Inverters, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of InverterSpec, Inverter)(bdoOption.Inverters, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.Inverters, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.Inverters, iGenIndex, True, undos)
        End If
        ' Notes is the only field in this handler that is copied by a direct property loop instead
        ' of a helper.
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.Inverters.Count - 1
                bdoOption.Inverters(iIndex).Notes(undos) = selInverter.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Although named cmsGens_Opening, this handler is wired to cmsNGGens.Opening and gates the
    ''' natural gas generator grid's menu.
    ''' </summary>
    Private Sub cmsGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsNGGens.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridNGGens)
        If Not e.Cancel Then
            ' The selection is read only after the shared check passes. Only its right edge c2 is
            ' compared with StringID.
            Dim selRng As CellRange = Me.gridNGGens.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridNGGens.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for natural gas generators. It is the same as the diesel version but without a
    ''' tanks column.
    ''' </summary>
    Private Sub cmsItemCopyDownNGGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownNGGens.Click

        Dim selRange As CellRange = Me.gridNGGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridNGGens.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridNGGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridNGGens.Cols("FailModes").Index
        Dim iNetworkedCol As Integer = Me.gridNGGens.Cols("Networked").Index
        Dim iNotesCol As Integer = Me.gridNGGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridNGGens.Cols("FragCurves").Index

        ' The source is the natural gas generator on the grid's current row.
        Dim natGas As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)((Me.gridNGGens), Me.gridNGGens.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' The position comes from the NaturalGasGenerators collection of the selected bus option.
        ' Items after it receive the copies.
        Dim iGenIndex As Integer = bdoOption.NaturalGasGenerators.IndexOf(natGas)

        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + natGas.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(bdoOption.NaturalGasGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(bdoOption.NaturalGasGenerators, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.NaturalGasGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.NaturalGasGenerators, iGenIndex, True, undos)
        End If
        ' Networked is copied before Notes, so both changes are added to the pack in that order.
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.NaturalGasGenerators.Count - 1
                bdoOption.NaturalGasGenerators(iIndex).Networked(undos) = natGas.Networked
            Next
        End If

        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.NaturalGasGenerators.Count - 1
                bdoOption.NaturalGasGenerators(iIndex).Notes(undos) = natGas.Notes
            Next
        End If

    End Sub


    ''' <summary>
    ''' Gate for the solar generator grid's context menu. It cancels on the shared check or when c2
    ''' is not past the StringID column.
    ''' </summary>
    Private Sub cmsSGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSGens.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridSGens)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridSGens.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridSGens.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for solar generators. Besides the common fields, it copies the SolarResource value
    ''' when that column is selected.
    ''' </summary>
    Private Sub cmsItemCopyDownSGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownSGens.Click

        Dim selRange As CellRange = Me.gridSGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridSGens.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridSGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridSGens.Cols("FailModes").Index
        Dim iNetworkedCol As Integer = Me.gridSGens.Cols("Networked").Index
        ' The solar resource field is read from the column named "SolarResource" in this grid.
        Dim iSolarProfileCol As Integer = Me.gridSGens.Cols("SolarResource").Index
        Dim iNotesCol As Integer = Me.gridSGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridSGens.Cols("FragCurves").Index

        ' The solar generator on the current row supplies every copied value.
        Dim solar As SolarGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SolarGenerator)((Me.gridSGens), Me.gridSGens.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        Dim iGenIndex As Integer = bdoOption.SolarGenerators.IndexOf(solar)

        ' A single pack covers every field this click changes across all later solar generators.
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + solar.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of SolarGeneratorSpec, SolarGenerator)(bdoOption.SolarGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of SolarGeneratorSpec, SolarGenerator)(bdoOption.SolarGenerators, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.SolarGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.SolarGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.SolarGenerators.Count - 1
                bdoOption.SolarGenerators(iIndex).Networked(undos) = solar.Networked
            Next
        End If
        ' Each later generator's SolarResource is assigned the source's value through the
        ' undo-aware setter. This runs after Networked and before Notes.
        If selRange.c1 <= iSolarProfileCol AndAlso selRange.c2 >= iSolarProfileCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.SolarGenerators.Count - 1
                bdoOption.SolarGenerators(iIndex).SolarResource(undos) = solar.SolarResource
            Next
        End If
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.SolarGenerators.Count - 1
                bdoOption.SolarGenerators(iIndex).Notes(undos) = solar.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gate for the UPS grid's context menu. The logic is the same as the other grids, applied to
    ''' gridUPSs.
    ''' </summary>
    Private Sub cmsUPSs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsUPSs.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridUPSs)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridUPSs.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridUPSs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for uninterruptible power supplies. Besides the common fields, it copies
    ''' LoadSection when that column is in the selected span.
    ''' </summary>
    Private Sub cmsItemCopyDownUPSs_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownUPSs.Click

        Dim selRange As CellRange = Me.gridUPSs.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridUPSs.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridUPSs.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridUPSs.Cols("FailModes").Index
        Dim iNotesCol As Integer = Me.gridUPSs.Cols("Notes").Index
        ' The load section field comes from the column named "LoadSectionCol".
        Dim iLoadSectionCol As Integer = Me.gridUPSs.Cols("LoadSectionCol").Index
        Dim iFragCurvesCol As Integer = Me.gridUPSs.Cols("FragCurves").Index

        Dim ups As UninterruptiblePowerSupply = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of UninterruptiblePowerSupply)((Me.gridUPSs), Me.gridUPSs.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' iGenIndex here is the UPS's position in UninterruptiblePowerSupplies. Items after it are
        ' overwritten.
        Dim iGenIndex As Integer = bdoOption.UninterruptiblePowerSupplies.IndexOf(ups)

        ' The pack's description names the source UPS and says "UPSs below".
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + ups.GetTypeAndIDString + " down to all UPSs below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of UPSSpec, UninterruptiblePowerSupply)(bdoOption.UninterruptiblePowerSupplies, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of UPSSpec, UninterruptiblePowerSupply)(bdoOption.UninterruptiblePowerSupplies, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.UninterruptiblePowerSupplies, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.UninterruptiblePowerSupplies, iGenIndex, True, undos)
        End If
        ' LoadSection is copied before Notes, so the pack records those changes in that order
        ' after the helper-based copies.
        If selRange.c1 <= iLoadSectionCol AndAlso selRange.c2 >= iLoadSectionCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.UninterruptiblePowerSupplies.Count - 1
                bdoOption.UninterruptiblePowerSupplies(iIndex).LoadSection(undos) = ups.LoadSection
            Next
        End If
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.UninterruptiblePowerSupplies.Count - 1
                bdoOption.UninterruptiblePowerSupplies(iIndex).Notes(undos) = ups.Notes
            Next
        End If

    End Sub


    ''' <summary>
    ''' Gate for the wind generator grid's context menu. It uses the same shared check and StringID
    ''' test.
    ''' </summary>
    Private Sub cmsWGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsWGens.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridWGens)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridWGens.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridWGens.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for wind generators. It adds WindResource to the common fields and Networked.
    ''' </summary>
    Private Sub cmsItemCopyDownWGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownWGens.Click

        Dim selRange As CellRange = Me.gridWGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridWGens.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridWGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridWGens.Cols("FailModes").Index
        Dim iNetworkedCol As Integer = Me.gridWGens.Cols("Networked").Index
        Dim iWindProfileCol As Integer = Me.gridWGens.Cols("WindResource").Index
        Dim iNotesCol As Integer = Me.gridWGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridWGens.Cols("FragCurves").Index

        ' The wind generator on the current row is the source for all copied values.
        Dim wind As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)((Me.gridWGens), Me.gridWGens.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        Dim iGenIndex As Integer = bdoOption.WindGenerators.IndexOf(wind)

        ' All wind generator changes from this click are gathered in this pack.
        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + wind.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of WindGeneratorSpec, WindGenerator)(bdoOption.WindGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of WindGeneratorSpec, WindGenerator)(bdoOption.WindGenerators, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.WindGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.WindGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.WindGenerators.Count - 1
                bdoOption.WindGenerators(iIndex).Networked(undos) = wind.Networked
            Next
        End If
        ' WindResource is assigned from the source to each later wind generator through the
        ' undo-aware setter.
        If selRange.c1 <= iWindProfileCol AndAlso selRange.c2 >= iWindProfileCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.WindGenerators.Count - 1
                bdoOption.WindGenerators(iIndex).WindResource(undos) = wind.WindResource
            Next
        End If
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.WindGenerators.Count - 1
                bdoOption.WindGenerators(iIndex).Notes(undos) = wind.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gate for the hydro generator grid's context menu. It works the same way as the other
    ''' generator grids.
    ''' </summary>
    Private Sub cmsHGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsHGens.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridHGens)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridHGens.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridHGens.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy-down for hydro generators. It adds HydroResource to the common fields and Networked.
    ''' </summary>
    Private Sub cmsItemCopyDownHGens_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownHGens.Click

        Dim selRange As CellRange = Me.gridHGens.Selection
        'all the columns
        Dim iSpecCol As Integer = Me.gridHGens.Cols("SpecificationsCol").Index
        Dim iDCSCol As Integer = Me.gridHGens.Cols("BaselineSpecCol").Index
        Dim iFailModeCol As Integer = Me.gridHGens.Cols("FailModes").Index
        Dim iNetworkedCol As Integer = Me.gridHGens.Cols("Networked").Index
        Dim iHydroProfileCol As Integer = Me.gridHGens.Cols("HydroResource").Index
        Dim iNotesCol As Integer = Me.gridHGens.Cols("Notes").Index
        Dim iFragCurvesCol As Integer = Me.gridHGens.Cols("FragCurves").Index

        Dim hydro As HydroGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of HydroGenerator)((Me.gridHGens), Me.gridHGens.Row)
        Dim bdoOption As BusDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of BusDesignOption)((Me.gridBusOpts))
        ' The position comes from bdoOption.HydroGenerators. Copy loops begin one past it, so
        ' nothing is copied when the source is last.
        Dim iGenIndex As Integer = bdoOption.HydroGenerators.IndexOf(hydro)

        Dim undos As New Common.Undoing.UndoPack("Copy all selected items from " + hydro.GetTypeAndIDString + " down to all generators below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selRange.c1 <= iSpecCol AndAlso selRange.c2 >= iSpecCol Then
            CopySpecsDown(Of HydroGeneratorSpec, HydroGenerator)(bdoOption.HydroGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iDCSCol AndAlso selRange.c2 >= iDCSCol Then
            CopyBaselineSpecDown(Of HydroGeneratorSpec, HydroGenerator)(bdoOption.HydroGenerators, iGenIndex, undos)
        End If
        If selRange.c1 <= iFailModeCol AndAlso selRange.c2 >= iFailModeCol Then
            CopyFailureModesDown(bdoOption.HydroGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iFragCurvesCol AndAlso selRange.c2 >= iFragCurvesCol Then
            CopyFragilityCurvesDown(bdoOption.HydroGenerators, iGenIndex, True, undos)
        End If
        If selRange.c1 <= iNetworkedCol AndAlso selRange.c2 >= iNetworkedCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.HydroGenerators.Count - 1
                bdoOption.HydroGenerators(iIndex).Networked(undos) = hydro.Networked
            Next
        End If
        ' HydroResource is set on each later hydro generator from the source, recorded in the same
        ' pack.
        If selRange.c1 <= iHydroProfileCol AndAlso selRange.c2 >= iHydroProfileCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.HydroGenerators.Count - 1
                bdoOption.HydroGenerators(iIndex).HydroResource(undos) = hydro.HydroResource
            Next
        End If
        If selRange.c1 <= iNotesCol AndAlso selRange.c2 >= iNotesCol Then
            For iIndex As Integer = iGenIndex + 1 To bdoOption.HydroGenerators.Count - 1
                bdoOption.HydroGenerators(iIndex).Notes(undos) = hydro.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gate for the diesel tank grid's context menu. The shared check and StringID column test are
    ''' applied to gridDTanks.
    ''' </summary>
    Private Sub cmsDTanks_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsDTanks.Opening

        ' A True result from CheckShouldCopyDown allows the menu. A False result cancels it before
        ' the selection is inspected.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridDTanks)
        If Not e.Cancel Then
            Dim selRng As CellRange = Me.gridDTanks.Selection
            'if the mouse was clicked on a readonly column, then dont show the menu.
            If selRng.c2 <= Me.gridDTanks.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

#End Region


End Class
