Imports C1.Win.C1FlexGrid

''' <summary>
''' Drop-down list of the realizations of a complex design option. Clicking a row picks that
''' realization and closes the drop-down; the picked row shows ticked.
''' </summary>
Public Class ucRealizationSelector

    Private _selectedReal As IComplexOptionRealization
    Private _realizations As IEnumerable(Of IComplexOptionRealization)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>The realizations listed; the grid shows each one's name.</summary>
    Public Property Realizations As IEnumerable(Of IComplexOptionRealization)
        Get
            Return _realizations
        End Get
        Set(value As IEnumerable(Of IComplexOptionRealization))
            _realizations = value
            gridRealizations.DataSource = value
            SelectRealizationInGrid(_selectedReal)
            gridRealizations.Invalidate()
        End Set
    End Property

    Public Property SelectedRealization As IComplexOptionRealization
        Get
            Return _selectedReal
        End Get
        Set(value As IComplexOptionRealization)
            _selectedReal = value
            SelectRealizationInGrid(value)
            gridRealizations.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gives the grid the focus, so keyboard search works once the drop-down is open.
    ''' </summary>
    Public Sub GrabFocus()
        gridRealizations.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If DesignMode Then Return
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRealizations, True, True)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        gridRealizations.DataSource = Nothing
    End Sub

    Private Sub SelectRealizationInGrid(real As IComplexOptionRealization)
        If real Is Nothing OrElse _realizations Is Nothing Then Return
        Dim idx As Integer = 0
        For Each r As IComplexOptionRealization In _realizations
            If r Is real Then
                If idx + gridRealizations.Rows.Fixed < gridRealizations.Rows.Count Then gridRealizations.Row = idx + gridRealizations.Rows.Fixed
                Return
            End If
            idx += 1
        Next
    End Sub

    ''' <summary>A click on a data row picks its realization and closes the drop-down.</summary>
    Private Sub gridRealizations_MouseUp(sender As Object, e As MouseEventArgs) Handles gridRealizations.MouseUp
        Dim row As Integer = gridRealizations.MouseRow
        If row >= gridRealizations.Rows.Fixed AndAlso row < gridRealizations.Rows.Count Then
            _selectedReal = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, row)
            CloseDropDown()
        End If
    End Sub

    Private Sub gridRealizations_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridRealizations.GetUnboundValue
        If e.Col = gridRealizations.Cols("Selected").Index Then
            Dim real As IComplexOptionRealization = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, e.Row)
            e.Value = real IsNot Nothing AndAlso real Is _selectedReal
        End If
    End Sub

End Class
