' Enumerates every entry of a DataStore by walking its typed dictionaries in a fixed order, from
' doubles at index 0 to complex numbers at index 18. `_curr` holds the index of the dictionary
' being walked, and each type has its own enumerator field, which stays Nothing until that
' dictionary is reached. `MoveNext` advances the active enumerator. When that runs out,
' `MakeCurrent` and `DoMakeCurrent` call each other to skip absent or empty dictionaries until one
' yields an entry. `Current` then turns the active pair into a `DataStoreEntry` through
' `GetNeededData`. The index-to-type mapping in `Current`, `MakeCurrent` and `CurrEnum` must stay
' identical, or entries would be read from the wrong enumerator.
<Serializable>
Partial Public Class DataStore(Of KeyT)
    Implements IEnumerable(Of DataStoreEntry(Of KeyT))

    Partial Private Class DataStoreEnumeratorImpl
        Inherits DataStoreEnumerator(Of KeyT)

        ''' <summary>
        ''' Starting at -1 makes `CurrEnum` return Nothing, so the first `MoveNext` begins at
        ''' dictionary 0.
        ''' </summary>
        Public Sub New(ByVal forStore As DataStore(Of KeyT))
            _curr = -1
            _ds = forStore
        End Sub

        ''' <summary>
        ''' Returns Nothing when `_curr` is outside 0..18, as it is before the first `MoveNext` or
        ''' after a reset.
        ''' </summary>
        Public Overrides ReadOnly Property Current As DataStoreEntry(Of KeyT)
            Get
                Dim s As Common.Tuples.Tuple(Of KeyT, Object, Type)
                Select Case _curr
                    Case 0
                        s = GetNeededData(Of Double)(_doubles)
                    Case 1
                        s = GetNeededData(Of String)(_strings)
                    Case 2
                        s = GetNeededData(Of Integer)(_int32s)
                    Case 3
                        s = GetNeededData(Of Single)(_singles)
                    Case 4
                        s = GetNeededData(Of Boolean)(_bools)
                    Case 5
                        s = GetNeededData(Of Object)(_objs)
                    Case 6
                        s = GetNeededData(Of Long)(_int64s)
                    Case 7
                        s = GetNeededData(Of Guid)(_guids)
                    Case 8
                        s = GetNeededData(Of Date)(_dates)
                    Case 9
                        s = GetNeededData(Of TimeSpan)(_timeSpans)
                    Case 10
                        s = GetNeededData(Of UInteger)(_uint32s)
                    Case 11
                        s = GetNeededData(Of Decimal)(_decimals)
                    Case 12
                        s = GetNeededData(Of ULong)(_uint64s)
                    Case 13
                        s = GetNeededData(Of Short)(_int16s)
                    Case 14
                        s = GetNeededData(Of UShort)(_uint16s)
                    Case 15
                        s = GetNeededData(Of Byte)(_bytes)
                    Case 16
                        s = GetNeededData(Of SByte)(_sbytes)
                    Case 17
                        s = GetNeededData(Of Char)(_chars)
                    Case 18
                        s = GetNeededData(Of System.Numerics.Complex)(_complex)
                    Case Else
                        Return Nothing
                End Select
                ' The entry is built from the (key, value, type) tuple made by `GetNeededData`.
                Return New DataStoreEntry(Of KeyT)(s)
            End Get
        End Property

        ''' <summary>
        ''' Example: doubles absent and strings holding two entries. The first call finds no active
        ''' enumerator and goes to `MakeCurrent(0)`, which skips to index 1 and returns True. The
        ''' second call advances the strings enumerator. The third finds it spent and moves on to
        ''' `MakeCurrent(2)`.
        ''' </summary>
        Public Overrides Function MoveNext() As Boolean
            Dim s As IEnumerator = CurrEnum()
            If s Is Nothing Then
                Return MakeCurrent(0)
            ElseIf s.MoveNext() Then
                Return True
            ElseIf _curr >= MAX_IND Then
                Return False
            Else
                Return MakeCurrent(_curr + 1)
            End If
        End Function

        ''' <summary>
        ''' Clears every typed enumerator and sets `_curr` back to -1, so the next `MoveNext`
        ''' restarts from index 0. `MakeCurrent` calls this once it runs past the last index.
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

        ''' <summary>
        ''' The reported type is the value's runtime type, so a string stored among objects reports
        ''' String. A null value falls back to T, so Nothing in the string dictionary reports
        ''' String.
        ''' </summary>
        Private Function GetNeededData(Of T)(ByVal from As IEnumerator(Of KeyValuePair(Of KeyT, T))) As Common.Tuples.Tuple(Of KeyT, Object, Type)
            Dim s As KeyValuePair(Of KeyT, T) = from.Current
            Dim val As Object = s.Value
            If val IsNot Nothing Then
                Return Common.Tuples.UtilFuncs.MakeTuple(Of KeyT, Object, Type)(s.Key, val, val.GetType())
            Else
                Return Common.Tuples.UtilFuncs.MakeTuple(Of KeyT, Object, Type)(s.Key, val, GetType(T))
            End If
        End Function

        ''' <summary>
        ''' Each case passes the store's dictionary and, ByRef, this enumerator's matching field. An
        ''' index past 18 means every dictionary is done: the enumerator resets and reports False.
        ''' </summary>
        Private Function MakeCurrent(ByVal index As Integer) As Boolean
            Select Case index
                Case 0
                    Return DoMakeCurrent(Of Double)(index, _ds._doubles, _doubles)
                Case 1
                    Return DoMakeCurrent(Of String)(index, _ds._strings, _strings)
                Case 2
                    Return DoMakeCurrent(Of Integer)(index, _ds._int32s, _int32s)
                Case 3
                    Return DoMakeCurrent(Of Single)(index, _ds._singles, _singles)
                Case 4
                    Return DoMakeCurrent(Of Boolean)(index, _ds._bools, _bools)
                Case 5
                    Return DoMakeCurrent(Of Object)(index, _ds._objs, _objs)
                Case 6
                    Return DoMakeCurrent(Of Long)(index, _ds._int64s, _int64s)
                Case 7
                    Return DoMakeCurrent(Of Guid)(index, _ds._guids, _guids)
                Case 8
                    Return DoMakeCurrent(Of Date)(index, _ds._dates, _dates)
                Case 9
                    Return DoMakeCurrent(Of TimeSpan)(index, _ds._timeSpans, _timeSpans)
                Case 10
                    Return DoMakeCurrent(Of UInteger)(index, _ds._uint32s, _uint32s)
                Case 11
                    Return DoMakeCurrent(Of Decimal)(index, _ds._decimals, _decimals)
                Case 12
                    Return DoMakeCurrent(Of ULong)(index, _ds._uint64s, _uint64s)
                Case 13
                    Return DoMakeCurrent(Of Short)(index, _ds._int16s, _int16s)
                Case 14
                    Return DoMakeCurrent(Of UShort)(index, _ds._uint16s, _uint16s)
                Case 15
                    Return DoMakeCurrent(Of Byte)(index, _ds._bytes, _bytes)
                Case 16
                    Return DoMakeCurrent(Of SByte)(index, _ds._sbytes, _sbytes)
                Case 17
                    Return DoMakeCurrent(Of Char)(index, _ds._chars, _chars)
                Case 18
                    Return DoMakeCurrent(Of System.Numerics.Complex)(index, _ds._complex, _complex)
                Case Else
                    Reset()
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' `_curr` is set before the null check, so after skips it names the last dictionary tried.
        ''' </summary>
        Private Function DoMakeCurrent(Of T)(ByVal index As Integer, ByVal dsDict As Common.Collections.Dictionary(Of KeyT, T), ByRef myEnum As IEnumerator(Of KeyValuePair(Of KeyT, T))) As Boolean
            _curr = index
            If dsDict Is Nothing Then
                ' An absent dictionary is skipped by recursing to the next index.
                Return MakeCurrent(index + 1)
            Else
                ' The dictionary is converted with CType to the framework's generic Dictionary,
                ' and the enumerator comes from that type.
                myEnum = CType(dsDict, System.Collections.Generic.Dictionary(Of KeyT, T)).GetEnumerator()
                If Not myEnum.MoveNext() Then
                    ' An empty dictionary's enumerator is dropped before moving on. A spent
                    ' enumerator from `MoveNext` is left in its field.
                    myEnum = Nothing
                    Return MakeCurrent(index + 1)
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the enumerator for `_curr` as non-generic, so `MoveNext` can advance it without
        ''' knowing the value type. It returns Nothing for -1 or any index outside 0..18.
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
                Case Else
                    Return Nothing
            End Select
        End Function
    End Class
End Class
