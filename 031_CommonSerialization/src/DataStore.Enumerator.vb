' Enumerates every entry of a DataStore by walking its per-type dictionaries one after another in
' a fixed order, doubles first and Complex last. MoveNext drives the walk by advancing the
' enumerator of the table at index _curr. When that table runs out, MakeCurrent and DoMakeCurrent
' open the next non-empty table and skip missing or empty ones. MakeCurrent, CurrEnum and Current
' map each index to the same table, so their three Select Case blocks must keep one ordering.
Imports Common.Collections
Imports Common.Tuples

''' <summary>Holds a collection of strongly-typed values (without assigned types)</summary>
Partial Public Class DataStore(Of KeyT)
	Implements IEnumerable(Of DataStoreEntry(Of KeyT))

	Private Class DataStoreEnumeratorImpl
		Inherits DataStoreEnumerator(Of KeyT)

		''' <summary>
		''' Store whose dictionaries MakeCurrent reads directly through its private fields.
		''' </summary>
		Private ReadOnly _ds As DataStore(Of KeyT)

		''' <summary>
		''' One live enumerator per type table. Each stays Nothing until the walk reaches that
		''' table, is set back to Nothing when its table is empty, and is cleared again by Reset.
		''' </summary>
		Private _int16s As IEnumerator(Of KeyValuePair(Of KeyT, Int16))
		Private _int32s As IEnumerator(Of KeyValuePair(Of KeyT, Int32))
		Private _int64s As IEnumerator(Of KeyValuePair(Of KeyT, Int64))
		Private _guids As IEnumerator(Of KeyValuePair(Of KeyT, Guid))
		Private _uint16s As IEnumerator(Of KeyValuePair(Of KeyT, UInt16))
		Private _uint32s As IEnumerator(Of KeyValuePair(Of KeyT, UInt32))
		Private _uint64s As IEnumerator(Of KeyValuePair(Of KeyT, UInt64))
		Private _singles As IEnumerator(Of KeyValuePair(Of KeyT, Single))
		Private _doubles As IEnumerator(Of KeyValuePair(Of KeyT, Double))
		Private _decimals As IEnumerator(Of KeyValuePair(Of KeyT, Decimal))
		Private _bools As IEnumerator(Of KeyValuePair(Of KeyT, Boolean))
		Private _bytes As IEnumerator(Of KeyValuePair(Of KeyT, Byte))
		Private _sbytes As IEnumerator(Of KeyValuePair(Of KeyT, SByte))
		Private _chars As IEnumerator(Of KeyValuePair(Of KeyT, Char))
		Private _dates As IEnumerator(Of KeyValuePair(Of KeyT, Date))
		Private _timeSpans As IEnumerator(Of KeyValuePair(Of KeyT, TimeSpan))
		Private _strings As IEnumerator(Of KeyValuePair(Of KeyT, String))
		Private _objs As IEnumerator(Of KeyValuePair(Of KeyT, Object))
		Private _complex As IEnumerator(Of KeyValuePair(Of KeyT, Numerics.Complex))

		''' <summary>
		''' Index (0 to 18) of the table being walked. -1 means MoveNext has not run yet or the
		''' enumerator was reset.
		''' </summary>
		Private _curr As Integer = -1

		''' <summary>The highest type index (18, the Complex table).</summary>
		Private Const MAX_IND As Integer = 18

		Public Overrides ReadOnly Property Current As DataStoreEntry(Of KeyT)
			Get
				' This index order must match MakeCurrent and CurrEnum, or Current would read an
				' enumerator that is Nothing or not yet positioned.
				Select Case _curr
					Case 0 ' doubles
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_doubles))
					Case 1 ' strings
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_strings))
					Case 2 ' int32s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_int32s))
					Case 3 ' singles
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_singles))
					Case 4 ' bools
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_bools))
					Case 5 ' objs
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_objs))
					Case 6 ' int64s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_int64s))
					Case 7 ' guids
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_guids))
					Case 8 ' dates
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_dates))
					Case 9 ' timespans
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_timeSpans))
					Case 10 ' uint32s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_uint32s))
					Case 11 ' decimals
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_decimals))
					Case 12 ' uint64s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_uint64s))
					Case 13 ' int16s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_int16s))
					Case 14 ' uint16s
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_uint16s))
					Case 15 ' bytes
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_bytes))
					Case 16 ' sbytes
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_sbytes))
					Case 17 ' chars
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_chars))
					Case 18 ' complex
						Return New DataStoreEntry(Of KeyT)(GetNeededData(_complex))
				End Select

				' Reached when _curr is -1, before the first MoveNext or after a reset.
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Builds a (key, boxed value, type) triple from the pair at the enumerator's position. A
		''' non-null value reports its runtime type, so "abc" in the object table yields String. A
		''' null value falls back to the table's declared type T.
		''' </summary>
		Private Function GetNeededData(Of T)(from As IEnumerator(Of KeyValuePair(Of KeyT, T))) As Tuple(Of KeyT, Object, Type)
			Dim data = from.Current
			Dim objV As Object = data.Value
			If Not objV Is Nothing Then
				Return Tuples.UtilFuncs.MakeTuple(Of KeyT, Object, Type)(data.Key, objV, objV.GetType())
			End If

			Return Tuples.UtilFuncs.MakeTuple(Of KeyT, Object, Type)(data.Key, objV, GetType(T))
		End Function

		Public Sub New(forStore As DataStore(Of KeyT))
			_ds = forStore
		End Sub

		''' <summary>
		''' For a store holding only two strings, the first call has no enumerator because _curr is
		''' -1. MakeCurrent(0) skips the missing doubles table and lands on the first string with
		''' _curr = 1. The second call advances strings. The third call finds strings exhausted and
		''' MakeCurrent(2) moves on.
		''' </summary>
		Public Overrides Function MoveNext() As Boolean
			Dim addlEnum As IEnumerator = CurrEnum()
			If (addlEnum Is Nothing) Then
				Return MakeCurrent(0)
			End If

			If (addlEnum.MoveNext()) Then
				Return True
			End If

			' Complex is the last table, so nothing remains once it is exhausted.
			If (_curr >= MAX_IND) Then
				Return False
			End If

			Return MakeCurrent(_curr + 1)
		End Function

		''' <summary>
		''' Drops every table enumerator so the next MoveNext starts again from the doubles table.
		''' </summary>
		Public Overrides Sub Reset()
			_int16s = Nothing
			_int32s = Nothing
			_int64s = Nothing
			_guids = Nothing
			_uint16s = Nothing
			_uint32s = Nothing
			_uint64s = Nothing
			_singles = Nothing
			_doubles = Nothing
			_decimals = Nothing
			_bools = Nothing
			_bytes = Nothing
			_sbytes = Nothing
			_chars = Nothing
			_dates = Nothing
			_timeSpans = Nothing
			_strings = Nothing
			_objs = Nothing
			_complex = Nothing

			_curr = -1
		End Sub

		Private Function MakeCurrent(index As Integer) As Boolean
			Select Case index
				Case 0
					Return DoMakeCurrent(0, _ds._doubles, _doubles)
				Case 1
					Return DoMakeCurrent(1, _ds._strings, _strings)
				Case 2
					Return DoMakeCurrent(2, _ds._int32s, _int32s)
				Case 3
					Return DoMakeCurrent(3, _ds._singles, _singles)
				Case 4
					Return DoMakeCurrent(4, _ds._bools, _bools)
				Case 5
					Return DoMakeCurrent(5, _ds._objs, _objs)
				Case 6
					Return DoMakeCurrent(6, _ds._int64s, _int64s)
				Case 7
					Return DoMakeCurrent(7, _ds._guids, _guids)
				Case 8
					Return DoMakeCurrent(8, _ds._dates, _dates)
				Case 9
					Return DoMakeCurrent(9, _ds._timeSpans, _timeSpans)
				Case 10
					Return DoMakeCurrent(10, _ds._uint32s, _uint32s)
				Case 11
					Return DoMakeCurrent(11, _ds._decimals, _decimals)
				Case 12
					Return DoMakeCurrent(12, _ds._uint64s, _uint64s)
				Case 13
					Return DoMakeCurrent(13, _ds._int16s, _int16s)
				Case 14
					Return DoMakeCurrent(14, _ds._uint16s, _uint16s)
				Case 15
					Return DoMakeCurrent(15, _ds._bytes, _bytes)
				Case 16
					Return DoMakeCurrent(16, _ds._sbytes, _sbytes)
				Case 17
					Return DoMakeCurrent(17, _ds._chars, _chars)
				Case 18
					Return DoMakeCurrent(18, _ds._complex, _complex)
				' Index 19 is reached when the last table is missing or empty; it resets the
				' enumerator and reports the end of the data.
				Case Else
					Reset()
			End Select

			Return False
		End Function

		''' <summary>
		''' Recursion through MakeCurrent skips missing or empty tables, at most 19 levels deep.
		''' myEnum is ByRef so the matching field of this enumerator receives the new dictionary
		''' enumerator.
		''' </summary>
		Private Function DoMakeCurrent(Of T)(index As Integer, dsDict As Dictionary(Of KeyT, T),
					ByRef myEnum As IEnumerator(Of KeyValuePair(Of KeyT, T))) As Boolean
			_curr = index

			If (dsDict Is Nothing) Then
				' none of this type, move to next
				Return MakeCurrent(index + 1)
			End If

			myEnum = dsDict.GetEnumerator()
			If (myEnum.MoveNext()) Then
				Return True
			End If

			myEnum = Nothing
			Return MakeCurrent(index + 1)
		End Function

		''' <summary>
		''' Returns Nothing when _curr is -1, which MoveNext uses to detect the first call.
		''' </summary>
		Private Function CurrEnum() As IEnumerator
			Select Case _curr
				Case 0
					Return _doubles
				Case 1
					Return _strings
				Case 2
					Return _int32s
				Case 3
					Return _singles
				Case 4
					Return _bools
				Case 5
					Return _objs
				Case 6
					Return _int64s
				Case 7
					Return _guids
				Case 8
					Return _dates
				Case 9
					Return _timeSpans
				Case 10
					Return _uint32s
				Case 11
					Return _decimals
				Case 12
					Return _uint64s
				Case 13
					Return _int16s
				Case 14
					Return _uint16s
				Case 15
					Return _bytes
				Case 16
					Return _sbytes
				Case 17
					Return _chars
				Case 18
					Return _complex
			End Select

			Return Nothing
		End Function

	End Class

End Class
