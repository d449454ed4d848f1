#Region " Imports "

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Identified
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports System.ComponentModel
#End Region ' Imports

''' <summary>A form that lets you select a Line in a grid.</summary>
Public Class ucLineSelector : Inherits DropDownForm

#Region " Component Fields "

    ''' <summary>Holds the currently selected Line</summary>
    Private _selLine As Line

#End Region ' Component Fields

#Region " Component Properties "

    ''' <summary>Gets or sets the <see cref="Line"/> that is currently selected.</summary>
    ''' <value>Can be set to null, in which case the grid selection will be cleared.</value>
    <DefaultValue(GetType(Line), Nothing), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), _
     RefreshProperties(RefreshProperties.Repaint)> _
    Public Property SelectedLine As Line
        Get
            Return _selLine
        End Get
        Set(ByVal value As Line)
            ' The selection is stored only once Lines has been set; before that the assignment is
            ' ignored and the old selection stays.
            If Lines IsNot Nothing Then
                Dim idx As Integer = If(value Is Nothing, -1, Lines.IndexOf(value))
                _selLine = value
                ' Grid rows are offset by the fixed header rows, so with one fixed row list index
                ' 0 is grid row 1. -1 clears the grid selection.
                gridLines.Row = If(idx < 0, -1, idx + gridLines.Rows.Fixed)
            End If
        End Set
    End Property
    ''' <summary>Gets or sets the list of possible Lines that can be selected.</summary>
    Public Property Lines() As System.Collections.Generic.IList(Of Line)
        Private Get
            ' This is Nothing unless the grid is bound to an IList(Of Line), for example while it
            ' still uses the designer's BindingSource.
            Return TryCast(gridLines.DataSource, System.Collections.Generic.IList(Of Line))
        End Get
        Set(ByVal value As System.Collections.Generic.IList(Of Line))
            gridLines.DataSource = value
        End Set
    End Property

#End Region ' Component Properties


    Public Sub GrabFocus()
        gridLines.Focus() ': BUG: This doesn't work well, and probably never will.
    End Sub

#Region " Grid Event Handlers "

    ''' <summary>Fires as each value in the grid needs to be filled in, but can be filled in by a formula or bound field.</summary>
    Private Sub gridLines_GetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLines.GetUnboundValue
        ' These names must match the column names in the grid's stored column layout.
        Dim firstNodeColIndex As Integer = gridLines.Cols("FirstNodeCol").Index  ' Finds the column index of the first node
        Dim secondNodeColIndex As Integer = gridLines.Cols("SecondNodeCol").Index   ' Finds the column index of the second node

        ' Header rows have no bound item, so they get Nothing and are left blank.
        Dim line As Line = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Line)(gridLines, e.Row)    ' Get the Line in this row
        If line IsNot Nothing Then  ' If the Line is not nothing
            'get the value from the datasource for Line and set it in this col
            If e.Col = firstNodeColIndex Then   ' If the column is the first node column
                e.Value = line.FirstNode    ' Then set the value to the first node of the line
            ElseIf e.Col = secondNodeColIndex Then ' If the column is the second node column
                e.Value = line.SecondNode   ' Then set the value to the second node of the line
            End If
        End If
    End Sub

    ''' <summary>Event handler for click of the grid.
    '''   Selects the line that is clicked in the dropdown.</summary>
    Private Sub gridLines_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridLines.MouseUp
        ' Get the row that the mouse is over.
        Dim r = gridLines.MouseRow
        ' If the row is a real row (i.e. not a heading or blank row),
        If r >= gridLines.Rows.Fixed AndAlso r < gridLines.Rows.Count Then
            ' then select that row.
            _selLine = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Line)(gridLines, r)
            ' The choice is stored before closing so that the owner can read SelectedLine once the
            ' drop-down has closed.
            Me.CloseDropDown()
        End If
    End Sub

#End Region

End Class
