' Holds the designer-side state of a suboption editing form: cell styles for the grid, sort undo
' records for constraints, resources, functions and equation modifications, a struck-cell pair,
' and mouse and axis state for editing bars. It also declares the event raised when the selected
' suboption changes. Dispose releases the designer's component container before the base form
' cleans up.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose call, not during finalization, and
        ' only when the designer created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "EVENTS"

    Public Event SelectionSuboptionChanged As SelectionSuboptionChangedEventHandler

#End Region ' /EVENTS

#Region "LOG MESSAGES"

#End Region ' /LOG MESSAGES

#Region "PROPERTY DESCRIPTIONS"

#End Region ' /PROPERTY DESCRIPTIONS

#Region "DISPLAY"

    Private Const OUTLINE_INSET As Single = 0.1F

    Private _disabledStyle As CellStyle
    Private _readOnlyStyle As CellStyle

#End Region ' /DISPLAY

#Region "MY SUBOPTION"

#End Region ' /MY SUBOPTION

#Region "GRID DESCRIPTIONS"

#End Region ' /GRID DESCRIPTIONS

#Region "CONSTRAINT SORTING"

    Private _conSortUndo As Common.Undoing.UndoableSort(Of SOSConstraint)

    Private _resSortUndo As Common.Undoing.UndoableSort(Of SOSResource)

    Private _mfSortUndo As Common.Undoing.UndoableSort(Of SOSFunction)

    Private _eqModSortUndo As Common.Undoing.UndoableSort(Of EquationModification)

#End Region ' /CONSTRAINT SORTING


#Region "EQUATION MODIFICATIONS"

#End Region ' /EQUATION MODIFICATIONS

#Region "MODIFICATION CALCULATION"

#End Region ' /MODIFICATION CALCULATION

#Region "MISC STATE"

    Private _strikeCell As Common.Tuples.Tuple(Of Int32, Int32)

#End Region ' /MISC STATE

#Region "EFFECT EXTENSION LINE EDITING STATE"

    Private _currBar As BarInfo
    Private _mouseDownPos As Point
    Private _lastMousePos As Point
    ''' <summary>
    ''' Being ReadOnly, these two Date fields can be set only in a constructor or an initializer;
    ''' otherwise they keep Date's default value.
    ''' </summary>
    Private ReadOnly _lastAxMin As Date
    Private ReadOnly _lastAxMax As Date

#End Region ' /EFFECT EXTENSION LINE EDITING

End Class
