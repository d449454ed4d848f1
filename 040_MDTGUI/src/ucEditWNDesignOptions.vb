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
    ' The element grids' sort-undo slots are declared in ucEditWNDesignOptions.ComponentGrids.vb.
    Private _optSortUndo As UndoableSort(Of WaterNetworkDesignOption)

' The edit-button editors and the note binders are declared (and created) in ucEditWNDesignOptions.FieldsAndDataTester.vb.


#End Region

#Region "Properties"

    ' SubformUtilities is declared in ucEditWNDesignOptions.Setup.vb.

#End Region

End Class
