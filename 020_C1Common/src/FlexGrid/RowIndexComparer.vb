Imports C1.Win.C1FlexGrid

Namespace FlexGrid
''' <summary>
''' Compares the index of a flex grid row to see if
''' they are equal, greater than or less than
''' with respect to each other.
''' </summary>
Public Class RowIndexComparer
  Implements IComparer(Of [Row]), System.Collections.Generic.IEqualityComparer(Of [Row])

  ''' <summary>
  ''' C1FlexGrid.Row comparer instance
  ''' </summary>
  Public Shared ReadOnly INSTANCE As New RowIndexComparer

#Region "System.Collections.IComparer member functions"

  ''' <summary>
  ''' Compares the row indexes of the provided row arguments.
  ''' </summary>
  ''' <param name="x"></param>
  ''' <param name="y"></param>
  ''' <returns></returns>
  Public Function Compare(x As C1.Win.C1FlexGrid.Row, y As C1.Win.C1FlexGrid.Row) As Integer _
     Implements System.Collections.Generic.IComparer(Of C1.Win.C1FlexGrid.Row).Compare

    ' Rows are ordered by their current Index, so sorting or moving rows afterwards changes the
    ' result. A Nothing argument throws.
    Return x.Index.CompareTo(y.Index)
  End Function

#End Region

#Region "System.Collections.Generic.IEqualityComparer(Of Row) member functions"

  ''' <summary>
  ''' Compares the row indexes of the provided row arguments.
  ''' </summary>
  ''' <param name="x"></param>
  ''' <param name="y"></param>
  ''' <returns></returns>
  Public Overloads Function Equals(x As C1.Win.C1FlexGrid.Row, y As C1.Win.C1FlexGrid.Row) _
     As Boolean Implements System.Collections.Generic.IEqualityComparer(Of C1.Win.C1FlexGrid.Row).Equals
    ' Two rows count as equal when their indexes match, even if they come from different grids.
    Return x.Index = y.Index
  End Function


  ''' <summary>
  ''' Display the hash-code for the row index.
  ''' </summary>
  ''' <param name="obj"></param>
  ''' <returns></returns>
  Public Overloads Function GetHashCode(obj As C1.Win.C1FlexGrid.Row) As Integer _
     Implements System.Collections.Generic.IEqualityComparer(Of C1.Win.C1FlexGrid.Row).GetHashCode

    ' The hash uses only Index, consistent with Equals. A row's Index must not change while it is
    ' a key in a hashed collection that uses this comparer.
    Return obj.Index.GetHashCode()
  End Function

#End Region

End Class
End Namespace
