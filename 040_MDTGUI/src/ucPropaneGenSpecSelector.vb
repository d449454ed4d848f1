Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls

Public Class ucPropaneGenSpecSelector

#Region "Private Methods"

    ''' <summary>
    ''' Binds the grid to the shared catalogue in place of the designer's binding source. Columns
    ''' StringID, RealVoltage and ReactiveVoltage must exist in the ColumnInfo.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Initialize the grid 
        Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        ' Populate the grid with the list of propane generator specs
        gridSpecs.DataSource = Driver.INSTANCE.PropaneGeneratorSpecifications

        ' Auto size the propane generator specification id column 
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        ' Merge down to combine the real and reactive header cells
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})

        ' Merge and format the voltage cells so that the user sees one 
        ' merged cell for each voltage category
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub

    Protected Overrides Sub onFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        '       Hates the whole thing if I UnBind From the DataSource - but 
        '       the selected value just flows if I don't.
        gridSpecs.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' The Selected column has no field on the spec. Each cell is computed from _pGen and
    ''' _selBaseline, so it changes with them.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _pGen, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        UtilFuncs.SetUnboundSpecSelectorValue(gridSpecs, e, _pGen, _selBaseline, Driver.INSTANCE.NullPropaneGeneratorSpec, "Selected")
    End Sub

#End Region

#Region "Public Properties"

    Private _selBaseline As Boolean = False
    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            ' Unbound cells are only re-read when painted, so without this the ticks would still
            ' show the previous mode.
            gridSpecs.Invalidate()
        End Set
    End Property

    Private _pGen As PropaneGenerator
    Public Property PropaneGenerator As PropaneGenerator
        Get
            Return _pGen
        End Get
        Set(value As PropaneGenerator)
            _pGen = value
            ' Repaint so the ticks reflect the newly assigned generator.
            gridSpecs.Invalidate()
        End Set
    End Property

    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' Stores the mode without a repaint, since the grid is not shown yet.
    ''' </summary>
    Public Sub New(Optional ByVal selectBaseline As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline


    End Sub


End Class
