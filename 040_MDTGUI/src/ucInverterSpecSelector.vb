' Lists the driver's inverter specifications in a grid and lets the user choose one for the
' inverter in _inv, either as its baseline or its regular spec according to _selBaseline. An
' unbound Selected column is filled and edited through generic UtilFuncs helpers, so the grid
' itself stores no selection. Either property setter just invalidates the grid, which redraws the
' column against the new state.
Imports System.Runtime.CompilerServices
Imports C1.Win.C1FlexGrid

Public Class ucInverterSpecSelector
    Private _inv As Inverter
    Private _selBaseline As Boolean = False

    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            gridSpecs.Invalidate()
        End Set
    End Property

    Public Property Inverter As Inverter
        Get
            Return _inv
        End Get
        Set(value As Inverter)
            _inv = value
            ' Invalidating makes the grid re-query the Selected column for the new inverter.
            gridSpecs.Invalidate()
        End Set
    End Property

    Public ReadOnly Property Grid As C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub   'Grab Focus

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        gridSpecs.DataSource = Driver.INSTANCE.InverterSpecifications

        ' This runs after the data source is set, so the StringID column is already present to
        ' auto-size.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub   'OnLoad

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Clearing the source releases the grid's binding to the shared specification list when
        ' the form closes.
        gridSpecs.DataSource = Nothing

    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _inv, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Edits to Selected go back to _inv through the helper, typed with InverterSpec and
        ' Inverter and also given the driver's null inverter spec.
        UtilFuncs.SetUnboundSpecSelectorValue(Of InverterSpec, Inverter)(gridSpecs, e, _inv, _selBaseline, Driver.INSTANCE.NullInverterSpec, "Selected")
    End Sub

    ''' <summary>
    ''' The constructor sets the baseline flag before any binding, so no invalidation is needed
    ''' here.
    ''' </summary>
    Public Sub New(Optional selectBaseline As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline
    End Sub
End Class   'ucInverterSpecSelector
