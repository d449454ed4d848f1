''' <summary>
''' Presents a read-only <see cref="TrueMap"/> of derived type objects as a map of a supertype.
''' </summary>
''' <typeparam name="TrueT">The type of objects present in the <see cref="TrueMap"/>.</typeparam>
''' <typeparam name="BaseT">The supertype of <see cref="TrueT"/></typeparam>
<Serializable>
Public Class DateRangeMapBaseView(Of TrueT As {Class, BaseT}, BaseT As Class)

    Inherits Common.Collections.DictionaryBaseView(Of DateRange, TrueT, BaseT)

    Implements IReadOnlyDateRangeMap(Of BaseT)

    ''' <summary>
    ''' Holds the inner map.
    ''' </summary>
    Public Property TrueMap As IReadOnlyDateRangeMap(Of TrueT)

    ''' <summary>
    ''' Only a Boolean comes back, so the query passes straight to the inner map and no widening of
    ''' values is needed.
    ''' </summary>
    Public Function ContainsDate(d As Date) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).ContainsDate
        Return TrueMap.ContainsDate(d)
    End Function

    Public Function ContainsKeyExact(key As DateRange) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).ContainsKeyExact
        Return TrueMap.ContainsKeyExact(key)
    End Function

    Public Function FindItem(forDR As DateRange, Optional exact As Boolean = False) As KeyValuePair(Of DateRange, BaseT) _
        Implements IReadOnlyDateRangeMap(Of BaseT).FindItem
        ' A KeyValuePair of TrueT cannot be cast to a KeyValuePair of BaseT, so the pair is
        ' rebuilt, and the TrueT value widens to BaseT implicitly through the type constraint.
        Dim val = TrueMap.FindItem(forDR, exact)
        Return New KeyValuePair(Of DateRange, BaseT)(val.Key, val.Value)
    End Function

    Public Function FindMapEntry(aroundDate As Date) As KeyValuePair(Of DateRange, BaseT) _
        Implements IReadOnlyDateRangeMap(Of BaseT).FindMapEntry
        Dim val = TrueMap.FindMapEntry(aroundDate)
        Return New KeyValuePair(Of DateRange, BaseT)(val.Key, val.Value)
    End Function

    Public Function IntersectsAnyRanges(key As DateRange) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).IntersectsAnyRanges
        Return TrueMap.IntersectsAnyRanges(key)
    End Function

    Public Function IsAdjacentToAnyRanges(key As DateRange) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).IsAdjacentToAnyRanges
        Return TrueMap.IsAdjacentToAnyRanges(key)
    End Function

    Public Function TryGetValue(d As Date, ByRef value As BaseT) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).TryGetValue
        ' The ByRef argument must have the inner map's exact element type, so a TrueT local
        ' receives the result. The value parameter is assigned only when the inner lookup
        ' succeeds.
        Dim tg As TrueT = Nothing
        If TrueMap.TryGetValue(d, tg) Then
            value = tg
            Return True
        Else
            Return False
        End If
    End Function

    Public Function TryGetValueExact(key As DateRange, ByRef value As BaseT) As Boolean _
        Implements IReadOnlyDateRangeMap(Of BaseT).TryGetValueExact
        Dim tg As TrueT = Nothing
        If TrueMap.TryGetValueExact(key, tg) Then
            value = tg
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function IndexOf(item As KeyValuePair(Of DateRange, BaseT)) As Integer _
        Implements IReadOnlyDateRangeMap(Of BaseT).IndexOf
        ' Any entry whose value is not a TrueT cannot be in the inner map, so -1 comes back
        ' without a search. Otherwise the pair is rebuilt as TrueT and searched in the inner map's
        ' list view.
        Dim tItem = TryCast(item.Value, TrueT)
        If tItem Is Nothing Then
            Return -1
        Else
            ' The DirectCast needs TrueMap to also implement that list interface, or an
            ' InvalidCastException is raised.
            Return DirectCast(TrueMap, Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, TrueT))).IndexOf(New KeyValuePair(Of DateRange, TrueT)(item.Key, tItem))
        End If
    End Function

    Public Overloads Function IndexOf(item As KeyValuePair(Of DateRange, BaseT), comparer As IEqualityComparer(Of KeyValuePair(Of DateRange, BaseT))) As Integer _
        Implements Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, BaseT)).IndexOf
        ' This is a linear scan in which each Me.Item(i) rebuilds a base-typed pair, so the
        ' comparer always sees BaseT pairs. For example, with Count 3 and a match only at index 2,
        ' the result is 2; with no match, it is -1.
        For i = 0 To (Me.Count - 1)
            If comparer.Equals(Me.Item(i), item) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Shadows ReadOnly Property Item(d As Date) As BaseT _
        Implements IReadOnlyDateRangeMap(Of BaseT).Item
        Get
            ' The inner map's TrueT result widens to BaseT on return.
            Return TrueMap(d)
        End Get
    End Property
    Public Shadows ReadOnly Property Item(index As Integer) As KeyValuePair(Of DateRange, BaseT) _
        Implements IReadOnlyDateRangeMap(Of BaseT).Item, IReadOnlyList(Of KeyValuePair(Of DateRange, BaseT)).Item
        Get
            ' The pair is rebuilt for the same reason as in FindItem, so each call yields a fresh
            ' base-typed pair.
            Dim val = TrueMap(index)
            Return New KeyValuePair(Of DateRange, BaseT)(val.Key, val.Value)
        End Get
    End Property
    Public Shadows ReadOnly Property Item(key As DateRange) As BaseT _
        Implements IReadOnlyDateRangeMap(Of BaseT).Item
        Get
            Return TrueMap(key)
        End Get
    End Property

    Private ReadOnly Property ItemEqualityComparer As IEqualityComparer(Of BaseT) Implements IReadOnlyDateRangeMap(Of BaseT).ItemEqualityComparer
        Get
            ' The getter always throws NotSupportedException, so callers of the interface must not
            ' rely on this member.
            Throw New NotSupportedException("The ItemEqualityComparer method is not supported because no conversion exists between an equality comparer for derived type objects and one of base type objects.")
        End Get
    End Property

    ''' <summary>
    ''' The sorted keys of the inner map, and its values widened to the base type in key order.
    ''' </summary>
    Private ReadOnly Property SortedKeys As Common.Collections.IReadOnlyList(Of DateRange) _
        Implements Common.Collections.IReadOnlySortedDictionary(Of DateRange, BaseT).Keys
        Get
            ' Keys have the same DateRange type in both maps, so the inner key list is returned as
            ' is, with no rebuilding.
            Return DirectCast(TrueMap, Common.Collections.IReadOnlySortedDictionary(Of DateRange, TrueT)).Keys
        End Get
    End Property

    Private ReadOnly Property SortedValues As Common.Collections.IReadOnlyList(Of BaseT) _
        Implements Common.Collections.IReadOnlySortedDictionary(Of DateRange, BaseT).Values
        Get
            ' A new list is built on every access, holding the values in the order TrueMap
            ' enumerates its pairs.
            Return New Common.Collections.List(Of BaseT)(TrueMap.Select(Function(kvp) DirectCast(kvp.Value, BaseT)))
        End Get
    End Property

    Public Sub New(wrapped As IReadOnlyDateRangeMap(Of TrueT))
        ' The base view and TrueMap both hold the same wrapped map, so members inherited from the
        ' base and members defined here read from one source.
        MyBase.New(wrapped)
        Me.TrueMap = wrapped
    End Sub
End Class
