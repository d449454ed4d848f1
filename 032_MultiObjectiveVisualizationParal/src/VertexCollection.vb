''' <summary>
''' Holds one line's values, one Double per axis, in a list the constructor fills with a zero for
''' each axis of the line's owner. Reading by index throws ArgumentException at or past the axis
''' count. Writing by index goes through the owner's OnChangeVertex, while the Friend members edit
''' the list directly. SimpleSetVertex first pads the list with zeros up to the index, so for a list
''' of 3, setting index 5 adds three zeros and then writes position 5. RemoveRange removes count
''' times at the same index, since each removal shifts later values down.
''' </summary>
Public Class VertexCollection
  Implements IEnumerable(Of Double)

  Private ReadOnly _guts As IList(Of Double)
  Private _Owner As Line
  Public ReadOnly Property Owner As Line
    Get
      Return _Owner
    End Get
  End Property

  Default Public Property Item(index As Integer) As Double
    Get
      If index >= Owner.Owner.Axes.Count Then
        Throw New ArgumentException("Attempt to retrieve a vertex at index " & CStr(index) & " which is beyond the last axis index.")
      End If
      Return _guts(index)
    End Get
    Set(value As Double)
      Owner.Owner.OnChangeVertex(Owner, index, value)
    End Set
  End Property

  Public ReadOnly Property Count As Integer
    Get
      Return _guts.Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator(Of Double) Implements IEnumerable(Of Double).GetEnumerator
    Return _guts.GetEnumerator()
  End Function

  Public Function Contains(v As Double) As Boolean
    Return _guts.Contains(v)
  End Function

  Public Function IndexOf(v As Double) As Integer
    Return _guts.IndexOf(v)
  End Function

  Friend Sub Add(value As Double)
    _guts.Add(value)
  End Sub

  Friend Sub Insert(index As Integer, Optional value As Double = 0.0)
    _guts.Insert(index, value)
  End Sub

  Friend Function InsertRange(index As Integer, values As Double()) As Integer
    For i As Integer = 0 To values.Length - 1
      _guts.Insert(index + i, values(i))
    Next
  End Function

  Friend Function InsertRange(index As Integer, count As Integer, Optional fillVal As Double = 0.0) As Integer
    For i As Integer = 0 To count - 1
      _guts.Insert(index + i, fillVal)
    Next
  End Function

  Friend Function Remove(v As Double) As Boolean
    Return _guts.Remove(v)
  End Function

  Friend Sub Remove(index As Integer)
    _guts.RemoveAt(index)
  End Sub

  Friend Function RemoveRange(index As Integer, count As Integer) As Integer
    For i As Integer = 0 To count - 1
      _guts.RemoveAt(index)
    Next
  End Function

  Friend Sub SimpleSetVertex(index As Integer, value As Double)
    Dim currCount As Integer = _guts.Count
    For i As Integer = currCount To index
      _guts.Add(0.0)
    Next
    _guts(index) = value
  End Sub

  Friend Sub Clear()
    _guts.Clear()
  End Sub

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function

  Friend Sub New(l As Line)
    _Owner = l
    _guts = New List(Of Double)(Owner.Owner.Axes.Count)
    InsertRange(0, Owner.Owner.Axes.Count, 0.0)
  End Sub
End Class
