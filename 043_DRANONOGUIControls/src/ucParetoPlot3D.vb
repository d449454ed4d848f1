#Region "Imports"

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports System.Drawing.Text
Imports C1.Win.C1Command

#End Region


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged

#Region "Constants"

    ''' <summary>
    ''' A Public Const is compiled into every caller's assembly. If this value changes, code outside
    ''' this assembly that uses it must be rebuilt to see the new size.
    ''' </summary>
    Public Const DEFAULT_POINT_SIZE As Integer = 2

#End Region

#Region "Components"

    ''' <summary>
    ''' This container is disposed in Dispose, so anything added to it is released with the control.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Fields"

    Private _showPointLabels As Boolean
    Private _showGrids As Boolean
    Private _showDropLines As Boolean
    Private _numDims As Integer
    Private _view As ViewEnum
    Private _ptSize As Integer
    ''' <summary>The smallest number of solutions seen by a redraw; MaxValue until the first.</summary>
    Private m_leastNumPoints As Integer = Integer.MaxValue
    'Details relating to the current visible series (feas filter, alphag, costguar, etc)
    Private _hideInfeasFilter As InfeasibilityVisibilityFilter
    Private _visSeriesInfo As Common.Collections.List(Of Common.Util.Pair(Of SolutionDisplayProperties, Common.Collections.List(Of SOSUpgradeConfiguration)))

#End Region

#Region "Properties"

    Private _infeasColorFilter As FeasibilityColorFilter

    ''' <summary>
    ''' ReadOnly fixes only the list reference after construction. Entries can still be added or
    ''' removed.
    ''' </summary>
    Private ReadOnly _ser2SRIMap As Common.Collections.List(Of SolverRunInfo)
    Private _initGroupAssigned As Boolean

    ''' <summary>
    ''' The array references cannot be replaced after construction, but their elements can still be
    ''' reassigned.
    ''' </summary>
    Private ReadOnly _axisGroups() As ResponseFunctionGroup
    Private ReadOnly _axisCombos() As System.Windows.Forms.ComboBox

#End Region

#Region "Mouse Events"

    Private _dragSelecting As Boolean
    Private _dragSelInitPt As Point
    Private _dragSelCurrPt As Point
    Private _selPen As Pen

#End Region

#Region "State Variables"

    Private _needPtLabelRefresh As Boolean

#End Region

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'Do not modify it using the code editor.
        If disposing Then
            ' Managed components are released only when disposing is True. On the finalizer path
            ' they may already be finalized and must not be touched. The Nothing check covers a
            ' designer that created no components.
            If (Not components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs on both the explicit and the finalizer path, so the base class
        ' always gets to release its own resources after this class's.
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
