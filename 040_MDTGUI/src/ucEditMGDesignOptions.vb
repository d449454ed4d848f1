Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.IdentifiedObjects
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.MDTUtils
Imports Common.Undoing
Imports Common.Windows.Forms
Imports MDT.GUI.Wizard
Imports TMO_AC.Analysis

''' ****************************************************************************************************
''' <summary>
''' User control that handles editing of the design options for the microgrid. Allows the user to read
''' data for a set of existing design options, modify the data, add/remove design options, and select
''' which design option (if any) is the base design option. Also allows indirect editing of options 
''' through other CRUD controls.
''' </summary>
''' ****************************************************************************************************
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cdtpPGens As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents PropaneGeneratorBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents cdtpPTanks As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents PropaneTankBindingSource As System.Windows.Forms.BindingSource

#Region " CONSTANTS "

    ''' <summary>LogMessageManager for the case where an option could not be removed.</summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager

    ''' <summary>LogMessageManager for the case where an option could not be added.</summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager

    ''' <summary> LogMessageManager for the case where an option could not be moved. </summary>
    Protected Shared ReadOnly MMMoveFailed As LogMessageManager

#Region " OPTION GRID CONTROLS "

    ''' <summary>
    ''' Shared ReadOnly gives one list for every instance of this control, assignable only in a
    ''' shared initializer or shared constructor. Anything added to it would show in every grid
    ''' bound to it across all open instances.
    ''' </summary>
    Private Shared ReadOnly EMPTY_OPT_SRC As UIDObservableKeyedBindingList(Of MicrogridDesignOption)
    ''' <summary>
    ''' ReadOnly fixes only the reference. Through IDictionary the entries can still be changed
    ''' unless the object assigned is itself read-only.
    ''' </summary>
    Private Shared ReadOnly OPT_PROP_DESC As IDictionary(Of String, String)

#End Region ' OPTION GRID CONTROLS

#Region " LINE GRID CONTROLS "

    Private Shared ReadOnly EMPTY_LINE_SRC As UIDObservableKeyedBindingList(Of Line)
    Private Shared ReadOnly LINE_PROP_DESC As IDictionary(Of String, String)

#End Region ' LINE GRID CONTROLS

#Region " TRANSFORMER GRID CONTROLS "

    Private Shared ReadOnly EMPTY_TRANS_SRC As UIDObservableKeyedBindingList(Of Transformer)
    Private Shared ReadOnly TRANS_PROP_DESC As IDictionary(Of String, String)

#End Region ' TRANSFORMER GRID CONTROLS

#Region " TANK GRID CONTROLS "

    Private Shared ReadOnly EMPTY_DTANK_SRC As UIDObservableKeyedBindingList(Of DieselTank)
    Private Shared ReadOnly EMPTY_PTANK_SRC As UIDObservableKeyedBindingList(Of PropaneTank)
    Private Shared ReadOnly EMPTY_TLOAD_SRC As UIDObservableKeyedBindingList(Of ThermalLoad)
    Private Shared ReadOnly DTANK_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly PTANK_PROP_DESC As IDictionary(Of String, String)

#End Region ' TANK GRID CONTROLS

#Region " NODE GRID CONTROLS "

    Private Shared ReadOnly EMPTY_NODE_SRC As UIDObservableKeyedBindingList(Of Node)
    Private Shared ReadOnly NODE_PROP_DESC As IDictionary(Of String, String)

#End Region ' NODE GRID CONTROLS

#Region "BUS OPTIONS GRID CONTROLS"

    Private Shared ReadOnly EMPTY_BUS_OPT_SRC As UIDObservableKeyedBindingList(Of BusDesignOption)
    Private Shared ReadOnly BUS_OPT_PROP_DESC As IDictionary(Of String, String)

#End Region 'BUS OPTIONS GRID CONTROLS

#Region "NODE INSERTION GRID CONTROLS"

    Private Shared ReadOnly EMPTY_INSERT_OPT_SRC As UIDObservableKeyedBindingList(Of MicrogridDesignOptionNodeInsertion)
    ''' <summary>
    ''' TL_PROP_DESCS and INSERT_PROP_DESC are separate maps in this region, so an edit to one
    ''' does not carry over to the other.
    ''' </summary>
    Private Shared ReadOnly TL_PROP_DESCS As IDictionary(Of String, String)
    Private Shared ReadOnly INSERT_PROP_DESC As IDictionary(Of String, String)

#End Region 'NODE INSERTION GRID CONTROLS

#Region "GENERATOR GRID CONTROLS"

    ' Diesel
    Private Shared ReadOnly EMPTY_DGEN_SRC As UIDObservableKeyedBindingList(Of DieselGenerator)
    ''' <summary>
    ''' The propane generator list and its description map are declared under the diesel
    ''' heading, next to their diesel counterparts.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PGEN_SRC As UIDObservableKeyedBindingList(Of PropaneGenerator)
    Private Shared ReadOnly DGEN_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly PGEN_PROP_DESC As IDictionary(Of String, String)

    ' Natural Gas
    Private Shared ReadOnly EMPTY_NGGEN_SRC As UIDObservableKeyedBindingList(Of NaturalGasGenerator)
    Private Shared ReadOnly NGGEN_PROP_DESC As IDictionary(Of String, String)

    ' Solar
    Private Shared ReadOnly EMPTY_SGEN_SRC As UIDObservableKeyedBindingList(Of SolarGenerator)
    Private Shared ReadOnly SGEN_PROP_DESC As IDictionary(Of String, String)

    ' Wind & Hydro
    Private Shared ReadOnly EMPTY_WGEN_SRC As UIDObservableKeyedBindingList(Of WindGenerator)
    Private Shared ReadOnly EMPTY_HGEN_SRC As UIDObservableKeyedBindingList(Of HydroGenerator)
    Private Shared ReadOnly WGEN_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly HGEN_PROP_DESC As IDictionary(Of String, String)

#End Region 'GENERATOR GRID CONTROLS

#Region "BATTERY GRID CONTROLS"

    Private Shared ReadOnly EMPTY_BAT_SRC As UIDObservableKeyedBindingList(Of Battery)
    Private Shared ReadOnly BAT_PROP_DESC As IDictionary(Of String, String)

#End Region 'BATTERY GRID CONTROLS

#Region "INVERTER GRID CONTROLS"

    Private Shared ReadOnly EMPTY_INV_SRC As UIDObservableKeyedBindingList(Of Inverter)
    Private Shared ReadOnly INV_PROP_DESC As IDictionary(Of String, String)

#End Region 'INVERTER GRID CONTROLS

#Region "UPS GRID CONTROLS"

    Private Shared ReadOnly EMPTY_UPS_SRC As UIDObservableKeyedBindingList(Of UninterruptiblePowerSupply)
    Private Shared ReadOnly UPS_PROP_DESC As IDictionary(Of String, String)

#End Region 'UPS GRID CONTROLS

#Region " LOAD GRID CONTROLS "

    ''' <summary>
    ''' The list is typed on the ILoadSection interface, so it can hold any implementing type
    ''' rather than one concrete class.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LOAD_SRC As UIDObservableKeyedBindingList(Of ILoadSection)
    Private Shared ReadOnly LOAD_PROP_DESC As IDictionary(Of String, String)

#End Region ' LOAD GRID CONTROLS

#Region " SWITCH GRID CONTROLS "

    Private Shared ReadOnly EMPTY_SWITCH_SRC As UIDObservableKeyedBindingList(Of Switch)
    Private Shared ReadOnly SWITCH_PROP_DESC As IDictionary(Of String, String)


#End Region 'SWITCH GRID CONTROLS

    ''' <summary>LogMessageManager for the case where a failure occurred while attempting to 
    ''' read stored thermal load and tank/generator configurations.</summary>
    Protected Shared ReadOnly MMStoredThermalConfigReadFailed As LogMessageManager

#End Region ' CONSTANTS

#Region " FIELDS "

    ''' <summary>Undoable sort command object for the design options list.</summary>
    Private _optSortUndo As UndoableSort(Of MicrogridDesignOption)

    ' Undoable sort command objects for each design option grid
    Private _lineSortUndo As UndoableSort(Of Line)
    ''' <summary>
    ''' These sort-undo fields are not ReadOnly, so they can be assigned again after
    ''' construction.
    ''' </summary>
    Private _transformerSortUndo As UndoableSort(Of Transformer)
    Private _dTankSortUndo As UndoableSort(Of DieselTank)
    Private _pTankSortUndo As UndoableSort(Of PropaneTank)

    ''' <summary>
    ''' Unlike the other sort-undo fields, this one is ReadOnly. It can only be assigned in the
    ''' constructor or an initializer, and the same object lasts for the life of the control.
    ''' </summary>
    Private ReadOnly _switchSortUndo As UndoableSort(Of Switch)

    ''' <summary>
    ''' This field is not ReadOnly and a String defaults to Nothing. Code that reads it before
    ''' it is assigned must allow for Nothing.
    ''' </summary>
    Private _storedThermalDataDir As String

#End Region

#Region "SUBForms"

#End Region

End Class
