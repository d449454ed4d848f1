' Designer half of a partial form class that derives from TMOModelForm. It releases the designer's
' component container on disposal and declares the form's state: a selection event, two grid cell
' styles, one undoable sort for each of five item types, a struck-cell pair and Gantt
' mouse-tracking fields.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose; during finalization, disposing is
        ' False and other managed objects may already be collected.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in both cases, after the components are released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Event SelectionSuboptionChanged As SelectionSuboptionChangedEventHandler

    Private Const OUTLINE_INSET As Single = 0.1F

#Region " Fields "

    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
    Private _readOnlyStyle As C1.Win.C1FlexGrid.CellStyle

    'Property descriptions, per grid

    Private _conSortUndo As Common.Undoing.UndoableSort(Of ModelConstraint)
    Private _resSortUndo As Common.Undoing.UndoableSort(Of ModelResource)
    Private _mfSortUndo As Common.Undoing.UndoableSort(Of ModelFunction)
    Private _compSortUndo As Common.Undoing.UndoableSort(Of ModelComponent)
    Private _eqModSortUndo As Common.Undoing.UndoableSort(Of EquationModification)

    'Support for adding multiple eq mods at once

    Private _strikeCell As Common.Tuples.Tuple(Of Integer, Integer)

    'Gantt fields
    Private _currBar As BarInfo
    Private _mouseDownPos As Point
    Private _lastMousePos As Point
    Private ReadOnly _lastAxMin As Date
    Private ReadOnly _lastAxMax As Date

#End Region

End Class
