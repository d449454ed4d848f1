' Declares part of a designer-generated editing form built on TMOSOSForm, holding the designer's
' component container, a cell style for disabled rows, undoable sort state for SOSFunction,
' ModelFunction and EchelonFunction items, and a cutset manager.
Imports DRANONO.Logging.Data
Imports C1.Win.C1FlexGrid
Imports RefCode = TMO.EnumGettable(Of DRANONO.RefCode)
Imports System.ComponentModel

Imports Common.Collections
Imports Common.Databinding
Imports System.ComponentModel.DataAnnotations
Imports Common.Calculations

Imports Common.Logging.GUI
Imports Common.Identified
Imports DRANONO.TMODB
Imports Common.Identified.GUI
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Databinding.GridHelper

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditSOSFunctionEquations

    Inherits TMOSOSForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region " Constants "

#Region " Properties "

#End Region



#End Region

#Region " Fields "

    ''' <summary>
    ''' Used to highlight disabled rows.
    ''' </summary>
    Private _disabledStyle As CellStyle

    ''' <summary>
    ''' Only this sort field is ReadOnly, so it can be assigned only in its declaration or a
    ''' constructor, while the ModelFunction and EchelonFunction sorts below may be replaced later.
    ''' </summary>
    Private ReadOnly _sfSortUndo As UndoableSort(Of SOSFunction)
    Private _mfSortUndo As UndoableSort(Of ModelFunction)
    Private _seSortUndo As UndoableSort(Of EchelonFunction)

    Private _csModBehav As CutsetManager

#End Region

End Class
