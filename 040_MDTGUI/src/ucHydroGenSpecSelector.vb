' Shows the driver's hydro generator specifications in a grid and lets the user pick one for the
' generator held in _wGen, as either its baseline or its regular spec depending on _selBaseline.
' The grid's unbound Selected column is read and written through shared UtilFuncs helpers that
' receive the current generator and flag. Changing either property only invalidates the grid, so
' the column is recomputed on the next repaint. OnLoad binds and formats the grid, and closing
' detaches the data source.
Imports System.Runtime.CompilerServices
Imports C1.Win.C1FlexGrid

Public Class ucHydroGenSpecSelector

    Private _wGen As HydroGenerator
    Private _selBaseline As Boolean = False

    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            ' Repainting makes the grid ask GetUnboundValue again, so the checkmarks follow the
            ' new flag.
            gridSpecs.Invalidate()
        End Set
    End Property

    Public Property HydroGenerator As HydroGenerator
        Get
            Return _wGen
        End Get
        Set(value As HydroGenerator)
            _wGen = value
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
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        gridSpecs.DataSource = Driver.INSTANCE.HydroGeneratorSpecifications

        ' Binding comes first because the StringID column is only looked up after the data source
        ' has been set.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub   'OnLoad

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Detaches the grid from the shared driver list once the form is closed.
        gridSpecs.DataSource = Nothing

    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _wGen, _selBaseline, "Selected")
    End Sub   'gridSpecs_GetUnboundValue

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        UtilFuncs.SetUnboundSpecSelectorValue(Of HydroGeneratorSpec, HydroGenerator)(gridSpecs, e, _wGen, _selBaseline, Driver.INSTANCE.NullHydroGeneratorSpec, "Selected")
    End Sub   'gridSpecs_SetUnboundValue

    ''' <summary>
    ''' The flag is assigned to the field directly, so no repaint is requested during construction.
    ''' </summary>
    Public Sub New(Optional selectBaseline As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline
    End Sub

End Class   'ucHydroGenSpecSelector
