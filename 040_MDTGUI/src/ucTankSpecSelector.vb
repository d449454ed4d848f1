Partial Public Class ucTankSpecSelector
    Inherits C1.Win.C1Input.DropDownForm

#Region " Spec Selector Methods"

    ''' <summary>
    ''' Gets the water tank underlying this spec selector
    ''' </summary>
    Private _wTank As WaterStorageTank

    ''' <summary>
    ''' Gets what item should be selected in grid (normal or baseline version)
    ''' </summary>
    Private _selBaseline As Boolean = False

#End Region

#Region "Spec Selector Properties"

    ''' <summary>
    ''' Gets whether or not this spec selector selects
    ''' baseline spec versions
    ''' </summary>
    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            ' The Selected column is unbound and computed while painting, so a repaint makes the
            ' check mark follow the new baseline choice.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the water storage tanks shown in this spec selector
    ''' </summary>
    Public Property WaterStorageTank As WaterStorageTank
        Get
            Return _wTank
        End Get
        Set(value As WaterStorageTank)
            _wTank = value
            ' Repaint so the Selected column is recomputed against the new tank.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets  The grid in this spec Selector
    ''' </summary>
    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property
#End Region

#Region " Spec Selector Methods "

    ''' <summary>
    ''' Grabs focus for the grid
    ''' </summary>
    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' The designer binding source only supplies the WaterStorageTankSpec type; the shared
        ' library list replaces it here.
        gridSpecs.DataSource = Driver.INSTANCE.WaterTankSpecifications
        ' Sized after binding so the width fits the loaded IDs. The layout must contain a StringID
        ' column.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        'Depending on the unit system, it spec needs to be displayed in international, english or both units.
        'Design to self modify itself with the change of unit system
        gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap

    End Sub

    ''' <summary>
    ''' The grid is detached from the shared list held by Driver.INSTANCE once the base close
    ''' handling has run.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        'just in case
        gridSpecs.DataSource = Nothing
    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' "Selected" must match the unbound column name in the grid layout.
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _wTank, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Edits to the Selected cell are passed on with the tank, the baseline flag and the
        ' library's null tank spec.
        UtilFuncs.SetUnboundSpecSelectorValue(Of WaterStorageTankSpec, WaterStorageTank)(gridSpecs, e, _wTank, _selBaseline, Driver.INSTANCE.NullWaterTankSpec, "Selected")
    End Sub

    Public Sub New(Optional selectBaseline As Boolean = False)
        ' The field is set directly, which skips the Invalidate in SelectBaselineSpec.
        MyBase.new()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline
    End Sub

#End Region

End Class
