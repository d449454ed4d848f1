''' <summary>
''' Extends the framework's sorted dictionary so it can also be handed out as a read-only dictionary
''' and as a sorted read-only dictionary whose keys and values come back in key order. Most
''' interface members are bound to private members that forward to the base class, while key and
''' value collections are handed out as wrappers or as fresh list copies. Copying from a read-only
''' dictionary inserts entries one at a time into an empty instance, so source keys that the given
''' comparer treats as equal make the copy fail.
''' </summary>
<Serializable()>
Public Class SortedDictionary(Of KeyT, T)
	Inherits Generic.SortedDictionary(Of KeyT, T)
	Implements IDictionary(Of KeyT, T)
	Implements IReadOnlySortedDictionary(Of KeyT, T) ' Strong guarantee iteration follows order

	Sub New()
		MyBase.new()
	End Sub

	Sub New(ByVal copy As Generic.IDictionary(Of KeyT, T))
		MyBase.new(copy)
	End Sub

	Sub New(ByVal copy As IReadOnlyDictionary(Of KeyT, T))
		' Nothing as comparer makes the base use the key type's default comparer.
		Me.New(copy, Nothing)
	End Sub

	Sub New(ByVal comparer As IComparer(Of KeyT))
		MyBase.new(comparer)
	End Sub

	Sub New(ByVal copy As Generic.IDictionary(Of KeyT, T), comparer As IComparer(Of KeyT))
		MyBase.new(copy, comparer)
	End Sub


	Sub New(ByVal copy As IReadOnlyDictionary(Of KeyT, T), comparer As IComparer(Of KeyT))
		Me.New(comparer)
		For Each instance In copy ' copy each one in order
			' Add places each entry by key order whatever the source order, and throws if the
			' comparer finds the key equal to one already added.
			MyBase.Add(instance.Key, instance.Value)
		Next
	End Sub

	Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
	End Sub


	''' <summary>Returns read-only key collection</summary>
	Public ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, T).Keys, IDictionary(Of KeyT, T).Keys
		Get
			' Each access makes a new wrapper over the base's live key collection.
			Return New Collections.CollectionWrapper(Of KeyT)(Me.Keys)
		End Get
	End Property

	''' <summary>Returns read-only value collection</summary>
	Public ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of T) Implements IReadOnlyDictionary(Of KeyT, T).Values, IDictionary(Of KeyT, T).Values
		Get
			Return New Collections.CollectionWrapper(Of T)(Me.Values)
		End Get
	End Property

	''' <summary>Returns the keys as a read-only list in key order</summary>
	Public ReadOnly Property SortedKeys As IReadOnlyList(Of KeyT) Implements IReadOnlySortedDictionary(Of KeyT, T).Keys
		Get
			' The base has no positional access, so the keys are copied in order on every access.
			Return New List(Of KeyT)(DirectCast(Me.Keys, IEnumerable(Of KeyT)))
		End Get
	End Property

	''' <summary>Returns the values as a read-only list, in the order of their keys</summary>
	Public ReadOnly Property SortedValues As IReadOnlyList(Of T) Implements IReadOnlySortedDictionary(Of KeyT, T).Values
		Get
			' Like SortedKeys, a snapshot in key order; later changes to the dictionary do not
			' reach a list already returned.
			Return New List(Of T)(DirectCast(Me.Values, IEnumerable(Of T)))
		End Get
	End Property

	''IReadOnlyCollection Interface (VB bug with explicit prevents effective use of inheritted member requirements)
	Private Sub IROC_KVPKT_CopyTo(array() As KeyValuePair(Of KeyT, T), arrayIndex As Integer) Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).CopyTo
		' Resolves to the base class's public CopyTo, which writes the pairs in key order.
		Me.CopyTo(array, arrayIndex)
	End Sub

	Private Function IROC_KVPKT_Contains(item As KeyValuePair(Of KeyT, T)) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
		' The cast routes to the base collection implementation, which checks the key and then the
		' value.
		Return CType(Me, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).Contains(item)
	End Function

	Public Function Contains(item As KeyValuePair(Of KeyT, T), comparer As IEqualityComparer(Of KeyValuePair(Of KeyT, T))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains

		' Unlike the one-argument form, this walks every pair in key order and applies the
		' caller's comparer to whole pairs, so it takes linear time.
		For Each i In Me
			If comparer.Equals(i, item) Then Return True
		Next

		Return False
	End Function

	'IReadOnlyDictionary Interface
	Private Function ReadOnlyContainsKey(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey, IDictionary(Of KeyT, T).ContainsKey
		Return MyBase.ContainsKey(key)
	End Function

	Private ReadOnly Property ReadOnlyCount As Integer Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Count, IDictionary(Of KeyT, T).Count
		Get
			' Me.Count binds to the base's public Count, not this private property, so there is no
			' recursion.
			Return Me.Count
		End Get
	End Property

	Private ReadOnly Property IROD_Item(key As KeyT) As T Implements IReadOnlyDictionary(Of KeyT, T).Item
		Get
			Return MyBase.Item(key)
		End Get
	End Property

	'IDictionary Interface
	Private Property IDict_Item(key As KeyT) As T Implements IDictionary(Of KeyT, T).Item

		Get
			Return MyBase.Item(key)
		End Get

		Set(value As T)
			' Setting through IDictionary adds the key if absent or else replaces its value.
			MyBase.Item(key) = value
		End Set

	End Property

	Private Function ReadOnlyTryGetValue(key As KeyT, ByRef value As T) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).TryGetValue, IDictionary(Of KeyT, T).TryGetValue
		Return MyBase.TryGetValue(key, value)
	End Function

End Class
