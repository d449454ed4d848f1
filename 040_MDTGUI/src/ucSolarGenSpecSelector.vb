' Shows all solar generator specs from the driver's shared list in a grid, with an unbound
' "Selected" column that reads and writes which spec the assigned generator uses. The generator
' and the baseline flag go to both unbound handlers, and shared helpers decide which of the
' generator's specs the column reflects.
Imports MDT.GUI.UtilFuncs
Imports DRANONO
Imports DRANONO.GUI.Controls

Public Class ucSolarGenSpecSelector
  Public Sub New(Optional selectBaseline As Boolean = False)
    InitializeComponent()
    _selBaseline = selectBaseline
  End Sub

#Region "Props"
  Private _sGen As SolarGenerator
  Private _selBaseline As Boolean = False
  Public Property SelectBaselineSpec As Boolean
    Get
      Return _selBaseline
    End Get
    Set(value As Boolean)
      ' Repainting makes the grid ask again for the unbound Selected values under the new mode.
      _selBaseline = value
      gridSpecs.Invalidate()
    End Set
  End Property
  Public Property SolarGenerator As SolarGenerator
    Get
      Return _sGen
    End Get
    Set(value As SolarGenerator)
      ' Repainting makes the Selected column be read again against the newly assigned generator.
      _sGen = value
      gridSpecs.Invalidate()
    End Set
  End Property
#End Region

#Region "Methods"
  Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Get
      Return gridSpecs
    End Get
  End Property
  Public Sub GrabFocus()
    gridSpecs.Focus()
  End Sub
#End Region

#Region "Event Handlers"
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
    gridSpecs.DataSource = Driver.INSTANCE.SolarGeneratorSpecifications
    ' Sizing and the header merges below need the StringID, RealVoltage and ReactiveVoltage
    ' columns, so they must run after binding.
    gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
    MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
    MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
  End Sub
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Unbinding on close detaches the grid from the driver's shared spec list.
    gridSpecs.DataSource = Nothing
  End Sub
  Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
    GetUnboundSpecSelectorValue(gridSpecs, e, _sGen, _selBaseline, "Selected")
  End Sub
  Private Sub gridSpecs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
    SetUnboundSpecSelectorValue(Of SolarGeneratorSpec, SolarGenerator)(gridSpecs, e, _sGen, _selBaseline, Driver.INSTANCE.NullSolarGeneratorSpec, "Selected")
  End Sub
#End Region
End Class
