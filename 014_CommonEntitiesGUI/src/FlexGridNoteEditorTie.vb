Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid.UtilFuncs

''' <summary>
''' This class is used to "tie" an instance of an EditNotesDropDownControl object
''' to a grid and column. The object caller need only construct it, passing in the 
''' already built grid (function does NOT build the columns). The name is optional,
''' defaulting to "Notes", or the name of the grid column the editor/dropdown will
''' be responsible for.
'''    WARNING: if you are using EntityGridFormEngine, you do NOT use the tie pattern!
''' As well, the Notes field is honored in the general edit pattern and is automagically
''' populated, similar to "Datefield" columns 
''' (See the Inputs.SelectDateRangeOptionsControl.vb for more details).
''' </summary>
''' <remarks></remarks>
Public Class FlexGridNoteEditorTie
    Implements IDisposable

    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return myGrid
        End Get
    End Property

    Public ReadOnly Property ColumnName As String
        Get
            Return _col
        End Get
    End Property

    Public ReadOnly Property EditorControl As EditNotesDropDownControl
        Get
            Return myEditor
        End Get
    End Property

    Private WithEvents myGrid As C1.Win.C1FlexGrid.C1FlexGrid = Nothing


    Private _col As String

    Private WithEvents myEditor As EditNotesDropDownControl = Nothing

    Public Sub Close()
        If myEditor IsNot Nothing Then
            myEditor.Close()
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
    End Sub


    Private _disposedValue As Boolean        ' To detect redundant calls

    ''' <summary>
    ''' Clearing the WithEvents fields detaches the BeforeEdit and BeforeDropDownOpen handlers.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _disposedValue AndAlso myEditor IsNot Nothing Then
            If myGrid IsNot Nothing AndAlso myGrid.Cols.Contains(_col) AndAlso myGrid.Cols(_col).Editor Is myEditor Then
                myGrid.Cols(_col).Editor = Nothing
            End If
            myEditor.Dispose()
        End If
        myEditor = Nothing


        myGrid = Nothing


        _disposedValue = True

    End Sub


    Private Sub grid_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles myGrid.BeforeEdit
        If myGrid IsNot Nothing Then
            If myGrid.Cols.Contains(_col) Then
                ' BeforeEdit gives a column index, so the named column is turned into its
                ' index before comparing.
                Dim keep_col = myGrid.Cols.Item(_col).Index
                If keep_col = e.Col Then
                    ' The row must be bound to an Entity. Rows without one, such as a new or
                    ' unbound row, cannot be edited in this column.
                    Dim _object = GetBoundRowItem(Of Entity)(myGrid, e.Row)
                    If _object Is Nothing Then
                        e.Cancel = (e.Col = keep_col)
                        Return
                    End If
                    ' The shared editor is pointed at this row's record before it opens. It is
                    ' set only for the tied column.
                    myEditor.Entity = _object
                End If
            End If
        End If
    End Sub

    Private Sub myEditor_BeforeDropDownOpen(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles myEditor.BeforeDropDownOpen
        ' The pop-up is at least 450 wide, matching the form's design size. For example, a
        ' 300-wide cell gives 450, and a 600-wide cell gives 600.
        myEditor.DropDownForm.Width = System.Math.Max(450, myEditor.Width)
    End Sub

    Public Sub New(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal forCol As String = "Notes")
        _col = forCol
        myGrid = forGrid
        myEditor = New Common.Entities.GUI.EditNotesDropDownControl
        ' The column must already exist in the grid; the tie does not build columns.
        myGrid.Cols(forCol).Editor = myEditor
    End Sub

End Class
