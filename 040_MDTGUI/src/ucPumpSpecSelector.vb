Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports BusinessLogic


''' <summary>
''' UserControl which allows the GUI engineer to easily select the pre-defined water pump specification.
''' </summary>
Public Class ucPumpSpecSelector
    Private _wPump As WaterPump
    Private _selBaseline As Boolean = False

    ''' <summary>
    ''' Creates a new UserControl (dialog-designable, non-popup nature) which allows the GUI engineer to easily select the water pump specification.
    ''' </summary>
    ''' <param name="selectBaseline">If selected, the pre-defined baseline specification will be chosen.</param>
    Public Sub New(Optional ByVal selectBaseline As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        _selBaseline = selectBaseline
    End Sub


    ''' <summary>
    ''' Whether or not the baseline specification should be chosen (true), or whether a user-defined specification should be chosen (false).  For global curves, the baseline specification is chosen here.
    ''' </summary>
    Public Property SelectBaselineSpec() As Boolean
        Set(value As Boolean)
            _selBaseline = value

            ' The Selected column is unbound and read back through GetUnboundValue, so a repaint
            ' is needed for the new choice to show.
            gridSpecs.Invalidate()
        End Set
        Get
            Return _selBaseline
        End Get
    End Property


    ''' <summary>
    ''' Water Pump used by this specification selector.  If WaterPump.WaterPumpSpecification.IsPredefined is false, then the 'Selected' button will be the only one enabled.  This is used to prevent the user from selecting a specification other than the (constant) water pump specification.
    ''' </summary>
    Public Property WaterPump() As WaterPump
        Set(value As WaterPump)
            _wPump = value
            ' Repaint so the Selected column is recomputed against the new pump.
            gridSpecs.Invalidate()
        End Set
        Get
            Return _wPump
        End Get
    End Property

    ''' <summary>
    ''' The Water Pump C1FlexGrid for this specification editor.
    ''' </summary>
    Public ReadOnly Property Grid() As C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

    ''' <summary>
    ''' Grabs the focus internally for the water pump datagrid (useful for copy/paste operations.)
    ''' </summary>
    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        ' Rebinds from the designer's type-only binding source to the shared pump specification
        ' list; columns come from the saved ColumnInfo.
        gridSpecs.DataSource = Driver.INSTANCE.WaterPumpSpecifications

        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
        ' This grid has two fixed header rows (Rows.Fixed = 2) and merges only fixed cells.
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

        ' Shows UnitSystem values through WaterNetwork.UnitSystemDataMap rather than as raw
        ' values.
        gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Drops the binding to the shared specification list once the form has closed.
        gridSpecs.DataSource = Nothing
    End Sub

    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        GUI.UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _wPump, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Driver.INSTANCE.NullWaterPumpSpec is handed to the helper as the empty specification for
        ' this pump type.
        GUI.UtilFuncs.SetUnboundSpecSelectorValue(Of WaterPumpSpec, WaterPump)(gridSpecs, e, _wPump, _selBaseline, Driver.INSTANCE.NullWaterPumpSpec, "Selected")
    End Sub
End Class
