Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

''' <summary>
''' Drop-down list of UPS specs. The "Selected" column is unbound: the grid asks for and stores its
''' value through UtilFuncs, using _ups and _selBaseline.
''' </summary>
Public Class ucUPSSpecSelector
    ''' <summary>
    ''' Gets/sets whether to select baseline (or carbon) UPS specs. 
    ''' Workaround for <see cref="UPSSpec.BaselineSelector"/>, where an instance must be created </summary>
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


    ''' <summary> Gets/sets the UPS </summary>
    Public Property UninterruptiblePowerSupply() As UninterruptiblePowerSupply
        Get
            Return _ups
        End Get
        Set(ByVal value As UninterruptiblePowerSupply)
            _ups = value
            gridSpecs.Invalidate()
        End Set
    End Property : Private _ups As UninterruptiblePowerSupply

    ''' <summary> Gets the grid of specs for nonpublic subclassing </summary>
    Public ReadOnly Property Grid() As C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property

    ''' <summary> Workaround for the fact that the topmost accessible grid (gridSpecs) cannot grab focus </summary>
    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' Specs may be added at any time (e.g., through the Manage UPS Specs dialog)
        gridSpecs.DataSource = Driver.INSTANCE.UninterruptiblePowerSupplySpecifications
        Call gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Drop the binding to the Driver-held spec collection when the drop-down closes.
        gridSpecs.DataSource = Nothing
    End Sub

    ' consumes GetUnboundValue events
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        Call UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _ups, _selBaseline, "Selected")
    End Sub

    ' consumes SetUnboundValue events
    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Unlike the getter, the setter also needs the Driver's null UPS spec.
        Call UtilFuncs.SetUnboundSpecSelectorValue(Of UPSSpec, UninterruptiblePowerSupply)(gridSpecs, e, _ups, _selBaseline, Driver.INSTANCE.NullUPSSpec, "Selected")
    End Sub

    Public Sub New(Optional ByVal selectBaseline As Boolean = False)
        Call InitializeComponent()
        ' Set the field rather than the property, so no repaint is asked for during construction.
        _selBaseline = selectBaseline
    End Sub
End Class
