' Partial user control for editing microgrid design options: it declares grid, drop-down and
' context-menu controls, and keeps a cached Microgrid whose setter unbinds the design-option grid,
' moves event handlers from the old microgrid to the new one, rebinds and refreshes dependent
' editors. Error handling runs the base indicator logic and then the row-level indicators on one
' shared log, and clearing resets every grid's row errors and its tab image. Helpers cover
' navigation, option selection, tooltip replacement and a lazily created thermal-profile
' directory.
Option Strict On
Option Explicit On

#Region "Imports statements"

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions.ProbDistAlgebra
Imports Common.Distributions.UncType.Ext
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Threading
Imports Common.Units
Imports Common.Util
Imports C1.C1Excel
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1SuperTooltip
Imports MDT.GUI.Colors
Imports MDT.GUI.GridActions
Imports MDT.GUI.Plot
Imports Common.Exceptions
Imports Common.Util.ErrMsgs
Imports Common.Logging.Extensions
Imports Common.Collections.Extensions
Imports Common.Curves
Imports Common.Util.Extensions
Imports Common.Units.Conversions
Imports Common.Exports
Imports Common.Util.UtilFuncs
Imports Common.Wizard.GUI

#End Region ' Imports statements

Partial Public Class ucEditMGDesignOptions
	Inherits MDTUserControl

#Region "Controls"

	'GridDesignOptions
	Protected Friend WithEvents cddcBreakNodes As C1DropDownControl
	Protected Friend WithEvents gridNodeInserts As C1FlexGrid
	Protected Friend WithEvents cddcFragCurves As C1DropDownControl
	Protected Friend WithEvents cddcPTanks As C1DropDownControl
	Protected Friend WithEvents cddcPGenThermalLoad As C1DropDownControl
	Protected Friend WithEvents cddcPGenSpecs As C1DropDownControl
	Protected Friend WithEvents gridPGens As C1FlexGrid
	Protected Friend WithEvents cddcPTankSpecs As C1DropDownControl
	Protected Friend WithEvents gridPTanks As C1FlexGrid
	Protected Friend WithEvents cmsPGens As ContextMenuStrip
	Protected Friend WithEvents cmsItemCopyDownPGens As ToolStripMenuItem
	Protected Friend WithEvents cmsPTanks As ContextMenuStrip
	Protected Friend WithEvents cmsItemCopyDownPTanks As ToolStripMenuItem

#End Region ' Controls

#Region "Grids"

	''' <summary>
	''' Cached value for the Microgrid in the current <see cref="UserControl"/>.
	''' </summary>
	Private WithEvents myMicrogrid As Microgrid

	Public Property SubformUtilities As SubformUtilities

	Public Overridable Property Microgrid As Microgrid
		Get
			Return myMicrogrid
		End Get
		Set(value As Microgrid)
			' Assigning the same reference returns at once, so handlers are not removed and
			' re-added and the grid is not rebound needlessly.
			If value Is myMicrogrid Then Return
			' Handlers must come off the old microgrid before the field is overwritten, or its
			' events would keep reaching this control.
			RemoveMicrogridHandlers()
			' The option grid is bound to the empty source first, so it never shows rows from the
			' old microgrid while the swap is under way.
			C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MicrogridDesignOption)(gridDesOpts, EMPTY_OPT_SRC, EMPTY_OPT_SRC, AddressOf list_SortApplied)

			myMicrogrid = value

			AddMicrogridHandlers()
			' Rebinding runs only for a non-null microgrid, but the realization buttons below
			' reload in either case.
			If myMicrogrid IsNot Nothing Then RebindOptionGrid()
			LoadViewRealizationButtons()


			' The node editors, tank pickers and line selector read from this setter; they keep the
			' old microgrid until it runs.
			_lineNodeEditor.Microgrid = myMicrogrid
			_breakNodeEditor.Microgrid = myMicrogrid
			_dTankEditor.Microgrid = myMicrogrid
			_pTankEditor.Microgrid = myMicrogrid
			' With no microgrid, the null-conditional hands the line selector Nothing instead of
			' throwing.
			_lineSelector.Lines = myMicrogrid?.Lines
		End Set
	End Property

	''' <summary>
	''' Shared factory, so a tester for a given microgrid can be built without an instance of this
	''' control.
	''' </summary>
	Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
		Return New MyDataTester(mg)
	End Function

	Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		' Base indicators are updated first and their log, which may start as Nothing, is passed
		' on so row errors gather into the same log.
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
		Return UpdateRowErrorIndicators(errLog)
	End Function

#Region "Properties"

	Public Overridable Function NavigateTo(pData As Object) As Boolean
		If TypeOf pData Is Pair(Of String, BasicNavigation) Then
			Dim itemData = DirectCast(pData, Pair(Of String, BasicNavigation))
			Dim tgt = TryCast(itemData.Second, ObjectNavigation)
			Exit Function
		End If
		' Any payload that is not a string/navigation pair is handed to NavigateToItem, and that
		' result is returned.
		Return NavigateToItem(pData)
	End Function

	Public ReadOnly Property StoredThermalProfileDataDirectory As String
		Get
			' Built on the first read, or whenever the cached path is null or empty; later reads
			' reuse the same directory path.
			If String.IsNullOrEmpty(_storedThermalDataDir) Then _
			_storedThermalDataDir = Driver.MakeThermalLoadDataDirectory()
			Return _storedThermalDataDir
		End Get
	End Property

#End Region ' Properties

#End Region ' Grids

#Region "Error handling"

	Public Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()

		' Each grid's row errors are cleared and its tab's ImageIndex set to -1, so no error icon
		' stays after the next check.
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridDesOpts, True, False)
		cdtpLines.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTransformers, True, False)
		cdtpTrans.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSwitches, True, False)
		cdtpSwitches.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridDTanks, True, False)
		cdtpDTanks.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridThermLoads, True, False)
		cdtpThermLoads.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNodes, True, False)
		cdtpNodes.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridBusOpts, True, False)

		' The node-insert grid reports through the line-break tab, not a tab named after the grid.
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNodeInserts, True, False)
		cdtpLineBreaks.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridDGens, True, False)
		cdtpDGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPGens, True, False)
		cdtpPGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNGGens, True, False)
		cdtpNGGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSGens, True, False)
		cdtpSGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridWGens, True, False)
		cdtpWGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridHGens, True, False)
		cdtpHGens.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridBats, True, False)
		cdtpBats.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridInverters, True, False)
		cdtpInvs.ImageIndex = -1
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridUPSs, True, False)
		cdtpUPSs.ImageIndex = -1

		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridLoadSects, True, False)
		cdtpLoads.ImageIndex = -1
		' The bus-option tab is reset here, apart from its grid, which is cleared above.
		cdtpBusOpts.ImageIndex = -1

	End Sub

#End Region ' Error handling

#Region "Other implementations"

	Public Sub SelectOption(mdo As MicrogridDesignOption)
		' Selects the row bound to the given option in the design-option grid and scrolls it into
		' view.
		SelectAndScrollToRow(gridDesOpts, mdo)
	End Sub

	Public Sub ResetToolTip(newTip As C1SuperTooltip)
		' Only the field reference changes; the tooltip passed in is used from then on.
		toolTip = newTip
	End Sub
#End Region ' Other implementations

End Class
