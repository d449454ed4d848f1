' Lists water pipes in a grid inside a drop-down and records which one the user picks. The pipe
' list is the grid's data source, and the first- and second-node columns are filled on demand from
' each row's bound pipe. Clicking a data row stores that pipe and closes the drop-down, while
' setting the selection in code moves the grid's current row to match.
Option Strict On
Option Explicit On
Option Infer On
Imports System.Collections.Generic
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports System.Linq
Imports Common.Entities

''' <summary>
''' A drop down control to allow the selection of a single pipe in the microgrid under design.
''' </summary>
Public Class ucPipeSelector
    Inherits DropDownForm

#Region " Properties "

    Private _selPipe As WaterPipe

    ''' <summary>
    ''' The currently selected pipe.
    ''' </summary>
    Public Property SelectedPipe As WaterPipe
        Get
            Return _selPipe
        End Get
        Set(value As WaterPipe)
            ' The selection is ignored until Pipes is set, because the grid row is derived from
            ' that list.
            If Me.Pipes IsNot Nothing Then
                _selPipe = value
                ' Nothing clears the grid's current row with -1; otherwise the list index is
                ' offset past the fixed rows, e.g. index 2 with one fixed row gives row 3.
                gridPipes.Row = If(value Is Nothing, -1, Me.Pipes.IndexOf(value) + gridPipes.Rows.Fixed)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The pipes to display in the drop down.
    ''' </summary>
    Public Property Pipes As IList(Of WaterPipe)
        Private Get
            Return TryCast(gridPipes.DataSource, IList(Of WaterPipe))
        End Get
        Set(value As IList(Of WaterPipe))
            gridPipes.DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Grabs focus for this control.
    ''' </summary>
    Public Sub GrabFocus()
        gridPipes.Focus()
    End Sub

#End Region

#Region " Handlers "

    Private Sub gridLines_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridPipes.GetUnboundValue
        Dim ffNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim fsNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index

        Dim l As WaterPipe = GetBoundRowItem(Of WaterPipe)(gridPipes, e.Row)
        ' Rows with no bound pipe keep no value in the node columns.
        If l Is Nothing Then Exit Sub

        If e.Col = ffNodeCol Then e.Value = l.FirstNode
        If e.Col = fsNodeCol Then e.Value = l.SecondNode
    End Sub

    Private Sub gridLines_MouseUp(sender As Object, e As MouseEventArgs) Handles gridPipes.MouseUp
        Dim r As Integer = gridPipes.MouseRow
        ' Clicks on fixed rows or outside the data rows leave the selection unchanged and the
        ' drop-down open.
        If r < gridPipes.Rows.Fixed OrElse r >= gridPipes.Rows.Count Then Exit Sub
        _selPipe = GetBoundRowItem(Of WaterPipe)(gridPipes, r)
        Me.CloseDropDown()
    End Sub

#End Region

#Region " Constructors "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region


End Class
