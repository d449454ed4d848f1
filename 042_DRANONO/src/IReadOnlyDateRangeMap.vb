Imports Common.Collections
Imports Common.Time


''' <summary>
''' Implementations of this interface map <see cref="DateRange">DateRanges</see> 
''' to arbitrary meaningful objects.
''' The DateRanges are sorted and never allowed to overlap. 
''' To facilitate intuitive and informative mapping, this
''' collection cannot have any gaps in between entries.
''' </summary>
''' <typeparam name="T">Type of the object to be mapped to.</typeparam>
Public Interface IReadOnlyDateRangeMap(Of T)
    Inherits IReadOnlySortedDictionary(Of DateRange, T)
    Inherits IReadOnlyList(Of KeyValuePair(Of DateRange, T))

    ' ** PREVENT UNWANTED ENTRY-TO-ENTRY MODIFICATIONS
    ' It may seem annoying, but it is considered restrictive for a
    ' generic solution to unilaterally decide to break up ranges
    ' (using cuts) or to combine multiple smaller ranges 2 a larger range (gluing).
    ' ie, subclasses may choose to allow Any User to do this, for example,
    ' but the general interface misses this functionality to 
    ' just signal that such a utility is not to be assumed to exist.

    Function FindMapEntry(aroundDate As Date) As KeyValuePair(Of DateRange, T)

    ''' <summary>
    ''' With exact False, the default, matching may be looser than key equality; ContainsKeyExact
    ''' and TryGetValueExact are the strict forms.
    ''' </summary>
    Function FindItem(forDR As DateRange, Optional exact As Boolean = False) As KeyValuePair(Of DateRange, T)

    '''<summary> Exact-match ContainsKey. </summary>
    Shadows Function ContainsKeyExact(key As DateRange) As Boolean

    ''' <summary>
    ''' Indicates whether the given date is contained within any of this map's ranges.
    ''' </summary>
    ''' <param name="d">Date to check.</param>
    ''' <returns>True iff this map contains the given date.</returns>
    Function ContainsDate(d As Date) As Boolean

    ''' <summary>
    ''' Selects by sorted position, since the map is also exposed as a read-only list of entries.
    ''' </summary>
    Default Shadows ReadOnly Property Item(index As Integer) As KeyValuePair(Of DateRange, T)

    ''' <summary>
    ''' Default indexer by range; the overload below takes a single date instead.
    ''' </summary>
    Default Shadows ReadOnly Property Item(dr As DateRange) As T

    ''' <summary>
    ''' Because ranges never overlap, a date falls in at most one entry.
    ''' </summary>
    Default Shadows ReadOnly Property Item(d As Date) As T

    '''<summary> Exact-match TryGet. </summary>
    Shadows Function TryGetValueExact(key As DateRange, ByRef value As T) As Boolean

    ''' <summary>
    ''' Shadows the base TryGetValue so lookup can go by a contained date rather than a range key.
    ''' </summary>
    Shadows Function TryGetValue(d As Date, ByRef value As T) As Boolean

    ''' <summary>
    ''' Overlap and adjacency checks let callers keep ranges non-overlapping and gap-free.
    ''' </summary>
    Function IntersectsAnyRanges(key As DateRange) As Boolean

    Function IsAdjacentToAnyRanges(key As DateRange) As Boolean

    ''' <summary>
    ''' Compares mapped values, not range keys.
    ''' </summary>
    Overloads ReadOnly Property ItemEqualityComparer() As IEqualityComparer(Of T)

End Interface
