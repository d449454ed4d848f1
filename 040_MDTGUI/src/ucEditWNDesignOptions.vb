Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Logging.GUI
Imports Common.Undoing

''' <summary>  Control for defining <see cref="WaterNetwork"/> <see cref="WaterComponentLibrary">design options</see> in the GUI. </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

    'Required by the Windows Form Designer

#Region "Fields"

    ''' <summary>
    ''' ReadOnly fixes only the reference, not the contents; an entry added or removed here changes
    ''' the property descriptions for every instance of the control.
    ''' </summary>
    Private Shared ReadOnly OPT_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly PIPE_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly RESERVOIR_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly VALVE_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly TANK_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly JUNCTION_PROP_DESC As IDictionary(Of String, String)

    Private Shared ReadOnly PUMP_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Because this field is WithEvents, assigning a different network detaches this control's
    ''' Handles methods from the old one and attaches them to the new one. Setting it to Nothing
    ''' stops all network events reaching this control.
    ''' </summary>
    Private WithEvents myWaterNet As WaterNetwork

    ' undoable sorting
    Private _optSortUndo As UndoableSort(Of WaterNetworkDesignOption),
            _pipeSortUndo As UndoableSort(Of WaterPipe),
            _reservoirSortUndo As UndoableSort(Of WaterReservoir),
            _tankSortUndo As UndoableSort(Of WaterStorageTank),
            _junctionSortUndo As UndoableSort(Of WaterJunction),
            _valveSortUndo As UndoableSort(Of WaterValve),
            _pumpSortUndo As UndoableSort(Of WaterPump)

#Region "Edit Button Fields"
    '
    ' Edit buttons
    '
    Private ReadOnly _pSpecEditor As ucPipeSpecSelector,
                    _tSpecEditor As ucTankSpecSelector,
                    _vSpecEditor As ucValveSpecSelector,
                    _pmpSpecEditor As ucPumpSpecSelector,
                    _fmEditor As ucEditFailureModes,
                    _fcEditor As ucEditFragilityCurves,
                    _pipeNodeEditor As ucWaterNodeSelector
#End Region

#Region "Note Display/Edit Fields"
    ' fields for NoteDisplayEditor objects
    Private ReadOnly _descPropMap As Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String)),
        _notesBinders As List(Of FlexGridNoteEditorTie)
#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' An auto-property with no setter logic, so it stays Nothing until a caller assigns it and
    ''' anything it is given is accepted as is.
    ''' </summary>
    Friend Overloads Property SubformUtilities() As SubformUtilities

#End Region

End Class
