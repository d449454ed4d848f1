' Wires up the design-options editor for runtime use. After load, it attaches shared drop-down
' editors to the spec, failure-mode, fragility-curve and node columns across the element grids,
' and sets up the pump grid's status and voltage columns. Assigning a water network moves option
' handlers from the old network to the new one, rebinds the options grid and passes the network to
' the node selector. Error display is cleared per grid and tab, and rebuilt by passing one log
' through the base class and then the row checks. Disposal closes the drop-down editors and note
' binders and detaches network handlers.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Entities.GUI
Imports Common.Util
Imports Common.Wizard.GUI
Imports WNTRSettings

''' <summary>Control for editing the design options of a water network.</summary>
Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

#Region "Controls"

    Protected Friend WithEvents gridPumps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents cddcPumpSpecs As C1.Win.C1Input.C1DropDownControl
    ''' <summary>
    ''' One context menu per element grid, each holding a single copy-down item.
    ''' </summary>
    Protected Friend WithEvents cmsJunctions As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownJunctions As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsTanks As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownTanks As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsValves As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownValves As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsReservoirs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownReservoirs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsPumps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownPumps As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsPipes As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownPipes As System.Windows.Forms.ToolStripMenuItem

#End Region

#Region "Fields"

    ''' <summary>
    ''' Backing field for SubformUtilities; the property stores any value without checks, so it
    ''' stays Nothing until the parent assigns it.
    ''' </summary>
    Private _SubformUtilities As SubformUtilities

#End Region

#Region "properties"

    ''' <summary>Get/set the utilities which let the control invoke actions from the
    ''' parent form.</summary>
    Public Property SubformUtilities() As SubformUtilities
        Get
            Return _SubformUtilities
        End Get
        Set(value As SubformUtilities)
            _SubformUtilities = value
        End Set
    End Property

    ''' <summary>Get/set the water distribution system of the current scenario.</summary>
    Public Overridable Property WaterNetwork As WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(value As WaterNetwork)
            ' Reassigning the same network does nothing, so handlers are not detached and the
            ' grids are not rebound needlessly.
            If value Is myWaterNet Then Exit Property
            ' Must run before myWaterNet changes, because it walks the design options of the
            ' network currently held.
            RemoveWaterNetworkHandlers()

            ' Points the options grid at the empty source before the swap, so it no longer shows
            ' rows from the old network while handlers change; the sort callback stays wired.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(Of WaterNetworkDesignOption)(gridDesOpts, EMPTY_OPT_SRC, EMPTY_OPT_SRC,
                Sub(s, evt) list_SortApplied(s, evt))
            myWaterNet = value
            ' Runs after the assignment so handlers go onto the new network's options; a Nothing
            ' value leaves none attached.
            AddWaterNetworkHandlers()

            RebindOptionGrid()
            LoadViewRealizationButtons()
            ' Keeps the node selector used by the pipe node columns on the same network as the
            ' grids.
            _pipeNodeEditor.WaterNetwork = myWaterNet
        End Set
    End Property

#End Region

#Region "Control Event Handlers"

    ''' <summary>Sets up the grids and their drop-down editors.</summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        ' In the designer nothing below runs, because the grids and editors are set up only for
        ' runtime use.
        If Me.DesignMode Then Exit Sub

        'Initialize grids.
        Me.InitializeGrid(Me.gridDesOpts)
        Me.InitializeGrid(Me.gridPipes)
        Me.InitializeGrid(Me.gridValves)
        Me.InitializeGrid(Me.gridJunctions)
        Me.InitializeGrid(Me.gridReservoirs)
        Me.InitializeGrid(Me.gridTanks)
        ' The node columns take one node per cell, so the selector is limited to single selection.
        _pipeNodeEditor.SelectionMode = ucWaterNodeSelector.SelectionModeEnum.Single
        cddcPipeNodes.DropDownForm = _pipeNodeEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        cddcValveSpecs.DropDownForm = _vSpecEditor
        cddcPipeSpecs.DropDownForm = _pSpecEditor
        cddcTankSpecs.DropDownForm = _tSpecEditor
        cddcPumpSpecs.DropDownForm = _pmpSpecEditor

        ' Shows InitialStatus values in the pumps grid as LinkStatusEnum names.
        gridPumps.Cols("InitialStatus").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of WNTRSettings.LinkStatusEnum)("Name")

        'let drop-down editors be used in these grids
        DirectCast(gridPipes.Cols("FirstNodeCol"), RowCol).Editor = cddcPipeNodes
        ' Both endpoint columns share one drop-down, so they edit through the same selector
        ' instance.
        DirectCast(gridPipes.Cols("SecondNodeCol"), RowCol).Editor = cddcPipeNodes

        ' Each grid's current and baseline spec columns share that grid's spec editor.
        DirectCast(gridPipes.Cols("SpecificationsCol"), RowCol).Editor = cddcPipeSpecs
        DirectCast(gridPipes.Cols("BaselineSpecCol"), RowCol).Editor = cddcPipeSpecs
        DirectCast(gridValves.Cols("SpecificationsCol"), RowCol).Editor = cddcValveSpecs
        DirectCast(gridValves.Cols("BaselineSpecCol"), RowCol).Editor = cddcValveSpecs
        DirectCast(gridPumps.Cols("SpecificationsCol"), RowCol).Editor = cddcPumpSpecs
        DirectCast(gridPumps.Cols("BaselineSpecCol"), RowCol).Editor = cddcPumpSpecs
        DirectCast(gridTanks.Cols("SpecificationsCol"), RowCol).Editor = cddcTankSpecs
        DirectCast(gridTanks.Cols("BaselineSpecCol"), RowCol).Editor = cddcTankSpecs

        ' The failure-mode and fragility-curve editors are shared by the pipes, valves, tanks and
        ' pumps grids; junctions and reservoirs get neither.
        DirectCast(gridPipes.Cols("FailModes"), RowCol).Editor = cddcFailModes
        DirectCast(gridValves.Cols("FailModes"), RowCol).Editor = cddcFailModes
        DirectCast(gridTanks.Cols("FailModes"), RowCol).Editor = cddcFailModes
        DirectCast(gridPumps.Cols("FailModes"), RowCol).Editor = cddcFailModes
        DirectCast(gridPipes.Cols("FragCurves"), RowCol).Editor = cddcFragCurves
        DirectCast(gridValves.Cols("FragCurves"), RowCol).Editor = cddcFragCurves
        DirectCast(gridTanks.Cols("FragCurves"), RowCol).Editor = cddcFragCurves
        DirectCast(gridPumps.Cols("FragCurves"), RowCol).Editor = cddcFragCurves

        '***** make the node columns in the pipes grid wider
        Dim fnInx As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim snInx As Integer = gridPipes.Cols("SecondNodeCol").Index
        ' Sizes the node columns after setup so they fit their content.
        gridPipes.AutoSizeCol(fnInx)
        gridPipes.AutoSizeCol(snInx)

        '***** have to manually insert error icons because the
        '        C1 images can't be loaded at design time
        C1Common.UtilFuncs.InstallErrorIcons(Me.ilErrors)

        ' Merges the voltage headers in the pumps grid first, then formats the voltage cells.
        UtilFuncs.MergeDownAllHeaderCells(gridPumps, "RealVoltage", "ReactiveVoltage")
        UtilFuncs.MergeAndFormatVoltageCells(gridPumps, "RealVoltage", "ReactiveVoltage")
    End Sub

#End Region

#Region "Public Subs"

    Public Shared Function CreateDataTester(wn As WaterNetwork) As IWizardGridEntryTester
        ' Shared, so a tester can be built for a network without creating the control.
        Return New MyDataTester(wn)
    End Function

    Public Overrides Sub ClearErrorIndicators()
        ' Base indicators are cleared first. Each grid's row errors are then cleared, and its tab
        ' icon is reset to -1, meaning no image. The options grid has no tab icon to reset.
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridDesOpts, True, False)

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridPipes, True, False)
        Me.cdtpPipes.ImageIndex = -1

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridValves, True, False)
        Me.cdtpValves.ImageIndex = -1

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridJunctions, True, False)
        Me.cdtpJunctions.ImageIndex = -1

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridReservoirs, True, False)
        Me.cdtpReservoirs.ImageIndex = -1

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridTanks, True, False)
        Me.cdtpTanks.ImageIndex = -1
    End Sub

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The same log is passed through the base update and then the row checks, so entries from
        ' both end up in the returned log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        errLog = UpdateRowErrorIndicators(errLog)

        Return errLog
    End Function

    Public Overridable Function NavigateTo(pData As Object) As Boolean
        ' Anything other than a string/navigation pair is rejected with False.
        If Not TypeOf pData Is Pair(Of String, UtilFuncs.BasicNavigation) Then
            Return False
        End If
        Dim objNav As UtilFuncs.ObjectNavigation = TryCast(DirectCast(pData, Pair(Of String, UtilFuncs.BasicNavigation)).Second, UtilFuncs.ObjectNavigation)
        Return False
    End Function

    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        ' Replaces the tooltip instance the control uses.
        toolTip = newTip
    End Sub

#End Region

#Region "Disposal"

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Editors were only attached at runtime, so disposal in the designer stops after the base
        ' call.
        If Me.DesignMode Then Exit Sub

        _pSpecEditor.Close()
        _tSpecEditor.Close()
        _vSpecEditor.Close()
        _pmpSpecEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _pipeNodeEditor.Close()
        For Each binder As FlexGridNoteEditorTie In _notesBinders
            binder.Close()
        Next
        ' Handlers are detached before the reference is dropped, because removal walks the network
        ' still held.
        RemoveWaterNetworkHandlers()
        myWaterNet = Nothing
    End Sub

#End Region

#Region "Handler Management"

    Protected Overridable Sub AddWaterNetworkHandlers()
        ' A Nothing network means there are no options to attach handlers to.
        If myWaterNet IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of WaterNetworkDesignOption)(myWaterNet.DesignOptions,
                Sub(opt As WaterNetworkDesignOption) AddOptionHandlers(opt), 500)
        End If
    End Sub

    Protected Overridable Sub RemoveWaterNetworkHandlers()
        ' Mirrors AddWaterNetworkHandlers, so it must see the same network the handlers were
        ' attached to.
        If myWaterNet IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of WaterNetworkDesignOption)(myWaterNet.DesignOptions,
                Sub(opt As WaterNetworkDesignOption) RemoveOptionHandlers(opt), 500)
        End If
    End Sub

#End Region

End Class
