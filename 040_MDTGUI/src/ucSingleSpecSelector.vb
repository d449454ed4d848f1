Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports BusinessLogic
Imports DRANONO


''' <summary>
''' UserControl which allows the GUI engineer to easily select the pre-defined specification.
''' </summary>
Public Class ucSingleSpecSelector
    Implements ISingleSpecSelector

    Private _selectedSpec As Specification
    Private WithEvents mySpecs As IEnumerable(Of Specification)
    ''' <summary>
    ''' Becomes the selection when a row's Selected box is cleared.
    ''' </summary>
    Public Property NullSpec As Specification Implements ISingleSpecSelector.NullSpec

    ''' <summary>
    ''' Creates a new UserControl (dialog-designable, non-popup nature) which allows the GUI engineer to easily select the specification.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Property SelectedSpec As Specification Implements ISingleSpecSelector.SelectedSpec
        Set(value As Specification)
            _selectedSpec = value
            UpdateCapacityColVisibility()
            gridSpecs.Invalidate()
        End Set
        Get
            Return _selectedSpec
        End Get
    End Property

    Public Property Specifications As IEnumerable(Of Specification) Implements ISingleSpecSelector.Specifications
        Set(value As IEnumerable(Of Specification))
            mySpecs = value
            ' This can run before OnLoad, and "StringID" must exist in the saved ColumnInfo.
            gridSpecs.DataSource = mySpecs
            gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
            gridSpecs.Invalidate()
        End Set
        Get
            Return mySpecs
        End Get
    End Property

    ''' <summary>
    ''' Grabs the focus internally for the datagrid (useful for copy/paste operations.)
    ''' </summary>
    Public Sub GrabFocus() Implements ISingleSpecSelector.GrabFocus
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        UpdateCapacityColVisibility()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)


        gridSpecs.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Capacity is shown only when the selected spec's runtime type has a public property named
    ''' Capacity that takes no index; with nothing selected it is hidden.
    ''' </summary>
    Private Sub UpdateCapacityColVisibility()
        Dim capProp As PropertyInfo = Nothing
        If _selectedSpec IsNot Nothing Then
            capProp = _selectedSpec.GetType().GetProperty("Capacity", System.Type.EmptyTypes)
        End If

        gridSpecs.Cols("Capacity").Visible = capProp IsNot Nothing
    End Sub

    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' Both columns are unbound and looked up by name in the saved ColumnInfo.
        Dim selCol As Integer = gridSpecs.Cols("Selected").Index
        Dim capCol As Integer = gridSpecs.Cols("Capacity").Index

        'Determine whether one or the other of the bool values are set.  (Getting/setting focused on specification type.)
        If e.Col = selCol Then
            Dim spec As Specification = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = False
                Exit Sub
            End If
            ' Reference identity: an equal but separate instance of the same spec shows unticked.
            e.Value = _selectedSpec Is spec
        ElseIf e.Col = capCol Then
            Dim spec As Specification = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                ' Rows with no item or no Capacity property show 0.
                e.Value = 0
                Exit Sub
            End If

            Dim capProp As PropertyInfo = spec.GetType().GetProperty("Capacity", System.Type.EmptyTypes)
            If capProp Is Nothing Then
                e.Value = 0
            Else
                ' DirectCast requires Capacity to be a Double; any other type throws
                ' InvalidCastException here.
                e.Value = DirectCast(capProp.GetValue(spec), Double)
            End If
        End If
    End Sub

    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        Dim selCol As Integer = gridSpecs.Cols("Selected").Index

        'Determine whether one or the other of the bool values are set.  (Getting/setting focused on specification type.)
        If e.Col = selCol Then
            Dim spec As Specification = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            ' Ticking a row replaces the single selection, so at most one row is ever ticked.
            ' Capacity visibility is not refreshed here, only through SelectedSpec and OnLoad.
            _selectedSpec = If(CBool(e.Value), spec, NullSpec)
            ' The whole column is repainted so the previously ticked row clears too.
            gridSpecs.Cols(selCol).Invalidate()
        End If
    End Sub
End Class
