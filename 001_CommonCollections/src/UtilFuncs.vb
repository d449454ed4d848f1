' Shared helpers for collections: emptiness tests, fetching a first element, converting or copying
' items between collections, binary and linear search, a stable insertion sort, random shuffling,
' read-only upcasts, equality checks, reordering one list to follow a sequence, and factories for
' multi-collection views. The creating Transform and CopyTo overloads build a new collection and
' fill it through the in-place forms. MatchOrder relies on LinearSearch to find each out-of-place
' item. Binary search results come back as a Pair of index and found flag built with MakePair.
Imports System.Collections
Imports System.Collections.Generic
Imports Common.Util

Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' Only shared members exist, so the private constructor keeps the class from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()

    End Sub

#Region "Empty testing"

    Public Shared Function IsNullOrEmpty(Of T)(ByVal cont As IEnumerable(Of T)) As Boolean

        ' OrElse short-circuits, so Count is never asked of Nothing.
        Return cont Is Nothing OrElse cont.Count = 0

    End Function

    Public Shared Function IsNullOrEmpty(ByVal cont As Array) As Boolean

        Return cont Is Nothing OrElse cont.Length = 0

    End Function

#End Region

#Region "Find First"
    ''' <summary>
    ''' Returns the first element enumerated, or Nothing when empty; for a value type T, Nothing
    ''' becomes its default, so an empty source can't be told apart from one whose first element is
    ''' that default.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As IEnumerable(Of T)) As T

        Using contEn = from.GetEnumerator()

            If contEn.MoveNext() Then
                Return contEn.Current
            Else
                Return Nothing
            End If

        End Using

    End Function

    ''' <summary>
    ''' Which element counts as first is decided by the set's own enumeration order.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As HashSet(Of T)) As T

        Using fromEn = from.GetEnumerator()

            If fromEn.MoveNext() Then
                Return fromEn.Current
            Else
                Return Nothing
            End If

        End Using

    End Function

    ''' <summary>
    ''' An empty dictionary yields a default pair, whose key and value are both their types'
    ''' defaults.
    ''' </summary>
    Public Shared Function First(Of KeyT, T)(ByVal from As Dictionary(Of KeyT, T)) As KeyValuePair(Of KeyT, T)

        Using fromEn As IEnumerator(Of KeyValuePair(Of KeyT, T)) = from.GetEnumerator()

            If fromEn.MoveNext() Then
                Return fromEn.Current
            Else
                Return Nothing
            End If

        End Using

    End Function

    ''' <summary>
    ''' Non-generic form that returns the first element as Object, or Nothing when empty.
    ''' </summary>
    Public Shared Function First(ByVal from As IEnumerable) As Object

        Dim fromEn = from.GetEnumerator()

        If fromEn.MoveNext() Then
            Return fromEn.Current
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Count is checked before enumerating, so the single MoveNext that follows is known to land on
    ''' an element and its result can be ignored.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As ICollection(Of T)) As T

        If from.Count = 0 Then
            Return Nothing
        End If

        Using fromEn = from.GetEnumerator()

            fromEn.MoveNext()

            Return fromEn.Current

        End Using

    End Function

    ''' <summary>
    ''' Same Count-first approach for the non-generic collection.
    ''' </summary>
    Public Shared Function First(ByVal from As ICollection) As Object

        If from.Count = 0 Then
            Return Nothing
        End If

        Dim fromEn = from.GetEnumerator()

        fromEn.MoveNext()

        Return fromEn.Current

    End Function

    ''' <summary>
    ''' Reads index 0 directly instead of creating an enumerator.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As IList(Of T)) As T

        If from.Count = 0 Then
            Return Nothing
        Else
            Return from(0)
        End If

    End Function

    Public Shared Function First(ByVal from As IList) As Object

        If from.Count = 0 Then
            Return Nothing
        Else
            Return from(0)
        End If

    End Function

    ''' <summary>
    ''' The Count check comes first so First is only read on a non-empty list.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As LinkedList(Of T)) As T

        If from.Count = 0 Then
            Return Nothing
        Else
            Return from.First.Value
        End If

    End Function

    ''' <summary>
    ''' The Count check keeps Peek from being called on an empty stack.
    ''' </summary>
    Public Shared Function First(Of T)(ByVal from As Stack(Of T)) As T

        If from.Count = 0 Then
            Return Nothing
        Else
            Return from.Peek()
        End If

    End Function

#End Region

#Region "Transform Functions"

    ''' <summary>
    ''' Converts each source element in enumeration order and adds the result to tc, then returns tc
    ''' itself so the filled target can be used inline; items already in tc stay.
    ''' </summary>
    Public Shared Function Transform(Of FromT, ToT, IntoContT As System.Collections.Generic.ICollection(Of ToT))(ByVal fc As IEnumerable(Of FromT), ByVal tc As IntoContT, ByVal c As Converter(Of FromT, ToT)) As IntoContT

        For Each iter In fc
            tc.Add(c(iter))
        Next

        Return tc

    End Function

    ''' <summary>
    ''' Same as the Converter form but takes a Func, so either delegate type can be passed without
    ''' wrapping.
    ''' </summary>
    Public Shared Function Transform(Of FromT, ToT, IntoContT As System.Collections.Generic.ICollection(Of ToT))(ByVal fc As IEnumerable(Of FromT), ByVal tc As IntoContT, ByVal c As Func(Of FromT, ToT)) As IntoContT

        For Each iter In fc
            tc.Add(c(iter))
        Next

        Return tc

    End Function

    ''' <summary>
    ''' Creates an empty ColT through its parameterless constructor and fills it through the
    ''' in-place overload; converting 1, 2, 3 with x * 2 into a List gives a new list 2, 4, 6.
    ''' </summary>
    Public Shared Function Transform(Of FromT, ToT, ColT As {New, System.Collections.Generic.ICollection(Of ToT)})(ByVal fc As IEnumerable(Of FromT), ByVal c As Converter(Of FromT, ToT)) As ColT

        Dim toVals As New ColT()

        Transform(fc, toVals, c)

        Return toVals

    End Function

    Public Shared Function Transform(Of FromT, ToT, ColT As {New, System.Collections.Generic.ICollection(Of ToT)})(ByVal fc As IEnumerable(Of FromT), ByVal c As Func(Of FromT, ToT)) As ColT

        Dim toVals As New ColT()

        Transform(fc, toVals, c)

        Return toVals

    End Function

    ''' <summary>
    ''' Keys are copied unchanged and only values are converted; insertion goes through td.Add, so a
    ''' key already in td is handled by td's Add, which for a BCL Dictionary throws.
    ''' </summary>
    Public Shared Function Transform(Of KeyT, FromT, ToT, IntoDictT As System.Collections.Generic.IDictionary(Of KeyT, ToT))(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal td As IntoDictT, ByVal c As Converter(Of FromT, ToT)) As IntoDictT

        For Each kvp In fd
            td.Add(kvp.Key, c(kvp.Value))
        Next

        Return td

    End Function

    Public Shared Function Transform(Of KeyT, FromT, ToT, IntoDictT As System.Collections.Generic.IDictionary(Of KeyT, ToT))(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal td As IntoDictT, ByVal c As Func(Of FromT, ToT)) As IntoDictT

        For Each kvp In fd
            td.Add(kvp.Key, c(kvp.Value))
        Next

        Return td

    End Function

    ''' <summary>
    ''' Builds a new DicT and fills it through the in-place overload.
    ''' </summary>
    Public Shared Function Transform(Of KeyT, FromT, ToT, DicT As {New, System.Collections.Generic.IDictionary(Of KeyT, ToT)})(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal c As Converter(Of FromT, ToT)) As DicT

        Dim toVals As New DicT()

        Transform(fd, toVals, c)

        Return toVals

    End Function

    Public Shared Function Transform(Of KeyT, FromT, ToT, DicT As {New, System.Collections.Generic.IDictionary(Of KeyT, ToT)})(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal c As Func(Of FromT, ToT)) As DicT

        Dim toVals As New DicT()

        Transform(fd, toVals, c)

        Return toVals

    End Function

#End Region

#Region "CopyTo Functions"

    ''' <summary>
    ''' Same-type copy that forwards to the two-type overload with ToT and FromT both set to T.
    ''' </summary>
    Public Shared Function CopyTo(Of T, IntoColT As System.Collections.Generic.ICollection(Of T))(ByVal fc As IEnumerable(Of T), ByVal tc As IntoColT) As IntoColT

        Return CopyTo(Of T, T, IntoColT)(fc, tc)

    End Function

    ''' <summary>
    ''' FromT As ToT lets items of a derived type go into a base-typed collection with no conversion
    ''' delegate; tc is appended to and returned.
    ''' </summary>
    Public Shared Function CopyTo(Of ToT, FromT As ToT, IntoColT As System.Collections.Generic.ICollection(Of ToT))(ByVal fc As IEnumerable(Of FromT), ByVal tc As IntoColT) As IntoColT

        For Each item In fc
            tc.Add(item)
        Next

        Return tc

    End Function

    ''' <summary>
    ''' Fills a freshly constructed ColT.
    ''' </summary>
    Public Shared Function CopyTo(Of T, ColT As {New, System.Collections.Generic.ICollection(Of T)})(ByVal fc As IEnumerable(Of T)) As ColT

        Return CopyTo(Of T, ColT)(fc, New ColT())

    End Function

    Public Shared Function CopyTo(Of ToT, FromT As ToT, ColT As {New, System.Collections.Generic.ICollection(Of ToT)})(ByVal fc As IEnumerable(Of FromT)) As ColT

        Return CopyTo(Of ToT, FromT, ColT)(fc, New ColT())

    End Function

#End Region

#Region "Search Function"

    ''' <summary>
    ''' Uses the default ordering of T; the comparer overload describes lo, hi and the result.
    ''' </summary>
    Public Shared Function BinarySearch(Of T)(ByVal toSearch As IReadOnlyList(Of T), ByVal toFind As T, Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Pair(Of Integer, Boolean)

        Return BinarySearch(toSearch, toFind, Comparer(Of T).Default, lo, hi)

    End Function

    ''' <summary>
    ''' Searches the range lo..hi of a list sorted ascending by comparer. The pair holds an index
    ''' and whether toFind was found: a match gives its index, a miss gives the position where
    ''' toFind would be inserted to keep order. Leaving hi at Int32.MaxValue means the last index.
    ''' With 1, 3, 5, 7 and toFind 4: 7 is greater and 1 is less, then mid 1 (3 &lt; 4, lo becomes
    ''' 2) and mid 2 (5 &gt; 4, hi becomes 2) give 2 and False. Finding 9 returns 4 and False
    ''' straight from the high check.
    ''' </summary>
    Public Shared Function BinarySearch(Of T)(ByVal toSearch As IReadOnlyList(Of T), ByVal toFind As T, ByVal comparer As IComparer(Of T), Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Pair(Of Integer, Boolean)

        ' An empty list returns index 0 and not found before any element is read.
        If toSearch.Count = 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(0, False)
        End If

        If comparer Is Nothing Then
            comparer = System.Collections.Generic.Comparer(Of T).Default
        End If

        If hi = Int32.MaxValue Then
            hi = toSearch.Count - 1
        End If

        ' Checking the high end first settles a toFind past the range, or equal to its last
        ' element, without entering the loop.
        Dim highComp As Integer = comparer.Compare(toSearch(hi), toFind)

        If highComp < 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(hi + 1, False)
        ElseIf highComp = 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(hi, True)
        End If

        ' If the low element is already at or past toFind, lo is both the answer and the insertion
        ' point.
        Dim lowComp As Integer = comparer.Compare(toSearch(lo), toFind)

        If lowComp >= 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(lo, lowComp = 0)
        End If

        Dim mid As Integer

        ' Each pass keeps every element before lo below toFind and the element at hi above it, so
        ' when lo meets hi, lo is the first position not below toFind.
        While lo < hi

            ' Taking half the difference keeps mid in range without forming lo + hi, which could
            ' overflow for large indices.
            mid = lo + (hi - lo) \ 2

            Dim midComp As Integer = comparer.Compare(toSearch(mid), toFind)

            If midComp < 0 Then
                lo = mid + 1
            Else
                If midComp = 0 Then
                    Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(mid, True)
                End If

                hi = mid
            End If

        End While

        ' Here lo equals hi, and the final comparison reports whether that position holds toFind.
        Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(lo, comparer.Compare(toSearch(lo), toFind) = 0)

    End Function

    ''' <summary>
    ''' Default-comparer form for a BCL IList.
    ''' </summary>
    Public Shared Function BinarySearch(Of T)(ByVal toSearch As System.Collections.Generic.IList(Of T), ByVal toFind As T, Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Pair(Of Integer, Boolean)

        Return BinarySearch(toSearch, toFind, Comparer(Of T).Default, lo, hi)

    End Function

    ''' <summary>
    ''' Same contract as the read-only list search, but the low end is checked before the high end,
    ''' and the midpoint uses a shift: (hi - lo) &gt;&gt; 1 equals (hi - lo) \ 2 for a non-negative
    ''' difference.
    ''' </summary>
    Public Shared Function BinarySearch(Of T)(ByVal toSearch As System.Collections.Generic.IList(Of T), ByVal toFind As T, ByVal comparer As IComparer(Of T), Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Pair(Of Integer, Boolean)

        If toSearch.Count = 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(0, False)
        End If

        If comparer Is Nothing Then
            comparer = System.Collections.Generic.Comparer(Of T).Default
        End If

        Dim lowComp As Integer = comparer.Compare(toSearch(lo), toFind)

        If lowComp >= 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(lo, lowComp = 0)
        End If

        If hi = Int32.MaxValue Then
            hi = toSearch.Count - 1
        End If

        Dim highComp As Integer = comparer.Compare(toSearch(hi), toFind)

        If highComp < 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(hi + 1, False)
        ElseIf highComp = 0 Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(hi, True)
        End If

        Dim mid As Integer

        While lo < hi

            mid = lo + ((hi - lo) >> 1)

            Dim midComp As Integer = comparer.Compare(toSearch(mid), toFind)

            ' An exact middle hit returns at once; otherwise the half that can't hold toFind is
            ' dropped.
            If midComp = 0 Then
                Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(mid, True)
            ElseIf midComp < 0 Then
                lo = mid + 1
            Else
                hi = mid
            End If

        End While

        Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(lo, comparer.Compare(toSearch(lo), toFind) = 0)

    End Function

    ''' <summary>
    ''' Assumes comparer is not null.
    ''' </summary>
    Public Shared Function LinearSearch(Of T)(ByVal toSearch As IEnumerable(Of T), ByVal toFind As T, ByVal comparer As IEqualityComparer(Of T), Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Integer

        ' Returns the position, counted from the start of the sequence, of the first element in
        ' lo..hi equal to toFind, or -1. Elements before lo are only counted, and passing hi
        ' returns -1 at once, so the tail is never enumerated. With lo 2 and hi 3, positions 0 and
        ' 1 are skipped, 2 and 3 are compared, and reaching 4 returns -1.
        Dim idx As Integer = 0
        For Each iter In toSearch

            If idx < lo Then
                idx += 1
            ElseIf idx > hi Then
                Return -1
            ElseIf comparer.Equals(toFind, iter) Then
                Return idx
            Else
                idx += 1
            End If

        Next

        Return -1

    End Function

    ''' <summary>
    ''' Assumes comparer is not null.
    ''' </summary>
    Public Shared Function LinearSearch(Of T)(ByVal toSearch As IReadOnlyList(Of T), ByVal toFind As T, ByVal comparer As IEqualityComparer(Of T), Optional ByVal lo As Integer = 0, Optional ByVal hi As Integer = Int32.MaxValue) As Integer

        ' hi is clamped to the last index, so the default Int32.MaxValue covers the rest of the
        ' list; an empty list, or lo past the end, runs no iterations and returns -1.
        For idx = lo To Math.Min(hi, toSearch.Count - 1)
            If comparer.Equals(toFind, toSearch(idx)) Then
                Return idx
            End If
        Next

        Return -1

    End Function

#End Region

#Region "Sort Functions"

    ''' <summary>
    ''' Sorts by the default ordering of T.
    ''' </summary>
    Public Shared Sub InsertionSort(Of T)(ByVal list As System.Collections.Generic.IList(Of T))

        InsertionSort(list, Comparer(Of T).Default)

    End Sub

    ''' <summary>
    ''' Sorts in place, ascending by comparer, by growing a sorted prefix one element at a time.
    ''' Shifting stops at the first element not greater than key, so equal elements keep their
    ''' relative order. Lists with fewer than two elements run no passes. Example 3, 1, 2: key 1
    ''' shifts 3 right and lands at 0, giving 1, 3, 2; key 2 shifts 3 and stops after 1, giving 1,
    ''' 2, 3.
    ''' </summary>
    Public Shared Sub InsertionSort(Of T)(ByVal list As System.Collections.Generic.IList(Of T), ByVal comparer As IComparer(Of T))

        If comparer Is Nothing Then
            Throw New ArgumentNullException("Null comparer received by insertion sort method.")
        End If

        For j = 1 To list.Count - 1
            Dim key As T = list(j)
            Dim i As Integer = j - 1

            While i >= 0

                If comparer.Compare(list(i), key) <= 0 Then
                    Exit While
                End If
                ' Moves the larger element one slot right, into the slot key came from or the one
                ' vacated by the previous shift.
                list(i + 1) = list(i)
                i -= 1

            End While

            ' The write-back is skipped when nothing shifted, since key is still in place.
            If i + 1 <> j Then
                list(i + 1) = key
            End If
        Next

    End Sub

#End Region

#Region "Shuffle Functions"

    ''' <summary>
    ''' Each pass swaps two randomly chosen positions once per element, with both indices drawn from
    ''' 0 to Count - 1. lstSize is read once, so the list must not change size during the call. An
    ''' empty list does no swaps, and passing a seeded Random makes the result repeatable.
    ''' </summary>
    Public Shared Sub RandomShuffle(Of T)(ByVal lst As System.Collections.Generic.IList(Of T), Optional ByVal numShuffles As Integer = 1, Optional ByVal rng As Random = Nothing)

        If rng Is Nothing Then
            rng = New Random()
        End If

        Dim lstSize = lst.Count

        For j = 0 To numShuffles
            For i = 0 To lstSize - 1
                Util.UtilFuncs.Swap(lst(rng.Next(0, lstSize)), lst(rng.Next(0, lstSize)))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Array counterpart with the same pass structure, working on lst in place.
    ''' </summary>
    Public Shared Sub RandomShuffle(Of T)(ByVal lst As T(), Optional ByVal numShuffles As Integer = 1, Optional ByVal rng As Random = Nothing)

        If rng Is Nothing Then
            rng = New Random()
        End If

        Dim lstSize = lst.Length

        For j = 0 To numShuffles
            For i = 0 To lstSize - 1
                Util.UtilFuncs.Swap(lst(rng.Next(0, lstSize)), lst(rng.Next(0, lstSize)))
            Next
        Next

    End Sub

#End Region

#Region "Read-Only View Wrappers"

    ''' <summary>
    ''' Returns the same collection typed as its read-only interface; nothing is copied, so later
    ''' changes to col show through the result, and a caller can cast it back.
    ''' </summary>
    Public Shared Function AsReadOnly(Of T)(ByVal col As ICollection(Of T)) As IReadOnlyCollection(Of T)

        Return col

    End Function

    Public Shared Function AsReadOnly(Of T)(ByVal l As IList(Of T)) As IReadOnlyList(Of T)

        Return l

    End Function

    Public Shared Function AsReadOnly(Of KeyT, T)(ByVal d As IDictionary(Of KeyT, T)) As IReadOnlyDictionary(Of KeyT, T)

        Return d

    End Function

    Public Shared Function AsReadOnly(Of KeyT, T)(ByVal kCol As IKeyedCollection(Of KeyT, T)) As IReadOnlyKeyedCollection(Of KeyT, T)

        Return kCol

    End Function

    ''' <summary>
    ''' Like the other overloads here, this only converts the argument to the read-only interface it
    ''' implements rather than building a wrapper.
    ''' </summary>
    Public Shared Function AsReadOnly(Of T)(ByVal d As Deque(Of T)) As IReadOnlyDeque(Of T)

        Return d

    End Function

    Public Shared Function AsReadOnly(Of T)(ByVal sis As SortedIndexSet(Of T)) As IReadOnlySortedIndexSet(Of T)

        Return sis

    End Function

    Public Shared Function AsReadOnly(Of T)(ByVal s As Stack(Of T)) As IReadOnlyStack(Of T)

        Return s

    End Function

    ''' <summary>
    ''' Sorted dictionaries and sorted lists both surface as the same read-only sorted dictionary
    ''' interface.
    ''' </summary>
    Public Shared Function AsReadOnly(Of KeyT, T)(ByVal s As SortedDictionary(Of KeyT, T)) As IReadOnlySortedDictionary(Of KeyT, T)

        Return s

    End Function

    Public Shared Function AsReadOnly(Of KeyT, T)(ByVal s As SortedList(Of KeyT, T)) As IReadOnlySortedDictionary(Of KeyT, T)

        Return s

    End Function

#End Region

#Region "Collection QoL Functions"

    ''' <summary>
    ''' True when both dictionaries hold the same keys, ignoring values. Reference equality
    ''' short-circuits, a single null or unequal counts give False, and two empty dictionaries are
    ''' equal without enumerating. Because dictionary keys are unique, equal counts plus every d1
    ''' key found by d2.ContainsKey mean the key sets match under d2's key equality.
    ''' </summary>
    Public Shared Function KeyOnlyEquality(Of KeyT, T1, T2)(ByVal d1 As IReadOnlyDictionary(Of KeyT, T1), ByVal d2 As IReadOnlyDictionary(Of KeyT, T2)) As Boolean

        If d1 Is d2 Then
            Return True
        ElseIf d1 Is Nothing OrElse d2 Is Nothing Then
            Return False
        End If

        If d1.Count <> d2.Count Then
            Return False
        ElseIf d1.Count = 0 Then
            Return True
        End If

        Using keyIter = d1.GetEnumerator

            While keyIter.MoveNext()
                If Not d2.ContainsKey(keyIter.Current.Key) Then
                    Return False
                End If
            End While

        End Using

        Return True

    End Function

    ''' <summary>
    ''' Keyed-collection variant: keys for d1's items come from keyExtractor, while d2 is probed
    ''' through its own ContainsKey, so the extractor must produce keys in the form d2 matches on.
    ''' </summary>
    Public Shared Function KeyOnlyEquality(Of KeyT, T1, T2)(ByVal d1 As IReadOnlyKeyedCollection(Of KeyT, T1), ByVal d2 As IReadOnlyKeyedCollection(Of KeyT, T2), ByVal keyExtractor As Util.UtilFuncs.UnaryFunction(Of KeyT, T1)) As Boolean

        If d1 Is d2 Then
            Return True
        ElseIf d1 Is Nothing OrElse d2 Is Nothing Then
            Return False
        End If

        If d1.Count <> d2.Count Then
            Return False
        ElseIf d1.Count = 0 Then
            Return True
        End If

        Using keyIter = d1.GetEnumerator

            While keyIter.MoveNext()
                If Not d2.ContainsKey(keyExtractor(keyIter.Current)) Then
                    Return False
                End If
            End While

        End Using

        Return True

    End Function

    ''' <summary>
    ''' True when both dictionaries map the same keys to equal values. T2 As T1 lets each d2 value
    ''' be handed to a comparer of T1, and a null itemComparer means the default equality of T1. The
    ''' walk stops at the first d1 key that is missing from d2 or whose values differ.
    ''' </summary>
    Public Shared Function ItemDictionaryEquality(Of KeyT, T1, T2 As T1)(ByVal d1 As IReadOnlyDictionary(Of KeyT, T1), ByVal d2 As IReadOnlyDictionary(Of KeyT, T2), Optional ByVal itemComparer As IEqualityComparer(Of T1) = Nothing) As Boolean

        If d1 Is d2 Then
            Return True
        ElseIf d1 Is Nothing OrElse d2 Is Nothing Then
            Return False
        End If

        If d1.Count <> d2.Count Then
            Return False
        ElseIf d1.Count = 0 Then
            Return True
        End If

        If itemComparer Is Nothing Then
            itemComparer = EqualityComparer(Of T1).Default
        End If

        ' Receives each d2 value from TryGetValue and is reused across iterations.
        Dim tmp As T2

        Using iter = d1.GetEnumerator

            While iter.MoveNext()
                If Not d2.TryGetValue(iter.Current.Key, tmp) Then
                    Return False
                End If
                If Not itemComparer.Equals(iter.Current.Value, tmp) Then
                    Return False
                End If
            End While

        End Using

        Return True

    End Function

    ''' <summary>
    ''' Position-by-position equality: d1 and d2 are enumerated together, and the comparer sees each
    ''' d2 item with the d1 item at the same position. Equal counts are checked first, so both walks
    ''' end together; 1, 2, 3 against 1, 3, 2 fails at the second position.
    ''' </summary>
    Public Shared Function ItemListEquality(Of T1, T2 As T1)(ByVal d1 As IReadOnlyCollection(Of T1), ByVal d2 As IReadOnlyCollection(Of T2), Optional ByVal comparer As IEqualityComparer(Of T1) = Nothing) As Boolean

        If d1 Is d2 Then
            Return True
        ElseIf d1 Is Nothing OrElse d2 Is Nothing Then
            Return False
        End If

        If d1.Count <> d2.Count Then
            Return False
        ElseIf d1.Count = 0 Then
            Return True
        End If

        Dim d1It = d1.GetEnumerator()
        ' Primed to d1's first item so it lines up with the first iter2.MoveNext; the count checks
        ' above guarantee that item exists.
        d1It.MoveNext()

        If comparer Is Nothing Then
            comparer = EqualityComparer(Of T1).Default
        End If

        Using iter2 = d2.GetEnumerator

            While iter2.MoveNext()
                If Not comparer.Equals(iter2.Current, d1It.Current) Then
                    Return False
                End If
                ' Advances d1 after each comparison, keeping both sequences at the same position.
                d1It.MoveNext()
            End While

        End Using

        Return True

    End Function

    ''' <summary>
    ''' Order-free check: after the count test, every d2 item must be found by d1.Contains.
    ''' </summary>
    Public Shared Function ItemSetEquality(Of T1, T2 As T1)(ByVal d1 As IReadOnlyCollection(Of T1), ByVal d2 As IReadOnlyCollection(Of T2)) As Boolean

        If d1 Is d2 Then
            Return True
        ElseIf d1 Is Nothing OrElse d2 Is Nothing Then
            Return False
        End If

        If d1.Count <> d2.Count Then
            Return False
        ElseIf d1.Count = 0 Then
            Return True
        End If

        Using iter = d2.GetEnumerator

            While iter.MoveNext()
                If Not d1.Contains(iter.Current) Then
                    Return False
                End If
            End While

        End Using

        Return True

    End Function

    ''' <summary>
    ''' Reorders l2 in place so its items follow the order sequence. At each position i, a matching
    ''' l2(i) is kept; otherwise the match is sought from i onward and, if found, swapped into i,
    ''' and if not found, i is left alone. The walk stops when l2 or order runs out. Example: l2 a,
    ''' b, c with order c, a, b becomes c, b, a after the first swap, then c, a, b, and then b
    ''' already matches.
    ''' </summary>
    Public Shared Sub MatchOrder(Of T)(ByVal order As IEnumerable(Of T), ByVal l2 As IList(Of T), Optional ByVal comparer As IEqualityComparer(Of T) = Nothing)

        If order Is Nothing Then
            Return
        End If

        If comparer Is Nothing Then
            comparer = EqualityComparer(Of T).Default
        End If

        Dim i As Integer = 0

        Using oIter = order.GetEnumerator()

            While i < l2.Count AndAlso oIter.MoveNext()

                If comparer.Equals(oIter.Current, l2(i)) Then
                    i += 1
                    Continue While
                End If

                ' The search starts at i, so items already placed before i never move again.
                Dim idx As Integer = LinearSearch(Of T)(l2, oIter.Current, comparer, i)

                If idx <> -1 Then
                    Dim t1 As T = l2(idx)
                    Dim t2 As T = l2(i)
                    ' idx is past i because l2(i) already failed the same comparison, so removing
                    ' idx first leaves i pointing at the same slot. The two inserts then put t1 at
                    ' i and t2 back at idx, which swaps the two items using list operations.
                    l2.RemoveAt(idx)
                    l2.RemoveAt(i)
                    l2.Insert(i, t1)
                    l2.Insert(idx, t2)
                End If

                i += 1

            End While

        End Using

    End Sub

    ''' <summary>
    ''' Runs only when order has exactly as many items as l2; the cast picks the IEnumerable
    ''' overload, without which this call would resolve back to this same overload.
    ''' </summary>
    Public Shared Sub MatchOrder(Of T)(ByVal order As IReadOnlyCollection(Of T), ByVal l2 As IList(Of T), Optional ByVal comparer As IEqualityComparer(Of T) = Nothing)

        If order Is Nothing OrElse order.Count <> l2.Count Then
            Return
        End If

        MatchOrder(Of T)(CType(order, IEnumerable(Of T)), l2, comparer)

    End Sub

    ''' <summary>
    ''' Same equal-count guard and IEnumerable hand-off for a BCL collection.
    ''' </summary>
    Public Shared Sub MatchOrder(Of T)(ByVal order As System.Collections.Generic.ICollection(Of T), ByVal l2 As IList(Of T), Optional ByVal comparer As IEqualityComparer(Of T) = Nothing)

        If order Is Nothing OrElse order.Count <> l2.Count Then
            Return
        End If

        MatchOrder(Of T)(CType(order, IEnumerable(Of T)), l2, comparer)

    End Sub

#End Region

#Region "Interface View"
    ''' <summary>
    ''' Wraps the given read-only collections in one MultiCollectionView; the ParamArray overload
    ''' lets them be listed inline.
    ''' </summary>
    Public Shared Function MakeMultiCollectionView(Of T)(ByVal colOfCols As IEnumerable(Of IReadOnlyCollection(Of T))) As MultiCollectionView(Of T)

        Return New MultiCollectionView(Of T)(colOfCols)

    End Function

    Public Shared Function MakeMultiCollectionView(Of T)(ByVal ParamArray colOfCols As IReadOnlyCollection(Of T)()) As MultiCollectionView(Of T)

        Return New MultiCollectionView(Of T)(colOfCols)

    End Function

    ''' <summary>
    ''' Same pair of factory forms for read-only lists.
    ''' </summary>
    Public Shared Function MakeMultiListView(Of T)(ByVal colOfCols As IEnumerable(Of IReadOnlyList(Of T))) As MultiListView(Of T)

        Return New MultiListView(Of T)(colOfCols)

    End Function

    Public Shared Function MakeMultiListView(Of T)(ByVal ParamArray colOfCols As IReadOnlyList(Of T)()) As MultiListView(Of T)

        Return New MultiListView(Of T)(colOfCols)

    End Function

    ''' <summary>
    ''' Same pair of factory forms for read-only dictionaries.
    ''' </summary>
    Public Shared Function MakeMultiDictionaryView(Of KeyT, T)(ByVal colOfDicts As IEnumerable(Of IReadOnlyDictionary(Of KeyT, T))) As MultiDictionaryView(Of KeyT, T)

        Return New MultiDictionaryView(Of KeyT, T)(colOfDicts)

    End Function

    Public Shared Function MakeMultiDictionaryView(Of KeyT, T)(ByVal ParamArray colOfDicts As IReadOnlyDictionary(Of KeyT, T)()) As MultiDictionaryView(Of KeyT, T)

        Return New MultiDictionaryView(Of KeyT, T)(colOfDicts)

    End Function

    ''' <summary>
    ''' Same pair of factory forms for read-only keyed collections.
    ''' </summary>
    Public Shared Function MakeMultiKeyedCollectionView(Of KeyT, T)(ByVal colOfDicts As IEnumerable(Of IReadOnlyKeyedCollection(Of KeyT, T))) As MultiKeyedCollectionView(Of KeyT, T)

        Return New MultiKeyedCollectionView(Of KeyT, T)(colOfDicts)

    End Function

    Public Shared Function MakeMultiKeyedCollectionView(Of KeyT, T)(ByVal ParamArray colOfDicts As IReadOnlyKeyedCollection(Of KeyT, T)()) As MultiKeyedCollectionView(Of KeyT, T)

        Return New MultiKeyedCollectionView(Of KeyT, T)(colOfDicts)

    End Function

#End Region

End Class
