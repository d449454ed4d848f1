<Serializable()>
Public Class Queue(Of T)
	Inherits Generic.Queue(Of T)
	Implements IReadOnlyCollection(Of T)

	Sub New()
		MyBase.new()
	End Sub

	Sub New(ByVal copy As IEnumerable(Of T))
		MyBase.new(copy)
	End Sub

	Sub New(ByVal initCap As Integer)
		MyBase.new(initCap)
	End Sub

	Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
	End Sub

	''' <summary>
	''' Scans in dequeue order and stops at the first element the comparer matches.
	''' </summary>
	Public Shadows Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains

		For Each i In Me
			If comparer.Equals(i, item) Then Return True
		Next

		Return False
	End Function

	'' IReadOnlyCollection methods run into the ambiguity bug in VS VB.NET (works in C#) -- re-define. P.S. - this should be a non-issue in VS2012+
	Private Function IReadOnlyCollectionOfT_Contains(item As T) As Boolean Implements IReadOnlyCollection(Of T).Contains
		' Uses the base queue's default equality.
		Return MyBase.Contains(item)
	End Function

	Private Sub IReadOnlyCollectionOfT_CopyTo(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo
		' The base copies from the head of the queue, so the array receives items in dequeue
		' order.
		MyBase.CopyTo(array, arrayIndex)
	End Sub

	' just use the base collection count
	Private ReadOnly Property IReadOnlyCollectionOfT_Count As Integer Implements IReadOnlyCollection(Of T).Count
		Get
			' Same as the base Count.
			Return MyBase.Count
		End Get
	End Property

End Class
