Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.Serialization
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Numeric
Imports Common.Util

''' <summary>
''' An IDictionary-like structure that maps DateRange objects
''' (key field) to data (value field), but with the following
''' differences and policies:
''' 1. May not be multiple (overlapping) ranges in the dictionary.
''' 2. Does not allow insert of same range multiple times, even if same data.
''' 3. Will disallow insert of a range to map to 'different' data if the data
'''    is the same or sufficiently similar -- i.e, the objects' IDs are the
'''    same, or object Equals method returns true.  Such entries will be mashed
'''    together and still assigned to the first one made.
''' </summary>
''' <typeparam name="T"></typeparam>
<SerializableAttribute> _
Public Class DateRangeMap(Of T)
  Implements IDictionary(Of DateRange, T)
  Implements IReadOnlyDateRangeMap(Of T)
  Implements IList(Of KeyValuePair(Of DateRange, T))
  Implements ISerializable

#Region " Construction and inspection "

  ''' <summary>
  ''' Main constructor
  ''' </summary>
  Public Sub New(Optional ByVal autoReduce As Boolean = True)
    Me.New(0, autoReduce)
  End Sub
  ''' <summary>
  ''' Allows client to specify the equality comparer to use for the map's data items.
  ''' Defaults to null, meaning uses EqualityComparer(Of T).Default.
  ''' </summary>
  Public Sub New(eqComp As IEqualityComparer(Of T))
    Me.New(0, True, eqComp)
  End Sub
  ''' <summary>
  ''' Main constructor for specified capacity and auto-reduce, and otherwise
  ''' using the default equality comparer for the data items.
  ''' </summary>
  Public Sub New(initCap As Integer, Optional ByVal autoReduce As Boolean = True)
    Me.New(initCap, autoReduce, Nothing)
  End Sub
  ''' <summary>
  ''' Constructor for specified capacity and comparer and auto-reduce true.
  ''' </summary>
  Public Sub New(initCap As Integer, eqComp As IEqualityComparer(Of T))
    Me.New(initCap, True, eqComp)
  End Sub
  ''' <summary>
  ''' Constructor for specified capacity, auto-reduce setting, and
  ''' data-comparer.  If the specified equality comparer is null, it
  ''' uses the default equality comparer.
  ''' </summary>
  Public Sub New(initCap As Integer, autoReduce As Boolean, eqComp As IEqualityComparer(Of T))
    ResetEqualityComparer(eqComp)
    _autoReduce = autoReduce
    _guts = New List(Of KeyValuePair(Of DateRange, T))(initCap)
  End Sub
  ''' <summary>
  ''' Copy constructor from any kind of IReadOnlyDateRangeMap.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="autoReduce"></param>
  Public Sub New(copy As IReadOnlyDateRangeMap(Of T), Optional ByVal autoReduce As Boolean = True)
    ResetEqualityComparer(Nothing)
    _autoReduce = autoReduce

    ' Only the list is new. The entries and their DateRange keys come straight from copy and are
    ' not sorted here.
    _guts = New List(Of KeyValuePair(Of DateRange, T))(copy)

    If (_autoReduce) Then Me.Reduce() 'We force a reduce because autoreduce is on and we just copied a dr map directly.
  End Sub
  ''' <summary>
  ''' Constructs copy with all data same as copy but the given
  ''' equality comparer for the data items, and auto reduce true.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="eqComp"></param>
  Public Sub New(copy As IReadOnlyDateRangeMap(Of T), eqComp As IEqualityComparer(Of T))
    _autoReduce = True
    ResetEqualityComparer(eqComp)
    _guts = New List(Of KeyValuePair(Of DateRange, T))(copy)

    If (_autoReduce) Then Me.Reduce() 'We force a reduce because autoreduce is on and we just copied a dr map directly.
  End Sub
  ''' <summary>
  ''' Copy constructor from any kind of IReadOnlyDateRangeMap.  If autoreduce is 
  ''' true, then forces a reduce.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="autoReduce"></param>
  Public Sub New(copy As IReadOnlyDateRangeMap(Of T), autoReduce As Boolean, eqComp As IEqualityComparer(Of T))
    _autoReduce = autoReduce
    ResetEqualityComparer(eqComp)
    _guts = New List(Of KeyValuePair(Of DateRange, T))(copy)

    If (_autoReduce) Then Me.Reduce() 'We force a reduce because autoreduce is on and we just copied a dr map directly.
  End Sub

  ''' <summary>
  ''' Copy constructor -- auto-reduce is same as copy.  Equality comparer is
  ''' same as copy.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As DateRangeMap(Of T))
    Me.New(copy, copy._autoReduce, copy._eqComp)
  End Sub
  ''' <summary>
  ''' Copy c'tor.  If the autoReduce parameter is true and the copy's autoreduce is false, then
  ''' we run a reduce on the new map even though we just copied it (since it's needed to
  ''' comply with the args).
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="autoReduce"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As DateRangeMap(Of T), autoReduce As Boolean)
    Me.New(copy, autoReduce, copy._eqComp)
  End Sub
  ''' <summary>
  ''' Copy c'tor.  If the autoReduce parameter is true and the copy's autoreduce is false, then
  ''' we run a reduce on the new map even though we just copied it.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="autoReduce"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As DateRangeMap(Of T), autoReduce As Boolean, eqComp As IEqualityComparer(Of T))

    _autoReduce = autoReduce
    ResetEqualityComparer(eqComp)
    ' The list and its DateRange keys are new, so merges that widen keys in place leave the
    ' source's ranges alone.
    _guts = New List(Of KeyValuePair(Of DateRange, T))(copy._guts.Count)
    For Each kvp As KeyValuePair(Of DateRange, T) In copy._guts
      _guts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(kvp.Key), kvp.Value))
    Next

    ' A source that already auto-reduces is taken as reduced, so entries that only a different
    ' eqComp would call equal stay separate.
    If (Not (copy._autoReduce)) AndAlso (_autoReduce) Then Me.Reduce() 'We force a reduce because autoreduce is on and we just copied a dr map directly.

    Return

  End Sub

  ''' <summary>
  ''' Serialization c'tor.  Falls back to the older member names if the
  ''' current ones are not present.
  ''' </summary>
  ''' <param name="info"></param>
  ''' <param name="context"></param>
  ''' <remarks></remarks>
  Protected Sub New(info As SerializationInfo, context As StreamingContext)
    ' Current member names are read first. If any read fails, all three are read again under the
    ' older DateRangeMap`1+ prefixed names.
    Try
      _guts = CType(info.GetValue("_guts", GetType(List(Of KeyValuePair(Of DateRange, T)))), List(Of KeyValuePair(Of DateRange, T)))
      _autoReduce = info.GetBoolean("_autoReduce")
      ' The comparer is restored as stored, without the Nothing-to-default substitution the
      ' other constructors apply.
      _eqComp = CType(info.GetValue("_eqComp", GetType(IEqualityComparer(Of T))), IEqualityComparer(Of T))
    Catch ex As Exception
      _guts = CType(info.GetValue("DateRangeMap`1+_guts", GetType(List(Of KeyValuePair(Of DateRange, T)))), List(Of KeyValuePair(Of DateRange, T)))
      _autoReduce = info.GetBoolean("DateRangeMap`1+_autoReduce")
      _eqComp = CType(info.GetValue("DateRangeMap`1+_eqComp", GetType(IEqualityComparer(Of T))), IEqualityComparer(Of T))
    End Try
  End Sub

  Public Property Capacity() As Integer
    Get
      Return _guts.Capacity
    End Get
    Set(value As Integer)
      ' Follows List semantics: a value below Count throws ArgumentOutOfRangeException.
      _guts.Capacity = value
    End Set
  End Property

  Public Property ItemEqualityComparer() As IEqualityComparer(Of T)
    Get
      Return _eqComp
    End Get
    Set(value As IEqualityComparer(Of T))
      ' A new comparer does not touch existing entries. Entries merged or kept apart under the
      ' old one stay that way until the next Reduce.
      ResetEqualityComparer(value)
    End Set
  End Property

  Private ReadOnly Property ReadOnlyItemEqualityComparer() As IEqualityComparer(Of T) Implements IReadOnlyDateRangeMap(Of T).ItemEqualityComparer
    Get
      Return _eqComp
    End Get
  End Property

  ''' <summary>
  ''' Makes a new entry for a range that should not conflict with
  ''' any existing ranges set for the map.  If the range does conflict
  ''' with an existing range, then an exception is thrown.  Note that
  ''' adjacent ranges do not count as conflicting.
  ''' </summary>
  ''' <param name="key"></param>
  ''' <param name="value"></param>
  ''' <param name="safeDR">True if the argument DateRange object should be retained
  ''' as reference, rather than copied.</param>
  ''' <remarks></remarks>
  Public Sub AddNoConflict(key As DateRange, value As T, Optional ByVal safeDR As Boolean = False)

    ' safeDR keeps the caller's DateRange object. Otherwise a copy is stored, so later in-place
    ' merges leave the caller's object alone.
    If (_autoReduce) Then
      AddNoConflictReduce(key, value, safeDR)
    Else
      ' Without auto-reduce the entry goes at the date-search position for key.Lower, keeping
      ' order by start date; no merge is attempted.
      Dim pos As Pair(Of Integer, Boolean) = Search(key.Lower)
      If pos.Second Then Throw New ApplicationError("Attempt to use AddNoConflict with a DateRange that is already contained in the map.")
      _guts.Insert(pos.First, New KeyValuePair(Of DateRange, T)(If(safeDR, key, New DateRange(key)), value))

    End If
    Return

  End Sub
  ''' <summary>
  ''' Adds the given DateRange-Value combination to the end of this map.  Does no
  ''' checking that the new range follows the last one.  When autoReduce is on, the
  ''' new range is merged into the last entry if they are contiguous and their data
  ''' are equal.
  ''' </summary>
  ''' <param name="key"></param>
  ''' <param name="value"></param>
  ''' <param name="safeDR"></param>
  Public Sub AddLastNoConflict(key As DateRange, value As T, Optional ByVal safeDR As Boolean = False)

    If (_autoReduce) Then
      AddLastNoConflictReduce(key, value, safeDR)
    Else
      ' Appended without an order check, so ranges must arrive in ascending order for searches
      ' to stay valid.
      _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, key, New DateRange(key)), value))
    End If

  End Sub

  Public Function [FindMapEntry](aroundDate As Date) As KeyValuePair(Of DateRange, T)

    Dim entIx As Pair(Of Integer, Boolean) = Me.Search(aroundDate)

    ' No entry holds the date: a default pair with Key Nothing.
    If Not entIx.Second Then Return Nothing

    Return _guts(entIx.First)

  End Function
  ''' <summary>
  ''' Returns the entry for key if exists, otherwise null.  Note that exact 
  ''' parameter is defaulted, which results in a return of the 
  ''' key-val entry containing the given DR's "Lower" value (the first date in the 
  ''' range).
  ''' </summary>
  ''' <param name="forDR"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function [FindItem](forDR As DateRange, Optional ByVal exact As Boolean = False) As KeyValuePair(Of DateRange, T)
    'Skip checks here since we just want to know if we're in the RangeMap
    'or not
    Dim entIx As Pair(Of Integer, Boolean) = Me.Search(forDR.Lower)

    ' Not found returns a default pair whose Key is Nothing; callers test Key for that.
    If Not entIx.Second Then Return Nothing

    Dim ent As KeyValuePair(Of DateRange, T) = _guts(entIx.First)

    ' The entry holding the start must also hold the end, so a range running into a neighbouring
    ' entry is not found.
    If Not ent.Key.Contains(forDR.Upper) Then Return Nothing

    If exact Then
      Return If(ent.Key = forDR, ent, Nothing)
    End If

    Return ent

  End Function  'FindItem


  ''' <summary>
  ''' Returns true iff a single range in this map contains the whole
  ''' given range.
  ''' </summary>
  ''' <param name="key"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function [ContainsKey](key As DateRange) As Boolean Implements System.Collections.Generic.IDictionary(Of DateRange, T).ContainsKey

    ' Any exception, such as one from a Nothing key, becomes False.
    Try

      Dim theKey As DateRange = Me.FindMapEntry(key.Lower).Key
      If theKey Is Nothing Then
        Return False
      End If

      ' True only when one entry spans the whole key. A key covered by two touching entries
      ' gives False.
      Return theKey.Contains(key.Upper)

    Catch ex As Exception
      Return False
    End Try

  End Function

  Public Function ContainsKeyExact(key As DateRange) As Boolean

    Dim tPr As Pair(Of Integer, Boolean) = Me.Search(key.Lower)
    If tPr.Second Then
      ' The entry holding key.Lower must equal key exactly, not just contain it.
      Return key = _guts(tPr.First).Key
    End If

    Return False

  End Function

  Public Function ContainsDate(d As Date) As Boolean
    Return Me.Search(d).Second
  End Function

  Public Function [TryGetValue](key As DateRange, ByRef value As T) As Boolean Implements System.Collections.Generic.IDictionary(Of DateRange, T).TryGetValue
    Try
      Dim tKVP As KeyValuePair(Of DateRange, T) = Me.FindItem(key)

      If tKVP.Key Is Nothing Then
        value = Nothing
        Return False
      End If

      value = tKVP.Value
      Return True

    Catch ex As Exception
      value = Nothing
      Return False
    End Try
  End Function

  Public Function TryGetValueExact(key As DateRange, ByRef value As T) As Boolean

    Dim tKVP As KeyValuePair(Of DateRange, T) = Me.FindItem(key, True)

    If tKVP.Key Is Nothing Then
      value = Nothing
      Return False
    End If

    value = tKVP.Value
    Return True

  End Function

  ''' <summary>
  ''' Tries specifically that the one earlier or same date in some range in this map is that range's key, and if is
  ''' puts that value in the out parm and returns true, otherwise returns false with nothing in out param.
  ''' </summary>
  ''' <param name="d"></param>
  ''' <param name="value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function [TryGetValue](d As Date, ByRef value As T) As Boolean

    Dim res As Pair(Of Integer, Boolean) = Me.Search(d)

    If Not res.Second Then
      value = Nothing
      Return False
    End If

    value = Me._guts(res.First).Value

    Return True

  End Function

  Public Sub Clear() Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).Clear
    _guts.Clear()
  End Sub

  Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).Count, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Count
    Get
      Return _guts.Count
    End Get
  End Property

  Public Function IntersectsAnyRanges(key As DateRange) As Boolean

    For Each kvp As KeyValuePair(Of DateRange, T) In _guts
      If kvp.Key.Intersects(key) Then Return True
      ' Relies on ascending order: once an entry starts at or after key.Upper, no later entry
      ' can intersect. The entry at that boundary is still tested first.
      If kvp.Key.Lower >= key.Upper Then Exit For
    Next

    Return False

  End Function

  Public Function IsAdjacentToAnyRanges(key As DateRange) As Boolean

    For Each kvp As KeyValuePair(Of DateRange, T) In _guts
      If kvp.Key.IsAdjacent(key) Then Return True
      ' Same early exit as IntersectsAnyRanges; it is sound only while entries are in ascending
      ' order.
      If kvp.Key.Lower >= key.Upper Then Exit For
    Next

    Return False

  End Function

  ''' <summary>
  ''' Returns true iff a range is removed by the given key.  False
  ''' otherwise.
  ''' </summary>
  ''' <param name="key"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function [Remove](key As DateRange) As Boolean Implements System.Collections.Generic.IDictionary(Of DateRange, T).Remove
    Dim oldGuts As List(Of KeyValuePair(Of DateRange, T)) = _guts
    ' Cuts key out of every entry it touches and keeps the pieces outside it.
    AlterDateRangeMap(key, Nothing, True)

    If _guts.Count <> oldGuts.Count Then Return True
    ' Trimmed entries get new DateRange objects; untouched ones keep theirs.
    For i As Integer = 0 To _guts.Count - 1
      If _guts(i).Key IsNot oldGuts(i).Key Then Return True
    Next
    Return False

  End Function

  Public Sub [RemoveAt](index As Integer) Implements System.Collections.Generic.IList(Of KeyValuePair(Of DateRange, T)).RemoveAt
    ' Neighbours left on either side are not merged, even under auto-reduce.
    _guts.RemoveAt(index)
  End Sub

  Public Shadows Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of DateRange, T)) Implements IEnumerable(Of KeyValuePair(Of DateRange, T)).GetEnumerator
    Return _guts.GetEnumerator()
  End Function


  ''' <summary>
  ''' A DateRangeMap's contents are sorted with the lowest first and all ranges disjoint.
  ''' When auto-reduce is on, contiguous or overlapping entries with equal data are merged.
  ''' Changing this setting runs a reduce on the current contents.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property AutoReduce() As Boolean
    Get
      Return _autoReduce
    End Get
    Set(value As Boolean)
      ' Any change runs a merge pass, including switching auto-reduce off, because Reduce forces
      ' merging on while it runs.
      If Not (value = _autoReduce) Then
        _autoReduce = value
        Me.Reduce()
      End If

    End Set
  End Property

  Public Sub Reduce()
    If Me._guts.Count < 2 Then
      'already reduced
      Return
    End If

    ' The old list is walked in its existing order and re-appended, so only neighbours in that
    ' order can merge; nothing is re-sorted.
    Dim oldOne As List(Of KeyValuePair(Of DateRange, T)) = Me._guts

    _guts = New List(Of KeyValuePair(Of DateRange, T))(oldOne.Count)

    Dim lastAuto As Boolean = _autoReduce

    _autoReduce = True		'so that the AddLastNoConflictReduce will be used.

    For Each kvp As KeyValuePair(Of DateRange, T) In oldOne
      ' safeDR True reuses the existing key objects, so merges widen the old keys themselves.
      Me.AddLastNoConflictReduce(kvp.Key, kvp.Value, True)
    Next

    _autoReduce = lastAuto

    Return

  End Sub

  ''' <summary>
  ''' Returns a set of ranges for which events do not overlap between the two maps.
  ''' 
  ''' This cannot handle an overlap of grids in either map, UNLESS the data types are all the same, and in which case the
  ''' first maps grids will always have value since the rangemap does not permit overlapping times to be present.  
  ''' </summary>
  ''' <typeparam name="T1"></typeparam>
  ''' <typeparam name="T2"></typeparam>
  ''' <param name="drm1"></param>
  ''' <param name="drm2"></param>
  ''' <returns></returns>
  ''' <exception cref="ApplicationError">If an enumerator cannot make its initial advance, will throw</exception>
  Public Shared Function [BreakIntoRanges](Of T1, T2)(drm1 As IReadOnlyDateRangeMap(Of T1), drm2 As IReadOnlyDateRangeMap(Of T2)) As SortedIndexSet(Of DateRange)

    Dim result As New SortedIndexSet(Of DateRange)(drm1.Count + drm2.Count, RangeComparer(Of Date, DateRange).INSTANCE)

    ' If one map is empty the result is copies of the other's keys; if both are empty the result
    ' is empty.
    If drm1.Count = 0 Then

      If drm2.Count = 0 Then
        Return result
      End If

      For Each r As DateRange In drm2.Keys
        result.Add(New DateRange(r))
      Next

      Return result

    End If

    If drm2.Count = 0 Then

      For Each r As DateRange In drm1.Keys
        result.Add(New DateRange(r))
      Next

      Return result

    End If

    Dim e1 As IEnumerator(Of DateRange) = drm1.Keys.GetEnumerator()
    Dim e2 As IEnumerator(Of DateRange) = drm2.Keys.GetEnumerator()

    ' Both counts are positive here, so a failed first MoveNext means the count and the
    ' enumeration disagree.
    If Not e1.MoveNext() Then
      Throw New ApplicationError("Could not make an initial advance of the map 1 enumerator when it should have been possible.")
    End If

    If Not e2.MoveNext() Then
      Throw New ApplicationError("Could not make an initial advance of the map 2 enumerator when it should have been possible.")
    End If

    Dim canAdv1 As Boolean = True
    Dim canAdv2 As Boolean = True

    Do

      Dim r1 As DateRange = e1.Current
      Dim r2 As DateRange = e2.Current
      ' Each step emits the stretch where the two current ranges overlap, from the later start
      ' to the earlier end. With drm1 = [1,10] and drm2 = [5,8],[9,12] in days, the steps give
      ' [5,8] and then [9,10].
      Dim lowOfNextRange As Date = MathExt.Max(r1.Lower, r2.Lower)
      Dim upperCmp As Integer = r2.Upper.CompareTo(r1.Upper)
      ' Whichever range ends first is due to advance; equal ends advance both.
      canAdv2 = upperCmp <= 0
      canAdv1 = upperCmp >= 0
      Dim highOfNextRange As Date = If(upperCmp < 0, r2.Upper, r1.Upper)

      result.Add(New DateRange(lowOfNextRange, highOfNextRange, True))

      ' A side moves only when it is due and only while it has more ranges.
      canAdv2 = canAdv2 AndAlso e2.MoveNext()
      canAdv1 = canAdv1 AndAlso e1.MoveNext()

    Loop While (canAdv2 Or canAdv1)

    Return result

  End Function

  ''' <summary>
  ''' Redefines "Equality" between two DateRangeMap objects of the same type -- as they have the same
  ''' contents (by position) in the order that the iterator returns them.  Note that no assurance is made
  ''' that the DateRangeMap passed as a parameter is the same class type or sub-class as the one compared (ie, this).
  ''' </summary>
  ''' <param name="obj">object to compare against this one for equality.</param>
  ''' <returns>true iff obj is contents-wise equal to this one.</returns>
  ''' <remarks></remarks>
  Public Overrides Function [Equals](obj As Object) As Boolean
    ' Anything that is not a DateRangeMap(Of T) becomes Nothing and compares unequal.
    Return Me.Equals(TryCast(obj, DateRangeMap(Of T)))
  End Function
  ''' <summary>
  ''' True iff each object has the same count and the same type of objects, and keys and objects are equal contents, and are returned
  ''' in the same order by this = other.[IEnumerable].GetEnumerator.MoveNext.
  ''' Order of equality comparison is other to this one.
  ''' </summary>
  ''' <param name="other"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Function [Equals](other As DateRangeMap(Of T)) As Boolean

    If other Is Nothing Then Return False
    Return Me = other

  End Function

  ''' <summary>
  ''' True iff each object has the same count and the same type of objects, and keys and objects are equal contents, and are returned
  ''' in the same order by this = other.[IEnumerable].GetEnumerator.MoveNext.
  ''' Order of equality comparison is other to this one.
  ''' </summary>
  ''' <param name="o1">LHS of equality check, ie o1 to o2</param>
  ''' <param name="o2">RHS of equality check, ie o1 to o2</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Operator =(o1 As DateRangeMap(Of T), o2 As DateRangeMap(Of T)) As Boolean

    ' Also covers both operands being Nothing.
    If o1 Is o2 Then Return True
    If o1 Is Nothing OrElse o2 Is Nothing Then Return False
    ' Entries are compared by position. Keys use DateRange.Equals and values use o1's comparer,
    ' so the result can depend on operand order when the maps hold different comparers.
    ' AutoReduce settings are not compared.
    If o1.Count <> o2.Count Then Return False

    Dim myEnumer As List(Of KeyValuePair(Of DateRange, T)).Enumerator = o1._guts.GetEnumerator
    myEnumer.MoveNext()
    For Each tKVP As KeyValuePair(Of DateRange, T) In o2._guts
      Dim myKVP As KeyValuePair(Of DateRange, T) = myEnumer.Current()

      If Not myKVP.Key.Equals(tKVP.Key) Then Return False
      If Not o1._eqComp.Equals(tKVP.Value, myKVP.Value) Then Return False
      myEnumer.MoveNext()
    Next

    'should also be at end here...

    Return True

  End Operator

  Public Shared Operator <>(o1 As DateRangeMap(Of T), o2 As DateRangeMap(Of T)) As Boolean

    Return Not (o1 = o2)

  End Operator

#Region "Serialization"

  ''' <summary>
  ''' Serialization method.
  ''' </summary>
  ''' <param name="info"></param>
  ''' <param name="context"></param>
  ''' <remarks></remarks>
  Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData

    ' These member names must stay in step with the serialization constructor.
    info.AddValue("_guts", _guts)
    info.AddValue("_autoReduce", _autoReduce)
    ' The comparer is serialized with the map, so a custom comparer must itself be serializable.
    info.AddValue("_eqComp", _eqComp)

  End Sub

#End Region

#End Region  'Construction

#Region " Declarations "

  Private _guts As List(Of KeyValuePair(Of DateRange, T))

  Private _autoReduce As Boolean

  Private _eqComp As IEqualityComparer(Of T)

  ''' <summary>
  ''' Searches scan linearly below this many entries and switch to binary search at or above it.
  ''' </summary>
  Private Shared BS_THRESHOLD As Integer = 8

  ''' <summary>
  ''' Substituted whenever a Nothing comparer is given.
  ''' </summary>
  Private Shared DEF_COMP As IEqualityComparer(Of T) = EqualityComparer(Of T).Default

  Private Shared CLASS_COMP As Boolean

#End Region

#Region " Map Contents "

#Region " Shared Inits "

  Shared Sub New()
    Dim myType As Type = GetType(T)
    ' Reference and interface type arguments use ClassEquals, which settles Nothing before
    ' calling the comparer. Value types go straight to the comparer.
    CLASS_COMP = myType.IsClass OrElse myType.IsInterface
  End Sub

#End Region

#Region " Current interface implementation "

#Region "IReadOnlyDictionary(Of DateRange, T) interface "

  Public ReadOnly Property ReadOnlyItem(key As DateRange) As T Implements IReadOnlyDictionary(Of DateRange, T).Item
    Get
      Return Me.Item(key)
    End Get
  End Property

  Default Public Property Item(key As DateRange) As T Implements System.Collections.Generic.IDictionary(Of DateRange, T).Item
    Get
      ' Non-exact lookup: any range lying inside a single entry returns that entry's value.
      Dim theKey As KeyValuePair(Of DateRange, T) = Me.FindItem(key)
      If theKey.Key Is Nothing Then
        Throw New ArgumentException("No entry exists for key " & key.ToString("F"))
      End If

      Return theKey.Value

    End Get
    Set(value As T)
      ' Setting overwrites. Parts of existing entries under key take the new value, and the rest
      ' of those entries is kept.
      Me.AlterDateRangeMap(key, value)
    End Set
  End Property

  Public ReadOnly Property [ReadOnlyKeys]() As IReadOnlyCollection(Of DateRange) Implements IReadOnlyDictionary(Of DateRange, T).Keys
    Get
      Return New KeyCollectionWrap(Of DateRange, T)(_guts)
    End Get
  End Property

  Public ReadOnly Property [Keys]() As System.Collections.Generic.ICollection(Of DateRange) Implements System.Collections.Generic.IDictionary(Of DateRange, T).Keys
    Get
      ' A live, read-only view over the current entry list, not a snapshot. It keeps watching
      ' that list even after an alteration or reduce replaces the map's list.
      Return New KeyCollectionWrap(Of DateRange, T)(_guts)
    End Get
  End Property

  Public ReadOnly Property [ReadOnlyValues]() As IReadOnlyCollection(Of T) Implements IReadOnlyDictionary(Of DateRange, T).Values
    Get
      Return New ValueCollectionWrap(Of DateRange, T)(_guts)
    End Get
  End Property

  Public ReadOnly Property [Values]() As System.Collections.Generic.ICollection(Of T) Implements System.Collections.Generic.IDictionary(Of DateRange, T).Values
    Get
      ' A live, read-only view like Keys, with the same tie to the list current when it was
      ' taken.
      Return New ValueCollectionWrap(Of DateRange, T)(_guts)
    End Get
  End Property

#End Region

#Region " IReadOnlyList(Of KeyValuePair(Of DateRange, T)) interface "

  ''' <summary>
  ''' Searches the map for the item's key, and so does both a comparer compare (on key)
  ''' and an eq comp compare (on value).
  ''' </summary>
  ''' <param name="item"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IndexOf(item As KeyValuePair(Of DateRange, T)) As Integer Implements System.Collections.Generic.IList(Of KeyValuePair(Of DateRange, T)).IndexOf, IReadOnlyList(Of KeyValuePair(Of DateRange, T)).IndexOf

    Dim bsRes As Pair(Of Integer, Boolean) = Me.Search(item.Key)

    If Not bsRes.Second Then Return -1

    Dim tKVP As KeyValuePair(Of DateRange, T) = Me._guts(bsRes.First)

    ' A key match whose value differs under _eqComp gives -1, not the index.
    Return If(_eqComp.Equals(item.Value, tKVP.Value), bsRes.First, -1)

  End Function

  Public Function IndexOf(item As KeyValuePair(Of DateRange, T), comparer As IEqualityComparer(Of KeyValuePair(Of DateRange, T))) As Integer

    For i As Integer = 0 To _guts.Count - 1

      If comparer.Equals(item, _guts(i)) Then Return i

    Next

    Return -1
  End Function

  Private Sub CopyTo(array As KeyValuePair(Of DateRange, T)(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).CopyTo, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).CopyTo

    CType(_guts, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).CopyTo(array, arrayIndex)

  End Sub ' IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).CopyTo

  Private Function Contains(item As KeyValuePair(Of DateRange, T)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).Contains, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains

    ' Matches key and value with KeyValuePair's own equality, not with _eqComp as IndexOf does.
    Return CType(_guts, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).Contains(item)

  End Function ' IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains

  Private Function Contains(item As KeyValuePair(Of DateRange, T), comparer As IEqualityComparer(Of KeyValuePair(Of DateRange, T))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains

    Return CType(_guts, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).Contains(item, comparer)

  End Function ' IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains

  Private Sub Insert(index As Integer, item As KeyValuePair(Of DateRange, T)) Implements System.Collections.Generic.IList(Of KeyValuePair(Of DateRange, T)).Insert
    ' Positional writes are refused because they could break the ascending, disjoint order that
    ' every search relies on.
    Throw New ApplicationException("Cannot insert directly into a location in a DateRangeMap because of the need to keep it sorted.")
  End Sub

  Private ReadOnly Property ReadOnlyItem(index As Integer) As KeyValuePair(Of DateRange, T) Implements IReadOnlyList(Of KeyValuePair(Of DateRange, T)).Item
    Get
      Return _guts(index)
    End Get
  End Property

  Default Public Property [Item](index As Integer) As KeyValuePair(Of DateRange, T) Implements System.Collections.Generic.IList(Of KeyValuePair(Of DateRange, T)).Item
    Get
      Return _guts.Item(index)
    End Get
    Set(value As KeyValuePair(Of DateRange, T))
      Throw New ApplicationException("Cannot directly set the contents at a location in a DateRangeMap because of the need to keep it sorted.")
    End Set
  End Property

  ''' <summary>
  ''' Finds the entry that contains the given date and returns that entry's value.
  ''' </summary>
  ''' <param name="d"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Default Public ReadOnly Property [Item](d As Date) As T
    Get
      Dim mapEnt As KeyValuePair(Of DateRange, T) = FindMapEntry(d)
      If mapEnt.Key Is Nothing Then
        Throw New KeyNotFoundException("The date " & d.ToString() & " is not contained in any ranges in the map.")
      End If

      Return mapEnt.Value

    End Get
  End Property

#End Region

#End Region

#Region " To ICollection(Of KVP(Of DR, T)) "

  ''' <summary>
  ''' Adds the given key and object to the map.  If a contained range already
  ''' contains the given key's range, then an exception is thrown.  Otherwise the
  ''' entry is altered into the map, reducing if autoReduce is on.
  ''' </summary>
  ''' <param name="key"></param>
  ''' <param name="value"></param>
  ''' <remarks></remarks>
  Public Overloads Sub [Add](key As DateRange, value As T) Implements System.Collections.Generic.IDictionary(Of DateRange, T).Add
    ' Only a single entry spanning the whole key counts as existing. A key that only partly
    ' overlaps entries is entered and overwrites those parts.
    If Me.ContainsKey(key) Then
      Throw New ArgumentException("An entry with key " & key.ToString("F") & " already exists in the map.")
    End If

    Me.AlterDateRangeMap(key, value)
  End Sub

  Private Overloads Sub Add(item As KeyValuePair(Of DateRange, T)) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).Add
    Me.Add(item.Key, item.Value)
  End Sub

#End Region

#End Region '"Public interface"

#Region " Private utils "

  ''' <summary>
  ''' Makes a new entry for a range that should not conflict with
  ''' any existing ranges set for the map.  If the range does conflict
  ''' with an existing range, then an exception is thrown.  Note that
  ''' adjacent ranges do not count as conflicting.
  ''' </summary>
  ''' <param name="forRange"></param>
  ''' <param name="newData"></param>
  ''' <remarks></remarks>
  Private Sub AddNoConflictReduce(forRange As DateRange, newData As T, ByVal safeDR As Boolean)

    If _guts.Count = 0 Then
      _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
      Return
    End If

    'Must find a place to add item at first date in given range.
    Dim posDiddle As Pair(Of Integer, Boolean) = Me.Search(forRange.Lower)

    ' A start date already inside an entry is a conflict and throws.
    If posDiddle.Second Then Throw New ApplicationError("Attempt to use AddNoConflictReduce with a DateRange that is already contained in the map.")

    ' The insertion point is past the end, so only the last entry can merge, which
    ' AddLastNoConflictReduceNoChecks handles.
    If posDiddle.First = _guts.Count Then
      ' Special case -- it's after the last thing, but there is something to test against to merge
      AddLastNoConflictReduceNoChecks(forRange, newData, safeDR)
      Return
    End If

    ' An index outside the list leaves that side's range and data Nothing, so the Nothing tests
    ' below keep that side out of merging.
    Dim tLowIx As Integer = posDiddle.First - 1
    Dim tHighIx As Integer = posDiddle.First

    Dim topLowerDateRange As DateRange = If(tLowIx >= 0, _guts(tLowIx).Key, Nothing)
    Dim topLowerData As T = If(tLowIx >= 0, _guts(tLowIx).Value, Nothing)
    Dim topUpperDateRange As DateRange = If(tHighIx < _guts.Count, _guts(tHighIx).Key, Nothing)
    Dim topUpperData As T = If(tHighIx < _guts.Count, _guts(tHighIx).Value, Nothing)

    ' Contiguity allows a gap of up to DateRange.MARGIN. A negative gap, that is an overlap,
    ' also passes.
    Dim higherDataMatchAndContig As Boolean = topUpperDateRange IsNot Nothing AndAlso _
    _eqComp.Equals(newData, topUpperData) AndAlso _
    (topUpperDateRange.Lower - forRange.Upper <= DateRange.MARGIN)

    Dim lowerDataMatchAndContig As Boolean = topLowerDateRange IsNot Nothing AndAlso _
    (forRange.Lower - topLowerDateRange.Upper <= DateRange.MARGIN) AndAlso _
    _eqComp.Equals(newData, topLowerData)

    ' Both sides match: the lower entry is stretched to the higher one's end and the higher one
    ' removed, leaving one entry. The lower entry's key object and value are kept, and newData
    ' is dropped.
    If lowerDataMatchAndContig AndAlso higherDataMatchAndContig Then
      _guts.RemoveAt(tHighIx)
      topLowerDateRange.Upper = topUpperDateRange.Upper
      Return
    End If

    ' Only the lower side matches: its key is widened in place and keeps the value already
    ' stored, so newData is dropped.
    If lowerDataMatchAndContig Then
      topLowerDateRange.Upper = forRange.Upper
      Return
    End If

    ' Only the higher side matches: its key's start moves down in place, and the stored value is
    ' kept.
    If higherDataMatchAndContig Then
      topUpperDateRange.Lower = forRange.Lower
      Return
    End If

    'Generate an insertion into the map since all checks for vallididty of the new insert point have been done.
    _guts.Insert(posDiddle.First, New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))

  End Sub  'AddNoConflictReduce

  ''' <summary>
  ''' Makes a new entry at the end of 'guts', merging it into the last entry
  ''' if that one is contiguous and has the same data.
  ''' 2/27/12 -- Changed this so that instead of throwing an exception if the
  ''' current end point does not precede the requested start point, it simply
  ''' adds it to the end regardless.  This effects the following:
  ''' (1) Sort order not maintained if one number slightly bigger than prev end number but overlapping.
  ''' (2) Sets of ranges no longer assured to overlap once autoReduce is turned on, but once the first
  ''' item is put in the rangeMap after autoReduce was set, all items going forward are non-overlapping.
  ''' 
  ''' </summary>
  ''' <param name="forRange"></param>
  ''' <param name="newData"></param>
  ''' <remarks></remarks>
  Private Sub AddLastNoConflictReduce(forRange As DateRange, newData As T, ByVal safeDR As Boolean)

    If _guts.Count = 0 Then
      _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
      Return
    End If
    AddLastNoConflictReduceNoChecks(forRange, newData, safeDR)
    Return

  End Sub

  Private Sub AddLastNoConflictReduceNoChecks(forRange As DateRange, newData As T, ByVal safeDR As Boolean)

    Dim lastEnt As KeyValuePair(Of DateRange, T) = _guts(_guts.Count - 1)
    Dim lastDateRange As DateRange = lastEnt.Key

    ' Merges into the last entry when the data are equal and the gap is at most MARGIN. The last
    ' key object is changed in place and keeps its own value. Nothing checks that forRange
    ' follows the last entry, so callers must add in ascending order.
    If _eqComp.Equals(newData, lastEnt.Value) AndAlso (forRange.Lower - lastDateRange.Upper <= DateRange.MARGIN) Then
      lastDateRange.Upper = forRange.Upper
      Return
    End If

    _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
    Return

  End Sub

  ''' <summary>
  ''' Makes a new entry for forRange.  Will replace any overlapping ranges or overlap-fragments
  ''' with the range given, keeping the parts of other entries that lie outside of it.
  ''' Does autoReduce if autoReduce property is true.  Assumes that sort order is ascending.
  ''' If remove is true, the range is cut out of the map instead of being entered.
  ''' </summary>
  ''' <param name="forRange"></param>
  ''' <param name="newData"></param>
  ''' <remarks></remarks>
  Private Sub AlterDateRangeMap(forRange As DateRange, newData As T, Optional ByVal [remove] As Boolean = False, Optional ByVal safeDR As Boolean = False)

    ' An empty map takes the range as its only entry; removing from an empty map does nothing.
    If _guts.Count = 0 Then
      If Not [remove] Then
        _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
      End If

      Return

    End If

    ' The range is copied unless safeDR is set, because the loop below widens forRange in place
    ' when it absorbs neighbours with equal data, and a caller's object would otherwise change
    ' with it.
    If Not safeDR Then forRange = New DateRange(forRange)

    ' The map is rebuilt into a new list and _guts is swapped only at the end, so leaving early
    ' keeps the old list as it was.
    Dim mapEnts As New List(Of KeyValuePair(Of DateRange, T))(_guts.Count + 1)

    For i As Integer = 0 To _guts.Count - 1
      Dim tKVP As KeyValuePair(Of DateRange, T) = _guts(i)
      Dim tDR As DateRange = tKVP.Key

      ' Entries lying wholly inside the new range are dropped, both when entering and when
      ' removing. An entry equal to forRange also ends here, so it is replaced rather than
      ' split.
      If forRange.Contains(tDR) Then
        Continue For
      End If

      ' Here the existing entry encloses forRange without being enclosed by it. With equal data
      ' under auto-reduce nothing changes and the method returns. Otherwise the entry is split
      ' around forRange and each piece keeps the old value. Example: an entry spanning Jan 1 to
      ' Jan 31 with forRange Jan 10 to Jan 20 leaves Jan 1 to one MARGIN before Jan 10, and one
      ' MARGIN after Jan 20 to Jan 31.
      If tDR.Contains(forRange) Then

        If Not [remove] AndAlso _autoReduce AndAlso _eqComp.Equals(newData, tKVP.Value) Then
          Return   'the existing entry already covers the range with the same data.
        End If

        ' A side piece is made only where the edges differ; a shared edge leaves nothing on that
        ' side.
        If tDR.Lower <> forRange.Lower Then
          mapEnts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(tDR.Lower, forRange.Lower - DateRange.MARGIN, True), tKVP.Value))
        End If

        If tDR.Upper <> forRange.Upper Then
          mapEnts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(forRange.Upper + DateRange.MARGIN, tDR.Upper, True), tKVP.Value))
        End If

        Continue For

      End If

      ' Overlap at forRange's lower end. With equal data under auto-reduce the entry is absorbed
      ' by moving forRange.Lower back to the entry's start. Otherwise only the part before
      ' forRange is kept, ending one MARGIN short of it.
      If tDR.OverlapsLow(forRange) Then

        If Not [remove] AndAlso _autoReduce AndAlso _eqComp.Equals(newData, tKVP.Value) Then
          forRange.Lower = tDR.Lower
          Continue For
        End If

        mapEnts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(tDR.Lower, forRange.Lower - DateRange.MARGIN, True), tKVP.Value))

        Continue For

      End If

      ' Mirror of the case above at forRange's upper end: either absorb by moving forRange.Upper
      ' out, or keep the part after forRange starting one MARGIN past it.
      If tDR.OverlapsHigh(forRange) Then

        If Not [remove] AndAlso _autoReduce AndAlso _eqComp.Equals(newData, tKVP.Value) Then
          forRange.Upper = tDR.Upper
          Continue For
        End If

        mapEnts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(forRange.Upper + DateRange.MARGIN, tDR.Upper, True), tKVP.Value))

        Continue For

      End If

      'now we have disjunctive ranges, either overlapping ranges that match data (reduce) 
      'or non-overlapping ranges with matched data but close together.

      If Not [remove] AndAlso _autoReduce AndAlso _eqComp.Equals(newData, tKVP.Value) AndAlso tDR.IsAdjacent(forRange) Then
        ' A disjoint but adjacent entry with equal data is folded into forRange. Min and Max let
        ' the neighbour lie on either side.
        forRange.SetLowerAndUpper(MathExt.Min(tDR.Lower, forRange.Lower), MathExt.Max(tDR.Upper, forRange.Upper), False)
        Continue For
      End If

      ' Untouched entries keep their own DateRange objects; they are not copied.
      mapEnts.Add(New KeyValuePair(Of DateRange, T)(tDR, tKVP.Value))

    Next  'i thru guts

    ' Now must add the KVP broken by this reduce
    If [remove] Then
      ' In remove mode newData is never stored; the list without the covered parts becomes the
      ' map.
      _guts = mapEnts
      Return
    End If

    ' The position comes from a binary search over the rebuilt list, whatever its size.
    ' DateRangeKVPComparer looks only at keys, so the probe's value slot plays no part.
    Dim pr As Integer = Common.Collections.UtilFuncs.BinarySearch(mapEnts, _
    New KeyValuePair(Of DateRange, T)(forRange, Nothing), _
    DateRangeKVPComparer.INSTANCE, 0, Integer.MaxValue).First
    ' The entry carries newData, so after a merge with equal data the stored value is the new
    ' object, not the one it absorbed.
    mapEnts.Insert(pr, New KeyValuePair(Of DateRange, T)(forRange, newData))
    ' Keys and Values views hold the list they were made over, so after this swap a view taken
    ' earlier no longer follows the map.
    _guts = mapEnts
    Return

  End Sub

  ''' <summary>
  ''' CLASS_COMP from the shared constructor picks the null-aware path for reference types.
  ''' </summary>
  Private Shared Function DoEqComp(v1 As T, v2 As T, comparer As IEqualityComparer(Of T)) As Boolean

    If Not CLASS_COMP Then
      Return StructureEquals(v1, v2, comparer)
    End If
    Return ClassEquals(v1, v2, comparer)

  End Function

  Private Shared Function ClassEquals(x As T, y As T, eqComp As IEqualityComparer(Of T)) As Boolean

    Dim nX As Object = x
    Dim nY As Object = y

    If nX Is nY Then Return True 'Includes Nothing=Nothing
    If nX Is Nothing Then Return nY Is Nothing
    If nY Is Nothing Then Return False
    Return eqComp.Equals(x, y)

  End Function

  Private Shared Function StructureEquals(x As T, y As T, eqComp As IEqualityComparer(Of T)) As Boolean
    Return eqComp.Equals(x, y)
  End Function

#End Region  'Private Utils

#Region " Same as DictionaryUnsorted: "

#Region " Implementing IEnumerable, IEnumerable of T -- GetEnumerator() "

  Private Function GetEnumerator_Old() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

#End Region

#Region " Implementing ICollection(Of KeyValuePair(Of ,)) overloads "

  Private ReadOnly Property [IsReadOnly]() As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).IsReadOnly
    Get
      Return CType(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T))).IsReadOnly
    End Get
  End Property

  Private Function [Remove](item As KeyValuePair(Of DateRange, T)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of DateRange, T)).Remove
    Return Me.Remove(item.Key)
  End Function

#End Region

#End Region

#Region " Private Utils "

#Region " Comparer "

  ''' <summary>
  ''' Orders and equates entries by key alone; values never take part.
  ''' </summary>
  Private Class DateRangeKVPComparer
    Implements IComparer(Of KeyValuePair(Of DateRange, T))
    Implements IEqualityComparer(Of KeyValuePair(Of DateRange, T))

    Public Shared INSTANCE As DateRangeKVPComparer = New DateRangeKVPComparer

    Public Function Compare(x As KeyValuePair(Of DateRange, T), y As KeyValuePair(Of DateRange, T)) As Integer Implements IComparer(Of KeyValuePair(Of DateRange, T)).Compare

      Return RangeComparer(Of Date, DateRange).INSTANCE.Compare(x.Key, y.Key)

    End Function

    Public Overloads Function Equals(x As KeyValuePair(Of DateRange, T), y As KeyValuePair(Of DateRange, T)) As Boolean Implements IEqualityComparer(Of KeyValuePair(Of DateRange, T)).Equals
      Return x.Key.Equals(y.Key)
    End Function

    Public Overloads Function GetHashCode(obj As KeyValuePair(Of DateRange, T)) As Integer Implements IEqualityComparer(Of KeyValuePair(Of DateRange, T)).GetHashCode
      Return obj.Key.GetHashCode
    End Function

  End Class

#End Region

#Region " Relating Data keys to Equality Comparer "

  Private Function ResetEqualityComparer(toEqComp As IEqualityComparer(Of T)) As IEqualityComparer(Of T)
    ' Nothing selects EqualityComparer(Of T).Default.
    _eqComp = If((toEqComp Is Nothing), DEF_COMP, toEqComp)
    Return _eqComp
  End Function

#End Region

#Region " Searching "

  Private Function Search(toFind As DateRange) As Pair(Of Integer, Boolean)

    If _guts.Count >= BS_THRESHOLD Then

      Return BinarySearch(toFind)

    Else

      Return LinearSearch(toFind)

    End If

  End Function

  Private Function Search(toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)

    If _guts.Count >= BS_THRESHOLD Then

      Return BinarySearch(toFind)

    Else

      Return LinearSearch(toFind)

    End If

  End Function

  ''' <summary>
  ''' Only checks the Range.Lower field.
  ''' </summary>
  ''' <param name="toFind"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function Search(toFind As [Date]) As Pair(Of Integer, Boolean)

    ' The result is (index of the entry holding the date, True), or (index where an entry
    ' starting at the date would go, False). Both strategies give that answer only on a sorted,
    ' disjoint list.
    If _guts.Count >= BS_THRESHOLD Then

      Return BinarySearch(toFind)

    Else

      Return LinearSearch(toFind)

    End If

  End Function

  ''' <summary>
  ''' Does a linear search, traversing the items in increasing order, returning (0, false) 
  ''' if no items, (item count, false) if beyond highest items, or 
  ''' (currentIx, true) if all lower items do not contain.
  ''' 
  ''' The comparator is the embedded comparer, which must be set in a way that returns
  ''' zero when comparing any Key (DateRange) that overlaps yet is not contained by or
  ''' equal to the input range.
  ''' </summary>
  ''' <param name="toFind"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function LinearSearch(toFind As DateRange) As Pair(Of Integer, Boolean)
    Return LinearSearch(New KeyValuePair(Of DateRange, T)(toFind, Nothing))
  End Function
  Private Function LinearSearch(toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)

    For i As Integer = 0 To _guts.Count - 1
      Dim inArr As KeyValuePair(Of DateRange, T) = _guts(i)
      Dim cmpRes As Integer = DateRangeKVPComparer.INSTANCE.Compare(toFind, inArr)

      ' The first entry the probe does not sort after. Contained is reported only when the
      ' comparer returns zero.
      If cmpRes < 1 Then
        Return New Pair(Of Integer, Boolean)(i, cmpRes = 0)
      End If
    Next

    Return New Pair(Of Integer, Boolean)(_guts.Count, False)

  End Function

  Private Function LinearSearch(toFind As [Date]) As Pair(Of Integer, Boolean)

    Dim cnt As Integer = _guts.Count

    For i As Integer = 0 To cnt - 1
      Dim inArr As DateRange = _guts(i).Key
      ' Example with entries [1,5] and [8,10]: date 6 passes the first entry and stops before
      ' the second as (1, False); date 9 lies in the second as (1, True); date 11 runs off the
      ' end as (2, False).
      Dim cmpRes As Integer = toFind.CompareTo(inArr.Lower)

      ' The date is at or before this entry's start; it counts as contained only on an exact
      ' match.
      If cmpRes < 1 Then
        Return New Pair(Of Integer, Boolean)(i, cmpRes = 0)
      End If
      If toFind <= inArr.Upper Then
        Return New Pair(Of Integer, Boolean)(i, True)
      End If

    Next

    Return New Pair(Of Integer, Boolean)(cnt, False)

  End Function

  ''' <summary>
  ''' Does a binary search, returning (0, false) if no items, (item count, false) if
  ''' beyond highest items, or (inum, true) if contained within the /ith
  ''' item from the inclusive range(0, inum-1)
  ''' </summary>
  ''' <param name="toFind"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function BinarySearch(toFind As DateRange) As Pair(Of Integer, Boolean)
    Return BinarySearch(New KeyValuePair(Of DateRange, T)(toFind, Nothing))
  End Function
  Private Function BinarySearch(toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)

    Return Common.Collections.UtilFuncs.BinarySearch(_guts, toFind, DateRangeKVPComparer.INSTANCE, 0, Integer.MaxValue)

  End Function

  Private Function BinarySearch(toFind As [Date]) As Pair(Of Integer, Boolean)

    If _guts.Count = 0 Then
      Return Common.Util.UtilFuncs.MakePair(0, False)
    End If

    'Have at least one item.  if the first item's range has a lower bound greater 
    'than or equal to atDate, then that is the place.
    Dim lowerItemIx As Integer = 0
    Dim lowerCmp As Integer = _guts(lowerItemIx).Key.Lower.CompareTo(toFind)
    ' The date is at or before the first entry's start, so the answer is index 0, contained only
    ' on an exact match.
    If lowerCmp >= 0 Then
      Return Common.Util.UtilFuncs.MakePair(lowerItemIx, lowerCmp = 0)
    End If

    'Now lower range ISN'T greater or equal to the atDate.
    Dim upperItemIx As Integer = _guts.Count - 1
    Dim upperRange As DateRange = _guts(upperItemIx).Key
    Dim upperCmp As Integer = upperRange.Upper.CompareTo(toFind)
    If upperCmp < 0 Then  'then atDate is 
      'greater than the upper bound of the highest range
      Return Common.Util.UtilFuncs.MakePair(upperItemIx + 1, False)
    End If
    'Then atDate is not above the highest item range's upper bound.
    If (upperCmp = 0) OrElse (upperRange.Lower.CompareTo(toFind) <= 0) Then
      Return Common.Util.UtilFuncs.MakePair(upperItemIx, True)
    End If
    upperRange = Nothing

    'Now we search top down, shrinking the ranges while knowing that the
    'target Range falls between the two of them (the ranges still checked).
    While (lowerItemIx < upperItemIx)

      ' Loop invariant: every entry below lowerItemIx ends before the date, and the entry at
      ' upperItemIx starts after it. When the two meet, lowerItemIx is the insertion point.
      Dim pivotIx As Integer = lowerItemIx + ((upperItemIx - lowerItemIx) >> 1)

      Dim pivotRange As DateRange = _guts(pivotIx).Key
      Dim pivLowerCmp As Integer = pivotRange.Lower.CompareTo(toFind)

      If 0 = pivLowerCmp Then
        Return Common.Util.UtilFuncs.MakePair(pivotIx, True)
      End If

      If 1 = pivLowerCmp Then 'let the pivot's lower >= target slice
        upperItemIx = pivotIx
        Continue While
      End If

      'now the pivot's lower bound < the target atDate.
      If pivotRange.Upper.CompareTo(toFind) < 0 Then
        'then let the item after the pivot be the lower slice.
        lowerItemIx = pivotIx + 1
        Continue While
      End If

      pivotRange = Nothing
      'now the atDate lies within the given range Item.
      Return Common.Util.UtilFuncs.MakePair(pivotIx, True)

    End While

    ' No entry holds the date, and this is where one starting at it would go.
    Return Common.Util.UtilFuncs.MakePair(lowerItemIx, False)

  End Function

#End Region

#End Region '"Private Utlis"

#Region " Private static members "

  ''' <summary>
  ''' Read-only view of the keys of a wrapped pair collection. Enumeration passes straight through
  ''' to the pair enumerator.
  ''' </summary>
  Private Class KeyCollectionWrap(Of KeyT, ValT)
    Implements ICollection(Of KeyT)

    Private Class Enumerator
      Implements IEnumerator(Of KeyT)
      Private _disposedValue As Boolean = False        ' To detect redundant calls

      Private _guts As IEnumerator(Of KeyValuePair(Of KeyT, ValT))

      Public Sub New(wrapped As IEnumerator(Of KeyValuePair(Of KeyT, ValT)))
        _guts = wrapped
      End Sub

      Public ReadOnly Property Current() As KeyT Implements IEnumerator(Of KeyT).Current
        Get
          Return _guts.Current.Key
        End Get
      End Property

      Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
          Return Me.Current
        End Get
      End Property

      Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Return _guts.MoveNext
      End Function

      Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _guts.Reset()
      End Sub

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
        End If
        Me._disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
      End Sub
    End Class

    Public Sub New(wrapped As ICollection(Of KeyValuePair(Of KeyT, ValT)))
      _guts = wrapped
    End Sub

    Public Function Contains(item As KeyT) As Boolean Implements System.Collections.Generic.ICollection(Of KeyT).Contains, IReadOnlyCollection(Of KeyT).Contains
      Return Contains(item, EqualityComparer(Of KeyT).Default)
    End Function

    Public Function Contains(item As KeyT, comparer As IEqualityComparer(Of KeyT)) As Boolean Implements IReadOnlyCollection(Of KeyT).Contains

      ' Nothing falls back to the default comparer for the key type.
      If comparer Is Nothing Then
        comparer = EqualityComparer(Of KeyT).Default
      End If

      For Each tKVP As KeyValuePair(Of KeyT, ValT) In _guts

        If comparer.Equals(tKVP.Key, item) Then Return True

      Next

      Return False

    End Function

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of KeyT).Count, IReadOnlyCollection(Of KeyT).Count
      Get
        Return _guts.Count
      End Get
    End Property

    Public Sub CopyTo(array As KeyT(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyT).CopyTo, IReadOnlyCollection(Of KeyT).CopyTo

      For Each kvp As KeyValuePair(Of KeyT, ValT) In _guts
        array(arrayIndex) = kvp.Key
        arrayIndex += 1
      Next

    End Sub

    Public Sub Add(item As KeyT) Implements System.Collections.Generic.ICollection(Of KeyT).Add
      Throw New NotSupportedException("Cannot add items to the collection returned from the ""Keys"" property of a dictionary.")
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of KeyT).Clear
      Throw New NotSupportedException("Cannot clear the items of the collection returned from the ""Keys"" property of a dictionary.")
    End Sub

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of KeyT).IsReadOnly
      Get
        Return True
      End Get
    End Property

    Public Function Remove(item As KeyT) As Boolean Implements System.Collections.Generic.ICollection(Of KeyT).Remove
      Throw New NotSupportedException("Cannot remove items from the collection returned from the ""Keys"" property of a dictionary.")
    End Function

    Public Function GetEnumerator() As IEnumerator(Of KeyT) Implements IEnumerable(Of KeyT).GetEnumerator
      Return New Enumerator(CType(_guts, IEnumerable(Of KeyValuePair(Of KeyT, ValT))).GetEnumerator)
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return Me.GetEnumerator
    End Function

    Private _guts As ICollection(Of KeyValuePair(Of KeyT, ValT))

  End Class

  ''' <summary>
  ''' Read-only view of the values of a wrapped pair collection. Enumeration passes straight
  ''' through to the pair enumerator.
  ''' </summary>
  Private Class ValueCollectionWrap(Of KeyT, ValT)
    Implements ICollection(Of ValT)

    Private Class Enumerator
      Implements IEnumerator(Of ValT)
      Private _disposedValue As Boolean = False        ' To detect redundant calls

      Private _guts As IEnumerator(Of KeyValuePair(Of KeyT, ValT))

      Public Sub New(wrapped As IEnumerator(Of KeyValuePair(Of KeyT, ValT)))
        _guts = wrapped
      End Sub

      Public ReadOnly Property Current() As ValT Implements IEnumerator(Of ValT).Current
        Get
          Return _guts.Current.Value
        End Get
      End Property

      Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
          Return Me.Current
        End Get
      End Property

      Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Return _guts.MoveNext
      End Function

      Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _guts.Reset()
      End Sub

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
        End If
        Me._disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
      End Sub
    End Class

    Public Sub New(wrapped As ICollection(Of KeyValuePair(Of KeyT, ValT)))
      _guts = wrapped
    End Sub

    Public Function Contains(item As ValT) As Boolean Implements System.Collections.Generic.ICollection(Of ValT).Contains, IReadOnlyCollection(Of ValT).Contains
      Return Contains(item, EqualityComparer(Of ValT).Default)
    End Function

    Public Function Contains(item As ValT, comparer As IEqualityComparer(Of ValT)) As Boolean Implements IReadOnlyCollection(Of ValT).Contains

      If comparer Is Nothing Then
        comparer = EqualityComparer(Of ValT).Default
      End If

      For Each tKVP As KeyValuePair(Of KeyT, ValT) In _guts

        If comparer.Equals(tKVP.Value, item) Then Return True

      Next

      Return False

    End Function

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of ValT).Count, IReadOnlyCollection(Of ValT).Count
      Get
        Return _guts.Count
      End Get
    End Property

    Public Sub CopyTo(array As ValT(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of ValT).CopyTo, IReadOnlyCollection(Of ValT).CopyTo

      For Each kvp As KeyValuePair(Of KeyT, ValT) In _guts
        array(arrayIndex) = kvp.Value
        arrayIndex += 1
      Next

    End Sub

    Public Sub Add(item As ValT) Implements System.Collections.Generic.ICollection(Of ValT).Add
      Throw New NotSupportedException("Cannot add items to the collection returned from the ""Keys"" property of a dictionary.")
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of ValT).Clear
      Throw New NotSupportedException("Cannot clear the items of the collection returned from the ""Keys"" property of a dictionary.")
    End Sub

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of ValT).IsReadOnly
      Get
        Return True
      End Get
    End Property

    Public Function Remove(item As ValT) As Boolean Implements System.Collections.Generic.ICollection(Of ValT).Remove
      Throw New NotSupportedException("Cannot remove items from the collection returned from the ""Keys"" property of a dictionary.")
    End Function

    Public Function GetEnumerator() As IEnumerator(Of ValT) Implements IEnumerable(Of ValT).GetEnumerator
      Return New Enumerator(CType(_guts, IEnumerable(Of KeyValuePair(Of KeyT, ValT))).GetEnumerator)
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return Me.GetEnumerator
    End Function

    Private _guts As ICollection(Of KeyValuePair(Of KeyT, ValT))

  End Class

#End Region

End Class
