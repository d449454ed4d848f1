' Stores keyed values in one dictionary per supported type (integers, floats, decimals, booleans,
' characters, Guids, dates, time spans, strings, complex numbers and arbitrary objects), so one
' key can hold a separate value in each type's dictionary. Each dictionary stays Nothing until its
' first Add creates it through VerifyDictionary; getters, Try methods and IsEmpty treat a missing
' dictionary as holding no entries. Persistence has two independent paths: WriteFormatted and
' ReadFormatted pass every dictionary through an IFormatter in one fixed order, and WriteJSON
' writes each non-null dictionary as a labelled JSON object. DataStoreEntry and the abstract
' DataStoreEnumerator describe what enumerating a store yields, and DeserializeEventArgs adds an
' input archive node to the base serialization event data.
Option Explicit On
Option Infer Off
Imports System.Numerics
Imports System.Runtime.Serialization
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Common.Logging
Imports Common.Collections

<Serializable>
Partial Public Class DataStore(Of KeyT) : Implements IEnumerable(Of DataStoreEntry(Of KeyT))
    ''' <summary>
    ''' Each field below is Nothing until its first Add. The JSON name on each field matches the
    ''' section label WriteJSON passes for it, so a rename must change both places.
    ''' </summary>
    <JsonPropertyName("Int16s")> Private _int16s As Dictionary(Of KeyT, Short)
    <JsonPropertyName("Int32s")> Private _int32s As Dictionary(Of KeyT, Integer)
    <JsonPropertyName("Int64s")> Private _int64s As Dictionary(Of KeyT, Long)
    <JsonPropertyName("GUIDs")> Private _guids As Dictionary(Of KeyT, Guid)
    <JsonPropertyName("UInt16s")> Private _uint16s As Dictionary(Of KeyT, UShort)
    <JsonPropertyName("UInt32s")> Private _uint32s As Dictionary(Of KeyT, UInteger)
    <JsonPropertyName("UInt64s")> Private _uint64s As Dictionary(Of KeyT, ULong)
    <JsonPropertyName("Singles")> Private _singles As Dictionary(Of KeyT, Single)
    <JsonPropertyName("Doubles")> Private _doubles As Dictionary(Of KeyT, Double)
    <JsonPropertyName("Decimals")> Private _decimals As Dictionary(Of KeyT, Decimal)
    <JsonPropertyName("Bools")> Private _bools As Dictionary(Of KeyT, Boolean)
    <JsonPropertyName("Bytes")> Private _bytes As Dictionary(Of KeyT, Byte)
    <JsonPropertyName("SBytes")> Private _sbytes As Dictionary(Of KeyT, SByte)
    <JsonPropertyName("Chars")> Private _chars As Dictionary(Of KeyT, Char)
    <JsonPropertyName("Dates")> Private _dates As Dictionary(Of KeyT, DateTime)
    <JsonPropertyName("TimeSpans")> Private _timeSpans As Dictionary(Of KeyT, TimeSpan)
    <JsonPropertyName("Strings")> Private _strings As Dictionary(Of KeyT, String)
    <JsonPropertyName("Complex")> Private _complex As Dictionary(Of KeyT, Complex)
    ''' <summary>
    ''' Holds values of any type, including Nothing. WriteDataToJSON serializes each by its runtime
    ''' type, and the formatter path can only persist objects the supplied formatter can handle.
    ''' </summary>
    <JsonPropertyName("Objects")> Private _objs As Dictionary(Of KeyT, Object)

    ''' <summary>
    ''' Every Add method works the same way. The dictionary is created with capacity 1 if absent,
    ''' and then the indexer assigns the value, so adding an existing key overwrites it instead of
    ''' throwing. Keys are independent per type, so AddInt16(k, 1) and AddString(k, "a") both
    ''' succeed and coexist.
    ''' </summary>
    Public Sub AddInt16(key As KeyT, value As Short)
        VerifyDictionary(_int16s, 1)(key) = value
    End Sub

    Public Sub AddInt32(key As KeyT, value As Integer)
        VerifyDictionary(_int32s, 1)(key) = value
    End Sub

    Public Sub AddInt64(key As KeyT, value As Long)
        VerifyDictionary(_int64s, 1)(key) = value
    End Sub

    Public Sub AddGuid(key As KeyT, value As Guid)
        VerifyDictionary(_guids, 1)(key) = value
    End Sub

    Public Sub AddUInt16(key As KeyT, value As UShort)
        VerifyDictionary(_uint16s, 1)(key) = value
    End Sub

    Public Sub AddUInt32(key As KeyT, value As UInteger)
        VerifyDictionary(_uint32s, 1)(key) = value
    End Sub

    Public Sub AddUInt64(key As KeyT, value As ULong)
        VerifyDictionary(_uint64s, 1)(key) = value
    End Sub

    Public Sub AddSingle(key As KeyT, value As Single)
        VerifyDictionary(_singles, 1)(key) = value
    End Sub

    Public Sub AddDouble(key As KeyT, value As Double)
        VerifyDictionary(_doubles, 1)(key) = value
    End Sub

    Public Sub AddDecimal(key As KeyT, value As Decimal)
        VerifyDictionary(_decimals, 1)(key) = value
    End Sub

    Public Sub AddBoolean(key As KeyT, value As Boolean)
        VerifyDictionary(_bools, 1)(key) = value
    End Sub

    Public Sub AddByte(key As KeyT, value As Byte)
        VerifyDictionary(_bytes, 1)(key) = value
    End Sub

    Public Sub AddSByte(key As KeyT, value As SByte)
        VerifyDictionary(_sbytes, 1)(key) = value
    End Sub

    Public Sub AddChar(key As KeyT, value As Char)
        VerifyDictionary(_chars, 1)(key) = value
    End Sub

    Public Sub AddDate(key As KeyT, value As Date)
        VerifyDictionary(_dates, 1)(key) = value
    End Sub

    Public Sub AddTimeSpan(key As KeyT, value As TimeSpan)
        VerifyDictionary(_timeSpans, 1)(key) = value
    End Sub

    Public Sub AddString(key As KeyT, value As String)
        VerifyDictionary(_strings, 1)(key) = value
    End Sub

    Public Sub AddComplex(key As KeyT, value As Complex)
        VerifyDictionary(_complex, 1)(key) = value
    End Sub

    ''' <summary>
    ''' A Nothing value is stored as is. GetObject then returns Nothing, and the JSON writer emits
    ''' null for it. A null key fails inside the Dictionary indexer with ArgumentNullException.
    ''' </summary>
    Public Sub AddObject(key As KeyT, value As Object)
        VerifyDictionary(_objs, 1)(key) = value
    End Sub

    ''' <summary>
    ''' Each Get method delegates to ExtractValue. It throws ArgumentNullException for a null key,
    ''' and KeyNotFoundException when either the key or the whole dictionary for that type is
    ''' missing. A value stored under the same key in another type's dictionary is never consulted.
    ''' </summary>
    Public Function GetInt16(key As KeyT) As Short
        Return ExtractValue(_int16s, key)
    End Function

    Public Function GetInt32(key As KeyT) As Integer
        Return ExtractValue(_int32s, key)
    End Function

    Public Function GetInt64(key As KeyT) As Long
        Return ExtractValue(_int64s, key)
    End Function

    Public Function GetGuid(key As KeyT) As Guid
        Return ExtractValue(_guids, key)
    End Function

    Public Function GetUInt16(key As KeyT) As UShort
        Return ExtractValue(_uint16s, key)
    End Function

    Public Function GetUInt32(key As KeyT) As UInteger
        Return ExtractValue(_uint32s, key)
    End Function

    Public Function GetUInt64(key As KeyT) As ULong
        Return ExtractValue(_uint64s, key)
    End Function

    Public Function GetSingle(key As KeyT) As Single
        Return ExtractValue(_singles, key)
    End Function

    Public Function GetDouble(key As KeyT) As Double
        Return ExtractValue(_doubles, key)
    End Function

    Public Function GetDecimal(key As KeyT) As Decimal
        Return ExtractValue(_decimals, key)
    End Function

    Public Function GetBoolean(key As KeyT) As Boolean
        Return ExtractValue(_bools, key)
    End Function

    Public Function GetByte(key As KeyT) As Byte
        Return ExtractValue(_bytes, key)
    End Function

    Public Function GetSByte(key As KeyT) As SByte
        Return ExtractValue(_sbytes, key)
    End Function

    Public Function GetChar(key As KeyT) As Char
        Return ExtractValue(_chars, key)
    End Function

    Public Function GetDate(key As KeyT) As DateTime
        Return ExtractValue(_dates, key)
    End Function

    Public Function GetTimeSpan(key As KeyT) As TimeSpan
        Return ExtractValue(_timeSpans, key)
    End Function

    Public Function GetString(key As KeyT) As String
        Return ExtractValue(_strings, key)
    End Function

    Public Function GetComplex(key As KeyT) As Complex
        Return ExtractValue(_complex, key)
    End Function

    Public Function GetObject(key As KeyT) As Object
        Return ExtractValue(_objs, key)
    End Function

    ''' <summary>
    ''' The Try methods return False and leave res at the type's default when nothing is stored, and
    ''' they never create a dictionary.
    ''' </summary>
    Public Function TryGetInt16(key As KeyT, ByRef res As Short) As Boolean
        Return TryExtractValue(_int16s, key, res)
    End Function

    ''' <summary>
    ''' The TryGetValue overloads choose the dictionary from the declared type of res, so the
    ''' caller's variable type decides where the lookup happens. An Integer variable searches only
    ''' the Int32 dictionary, even if the key exists under Int16.
    ''' </summary>
    Public Function TryGetValue(key As KeyT, ByRef res As Short) As Boolean
        Return TryGetInt16(key, res)
    End Function

    Public Function TryGetInt32(key As KeyT, ByRef res As Integer) As Boolean
        Return TryExtractValue(_int32s, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Integer) As Boolean
        Return TryGetInt32(key, res)
    End Function

    Public Function TryGetInt64(key As KeyT, ByRef res As Long) As Boolean
        Return TryExtractValue(_int64s, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Long) As Boolean
        Return TryGetInt64(key, res)
    End Function

    Public Function TryGetGuid(key As KeyT, ByRef res As Guid) As Boolean
        Return TryExtractValue(_guids, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Guid) As Boolean
        Return TryGetGuid(key, res)
    End Function

    Public Function TryGetUInt16(key As KeyT, ByRef res As UShort) As Boolean
        Return TryExtractValue(_uint16s, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As UShort) As Boolean
        Return TryGetUInt16(key, res)
    End Function

    Public Function TryGetUInt32(key As KeyT, ByRef res As UInteger) As Boolean
        Return TryExtractValue(_uint32s, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As UInteger) As Boolean
        Return TryGetUInt32(key, res)
    End Function

    Public Function TryGetUInt64(key As KeyT, ByRef res As ULong) As Boolean
        Return TryExtractValue(_uint64s, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As ULong) As Boolean
        Return TryGetUInt64(key, res)
    End Function

    Public Function TryGetSingle(key As KeyT, ByRef res As Single) As Boolean
        Return TryExtractValue(_singles, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Single) As Boolean
        Return TryGetSingle(key, res)
    End Function

    Public Function TryGetDouble(key As KeyT, ByRef res As Double) As Boolean
        Return TryExtractValue(_doubles, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Double) As Boolean
        Return TryGetDouble(key, res)
    End Function

    Public Function TryGetDecimal(key As KeyT, ByRef res As Decimal) As Boolean
        Return TryExtractValue(_decimals, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Decimal) As Boolean
        Return TryGetDecimal(key, res)
    End Function

    Public Function TryGetBoolean(key As KeyT, ByRef res As Boolean) As Boolean
        Return TryExtractValue(_bools, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Boolean) As Boolean
        Return TryGetBoolean(key, res)
    End Function

    Public Function TryGetByte(key As KeyT, ByRef res As Byte) As Boolean
        Return TryExtractValue(_bytes, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Byte) As Boolean
        Return TryGetByte(key, res)
    End Function

    Public Function TryGetSByte(key As KeyT, ByRef res As SByte) As Boolean
        Return TryExtractValue(_sbytes, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As SByte) As Boolean
        Return TryGetSByte(key, res)
    End Function

    Public Function TryGetChar(key As KeyT, ByRef res As Char) As Boolean
        Return TryExtractValue(_chars, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Char) As Boolean
        Return TryGetChar(key, res)
    End Function

    Public Function TryGetDate(key As KeyT, ByRef res As Date) As Boolean
        Return TryExtractValue(_dates, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Date) As Boolean
        Return TryGetDate(key, res)
    End Function

    Public Function TryGetTimeSpan(key As KeyT, ByRef res As TimeSpan) As Boolean
        Return TryExtractValue(_timeSpans, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As TimeSpan) As Boolean
        Return TryGetTimeSpan(key, res)
    End Function

    Public Function TryGetString(key As KeyT, ByRef res As String) As Boolean
        Return TryExtractValue(_strings, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As String) As Boolean
        Return TryGetString(key, res)
    End Function

    Public Function TryGetComplex(key As KeyT, ByRef res As Complex) As Boolean
        Return TryExtractValue(_complex, key, res)
    End Function

    Public Function TryGetValue(key As KeyT, ByRef res As Complex) As Boolean
        Return TryGetComplex(key, res)
    End Function

    Public Function TryGetObject(key As KeyT, ByRef res As Object) As Boolean
        Return TryExtractValue(_objs, key, res)
    End Function

    ''' <summary>
    ''' An Object variable selects this overload, which searches only the Objects dictionary and not
    ''' the typed ones.
    ''' </summary>
    Public Function TryGetValue(key As KeyT, ByRef res As Object) As Boolean
        Return TryGetObject(key, res)
    End Function

    <JsonIgnore>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' True only when every one of the nineteen dictionaries is either Nothing or has a
            ' Count of 0. A dictionary that exists but holds no entries, for example one restored
            ' by ReadFormatted, still counts as empty.
            Return IsNullOrEmpty(_int16s) AndAlso
                    IsNullOrEmpty(_int32s) AndAlso
                    IsNullOrEmpty(_int64s) AndAlso
                    IsNullOrEmpty(_guids) AndAlso
                    IsNullOrEmpty(_uint16s) AndAlso
                    IsNullOrEmpty(_uint32s) AndAlso
                    IsNullOrEmpty(_uint64s) AndAlso
                    IsNullOrEmpty(_singles) AndAlso
                    IsNullOrEmpty(_doubles) AndAlso
                    IsNullOrEmpty(_decimals) AndAlso
                    IsNullOrEmpty(_bools) AndAlso
                    IsNullOrEmpty(_bytes) AndAlso
                    IsNullOrEmpty(_sbytes) AndAlso
                    IsNullOrEmpty(_chars) AndAlso
                    IsNullOrEmpty(_dates) AndAlso
                    IsNullOrEmpty(_timeSpans) AndAlso
                    IsNullOrEmpty(_strings) AndAlso
                    IsNullOrEmpty(_objs) AndAlso
                    IsNullOrEmpty(_complex)
        End Get
    End Property

    ''' <summary>
    ''' Returns a new enumerator built over this store, exposed through the abstract
    ''' DataStoreEnumerator type. Both interface GetEnumerator implementations below end up here.
    ''' </summary>
    Public Function GetEnumerator() As DataStoreEnumerator(Of KeyT)
        Return New DataStoreEnumeratorImpl(Me)
    End Function

    ''' <summary>
    ''' Writes the nineteen dictionaries one after another as separate serialized graphs, with
    ''' Objects before Complex, which differs from the field order. ReadFormatted reads them back by
    ''' position, so any change to this sequence must be made identically there, or values land in
    ''' the wrong field or a cast fails.
    ''' </summary>
    Public Sub WriteFormatted(formatter As IFormatter, stream As IO.Stream)
        formatter.Serialize(stream, _int16s)
        formatter.Serialize(stream, _int32s)
        formatter.Serialize(stream, _int64s)
        formatter.Serialize(stream, _guids)
        formatter.Serialize(stream, _uint16s)
        formatter.Serialize(stream, _uint32s)
        formatter.Serialize(stream, _uint64s)
        formatter.Serialize(stream, _singles)
        formatter.Serialize(stream, _doubles)
        formatter.Serialize(stream, _decimals)
        formatter.Serialize(stream, _bools)
        formatter.Serialize(stream, _bytes)
        formatter.Serialize(stream, _sbytes)
        formatter.Serialize(stream, _chars)
        formatter.Serialize(stream, _dates)
        formatter.Serialize(stream, _timeSpans)
        formatter.Serialize(stream, _strings)
        formatter.Serialize(stream, _objs)
        formatter.Serialize(stream, _complex)
    End Sub

    ''' <summary>
    ''' Emits one JSON object named sectionLabel whose property names are the keys' ToString
    ''' results, so keys whose ToString results coincide produce repeated property names. A Nothing
    ''' dictionary is skipped entirely, so a reader sees the section as absent rather than empty.
    ''' </summary>
    Private Sub WriteDataToJSON(Of DataT)(writer As Utf8JsonWriter, data As Dictionary(Of KeyT, DataT), sectionLabel As String, options As JsonSerializerOptions)
        If data IsNot Nothing Then
            writer.WriteStartObject(sectionLabel)

            For Each kvp As KeyValuePair(Of KeyT, DataT) In data
                writer.WritePropertyName(kvp.Key.ToString)
                ' For value-type sections this test is always False. It matters for the Strings
                ' and Objects sections, where Nothing has no runtime type to pass to the
                ' serializer.
                If kvp.Value Is Nothing Then
                    writer.WriteNullValue()
                Else
                    ' Serializing by runtime type rather than DataT means an Objects entry holding
                    ' a derived or concrete type is written with that type's own properties.
                    System.Text.Json.JsonSerializer.Serialize(writer, kvp.Value, kvp.Value.GetType(), options)
                End If
            Next

            writer.WriteEndObject()
        End If
    End Sub

    ''' <summary>
    ''' Writes a property named data that holds one sub-object per non-null dictionary. Because
    ''' WriteStartObject is given a property name, the writer must already be inside an open JSON
    ''' object. Example: with String keys and only AddInt32("a", 5) called, the output is
    ''' "data":{"Int32s":{"a":5}}.
    ''' </summary>
    Public Sub WriteJSON(writer As Utf8JsonWriter, options As JsonSerializerOptions, Optional errLog As Log = Nothing)
        writer.WriteStartObject("data")

        WriteDataToJSON(writer, _int16s, "Int16s", options)
        WriteDataToJSON(writer, _int32s, "Int32s", options)
        WriteDataToJSON(writer, _int64s, "Int64s", options)
        WriteDataToJSON(writer, _guids, "GUIDs", options)
        WriteDataToJSON(writer, _uint16s, "UInt16s", options)
        WriteDataToJSON(writer, _uint32s, "UInt32s", options)
        WriteDataToJSON(writer, _uint64s, "UInt64s", options)
        WriteDataToJSON(writer, _singles, "Singles", options)
        WriteDataToJSON(writer, _doubles, "Doubles", options)
        WriteDataToJSON(writer, _decimals, "Decimals", options)
        WriteDataToJSON(writer, _bools, "Bools", options)
        WriteDataToJSON(writer, _bytes, "Bytes", options)
        WriteDataToJSON(writer, _sbytes, "SBytes", options)
        WriteDataToJSON(writer, _chars, "Chars", options)
        WriteDataToJSON(writer, _dates, "Dates", options)
        WriteDataToJSON(writer, _timeSpans, "TimeSpans", options)
        WriteDataToJSON(writer, _strings, "Strings", options)
        WriteDataToJSON(writer, _objs, "Objects", options)
        WriteDataToJSON(writer, _complex, "Complex", options)

        writer.WriteEndObject()
    End Sub

    ''' <summary>
    ''' Replaces every dictionary with the next graph from the stream, in the order WriteFormatted
    ''' used. Deserialize returns Object and each assignment converts it implicitly, so a stream
    ''' written with a different KeyT or a different order fails with a cast error partway through.
    ''' In that case the fields assigned before the failure are already replaced.
    ''' </summary>
    Public Sub ReadFormatted(formatter As IFormatter, stream As IO.Stream)
        _int16s = formatter.Deserialize(stream)
        _int32s = formatter.Deserialize(stream)
        _int64s = formatter.Deserialize(stream)
        _guids = formatter.Deserialize(stream)
        _uint16s = formatter.Deserialize(stream)
        _uint32s = formatter.Deserialize(stream)
        _uint64s = formatter.Deserialize(stream)
        _singles = formatter.Deserialize(stream)
        _doubles = formatter.Deserialize(stream)
        _decimals = formatter.Deserialize(stream)
        _bools = formatter.Deserialize(stream)
        _bytes = formatter.Deserialize(stream)
        _sbytes = formatter.Deserialize(stream)
        _chars = formatter.Deserialize(stream)
        _dates = formatter.Deserialize(stream)
        _timeSpans = formatter.Deserialize(stream)
        _strings = formatter.Deserialize(stream)
        _objs = formatter.Deserialize(stream)
        _complex = formatter.Deserialize(stream)
    End Sub

    ''' <summary>
    ''' Protected hook that gives derived classes the enumerator as the generic interface type. The
    ''' generic IEnumerable implementation goes through it.
    ''' </summary>
    Protected Function GetGenericEnumerator() As IEnumerator(Of DataStoreEntry(Of KeyT))
        Return GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator(Of DataStoreEntry(Of KeyT)) Implements IEnumerable(Of DataStoreEntry(Of KeyT)).GetEnumerator
        Return GetGenericEnumerator()
    End Function

    ''' <summary>
    ''' Non-generic enumeration returns the same enumerator, whose Current yields DataStoreEntry
    ''' objects typed as Object.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Takes the field ByRef, so a dictionary created here is stored in the caller's field itself.
    ''' The same dictionary is then returned for immediate indexing. Every Add passes an initCap of
    ''' 1, which sizes a new dictionary for a single entry.
    ''' </summary>
    Private Function VerifyDictionary(Of T)(ByRef curr As Dictionary(Of KeyT, T), Optional initCap As Integer = 0) As Dictionary(Of KeyT, T)
        If curr Is Nothing Then curr = New Dictionary(Of KeyT, T)(initCap)
        Return curr
    End Function

    Private Function ExtractValue(Of T)([from] As Dictionary(Of KeyT, T), key As KeyT) As T
        ' Null keys are rejected before the dictionary check, so the error names the value type
        ' even when no dictionary exists yet.
        If key Is Nothing Then Throw New ArgumentNullException($"An attempt was made to extract a value from the dictionary holding items of type ""{GetType(T).Name}"" using a null key.")
        ' A dictionary that was never created is reported exactly like a missing key.
        If [from] Is Nothing Then Throw New KeyNotFoundException($"An item with key ""{key.ToString()}"" was not found in the dictionary holding items of type ""{GetType(T).Name}"".")

        ' Rewraps the dictionary's own exceptions with messages that name the value type, keeping
        ' the original exception as InnerException.
        Try
            Return [from](key)
        Catch ex1 As ArgumentNullException
            Throw New ArgumentNullException($"An attempt to extract a value from the dictionary holding items of type ""{GetType(T).Name}"" failed.", ex1)
        Catch ex2 As KeyNotFoundException
            Throw New KeyNotFoundException($"An item with key ""{key.ToString()}"" was not found in the dictionary holding items of type ""{GetType(T).Name}"".", ex2)
        End Try
    End Function

    ''' <summary>
    ''' Unlike ExtractValue, there is no null-key check here. A missing dictionary returns False
    ''' first; otherwise Dictionary.TryGetValue throws ArgumentNullException for a null key.
    ''' </summary>
    Private Function TryExtractValue(Of T)([from] As Dictionary(Of KeyT, T), key As KeyT, ByRef ret As T) As Boolean
        If [from] Is Nothing Then
            ' Sets ret to the default of T (zero, False or Nothing), so callers get a defined
            ' value on failure.
            ret = Nothing
            Return False
        Else
            Return [from].TryGetValue(key, ret)
        End If
    End Function

    Private Shared Function IsNullOrEmpty(Of T)(dict As Dictionary(Of KeyT, T)) As Boolean
        Return dict Is Nothing OrElse dict.Count = 0
    End Function
End Class

''' <summary>
''' Immutable triple of key, value and the value's type, so consumers can tell what kind of value an
''' entry holds even when Value is boxed as Object or is Nothing.
''' </summary>
Public Class DataStoreEntry(Of KeyT)
    Private ReadOnly _info As Tuples.Tuple(Of KeyT, Object, Type)
    Public ReadOnly Property Key As KeyT
        Get
            Return _info.First
        End Get
    End Property
    Public ReadOnly Property Value As Object
        Get
            Return _info.Second
        End Get
    End Property
    Public ReadOnly Property Type As Type
        Get
            Return _info.Third
        End Get
    End Property

    Public Sub New(key As KeyT, value As Object)
        ' With no explicit type, a Nothing value is recorded as Object and a non-null value gets
        ' its runtime type; for example, a boxed Short yields Int16. Use the three-argument
        ' constructor when a declared type must be kept for a Nothing value.
        Dim t As Type = If(value Is Nothing, GetType(Object), value.GetType)
        _info = Tuples.UtilFuncs.MakeTuple(key, value, t)
    End Sub

    ''' <summary>
    ''' Stores the given type as is, without checking it against value.
    ''' </summary>
    Public Sub New(key As KeyT, value As Object, type As Type)
        _info = Tuples.UtilFuncs.MakeTuple(key, value, type)
    End Sub

    Public Sub New(data As Tuples.Tuple(Of KeyT, Object, Type))
        _info = data
    End Sub
End Class

''' <summary>
''' Base for enumerators over a DataStore. Subclasses supply Current, MoveNext and Reset, while this
''' class supplies disposal and the non-generic Current.
''' </summary>
Public MustInherit Class DataStoreEnumerator(Of KeyT) : Implements IEnumerator(Of DataStoreEntry(Of KeyT))
    Private _disposedValue As Boolean = False

    Public MustOverride ReadOnly Property Current As DataStoreEntry(Of KeyT) Implements IEnumerator(Of DataStoreEntry(Of KeyT)).Current

    Public MustOverride Function MoveNext() As Boolean Implements IEnumerator.MoveNext

    Public MustOverride Sub Reset() Implements IEnumerator.Reset

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Marks the instance as disposed. Derived enumerators that hold resources override this method
    ''' and call the base implementation.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        _disposedValue = True
    End Sub

    ''' <summary>
    ''' Forwards to the typed Current, so the non-generic IEnumerator view yields the same
    ''' DataStoreEntry.
    ''' </summary>
    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
        Get
            Return Current
        End Get
    End Property
End Class

''' <summary>
''' Deserialization event data that adds the input archive node being read to the type tag, version
''' and log passed to SerializationEventArgs.
''' </summary>
Public Class DeserializeEventArgs : Inherits SerializationEventArgs
    Public ReadOnly Property ArchiveNode As IInputArchiveNode

    Public Sub New(node As IInputArchiveNode, typeTag As Object, forVersion As Version, errLog As Log)
        MyBase.New(typeTag, forVersion, errLog)

        ' Assigns the backing field of the read-only auto-property, which can only be set inside
        ' the constructor.
        _ArchiveNode = node
    End Sub
End Class
