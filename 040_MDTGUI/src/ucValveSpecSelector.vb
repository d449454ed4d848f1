' Lets the user pick a water valve spec for the assigned valve from a grid bound to the driver's
' shared list of valve specs. The grid's Selected column is unbound: the grid asks UtilFuncs for
' each cell's value using the current valve and baseline flag, and passes each edit back with the
' same pair plus the null valve spec. Changing either property therefore invalidates the grid so
' the Selected cells are read again.
Imports C1.Win.C1FlexGrid

Public Class ucValveSpecSelector
    Public Property SelectBaselineSpec() As Boolean
        Get
            Return _selBaseline
        End Get
        Set(ByVal value As Boolean)
            _selBaseline = value
            ' Repaint so the Selected cells are read for the other kind of spec.
            gridSpecs.Invalidate()
        End Set
    End Property : Private _selBaseline As Boolean = False

    Public Property WaterValve() As WaterValve
        Get
            Return _wValve
        End Get
        Set(ByVal value As WaterValve)
            _wValve = value
            gridSpecs.Invalidate()
        End Set
    End Property : Private _wValve As WaterValve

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

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' Set after DefaultInitializeGrid so the grid setup is in place when the columns are
        ' created.
        gridSpecs.DataSource = Driver.INSTANCE.WaterValveSpecifications

        ' autosize special columns
        Call gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        ' Show valve types and unit systems by name instead of their raw values.
        gridSpecs.Cols("ValveType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of WaterValveSpec.Types)("Name")
        gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Unbinds the shared spec list once the form has closed.
        gridSpecs.DataSource = Nothing
    End Sub

    ' consumes GetUnboundValue events
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        Call UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _wValve, _selBaseline, "Selected")
    End Sub

    ' consumes SetUnboundValue events
    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        Call UtilFuncs.SetUnboundSpecSelectorValue(Of WaterValveSpec, WaterValve)(gridSpecs, e, _wValve, _selBaseline, Driver.INSTANCE.NullWaterValveSpec, "Selected")
    End Sub

    Public Sub New(Optional ByVal selectBaseline As Boolean = False)
        Call InitializeComponent()
        _selBaseline = selectBaseline
    End Sub
End Class
