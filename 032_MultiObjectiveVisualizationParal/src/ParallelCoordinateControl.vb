' Holds the declarations of a WinForms user control that draws parallel coordinates. It declares
' the public events, two default sizes, the private state and caches, a Win32 message import and
' the Dispose override. Axis, line and vertex changes each get a Before, After and Canceled event.
' The fields keep the axis and line collections, cached drawing positions, reusable drawing
' objects and the state of a drag selection.
#Region " Imports "

Imports MultiObjectiveVisualization.ParallelCoordinates.Axis
Imports MultiObjectiveVisualization.ParallelCoordinates.Line
Imports MultiObjectiveVisualization.ParallelCoordinates.VisibleLine

Imports CustomControls
Imports System.ComponentModel
Imports System.Runtime.InteropServices

#End Region 'Imports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 ComplexBindingProperties("DataSource", "DataMember")> _
Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

#Region " Controls "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region 'Controls

#Region " Events "

    ''' <summary>
    ''' Each Before event takes a cancel-style argument type, so handlers can veto the change. The
    ''' matching After and Canceled events take the plain argument type.
    ''' </summary>
    Public Event BeforeAddAxis As System.EventHandler(Of AxisCancelEventArgs)
    Public Event AfterAddAxis As System.EventHandler(Of AxisEventArgs)
    Public Event AddAxisCanceled As System.EventHandler(Of AxisEventArgs)
    Public Event BeforeRemoveAxis As System.EventHandler(Of AxisCancelEventArgs)
    Public Event AfterRemoveAxis As System.EventHandler(Of AxisEventArgs)
    Public Event RemoveAxisCanceled As System.EventHandler(Of AxisEventArgs)
    Public Event BeforeAddLine As System.EventHandler(Of LineCancelEventArgs)
    Public Event AfterAddLine As System.EventHandler(Of LineEventArgs)
    Public Event AddLineCanceled As System.EventHandler(Of LineEventArgs)
    Public Event BeforeRemoveLine As System.EventHandler(Of LineCancelEventArgs)
    Public Event AfterRemoveLine As System.EventHandler(Of LineEventArgs)
    Public Event RemoveLineCanceled As System.EventHandler(Of LineEventArgs)
    Public Event BeforeChangeVertex As System.EventHandler(Of VertexCancelEventArgs)
    Public Event AfterChangeVertex As System.EventHandler(Of VertexEventArgs)
    Public Event ChangeVertexCanceled As System.EventHandler(Of VertexEventArgs)
    ''' <summary>
    ''' Both filter events use the same argument type, so a handler can see the same filter data
    ''' before and after the filter is applied.
    ''' </summary>
    Public Event BeforeFilter As System.EventHandler(Of AxisFilterEventArgs)
    Public Event AfterFilter As System.EventHandler(Of AxisFilterEventArgs)
    Public Event SelectionChanged As System.EventHandler
    Public Event OnViewOnlySelected As System.EventHandler
    Public Event OnViewAllInRange As System.EventHandler
    Public Event AfterColorSchemeApplied As System.EventHandler(Of AxisEventArgs)
    Public Event PaintAxisPanel As ParallelCoordinateControl.PaintAxisPanelEventHandler
    Public Event PaintMainPanel As ParallelCoordinateControl.PaintMainPanelEventHandler
    Public Event AxisHeaderClicked As ParallelCoordinateControl.AxisHeaderClickedEventHandler

#End Region 'Events

#Region " Constants "

    ''' <summary>
    ''' Defaults used when no line width or axis width is given.
    ''' </summary>
    Public Const DEFAULT_LINE_WIDTH As Integer = 1
    Public Const DEFAULT_AXIS_WIDTH As Integer = 100

#End Region 'Constants

#Region " Fields "

    Private _Axes As AxisCollection
    Private _Lines As LineCollection
    Private _VisibleLines As VisibleLineCollection
    Private _axisConts As List(Of AxisControl)
    ''' <summary>
    ''' Per-axis X position and per-line array of points, keyed by the axis or line object. They
    ''' save working out screen coordinates again on each repaint.
    ''' </summary>
    Private _axisXLocCache As Dictionary(Of Axis, Integer)
    Private _pointCache As Dictionary(Of Line, Point())
    Private _SelectedLines As SelectedLineCollection
    Private _selLine As Line
    Private _lastAxPanHeight As Integer
    Private _axisBtnForeColor As Color
    Private _axisLabForeColor As Color
    Private _beginSize As Size
    ''' <summary>
    ''' Drawing objects that are ReadOnly, so they must be created by construction time. After that
    ''' only their properties can change, not the instances themselves.
    ''' </summary>
    Private ReadOnly _lPen As Pen
    Private ReadOnly _pBrush As SolidBrush
    Private _lImage As Bitmap
    Private _sfCt As Integer
    Private _sSelFCt As Integer
    ''' <summary>
    ''' ReadOnly, so this delegate is bound once during construction and stays the same for the
    ''' control's lifetime.
    ''' </summary>
    Private ReadOnly _posDel As ParallelCoordinateControl.ResetAutoScrollPositionDelegate
    ''' <summary>
    ''' While the flag is set, the first and latest mouse points describe the rectangle being
    ''' dragged out for selection.
    ''' </summary>
    Private _dragSelecting As Boolean
    Private _dragSelInitPt As Point
    Private _dragSelCurrPt As Point

#End Region 'Fields

#Region " Methods "

    ''' <summary>
    ''' Binds to the ANSI SendMessageA export with 32-bit integer parameters. SetLastError lets
    ''' callers read the Win32 error through Marshal.GetLastWin32Error right after the call.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function 'SendMessage

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose, not on the finalizer path,
        ' where managed objects may already be gone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class is always called, so the window handle and child controls are released in
        ' either case.
        MyBase.Dispose(disposing)
    End Sub

#End Region 'Methods

End Class 'ParallelCoordinateControl
