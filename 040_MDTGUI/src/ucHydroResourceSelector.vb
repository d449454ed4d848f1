Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

''' <summary>
''' This class is a generic selection/selector dialog box for hydro resource objects.
''' </summary>
''' <remarks></remarks>
Public Class ucHydroResourceSelector

#Region "Local Fields"

	Private _selHydroResource As HydroResource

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
	''' Gets or sets the selected hydro resource.
	''' </summary>
	Public Property SelectedHydroResource() As HydroResource
		Get
			Return _selHydroResource
		End Get
		Set(ByVal nSelHydroResource As HydroResource)
			_selHydroResource = nSelHydroResource
			SelectResourceInGrid(_selHydroResource)
		End Set
	End Property

	''' <summary>
	''' Sets the focus inside the dialog box.  Used to address a potential bug in how the focus 
	''' is set when the dialog box is opened.
	''' </summary>
	Public Sub GrabFocus()
		gridHydroResources.Focus()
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

		gridHydroResources.DataSource = Driver.INSTANCE.Site.HydroResources
		' Runs after binding so the list index matches the bound grid rows.
		SelectResourceInGrid(_selHydroResource)

		' Removed again in OnFormClosed, so the site does not keep calling a closed form.
		AddHandler Driver.INSTANCE.Site.RemovedHydroResource, AddressOf mySite_RemovedHydroResource
		' Sized after binding, so the width fits the loaded IDs.
		gridHydroResources.AutoSizeCol(gridHydroResources.Cols("StringID").Index)

		AddHandler gridHydroResources.GridChanged, AddressOf ManageRowIndices

	End Sub

	''' <summary>
	''' Overrides the standard event handler for the form closing to be sure to take care of event
	''' handlers.
	''' </summary>
	''' <param name="e">Object containing the parameters of the event.</param>
	Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)

		RemoveHandler Driver.INSTANCE.Site.RemovedHydroResource, AddressOf mySite_RemovedHydroResource

	End Sub

	''' <summary>
	''' End point for the MouseUp event fired by mouse click. Handles the selection of a row.
	''' </summary>
	''' <param name="sender">Object sending the event.</param>
	''' <param name="e">Parameters of the event.</param>
	Private Sub gridHydroResources_MouseUp(sender As Object, e As MouseEventArgs) Handles gridHydroResources.MouseUp
		Dim row = gridHydroResources.MouseRow

		' MouseRow is below Fixed for header rows and off-grid clicks, so only a click on a
		' data row picks a resource and closes the drop-down.
		If row >= gridHydroResources.Rows.Fixed AndAlso row < gridHydroResources.Rows.Count Then
			' The field is set directly, so the grid is not re-selected just before it closes.
			_selHydroResource = GetBoundRowItem(Of HydroResource)(gridHydroResources, row)
			CloseDropDown()
		End If

	End Sub

	''' <summary>
	''' End point for the Removed Hydro Resource event in the Site.
	''' </summary>
	''' <param name="sender">Object sending the event.</param>
	''' <param name="args">Parameters of the event.</param>
	Private Sub mySite_RemovedHydroResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of HydroResource))

		If SelectedHydroResource IsNot Nothing Then

			' Removing some other resource keeps the current selection.
			If Not sender.HydroResources.Contains(SelectedHydroResource) Then
				_selHydroResource = Nothing
			End If
		End If

	End Sub

	''' <summary>
	''' Selects the desired hydro resource in the grid.
	''' </summary>
	''' <param name="sr">Hydro resource to find in the list and to select in the grid.</param>
	Private Sub SelectResourceInGrid(ByVal sr As HydroResource)
		Dim mList As IKeyedCollectionWithUndo(Of Guid, HydroResource) = Driver.INSTANCE.Site.HydroResources
		Dim bs = gridHydroResources.DataSource

		If sr IsNot Nothing AndAlso bs IsNot Nothing Then
			Dim iRow = mList.IndexOf(sr)
			Dim fx = gridHydroResources.Rows.Fixed

			' Grid rows count the fixed header rows, so list index 0 sits at grid row Fixed;
			' with one header row, index 2 is grid row 3.
			gridHydroResources.Row = iRow + fx
		End If

	End Sub

#End Region ' Events

End Class
