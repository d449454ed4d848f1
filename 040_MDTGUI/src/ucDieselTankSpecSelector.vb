Imports C1.Win.C1FlexGrid
Imports Common.Logging.GUI
Imports Common.Databinding
''' <summary>
'''Dropdown form used to select a specification for a DieselTank object.
''' </summary>
Public Class ucDieselTankSpecSelector

    Private _tank As DieselTank
    Private _selBaseline As Boolean = False


    ''' <summary>
    ''' Getter/Setter for whether the baseline spec is selected
    ''' </summary>
    Public Property SelectBaselineSpec() As Boolean
        Set(ByVal value As Boolean)
            _selBaseline = value
            ' The Selected column is unbound, so its cells are only recomputed when the grid
            ' repaints.
            Me.gridSpecs.Invalidate()
        End Set
        Get
            Return _selBaseline
        End Get
    End Property

    ''' <summary>
    ''' Getter/Setter for the tank whose spec this dropdown's grid selects
    ''' </summary>
    Public Property DieselTank() As DieselTank
        Set(ByVal value As DieselTank)
            _tank = value
            ' Repaint so the Selected column reflects the new tank.
            Me.gridSpecs.Invalidate()
        End Set   'Set
        Get
            Return _tank
        End Get   'Get
    End Property   'DieselTank

    Public ReadOnly Property Grid() As C1FlexGrid
        Get
            Return Me.gridSpecs
        End Get
    End Property

    Public Sub GrabFocus()
        Me.gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSpecs, True, True)
        ' This replaces the designer's binding source as the grid's data source with the driver's
        ' spec list.
        Me.gridSpecs.DataSource = Driver.INSTANCE.DieselTankSpecifications
        ' The column layout must define a StringID column.
        Me.gridSpecs.AutoSizeCol(Me.gridSpecs.Cols("StringID").Index)

    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Detach the list on close so the grid no longer refers to the driver's specifications.
        Me.gridSpecs.DataSource = Nothing
    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' The column name must match the unbound column in the grid's column layout and the one
        ' used on set.
        Call UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _tank, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        Call UtilFuncs.SetUnboundSpecSelectorValue(Of DieselTankSpec, DieselTank)(gridSpecs, e, _tank, _selBaseline, Driver.INSTANCE.NullDieselTankSpec, "Selected")
    End Sub

    ''' <summary>
    ''' By default the dropdown selects the tank's current spec, not its baseline.
    ''' </summary>
    Public Sub New(Optional ByVal selectBaseline As Boolean = False)

        ' This call is required by the Windows Form Designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline

    End Sub


End Class
