Imports System.Windows.Forms

Namespace GUI.Util
''' <summary>
''' Provides a set of convenience functions used
''' when interacting with a DataGridView (Grid)
''' </summary>
''' <remarks></remarks>
Public Class GridFuncs

    ''' <summary>
    ''' Manages a grid's row indices from either the beginning of the grid
    ''' or the given row.  Is essentially just a Sub equivalent of 
    ''' Enumerable.Select(); on the Gridview.RowCollection.
    ''' </summary>
    ''' <param name="grid">Grid to manage the Row headers of</param>
    ''' <remarks></remarks>
    Public Shared Sub ManageRowIndices(ByVal grid As DataGridView, ByVal e As DataGridViewRowsAddedEventArgs)
        ' Only rows from the first added row onward are renumbered. Earlier rows keep their
        ' headers.
        ManageRowIndices(grid, e.RowIndex)
    End Sub

    ''' <summary>
    ''' Manages a grid's row indices from either the beginning of the grid
    ''' or the given row.  Is essentially just a Sub equivalent of 
    ''' Enumerable.Select(); on the Gridview.RowCollection.
    ''' </summary>
    ''' <param name="grid">Grid to manage the Row headers of</param>
    ''' <remarks></remarks>
    Public Shared Sub ManageRowIndices(ByVal grid As DataGridView, ByVal e As DataGridViewRowsRemovedEventArgs)
        ' After a removal, e.RowIndex is where the removed rows were, so the rows that shifted up
        ' are renumbered from there.
        ManageRowIndices(grid, e.RowIndex)
    End Sub

    ''' <summary>
    ''' Manages a grid's row indices from either the beginning of the grid
    ''' or the given row.  Is essentially just a Sub equivalent of 
    ''' Enumerable.Select(); on the Gridview.RowCollection.
    ''' </summary>
    ''' <param name="grid">Grid to manage the Row headers of</param>
    ''' <remarks></remarks>
    Public Shared Sub ManageRowIndices(ByVal grid As DataGridView, Optional ByVal fromRow As Integer = 0)

        ' Ensure all the headers are properly set (an Add action in the middle can interfere)
        With grid.Rows
            ' Headers are 1-based. With 5 rows and fromRow 2, rows 2 to 4 get "3", "4" and "5". A
            ' fromRow past the last row leaves every header unchanged.
            For i As Integer = fromRow To .Count - 1
                .Item(i).HeaderCell.Value = (i + 1).ToString()
            Next i
        End With

    End Sub

    ''' <summary>
    ''' This type is entirely Shared, and therefore cannot be instantiated as an Instance.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()

    End Sub
End Class
End Namespace
