Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls

Partial Public Class ucBatterySpecSelector
    Inherits C1.Win.C1Input.DropDownForm

    Private _bat As Battery
    Private _selBaseline As Boolean = False

    ''' <summary>
    ''' Gets/sets whether to display the selected specification in this selector as the
    ''' baseline specification in the grid or as indicated with an X as an alternative
    ''' specification.
    ''' </summary>
    ''' <value><c>true</c> indicates to display the selected specification as the baseline specification in this selector.
    ''' Otherwise,the selected specification is shown in this grid as an X as an alternative specification.</value>
    ''' <remarks></remarks>
    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(ByVal value As Boolean)
            _selBaseline = value
            ' The Selected column is unbound and its cells are filled by GetUnboundValue from this
            ' flag, so the grid must repaint to show the new mode.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the battery whose specification is to be selected or typed in.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Battery() As Battery
        Get
            Return _bat
        End Get
        Set(ByVal value As Battery)
            _bat = value
            ' The Selected marks are computed from this battery on each unbound read, so the grid
            ' is repainted to show them for the new battery.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets the grid to select or type in a battery specification.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

    ''' <summary>
    ''' Sets the focus on this control if it is able to receive focus.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub


#Region " Event Handlers "
    ''' <summary>
    ''' Upon loading the form, initialize its controls.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' The grid is rebound here to the driver's shared list. The designer binding only supplies
        ' the BatterySpec column layout.
        gridSpecs.DataSource = Driver.INSTANCE.BatterySpecifications
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
        ' Merging and voltage formatting run after binding because they look up columns by name.
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub

    ''' <summary>
    ''' Release any resources held by this control upon closing.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Unbinding on close stops the grid from tracking the shared specification list after the
        ' drop-down is gone.
        gridSpecs.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Upon reading, marry the given battery specification marker with the battery
    ''' managed by this control.
    ''' </summary>
    ''' <param name="sender">the grid.</param>
    ''' <param name="e">Describes the retrieval request for the battery specification.</param>
    ''' <remarks></remarks>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' Reads and writes must pass the same column name and baseline flag. Otherwise a mark
        ' written in one mode is read back under the other.
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _bat, _selBaseline, "Selected")
    End Sub

    ''' <summary>
    ''' Upon writing, marry the given battery specification marker with the battery
    ''' managed by this control.
    ''' </summary>
    ''' <param name="sender">the grid.</param>
    ''' <param name="e">Describes the given battery specification marker.</param>
    ''' <remarks></remarks>
    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        UtilFuncs.SetUnboundSpecSelectorValue(Of BatterySpec, Battery)(gridSpecs, e, _bat, _selBaseline, Driver.INSTANCE.NullBatterySpec, "Selected")
    End Sub
#End Region

    ''' <summary>
    ''' Creates a new battery specification selector.
    ''' </summary>
    ''' <param name="selectBaseline">indicates to display the selected specification as the 
    ''' baseline specification (when true) and not as an alternative specification (when false).</param>
    ''' <remarks></remarks>
    Sub New(Optional ByVal selectBaseline As Boolean = False)

        InitializeComponent()
        ' The field is set directly because the grid has not loaded yet, so no repaint is needed.
        _selBaseline = selectBaseline
    End Sub

End Class
