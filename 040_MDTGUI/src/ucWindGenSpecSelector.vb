Imports C1.Win.C1FlexGrid

''' <summary>
''' Drop-down list of wind turbine specs. Its "Selected" column is unbound and read and written
''' through UtilFuncs, using _wGen and _selBaseline.
''' </summary>
Public Class ucWindGenSpecSelector
    ''' <summary>
    ''' Gets/sets whether to select baseline (or carbon) wind turbine specs. 
    ''' Workaround for <see cref="WindGeneratorSpec.BaselineSelector"/>, where an instance must be created </summary>
    Public Property SelectBaselineSpec() As Boolean
        Get
            Return _selBaseline
        End Get
        Set(ByVal value As Boolean)
            _selBaseline = value
            ' The grid does not track this flag, so repaint to refresh the unbound "Selected"
            ' cells.
            gridSpecs.Invalidate()
        End Set
    End Property : Private _selBaseline As Boolean = False

    Public Property WindGenerator() As WindGenerator
        Get
            Return _wGen
        End Get
        Set(ByVal value As WindGenerator)
            _wGen = value
            ' Repaint so the checkmark follows the newly assigned turbine.
            gridSpecs.Invalidate()
        End Set
    End Property : Private _wGen As WindGenerator

    ''' <summary> Gets the grid of specs for nonpublic subclassing </summary>
    Public ReadOnly Property Grid() As C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        Call BindSpecs()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)

        ' Restore the binding dropped in OnFormClosed when the drop-down is shown again.
        If Visible AndAlso gridSpecs.DataSource Is Nothing Then
            Call BindSpecs()
        End If
    End Sub

    Private Sub BindSpecs()
        gridSpecs.DataSource = Driver.INSTANCE.WindGeneratorSpecifications  ' specs may be added at any time (e.g., through the Manage Wind Gen Specs dialog)
        ' autosize special columns
        Call gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
        ' merge second-level voltage columns
        Call UtilFuncs.MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        ' The designer gives the grid two fixed header rows and custom fixed merging. These merges
        ' depend on both and must run after binding, once the columns exist.
        Call UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Drop the binding to the Driver-held spec collection when the drop-down closes.
        gridSpecs.DataSource = Nothing
    End Sub

    ' consumes GetUnboundValue events
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        Call UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _wGen, _selBaseline, "Selected")
    End Sub

    ' consumes SetUnboundValue events
    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Unlike the getter, the setter also needs the Driver's null wind generator spec.
        Call UtilFuncs.SetUnboundSpecSelectorValue(Of WindGeneratorSpec, WindGenerator)(gridSpecs, e, _wGen, _selBaseline, Driver.INSTANCE.NullWindGeneratorSpec, "Selected")
    End Sub

    Public Sub New(Optional ByVal selectBaseline As Boolean = False)
        Call InitializeComponent()
        ' Set the field rather than the property, so no repaint is asked for during construction.
        _selBaseline = selectBaseline
    End Sub
End Class
