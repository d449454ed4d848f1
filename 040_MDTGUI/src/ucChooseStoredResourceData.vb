' Drop-down picker that lists stored tier load configurations in a grid. Callers fill Data, and
' the grid binds to the internal list on load. SelectedData returns the bound item of the grid's
' selected row. The Select button or a double-click sets the OK result.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Common
Imports C1Common
Imports C1.Win.C1Input
Imports Common.Collections
Imports Common.Databinding

Public Class ucChooseStoredResourceData
    Inherits DropDownForm


#Region "Public Properties"
    Public Property Data As Common.Collections.IReadOnlyList(Of StoredTierLoadConfiguration)
        Get
            Return _data
        End Get
        Set(value As Common.Collections.IReadOnlyList(Of StoredTierLoadConfiguration))
            ' Items are copied into the internal list rather than the caller's list being kept, so
            ' the grid stays bound to one object; Nothing just empties it.
            _data.Clear()
            If value IsNot Nothing Then
                Common.Collections.UtilFuncs.CopyTo(value, _data)
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedData As StoredTierLoadConfiguration
        Get
            Return C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of StoredTierLoadConfiguration)(Me.gridFiles)
        End Get
    End Property
#End Region

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Me.gridFiles.DataSource = _data
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub gridFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridFiles.MouseDoubleClick
        Me.DialogResult = DialogResult.OK
        ' Only the double-click closes the drop-down itself; the two buttons merely set
        ' DialogResult.
        Me.CloseDropDown()
    End Sub

    Public Sub New()
        InitializeComponent()

    End Sub

    Private ReadOnly _data As New ObservableBindingList(Of StoredTierLoadConfiguration)(15, SortType.Default)
End Class
