' Shows each message from the input arguments as one row of a one-column grid, and returns the
' selected row's text as the chosen solution.
Imports C1.Win.C1FlexGrid
Imports Common.Serialization

#Region " Namespaces "

#End Region

Public Class ucChooseReNCATSolution

#Region " Initialization / Deinitialization "

	''' <summary>
	''' Stored by the constructor and read in OnLoad to fill the grid.
	''' </summary>
	Private _inputArgs As ImporterExporterInputArgs

#End Region

#Region " Properties "

	Public ReadOnly Property SelectedSolution As String
		Get
			Dim iRow As Integer = gridSols.Row
			' With no current row, nothing is selected, so Nothing is returned instead of reading
			' a cell.
			If iRow = -1 Then Return Nothing
			Return gridSols(iRow, gridSols.Cols.Fixed).ToString()
		End Get
	End Property

#End Region

#Region " Event Handlers "

	Protected Overrides Sub OnLoad(e As System.EventArgs)
		MyBase.OnLoad(e)

		' Set number of rows.
		Dim iFirstRow As Integer = gridSols.Rows.Fixed
		' One fixed row plus three messages gives four rows.
		gridSols.Rows.Count = iFirstRow + _inputArgs.Messages.Count
		gridSols.Cols.Fixed = 0
		gridSols.Cols.Count = 1

		' Add messages.
		Dim iCol As Integer = gridSols.Cols.Fixed
		Dim iRow As Integer = iFirstRow
		For Each msg In _inputArgs.Messages
			gridSols(iRow, iCol) = msg.Message
			iRow += 1
		Next

	End Sub

#End Region

#Region " Functions "

	Public Sub New(ByVal inputArgs As ImporterExporterInputArgs)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		_inputArgs = inputArgs

	End Sub

#End Region

End Class
