' Sets up and tears down the microgrid design-options editor control. On load, each grid is
' initialised and its columns are bound to drop-down editors, data maps and header formatting. On
' disposal, the drop-down editor forms are closed and the per-option handlers are detached.
' AddMicrogridHandlers and RemoveMicrogridHandlers both walk the design options of whatever
' microgrid myMicrogrid holds at the time of the call, so removal must run while the microgrid
' that received the handlers is still assigned.
Imports System.Windows.Forms.Layout

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports Common
Imports Common.Collections
Imports Common.Threading

Imports Common.Entities.GUI
Imports Common.Entities.GUI.Collections

Imports C1Common

Imports C1Common.EnumFuncs
Imports C1Common.FlexGrid.UtilFuncs

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region "Definitions"

#End Region

#Region "Event Handlers & Handler Helper Methods"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' In the designer only the base load runs, so none of the grid initialisation or editor
        ' wiring below takes place at design time.
        If DesignMode Then Exit Sub

        ' The grids are initialised before any column lookup below, because the later steps index
        ' columns by name, such as "SpecificationsCol" and "FailModes".
        Call InitializeGrid(gridDesOpts)
        Call InitializeGrid(gridLines)
        Call InitializeGrid(gridTransformers)
        Call InitializeGrid(gridSwitches)
        Call InitializeGrid(gridBats)
        Call InitializeGrid(gridInverters)
        Call InitializeGrid(gridBusOpts)
        Call InitializeGrid(gridDGens)
        Call InitializeGrid(gridPGens)
        Call InitializeGrid(gridDTanks)
        Call InitializeGrid(gridPTanks)
        Call InitializeGrid(gridLoadSects)
        Call InitializeGrid(gridNGGens)
        Call InitializeGrid(gridNodes)
        Call InitializeGrid(gridSGens)
        Call InitializeGrid(gridUPSs)
        Call InitializeGrid(gridWGens)
        Call InitializeGrid(gridHGens)

        Call InitializeGrid(gridThermLoads)
        Call InitializeGrid(gridNodeInserts)

        ' The line-node picker is reused for both end-node columns of gridLines, and single
        ' selection keeps each cell to one node.
        _lineNodeEditor.SelectionMode = ucNodeSelector.SelectionModeEnum.Single
        cddcLineNodes.DropDownForm = _lineNodeEditor

        _breakNodeEditor.SelectionMode = ucNodeSelector.SelectionModeEnum.Single
        cddcBreakNodes.DropDownForm = _breakNodeEditor

        cddcLine.DropDownForm = _lineSelector

        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        cddcTransSpecs.DropDownForm = _tSpecEditor
        cddcSwitchSpecs.DropDownForm = _swSpecEditor
        cddcLineSpecs.DropDownForm = _lSpecEditor

        cddcDGenSpecs.DropDownForm = _dgSpecEditor

        cddcDTankSpecs.DropDownForm = _dtSpecEditor
        cddcPGenSpecs.DropDownForm = _pgSpecEditor
        cddcPTankSpecs.DropDownForm = _ptSpecEditor

        cddcNGGenSpecs.DropDownForm = _ngSpecEditor
        cddcWGenSpecs.DropDownForm = _wgSpecEditor
        cddcWResources.DropDownForm = _wgWResourceEditor
        cddcSGenSpecs.DropDownForm = _sgSpecEditor
        cddcSResources.DropDownForm = _sgSResourceEditor
        cddcHGenSpecs.DropDownForm = _hgSpecEditor
        cddcHResources.DropDownForm = _hgHResourceEditor
        cddcBatSpecs.DropDownForm = _batSpecEditor
        cddcInvSpecs.DropDownForm = _invSpecEditor
        cddcUPSSpecs.DropDownForm = _upsSpecEditor

        ' The tank pickers get whatever microgrid is held when the control loads; one assigned
        ' later reaches them through the Microgrid setter.
        _dTankEditor.Microgrid = myMicrogrid
        cddcDTanks.DropDownForm = _dTankEditor
        _pTankEditor.Microgrid = myMicrogrid
        cddcPTanks.DropDownForm = _pTankEditor

        cddcDGenThermalLoad.DropDownForm = _dgThermLoadSelector
        cddcPGenThermalLoad.DropDownForm = _pgThermLoadSelector
        cddcNGGenThermalLoad.DropDownForm = _ngThermLoadSelector

        cddcLoadSect.DropDownForm = _sectSelector
        ' UPS rows choose their load section through the section selector, while the switch
        ' default state is shown as enum names through a data map, not as a drop-down form.
        gridUPSs.Cols("LoadSectionCol").Editor = cddcLoadSect
        gridSwitches.Cols("DefaultState").DataMap = GetEnumDataMap(Of Switch.DefaultStateEnum)("Name")

        gridNodeInserts.Cols("NodeCol").Editor = cddcBreakNodes
        gridNodeInserts.Cols("LineCol").Editor = cddcLine

        gridDGens.Cols("TanksCol").Editor = cddcDTanks
        gridPGens.Cols("TanksCol").Editor = cddcPTanks

        ' Both end-node columns share one drop-down control, so only one of them can be open for
        ' editing at a time; the two spec columns of each grid below follow the same pattern.
        gridLines.Cols("FirstNodeCol").Editor = cddcLineNodes
        gridLines.Cols("SecondNodeCol").Editor = cddcLineNodes
        gridLines.Cols("SpecificationsCol").Editor = cddcLineSpecs
        gridLines.Cols("BaselineSpecCol").Editor = cddcLineSpecs

        gridTransformers.Cols("SpecificationsCol").Editor = cddcTransSpecs
        gridTransformers.Cols("BaselineSpecCol").Editor = cddcTransSpecs

        gridSwitches.Cols("SpecificationsCol").Editor = cddcSwitchSpecs
        gridSwitches.Cols("BaselineSpecCol").Editor = cddcSwitchSpecs

        gridDTanks.Cols("SpecificationsCol").Editor = cddcDTankSpecs
        gridDTanks.Cols("BaselineSpecCol").Editor = cddcDTankSpecs

        gridPTanks.Cols("SpecificationsCol").Editor = cddcPTankSpecs
        gridPTanks.Cols("BaselineSpecCol").Editor = cddcPTankSpecs

        gridDGens.Cols("SpecificationsCol").Editor = cddcDGenSpecs
        gridDGens.Cols("BaselineSpecCol").Editor = cddcDGenSpecs

        gridPGens.Cols("SpecificationsCol").Editor = cddcPGenSpecs
        gridPGens.Cols("BaselineSpecCol").Editor = cddcPGenSpecs

        gridNGGens.Cols("SpecificationsCol").Editor = cddcNGGenSpecs
        gridNGGens.Cols("BaselineSpecCol").Editor = cddcNGGenSpecs

        gridSGens.Cols("SpecificationsCol").Editor = cddcSGenSpecs
        gridSGens.Cols("BaselineSpecCol").Editor = cddcSGenSpecs

        gridWGens.Cols("SpecificationsCol").Editor = cddcWGenSpecs
        gridWGens.Cols("BaselineSpecCol").Editor = cddcWGenSpecs

        gridHGens.Cols("SpecificationsCol").Editor = cddcHGenSpecs
        gridHGens.Cols("BaselineSpecCol").Editor = cddcHGenSpecs

        gridBats.Cols("SpecificationsCol").Editor = cddcBatSpecs
        gridBats.Cols("BaselineSpecCol").Editor = cddcBatSpecs

        gridInverters.Cols("SpecificationsCol").Editor = cddcInvSpecs
        gridInverters.Cols("BaselineSpecCol").Editor = cddcInvSpecs

        gridUPSs.Cols("SpecificationsCol").Editor = cddcUPSSpecs
        gridUPSs.Cols("BaselineSpecCol").Editor = cddcUPSSpecs

        ' One failure-mode editor is shared by the twelve equipment grids listed here; tanks,
        ' nodes, load sections and thermal loads get no failure-mode column editor.
        gridLines.Cols("FailModes").Editor = cddcFailModes
        gridTransformers.Cols("FailModes").Editor = cddcFailModes
        gridDGens.Cols("FailModes").Editor = cddcFailModes
        gridPGens.Cols("FailModes").Editor = cddcFailModes
        gridNGGens.Cols("FailModes").Editor = cddcFailModes
        gridSGens.Cols("FailModes").Editor = cddcFailModes
        gridWGens.Cols("FailModes").Editor = cddcFailModes
        gridHGens.Cols("FailModes").Editor = cddcFailModes
        gridBats.Cols("FailModes").Editor = cddcFailModes
        gridInverters.Cols("FailModes").Editor = cddcFailModes
        gridUPSs.Cols("FailModes").Editor = cddcFailModes
        gridSwitches.Cols("FailModes").Editor = cddcFailModes

        ' The fragility-curve editor is shared across the same twelve grids as the failure-mode
        ' editor.
        gridLines.Cols("FragCurves").Editor = cddcFragCurves
        gridTransformers.Cols("FragCurves").Editor = cddcFragCurves
        gridDGens.Cols("FragCurves").Editor = cddcFragCurves
        gridPGens.Cols("FragCurves").Editor = cddcFragCurves
        gridNGGens.Cols("FragCurves").Editor = cddcFragCurves
        gridSGens.Cols("FragCurves").Editor = cddcFragCurves
        gridWGens.Cols("FragCurves").Editor = cddcFragCurves
        gridHGens.Cols("FragCurves").Editor = cddcFragCurves
        gridBats.Cols("FragCurves").Editor = cddcFragCurves
        gridInverters.Cols("FragCurves").Editor = cddcFragCurves
        gridUPSs.Cols("FragCurves").Editor = cddcFragCurves
        gridSwitches.Cols("FragCurves").Editor = cddcFragCurves

        gridSGens.Cols("SolarResource").Editor = cddcSResources
        gridWGens.Cols("WindResource").Editor = cddcWResources
        gridHGens.Cols("HydroResource").Editor = cddcHResources

        ' Each generator kind has its own thermal-load selector instance, although all three pick
        ' from thermal loads.
        gridDGens.Cols("ThermalLoad").Editor = cddcDGenThermalLoad
        gridPGens.Cols("ThermalLoad").Editor = cddcPGenThermalLoad
        gridNGGens.Cols("ThermalLoad").Editor = cddcNGGenThermalLoad

        ' The widths of the two node columns are fitted once, from the content present at load;
        ' later edits do not resize them here.
        Dim firstNodeColIndex As Integer = gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeColIndex As Integer = gridLines.Cols("SecondNodeCol").Index

        gridLines.AutoSizeCol(firstNodeColIndex)
        gridLines.AutoSizeCol(secondNodeColIndex)

        Call C1Common.UtilFuncs.InstallErrorIcons(ilErrors)

        ' Each column's list is limited to the subset of time units the thermal-load class permits
        ' for that field, so the user can pick only allowed units in those cells.
        gridThermLoads.Cols("IntervalUnits").DataMap = GetEnumSubsetDataMap(Of [Time].TimeAccumulation.Units)("Name", ThermalLoad.ALLOWED_INTERVAL_UNITS)
        gridThermLoads.Cols("PeriodUnits").DataMap = GetEnumSubsetDataMap(Of [Time].TimeAccumulation.Units)("Name", ThermalLoad.ALLOWED_PERIOD_UNITS)

        ' The real and reactive voltage headers are merged first, and then the voltage cells are
        ' merged and formatted as a pair.
        UtilFuncs.MergeDownAllHeaderCells(gridNodes, "RealVoltage", "ReactiveVoltage")
        UtilFuncs.MergeAndFormatVoltageCells(gridNodes, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' DesignMode depends on the component's site, which base disposal can clear, so the flag
        ' is read before MyBase.Dispose runs.
        Dim inDesigner As Boolean = DesignMode
        MyBase.Dispose(disposing)

        If inDesigner Then Exit Sub

        ' The editors are separate forms held in fields and attached only as drop-down forms, so
        ' each is closed explicitly here rather than left to the control's own disposal.
        _lSpecEditor.Close()
        _tSpecEditor.Close()
        _swSpecEditor.Close()

        _fmEditor.Close()
        _fcEditor.Close()

        _lineNodeEditor.Close()
        _breakNodeEditor.Close()
        _dTankEditor.Close()
        _pTankEditor.Close()

        _dgSpecEditor.Close()
        _ngSpecEditor.Close()
        _wgSpecEditor.Close()
        _sgSpecEditor.Close()
        _hgSpecEditor.Close()
        _batSpecEditor.Close()
        _invSpecEditor.Close()
        _upsSpecEditor.Close()

        _sgSResourceEditor.Close()
        _wgWResourceEditor.Close()
        _hgHResourceEditor.Close()

        _pgSpecEditor.Close()
        _ptSpecEditor.Close()
        _dtSpecEditor.Close()

        _dgThermLoadSelector.Close()
        _pgThermLoadSelector.Close()
        _ngThermLoadSelector.Close()

        ' Every note binder held in _notesBinders is closed the same way as the drop-down editors.
        For Each ed As FlexGridNoteEditorTie In _notesBinders
            ed.Close()
        Next

        ' This must run before myMicrogrid is cleared, because RemoveMicrogridHandlers returns
        ' immediately when no microgrid is held and would otherwise leave the option handlers
        ' attached.
        Call RemoveMicrogridHandlers()

        myMicrogrid = Nothing
    End Sub

    ''' <summary>
    ''' Attaches option handlers to every design option of the current microgrid through
    ''' ExecuteForEach; with no microgrid it does nothing. Being overridable, a derived control can
    ''' extend which handlers are attached.
    ''' </summary>
    Protected Overridable Sub AddMicrogridHandlers()
        If myMicrogrid Is Nothing Then Return

        Common.Threading.UtilFuncs.ExecuteForEach(Of MicrogridDesignOption)(myMicrogrid.DesignOptions, Sub(opt) AddOptionHandlers(opt), 500)
    End Sub

    ''' <summary>
    ''' Mirrors AddMicrogridHandlers over the same DesignOptions collection, so it detaches only
    ''' from options still present in the currently held microgrid.
    ''' </summary>
    Protected Overridable Sub RemoveMicrogridHandlers()
        If myMicrogrid Is Nothing Then Return

        Common.Threading.UtilFuncs.ExecuteForEach(Of MicrogridDesignOption)(myMicrogrid.DesignOptions, Sub(opt) RemoveOptionHandlers(opt), 500)
    End Sub

#End Region

End Class
