Option Strict On
Option Explicit On

Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

    ''' <summary>
    ''' Designer container for the non-control parts declared below. Keeping them in one container
    ''' lets them be disposed together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region " Globals "

    ''' <summary>
    ''' Not ReadOnly, so the style object can be replaced after construction. Any grid still holding
    ''' the old style keeps using it.
    ''' </summary>
    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' The sort that was done for model functions for a Undo.
    ''' </summary>
    Private _mfSortUndo As Common.Undoing.UndoableSort(Of ModelFunction)

    ''' <summary>
    ''' The sort that was done for components for a Undo.
    ''' </summary>
    Private _ccSortUndo As Common.Undoing.UndoableSort(Of ModelComponent)

    ''' <summary>
    ''' The sort that was done for simple cutsets for a Undo.
    ''' </summary>
    Private _csSortUndo As Common.Undoing.UndoableSort(Of SimpleCutset)

    ''' <summary>
    ''' The sort that was done for potential simple cs for a Undo.
    ''' </summary>
    Private _psSortUndo As Common.Undoing.UndoableSort(Of SimpleCutset)

    ''' <summary>
    ''' The sort that was done for parallel cutsets for a Undo.
    ''' </summary>
    Private _cpSortUndo As Common.Undoing.UndoableSort(Of ParallelCutset)

    ''' <summary>
    ''' The sort that was done for potential parallel cs for a Undo.
    ''' </summary>
    Private _ppSortUndo As Common.Undoing.UndoableSort(Of ParallelCutset)

    ''' <summary>
    ''' The sort that was done for M of N cutsets for a Undo.
    ''' </summary>
    Private _cmSortUndo As Common.Undoing.UndoableSort(Of MofNCutset)

    ''' <summary>
    ''' The sort that was done for potential M of N for a Undo.
    ''' </summary>
    Private _pmSortUndo As Common.Undoing.UndoableSort(Of MofNCutset)

    ''' <summary>
    ''' For CutsetBehavior.
    ''' </summary>
    Private _csModBehav As CutsetManager

#End Region 'Globals

End Class
