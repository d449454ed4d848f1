''' <summary>
''' A drop-down picker that lists the site's solar resources in a grid and reports the one the user
''' clicks. On load it binds the grid to Driver.INSTANCE.Site.SolarResources, highlights any preset
''' selection and subscribes to the site's removal event. Closing the form removes that
''' subscription. A mouse-up on a data row stores that row's item and closes the drop-down, so
''' callers read SelectedSolarResource after it closes. If the held resource is no longer in the
''' site's collection after a removal, the selection is cleared.
''' </summary>
Public Class ucSolarResourceSelector
    Inherits C1.Win.C1Input.DropDownForm

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private _selSolarResource As SolarResource
    Public Property SelectedSolarResource As SolarResource
        Get
            Return _selSolarResource
        End Get
        Set(value As SolarResource)
            Me._selSolarResource = value
            ' Before OnLoad binds the grid, the data source is not the site collection, so this
            ' highlighting is skipped, and OnLoad repeats it after binding.
            Me.SelectResourceInGrid(Me._selSolarResource)
        End Set
    End Property

    Public Sub GrabFocus()
        Me.gridSolarResources.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        If (Not Me.DesignMode) Then
            Me.gridSolarResources.DataSource = Driver.INSTANCE.Site.SolarResources

            Me.SelectResourceInGrid(Me._selSolarResource)

            AddHandler Me.gridSolarResources.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
            AddHandler Driver.INSTANCE.Site.RemovedSolarResource, AddressOf mySite_RemovedSolarResource

            Me.gridSolarResources.AutoSizeCol(Me.gridSolarResources.Cols.Item("StringID").Index)
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' This must match the AddHandler in OnLoad; otherwise the site's event keeps a reference
        ' to this form and calls it after it closes.
        RemoveHandler Driver.INSTANCE.Site.RemovedSolarResource, AddressOf mySite_RemovedSolarResource
    End Sub

    Private Sub gridSolarResources_MouseUp(sender As Object, e As MouseEventArgs) Handles gridSolarResources.MouseUp
        Dim gridRow As Int32 = Me.gridSolarResources.MouseRow
        ' Header rows below Rows.Fixed and positions outside the rows are ignored, which leaves
        ' the selection unchanged and the drop-down open.
        If (gridRow >= Me.gridSolarResources.Rows.Fixed AndAlso gridRow < Me.gridSolarResources.Rows.Count) Then
            ' This writes the field rather than the property, so the grid is not re-highlighted
            ' while it closes.
            Me._selSolarResource = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SolarResource)(Me.gridSolarResources, gridRow)
            Me.CloseDropDown()
        End If
    End Sub

    Private Sub mySite_RemovedSolarResource(sender As Site, args As Common.Events.ModifiedListWithUndoEventArgs(Of SolarResource))
        ' The test checks whether the selected item is still in the collection instead of
        ' comparing it with args.Item, so removing some other resource leaves the selection alone.
        If (Me.SelectedSolarResource IsNot Nothing AndAlso Not CType(sender.SolarResources, Common.Collections.IKeyedCollection(Of Guid, SolarResource)).Contains(Me.SelectedSolarResource)) Then
            Me._selSolarResource = Nothing
        End If
    End Sub

    Private Sub SelectResourceInGrid(sr As SolarResource)
        Dim srs As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SolarResource) = Driver.INSTANCE.Site.SolarResources
        Dim dSrc As Object = Me.gridSolarResources.DataSource

        If (sr IsNot Nothing AndAlso dSrc Is srs) Then
            Dim srIndex As Int32 = srs.IndexOf(sr)
            Dim fRows As Int32 = Me.gridSolarResources.Rows.Fixed
            ' The grid row is the collection index plus the header rows: index 2 with one fixed
            ' row selects grid row 3.
            Me.gridSolarResources.Row = srIndex + fRows
        End If
    End Sub

End Class
