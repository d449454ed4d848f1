Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

''' <summary>
''' This class is a generic selection/selector dialog box for wind resource objects.
''' </summary>
''' <remarks></remarks>
Public Class ucWindResourceSelector

#Region "Local Fields"

	Private _selWindResource As WindResource

#End Region ' Local Fields

#Region "Constructors"

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region ' Constructors

#Region "Methods"

	''' <summary>
	''' Gets or sets the selected wind resource.
	''' </summary>
	Public Property SelectedWindResource() As WindResource
		Get
			Return _selWindResource
		End Get
		Set(ByVal nSelWindResource As WindResource)
			_selWindResource = nSelWindResource
			SelectResourceInGrid(_selWindResource)
		End Set
	End Property

	''' <summary>
	''' Sets the focus inside the dialog box.  Used to address a potential bug in how the focus 
	''' is set when the dialog box is opened.
	''' </summary>
	Public Sub GrabFocus()
		gridWindResources.Focus()
	End Sub

#End Region ' Methods

#Region "Events"

	''' <summary>
	''' Overrides the load handler of the dropdown dialog box to populate the list and to
	''' set up the event handlers.
	''' </summary>
	''' <param name="e">Parameters of the event.</param>
	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		MyBase.OnLoad(e)

		' The designer host must not bind to the live site or attach handlers to it.
		If DesignMode Then Return

		gridWindResources.DataSource = Driver.INSTANCE.Site.WindResources
		' Runs after binding so the list index matches the bound grid rows.
		SelectResourceInGrid(_selWindResource)

		' Removed again in OnFormClosed, so the site does not keep calling a closed form.
		AddHandler Driver.INSTANCE.Site.RemovedWindResource, AddressOf mySite_RemovedWindResource
		' Sized after binding, so the width fits the loaded IDs.
		gridWindResources.AutoSizeCol(gridWindResources.Cols("StringID").Index)

		AddHandler gridWindResources.GridChanged, AddressOf ManageRowIndices

	End Sub

	''' <summary>
	''' Overrides the standard event handler for the form closing to be sure to take care of event
	''' handlers.
	''' </summary>
	''' <param name="e">Object containing the parameters of the event.</param>
	Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)

		RemoveHandler Driver.INSTANCE.Site.RemovedWindResource, AddressOf mySite_RemovedWindResource

	End Sub

	''' <summary>
	''' End point for the MouseUp event fired by mouse click. Handles the selection of a row.
	''' </summary>
	''' <param name="sender">Object sending the event.</param>
	''' <param name="e">Parameters of the event.</param>
	Private Sub gridWindResources_MouseUp(sender As Object, e As MouseEventArgs) Handles gridWindResources.MouseUp
		Dim row = gridWindResources.MouseRow

		' MouseRow is below Fixed for header rows and off-grid clicks, so only a click on a
		' data row picks a resource and closes the drop-down.
		If row >= gridWindResources.Rows.Fixed AndAlso row < gridWindResources.Rows.Count Then
			' The field is set directly, so the grid is not re-selected just before it closes.
			_selWindResource = GetBoundRowItem(Of WindResource)(gridWindResources, row)
			CloseDropDown()
		End If

	End Sub

	''' <summary>
	''' End point for the Removed Wind Resource event in the Site.
	''' </summary>
	''' <param name="sender">Object sending the event.</param>
	''' <param name="args">Parameters of the event.</param>
	Private Sub mySite_RemovedWindResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of WindResource))

		If SelectedWindResource IsNot Nothing Then

			' Removing some other resource keeps the current selection.
			If Not sender.WindResources.Contains(SelectedWindResource) Then
				_selWindResource = Nothing
			End If
		End If

	End Sub

	''' <summary>
	''' Selects the desired wind resource in the grid.
	''' </summary>
	''' <param name="sr">Wind resource to find in the list and to select in the grid.</param>
	Private Sub SelectResourceInGrid(ByVal sr As WindResource)
		Dim mList As IKeyedCollectionWithUndo(Of Guid, WindResource) = Driver.INSTANCE.Site.WindResources
		Dim bs = gridWindResources.DataSource

		If sr IsNot Nothing AndAlso bs IsNot Nothing Then
			Dim iRow = mList.IndexOf(sr)
			Dim fx = gridWindResources.Rows.Fixed

			' Grid rows count the fixed header rows, so list index 0 sits at grid row Fixed;
			' with one header row, index 2 is grid row 3.
			If iRow + fx < gridWindResources.Rows.Count Then
				gridWindResources.Row = iRow + fx
			End If
		End If

	End Sub

#End Region ' Events

End Class
