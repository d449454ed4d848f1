''' <summary>
''' Exposes a dictionary whose values have a base type as a read-only dictionary whose values have a
''' derived type, casting values on lookup, enumeration and copy while keys pass through unchanged.
''' Lookups and counts go to the wrapped dictionary, so later changes to it show through the view.
''' The values view is built once in the constructor, and Contains over pairs is answered by a key
''' lookup and a comparison of the rebuilt pair.
''' </summary>
<Serializable()>
Public Class ReadOnlyDictionaryDerivedView(Of KeyT, BaseT, DerivedT As BaseT)
	Implements IReadOnlyDictionary(Of KeyT, DerivedT)

	Private ReadOnly _guts As IReadOnlyDictionary(Of KeyT, BaseT)

	''' <summary>
	''' Built once in the constructor and returned by Values; after deserialization Values builds a fresh view instead.
	''' </summary>
	<NonSerialized()> Private ReadOnly _gutValWrap As ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)

#Region "IReadOnlyDictionary Logic"

	Public Function ContainsKey(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, DerivedT).ContainsKey
		Return _guts.ContainsKey(key)
	End Function

	Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of System.Collections.Generic.KeyValuePair(Of KeyT, DerivedT)).Count
		Get
			Return _guts.Count
		End Get
	End Property

	Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of KeyT, DerivedT)) Implements IEnumerable(Of KeyValuePair(Of KeyT, DerivedT)).GetEnumerator
		' The enumerator is handed the wrapped dictionary's enumerator of base-typed pairs.
		Return New DictionaryDerivedViewEnumerator(Of KeyT, BaseT, DerivedT)(_guts.GetEnumerator)
	End Function

	Public ReadOnly Property Item(key As KeyT) As DerivedT Implements IReadOnlyDictionary(Of KeyT, DerivedT).Item
		Get
			Return CType(_guts.Item(key), DerivedT)
		End Get
	End Property

	Public ReadOnly Property Values As IReadOnlyCollection(Of DerivedT) Implements IReadOnlyDictionary(Of KeyT, DerivedT).Values
		Get
			' The If covers _gutValWrap being Nothing, which happens after deserialization because
			' the field is not serialized.
			Return If(_gutValWrap, New ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)(_guts.Values))
		End Get
	End Property

	Public ReadOnly Property Keys As IReadOnlyCollection(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, DerivedT).Keys
		Get
			' Keys need no cast and are returned as the wrapped dictionary's own collection.
			Return _guts.Keys
		End Get
	End Property

	Public Function TryGetValue(key As KeyT, ByRef value As DerivedT) As Boolean Implements IReadOnlyDictionary(Of KeyT, DerivedT).TryGetValue
		Dim tmp As BaseT = Nothing

		' On a miss the out value is reset to the type default.
		If Not _guts.TryGetValue(key, tmp) Then

			value = Nothing
			Return False

		Else

			value = CType(tmp, DerivedT)
			Return True

		End If
	End Function

#End Region

#Region "IReadOnlyCollection Logic Emulation"

	Public Function Contains(item As KeyValuePair(Of KeyT, DerivedT)) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, DerivedT)).Contains
		Return Contains(item, EqualityComparer(Of KeyValuePair(Of KeyT, DerivedT)).Default)
	End Function

	Public Function Contains(item As KeyValuePair(Of KeyT, DerivedT), comparer As IEqualityComparer(Of KeyValuePair(Of KeyT, DerivedT))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, DerivedT)).Contains
		Dim value As DerivedT = Nothing

		' Nothing returned from a Boolean function is False, so an absent key means the pair is
		' not contained.
		If Not TryGetValue(item.Key, value) Then Return Nothing

		' The pair is rebuilt from the stored value, so a pair whose key exists but whose value
		' differs fails only at comparer.Equals.
		Dim newKVP As New KeyValuePair(Of KeyT, DerivedT)(item.Key, value)

		Return comparer.Equals(newKVP, item)
	End Function

	Public Sub CopyTo(array() As KeyValuePair(Of KeyT, DerivedT), arrayIndex As Integer) Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, DerivedT)).CopyTo

		For Each i In _guts

			Dim newKVP As New KeyValuePair(Of KeyT, DerivedT)(i.Key, CType(i.Value, DerivedT))
			' The array needs room for Count pairs from arrayIndex on.
			array(arrayIndex) = newKVP
			arrayIndex += 1

		Next

	End Sub

#End Region

	Public Sub New(toWrap As IDictionary(Of KeyT, BaseT))
		_guts = toWrap
		' Built once so that repeated Values calls return the same view.
		_gutValWrap = New ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)(_guts.Values)
	End Sub


	''' <summary>Avoids ambiguity due to multiple interface inheritance.</summary>
	Public Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return Me.GetEnumerator
	End Function

End Class
