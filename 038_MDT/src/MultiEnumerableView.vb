''' <summary>
''' Several sequences read one after another as a single sequence, without copying: enumeration
''' walks each wrapped sequence in the order given. Written from its callers (the water network's
''' junctions and reservoirs as load containers, an item's and its specification's failure modes).
''' </summary>
Friend NotInheritable Class MultiEnumerableView(Of T)
  Implements IEnumerable(Of T)

  Private ReadOnly _parts As IEnumerable(Of T)()

  Public Sub New(ParamArray parts As IEnumerable(Of T)())
    _parts = parts
  End Sub

  ''' <summary>Number of items over all wrapped sequences (a Nothing sequence counts as empty).</summary>
  Public ReadOnly Property Count As Integer
    Get
      Dim n As Integer = 0
      For Each p In _parts
        If p IsNot Nothing Then n += p.Count()
      Next
      Return n
    End Get
  End Property

  Public Iterator Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    For Each p In _parts
      If p Is Nothing Then Continue For
      For Each item In p
        Yield item
      Next
    Next
  End Function

  Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function

End Class
