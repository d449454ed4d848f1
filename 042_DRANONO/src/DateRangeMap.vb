Imports System.Runtime.Serialization
Imports System.Runtime.CompilerServices
Imports Common.Exceptions
Imports Common.Util
Imports Common.Numeric

''' <summary>
''' Entries are kept sorted by range with no two ranges overlapping. Ranges include both ends, and
''' neighbours count as adjacent when the gap between them is at most DateRange.MARGIN.
''' </summary>
<Serializable>
Public Class DateRangeMap(Of T)
    Implements Common.Collections.IDictionary(Of DateRange, T)
    Implements IReadOnlyDateRangeMap(Of T)
    Implements Common.Collections.IList(Of KeyValuePair(Of DateRange, T))
    Implements ISerializable

    '    New features:
    ' 1.) Add method: Reduce (merge adjacent range/value pairs with equal values.
    ' 2.) Comparer Set Method (Separate from constructor.)  (Disabled by default and)
    '     can be turned on optionally.
    ' 3.) addNoConflict method
    ' 4.) addNoConflict Reducing
    ' 5.) Checks when setting an item.
    ' 6.) One key is contained in another.  
    '       a.) One contains the other (Add Exception).
    '       b.) One overlaps the other on ether side (Don't Add an Exception).
    ' 7.) If assign key is wrong type, error.



#Region "The wrapped list and its settings"

    ''' <summary>
    ''' Sorted ascending by Lower with no overlaps. AlterDateRangeMap and Reduce replace this list
    ''' wholesale, so anything holding the old list object sees none of their updates.
    ''' </summary>
    Private _guts As Common.Collections.List(Of KeyValuePair(Of DateRange, T))
    Private _autoReduce As Boolean
    ''' <summary>
    ''' This is set through ResetEqualityComparer, which replaces Nothing with the default comparer.
    ''' </summary>
    Private _eqComp As IEqualityComparer(Of T)

    Public Property Capacity As Integer
        Get
            Return _guts.Capacity
        End Get
        Set(value As Integer)
            _guts.Capacity = value
        End Set
    End Property

#End Region

#Region "Iteration / collection stuff"

#Region "Auto-Reduce Toggle"

    Public Property AutoReduce As Boolean
        Get
            AutoReduce = _autoReduce
        End Get
        Set(value As Boolean)
            ' Setting the current value does nothing. Any real change, whether on or off, runs one
            ' Reduce pass, so switching it off still merges equal neighbours once.
            If (value = _autoReduce) Then Return
            _autoReduce = value
            Reduce()
        End Set
    End Property

#End Region 'Auto-Reduce Toggle

    ' The Count property is a member of the ICollection interface, so all 
    ' classes that implement ICollection must implement this property.
    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of DateRange, T)).Count, Common.Collections.ICollection(Of KeyValuePair(Of DateRange, T)).Count, Common.Collections.IDictionary(Of DateRange, T).Count, IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Count
        Get
            Return _guts.Count
        End Get
    End Property

    ''' <summary>
    ''' This enumerates the current list. An update through AlterDateRangeMap or Reduce swaps in a
    ''' new list, which an enumerator taken earlier does not see.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of DateRange, T)) Implements IEnumerable(Of KeyValuePair(Of DateRange, T)).GetEnumerator
        Return _guts.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Private ReadOnly Property ICollection_IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of DateRange, T)).IsReadOnly
        Get
            Return DirectCast(_guts, ICollection(Of KeyValuePair(Of DateRange, T))).IsReadOnly
        End Get
    End Property

    Private Function ICollection_Remove(item As KeyValuePair(Of DateRange, T)) As Boolean Implements ICollection(Of KeyValuePair(Of DateRange, T)).Remove
        ' The value in item is not compared; every date in item.Key is cleared.
        Return Remove(item.Key)
    End Function

    Private Sub ICollection_Add(item As KeyValuePair(Of DateRange, T)) Implements ICollection(Of KeyValuePair(Of DateRange, T)).Add
        Add(item.Key, item.Value)
    End Sub

    Private Sub IList_Insert(index As Integer, item As KeyValuePair(Of DateRange, T)) Implements IList(Of KeyValuePair(Of DateRange, T)).Insert
        Throw New ApplicationException("Cannot insert directly into a location in a DateRangeMap because of the need to keep it sorted.")
    End Sub

    Private Sub CopyTo(array() As KeyValuePair(Of DateRange, T), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of DateRange, T)).CopyTo, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).CopyTo
        DirectCast(_guts, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).CopyTo(array, arrayIndex)
    End Sub

    Private Function Contains(item As KeyValuePair(Of DateRange, T)) As Boolean Implements ICollection(Of KeyValuePair(Of DateRange, T)).Contains, Common.Collections.ICollection(Of KeyValuePair(Of DateRange, T)).Contains, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains
        Return DirectCast(_guts, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).Contains(item)
    End Function

    Private Function IReadOnlyCollection_Contains(item As KeyValuePair(Of DateRange, T), comparer As IEqualityComparer(Of KeyValuePair(Of DateRange, T))) As Boolean Implements Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T)).Contains
        Return DirectCast(_guts, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of DateRange, T))).Contains(item, comparer)
    End Function

#End Region 'Iteration / collection stuff

#Region "Compression"
    ' Reduce works by creating a new _guts and re-adding items using AddLastNoConflictReduce.
    ' The fast addLastNoConflictReduce method requires everything to be added in order from
    ' least to greatest and we know the incoming guts is already sorted, so the whole reduce
    ' method only end up being linear instead of n-log-n.

    Public Sub Reduce()

        ' If we don't need to do anything, don't bother.
        ' Some types of iEnumerables permit cheap count checks
        ' where getting a count could be and expensive proposition.
        '   For example, can't know count of a linked-list without
        '   traversing it, but we CAN know the length of an array
        '   just by dim ming it. *I think there is some push
        '   to get various things to have a wider varity of
        '   count-computation efficiency properties, but
        '   that hasn't happened yet as of 4/8/2013.

        If _guts.Count < 2 Then Return
        ' Fewer than two entries cannot merge. The rebuild appends the old entries in order
        ' through the append-and-merge path, so it is one linear pass. Each key is copied as it is
        ' appended (safeDR False), so a merge stretches only the copy in the new list.
        Dim oldGuts As Common.Collections.List(Of KeyValuePair(Of DateRange, T)) = _guts
        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(oldGuts.Count)
        Dim oldReduceSetting As Boolean = _autoReduce
        _autoReduce = True

        For Each rvp In oldGuts
            AddLastNoConflictReduce(rvp.Key, rvp.Value, False)
        Next
        _autoReduce = oldReduceSetting
    End Sub 'Reduce

#End Region 'Compression

#Region "Addition"
    ''' <summary>
    ''' This is for a range that overlaps no entry. Instead of inserting, it merges the range into
    ''' an equal-valued neighbour within DateRange.MARGIN when one exists, stretching that
    ''' neighbour's key object in place.
    ''' </summary>
    Private Sub AddNoConflictReduce(ByVal forRange As DateRange, ByVal newData As T, safeDR As Boolean)

        ' Get the position where Range's lower value would go... then check to decide which case to perform:
        If (_guts.Count = 0) Then
            ' If it is an empty list, there are no conflicts, so we can just shortcut the whole process with
            ' a plain ole insert and we should return.
            _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
            Return
        End If

        ' From here: The list is not empty so we will be going through bigger search
        ' operations to find where we should insert this new object.

        ' First try to find the Region/data object where the
        ' 1.) value cannot be within any other region.
        '   This is an error (The other safe case is that the value was simply not in any other region, which
        '       means its neighbors are either one above or one below).
        '   In this case there are two sub-cases:
        '       a.) Its neighbors are within margin of this object and share the same
        '           value and are not able to be combined.

        Dim toFind As Pair(Of Integer, Boolean) = Search(forRange.Lower)

        ' Only forRange.Lower is tested against existing entries, so the caller must ensure the
        ' rest of forRange also lies in a gap.
        If (toFind.second) Then
            Throw New ApplicationError("Attempt to use AddNoConflictReduce with a DateRange that is already contained in the map.")
        End If


        ' The Lower lies past every entry, so only the last entry can be a neighbour, and the
        ' append path handles that merge.
        If (toFind.first = _guts.Count) Then
            AddLastNoConflictReduceNoChecks(forRange, newData, safeDR)
            Return
        End If


        ' We are going to be adding a new object into the list now:

        ' Get the ranges and data for the neighbors:
        Dim lowerNeighbor As Integer = toFind.first - 1
        Dim higherNeighbor As Integer = toFind.first

        ' Index 0 has no lower neighbour, and the Nothing range makes the adjacency test below
        ' fail.
        Dim lowerNeighborRange As DateRange = If(lowerNeighbor >= 0, _guts(lowerNeighbor).Key, Nothing)
        Dim lowerNeighborData As T = If(lowerNeighbor >= 0, _guts(lowerNeighbor).Value, Nothing)

        Dim higherNeighborRange As DateRange = If(higherNeighbor < _guts.Count, _guts(higherNeighbor).Key, Nothing)
        Dim higherNeighborData As T = If(higherNeighbor < _guts.Count, _guts(higherNeighbor).Value, Nothing)

        ' Determine whether or not neighbors exist, are within margin, and share the same value:
        Dim higherNeighborAdjacent As Boolean = higherNeighborRange IsNot Nothing AndAlso _eqComp.Equals(newData, higherNeighborData) AndAlso higherNeighborRange.Lower - forRange.Upper <= DateRange.MARGIN
        ' For example, [a, b] and [b + M, c] with M = DateRange.MARGIN have a gap of exactly M and
        ' count as adjacent; any larger gap does not.
        Dim lowerNeighborAdjacent As Boolean = lowerNeighborRange IsNot Nothing AndAlso forRange.Lower - lowerNeighborRange.Upper <= DateRange.MARGIN AndAlso _eqComp.Equals(newData, lowerNeighborData)

        ' When both sides match, the lower entry is stretched up to the higher entry's Upper and
        ' the higher entry is removed, leaving one entry.
        If (lowerNeighborAdjacent AndAlso higherNeighborAdjacent) Then
            _guts.RemoveAt(higherNeighbor)
            lowerNeighborRange.Upper = higherNeighborRange.Upper
        ElseIf (lowerNeighborAdjacent) Then
            ' The lower neighbour absorbs forRange, and no entry is added.
            lowerNeighborRange.Upper = forRange.Upper
        ElseIf (higherNeighborAdjacent) Then
            higherNeighborRange.Lower = forRange.Lower
        Else
            ' If we are not able to adopt the Range/Data set of the lower or upper neighbor then 
            ' we simply insert the new data.
            _guts.Insert(toFind.first, New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
        End If

    End Sub 'AddNoConflictReduce

    ''' <summary>
    ''' This is the same as the NoChecks form, but it also accepts an empty list.
    ''' </summary>
    Private Sub AddLastNoConflictReduce(forRange As DateRange, newData As T, safeDR As Boolean)
        ' Automatically reduces when appropriate.

        ' Get the position where Range's lower value would go... then check to decide which case to perform:
        If (_guts.Count = 0) Then
            ' If it is an empty list, there are no conflicts, so we can just shortcut the whole process with
            ' a plain ole insert and we should return.
            _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
            Return
        End If

        AddLastNoConflictReduceNoChecks(forRange, newData, safeDR)

    End Sub 'AddLastNoConflictReduce

    ''' <summary>
    ''' Precondition: _guts is not empty and forRange starts after the last entry. On a matching
    ''' value within MARGIN, the last key's Upper is stretched and forRange itself is never stored;
    ''' otherwise forRange is appended.
    ''' </summary>
    Private Sub AddLastNoConflictReduceNoChecks(forRange As DateRange, newData As T, safeDR As Boolean)
        ' Automatically reduces when appropriate.

        Dim lastKvp As KeyValuePair(Of DateRange, T) = _guts.Item(_guts.Count - 1)
        Dim lastRangeB As DateRange = lastKvp.Key
        If _eqComp.Equals(newData, lastKvp.Value) AndAlso forRange.Lower - lastRangeB.Upper <= DateRange.MARGIN Then
            lastRangeB.Upper = forRange.Upper
        Else
            _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
        End If

    End Sub 'AddLastNoConflictReduceNoChecks

    ''' <param name="forRange"></param>
    ''' <param name="newData"></param>
    ''' <param name="remove">True only when removing.</param>
    ''' <param name="safeDR">Is the data range passed in known to the calling method to no longer be used by the calling method?</param>
    Private Sub AlterDateRangeMap(ByVal forRange As DateRange, ByVal newData As T, Optional ByVal remove As Boolean = False, Optional safeDR As Boolean = False)

        '''''The transformation kinda looks like this if everything is perfect:

        '      from:
        '      ---------|---------------------|----...----
        '               x                     y           
        '      ---------|---------------------|----...----

        '      to:
        '      ---------|----|--newdata--|-----|---...----
        '               w    x           y     z            

        'However, note that there are a few edge cases that cause some variations on this theme; namely that
        'the amount of overlap could start on the front of the range in question, the amount of overlap could
        'end at the back of the range in question, the amount of overlap could be the entirety of the range 
        'in question, no overlap at all (if you are adding a clean region where there was none previously), 
        'non-overlap on both sides (you are adding a region from the midst of one, that's one large, 
        'capacity-consuming conglomeration of functionality), the combination of overlaps, etc.  This
        'combinatoral explosion of possibilities mainly resolves into just 3 cases, which I've named
        'Subsume (where one entire range is included by the new data range, the New case which is added
        'like a regular member of this algorithm, and OverlapLow / OverlapHigh.  For example, just looking
        'backwards I got my loop to stop on the lower bank right after the subsume check, so any instance
        'where a range includes it is basically skipped, no erosion or splitting to worry about, and it will
        'be included in the _guts as is with no regard to the values.  Now, that just leaves New (i.e. new 
        'will be added and erode the previous range that contains it but now doesn't... or it was just new
        'and didn't extend past or into a previous one), OverlapLow, WHen a range has a low value but is
        'has a high value that's higher than forRange's lower value but still beneath forRangve's upper value,
        'and OverlapHigh, blah blah blah... 

        ' The Edge case is what happens when a range contains forRange where:
        '       forRange's lower bound is equal to the range container's lower bound or
        '       forRange's upper bound is equal to the range container's upper bound or
        ' If containing-range's upper-bound = forRanges lower bound then they can reduce
        ' together (if the y values are equal but are not autoreduce, then they can throw 
        ' an exception).

        If (_guts.Count = 0) Then
            ' If it is an empty list, we don't need to check.
            If remove Then Return
            ' If it doesn't exist.. cool.

            ' If it is an empty list, there are no conflicts, so we can just shortcut the whole erosion process with
            ' a plain ole insert and we should return.
            _guts.Add(New KeyValuePair(Of DateRange, T)(If(safeDR, forRange, New DateRange(forRange)), newData))
            Return
        End If


        ' From here we will be going through bigger search and editing operations
        ' to remove this object when necessary.

        If (Not safeDR) Then ' If the range is to be internally controlled, then we need to make sure it is a unique object.
            ' forRange may be widened in place below and is then stored as a key. Unless the
            ' caller hands it over with safeDR, a private copy is taken so the caller's object is
            ' not changed.
            forRange = New DateRange(forRange)
        End If

        ' Conduct the erosion, addition, and conglomeration into a local list first 
        ' and then use that to make a new _guts (for thread-safety and also chance
        ' of self-comparisons in binarySearch causing undesired behavior:

        Dim workingList As New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(_guts.Count + 1)

        ' This mainly will just involve making sure regions are no longer overlapping:

        ' Remove is on a case-by-case basis; and it doesn't by default mean removing the exact DR
        '   that was passed in.

        ' There are still two cases for this: where the forRange is contained in the Range in question
        ' and does not attach to either side.  This is the easy case, it means the new data is to be
        ' changed to the dataArg field of that range.  The second case is harder: where the forRange'ds
        ' lower or higher bound intersects that of a current range.  forRange gets to save the value
        ' (of dataArg) for the region that is nearest to it, while the other region gets to keep the
        ' value that it has (so, another way of putting it is that, if they overalp and are not of
        ' equal value, then the value of forRange gets "pushed down" to the range without interrupting
        ' any other neighbors of those ranges.

        For i As Integer = 0 To (_guts.Count - 1)

            ' Each existing entry falls into exactly one of the cases below, tested in this order.
            ' Walking _guts from low to high keeps every piece added to workingList in ascending
            ' order.
            Dim rvp As KeyValuePair(Of DateRange, T) = _guts.Item(i)

            ' This case is checked first, so an entry lying wholly under forRange is dropped
            ' outright, both when overwriting and when removing. The split and trim cases below
            ' only see entries that stick out past forRange.
            If forRange.Contains(rvp.Key) Then
                ' Just do nothing (don't add anything, neither forRange or the range in guts)
                Continue For
            End If

            ' Entries do not overlap one another, so at most one entry can hold forRange. If
            ' AutoReduce is on and the value is the same, the Return above leaves the map exactly
            ' as it was, since _guts is only replaced at the end.
            If rvp.Key.Contains(forRange) Then

                ' Either it exists already, in which case we are done, or
                ' AutoReduce is turned off and it doesn't exist, in which case
                ' we are being asked to a subset of another dr that is
                ' identicle to one we already have... so there is nothing to do.
                '   Note that if autoReduce were on then lower <= upper value
                '   of forRange would be false and we would never get here.
                If _autoReduce AndAlso Not remove AndAlso
                _eqComp.Equals(newData, rvp.Value) Then Return

                ' When the existing entry strictly surrounds forRange, it is split around it and
                ' keeps its old value on each side. With old [L, U], new [a, b] and M =
                ' DateRange.MARGIN, the result is [L, a - M], [a, b], [b + M, U]. A side piece is
                ' skipped when its bound equals forRange's bound on that side.
                If (rvp.Key.Lower <> forRange.Lower) Then
                    workingList.Add(New KeyValuePair(Of DateRange, T)(
                    New DateRange(rvp.Key.Lower, forRange.Lower - DateRange.MARGIN, True),
                    rvp.Value))

                End If
                If (rvp.Key.Upper <> forRange.Upper) Then
                    workingList.Add(New KeyValuePair(Of DateRange, T)(
                        New DateRange(forRange.Upper + DateRange.MARGIN, rvp.Key.Upper, True),
                        rvp.Value))
                End If
                Continue For
            End If
            ' The entry starts below forRange and ends inside it, so it keeps only [its Lower,
            ' forRange.Lower - MARGIN]. With AutoReduce and an equal value, forRange instead grows
            ' down to the entry's Lower and absorbs it.
            If (rvp.Key.OverlapsLow(forRange)) Then

                If _autoReduce AndAlso Not remove AndAlso
                _eqComp.Equals(newData, rvp.Value) Then

                    ' If making the new range would cause an adjacent-reduction problem then:
                    forRange.Lower = rvp.Key.Lower
                Else
                    workingList.Add(New KeyValuePair(Of DateRange, T)(
                        New DateRange(rvp.Key.Lower, forRange.Lower - DateRange.MARGIN, True),
                        rvp.Value))
                End If
                Continue For
            End If
            ' This mirrors the low case. The entry keeps [forRange.Upper + MARGIN, its Upper], or
            ' with AutoReduce and an equal value forRange grows up to the entry's Upper and
            ' absorbs it.
            If (rvp.Key.OverlapsHigh(forRange)) Then

                If _autoReduce AndAlso Not remove AndAlso
                _eqComp.Equals(newData, rvp.Value) Then

                    ' If making the new range would cause an adjacent-reduction problem then:
                    forRange.Upper = rvp.Key.Upper
                Else
                    workingList.Add(New KeyValuePair(Of DateRange, T)(
                        New DateRange(forRange.Upper + DateRange.MARGIN, rvp.Key.Upper, True),
                        rvp.Value))
                End If
                Continue For
            End If

            ' Conglomeration (only within workingList.)

            ' So, when configured to do autoreduce, our algorithm will check and see 
            ' if the current object is adjacent to the new one and, if it is, instead
            ' of adding it to the working list, it simply erodes away the current and
            ' expands the new one to cover what it applies to.  If it compares and
            ' finds that something is adjacent to it, and isn't configured to be able
            ' to autoreduce, it will simply do a plain add and just put it and
            ' forRange that would normally go in the position to fill in together.
            If _autoReduce AndAlso Not remove AndAlso
            _eqComp.Equals(newData, rvp.Value) AndAlso
            rvp.Key.IsAdjacent(forRange) Then

                ' A disjoint entry with an equal value within MARGIN is swallowed. forRange widens
                ' to cover both, and the entry is not copied into workingList.
                forRange.SetLowerAndUpper(
                    MathExt.Min(rvp.Key.Lower, forRange.Lower),
                    MathExt.Max(rvp.Key.Upper, forRange.Upper), False)

            Else
                ' The existing key object is carried over as is, so workingList shares DateRange
                ' instances with the old _guts.
                workingList.Add(New KeyValuePair(Of DateRange, T)(rvp.Key, rvp.Value))
            End If

        Next

        ' Add the item into the list and replace _guts with the list.
        If Not remove Then
            ' DateRangeKVPComparer orders by key only, so a placeholder value of Nothing is enough
            ' to find the slot. forRange overlaps nothing left in workingList, so inserting there
            ' keeps the list sorted.
            Dim addToPos As Integer = Common.Collections.UtilFuncs.BinarySearch(CType(workingList, Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, T))), New KeyValuePair(Of DateRange, T)(forRange, Nothing), DateRangeKVPComparer.INSTANCE, 0, Integer.MaxValue).first
            ' With remove set this insert is skipped, which leaves a gap where forRange was.
            ' Removal is the same erosion as an overwrite, just without the new entry.
            workingList.Insert(addToPos, New KeyValuePair(Of DateRange, T)(forRange, newData))
        End If

        ' Replace _guts with the real list.
        _guts = workingList

        ' Done! Note that there is nothing further that we should do because
        ' if the new value places a new upper or lower bound on existent ranges,
        ' that erosion is already taken in account in this method.  If the value
        ' of a range were changed (say if autoreduce were turned on and we were 
        ' adding a range with the same value in-between larger ranges) then the 
        ' stuff that got messed up would have been fixed by the Reduce method,
        ' which (along with anything else in this method) the MCU body that
        ' calls this method (the add method, and before that the item setter)
        ' is expected to decide to call or not call.

    End Sub 'AlterDateRangeMap
#End Region 'Addition

#Region "Comparison"
    ''' <summary>
    ''' This is True when T is a class or interface, and it is decided once per closed type in the
    ''' shared constructor.
    ''' </summary>
    Private Shared ReadOnly CLASS_COMP As Boolean
    Private Shared ReadOnly DEF_COMP As IEqualityComparer(Of T)

    Private Shared Function DoEqComp(v1 As T, v2 As T, comparer As IEqualityComparer(Of T)) As Boolean
        Return If(CLASS_COMP, ClassEquals(v1, v2, comparer), StructureEquals(v1, v2, comparer))
    End Function

    ''' <summary>
    ''' Reference-equal values, including two Nothings, are equal without asking the comparer, so
    ''' the comparer only ever sees two non-Nothing values.
    ''' </summary>
    Private Shared Function ClassEquals(x As T, y As T, eqComp As IEqualityComparer(Of T)) As Boolean
        Dim vx As Object = x, vy As Object = y


        If vx Is vy Then
            ClassEquals = True
            Return ClassEquals
        End If

        If vx Is Nothing Then
            ClassEquals = vy Is Nothing
            Return ClassEquals
        End If

        If vy Is Nothing Then
            ClassEquals = False
            Return ClassEquals
        End If

        ClassEquals = eqComp.Equals(x, y)
    End Function

    Private Shared Function StructureEquals(x As T, y As T, eqComp As IEqualityComparer(Of T)) As Boolean
        StructureEquals = eqComp.Equals(x, y)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Equals(TryCast(obj, DateRangeMap(Of T)))
    End Function

    Public Overloads Function Equals(other As DateRangeMap(Of T)) As Boolean
        Equals = other IsNot Nothing AndAlso Me = other
    End Function

    ''' <summary>
    ''' Entries are compared in order, keys by DateRange.Equals and values with o1's comparer only,
    ''' so the result can depend on operand order when the comparers differ. A Nothing operand equals
    ''' only Nothing.
    ''' </summary>
    Public Shared Operator =(o1 As DateRangeMap(Of T), o2 As DateRangeMap(Of T)) As Boolean
        If o1 Is o2 Then Return True
        If o1 Is Nothing OrElse o2 Is Nothing Then Return False
        If Not o1.Count = o2.Count Then Return False

        Dim i1 As IEnumerator(Of KeyValuePair(Of DateRange, T)) = o1._guts.GetEnumerator
        ' i1 advances in step with the For Each over o2, and the equal counts keep it from running
        ' past its end.
        i1.MoveNext()
        For Each rvp2 In o2._guts
            Dim rvp1 As KeyValuePair(Of DateRange, T) = i1.Current
            If Not (rvp1.Key.Equals(rvp2.Key) AndAlso o1._eqComp.Equals(rvp2.Value, rvp1.Value)) Then
                Return False
            End If
            i1.MoveNext()
        Next
        Return True
    End Operator

    Public Shared Operator <>(o1 As DateRangeMap(Of T), o2 As DateRangeMap(Of T)) As Boolean
        Return Not o1 = o2
    End Operator

#End Region 'Comparison

#Region "Serialization"
    Public Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("_guts", _guts)
        info.AddValue("_autoReduce", _autoReduce)
        info.AddValue("_eqComp", _eqComp)
    End Sub

#End Region 'Serialization

#Region "IDictionary Implementation"
    ''' <summary>
    ''' This is True when key lies wholly inside one entry, not only on an exact match. Any
    ''' exception, including key being Nothing, yields False.
    ''' </summary>
    Public Function ContainsKey(ByVal key As DateRange) As Boolean Implements IDictionary(Of DateRange, T).ContainsKey, Common.Collections.IDictionary(Of DateRange, T).ContainsKey, Common.Collections.IReadOnlyDictionary(Of DateRange, T).ContainsKey
        Try
            Dim found As DateRange = FindMapEntry(key.Lower).Key
            If found Is Nothing Then Return False

            ' An entry that holds key.Lower but ends before key.Upper gives False, even when the
            ' next entry covers the rest.
            Return found.Contains(key.Upper)
        Catch ex As Exception
            Return False
        End Try
    End Function


    Default Public Property Item(ByVal key As DateRange) As T Implements IDictionary(Of DateRange, T).Item, Common.Collections.IDictionary(Of DateRange, T).Item
        Get
            ' The value comes from the one entry holding the whole key, so a key spanning two
            ' entries throws even though both exist.
            Dim found As KeyValuePair(Of DateRange, T) = FindItem(key)
            If found.Key Is Nothing Then
                Throw New ArgumentException("No entry exists for key " + key.ToString("F"))
            End If
            Return found.Value
        End Get
        Set(ByVal value As T)
            ' This always overwrites: overlapped entries are trimmed, split or dropped, and
            ' overlap never raises an exception.
            AlterDateRangeMap(key, value)
        End Set
    End Property

    Default Public Property Item(index As Integer) As KeyValuePair(Of DateRange, T) Implements IList(Of KeyValuePair(Of DateRange, T)).Item, Common.Collections.IList(Of KeyValuePair(Of DateRange, T)).Item
        Get
            Return _guts.Item(index)
        End Get
        Set(value As KeyValuePair(Of DateRange, T))
            Throw New ApplicationException("Cannot directly set the contents at a location in a DateRangeMap because of the need to keep it sorted.")
        End Set
    End Property

    Public ReadOnly Property ReadOnlyItem(ByVal key As DateRange) As T Implements IReadOnlyDateRangeMap(Of T).Item, Common.Collections.IReadOnlyDictionary(Of DateRange, T).Item
        Get
            Return Me.Item(key)
        End Get
    End Property

    Private ReadOnly Property ReadOnlyItem(index As Integer) As KeyValuePair(Of DateRange, T) Implements IReadOnlyDateRangeMap(Of T).Item, Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, T)).Item
        Get
            Return _guts.Item(index)
        End Get
    End Property

    Public Property ItemEqualityComparer As IEqualityComparer(Of T)
        Get
            Return _eqComp
        End Get
        Set(value As IEqualityComparer(Of T))
            ResetEqualityComparer(value)
        End Set
    End Property

    Private ReadOnly Property IReadOnlyDateRangeMap_ItemEqualityComparer As IEqualityComparer(Of T) Implements IReadOnlyDateRangeMap(Of T).ItemEqualityComparer
        Get
            Return _eqComp
        End Get
    End Property

    Default Public ReadOnly Property Item(
                                         d As DateTime) As T Implements IReadOnlyDateRangeMap(Of T).Item

        Get
            Dim res = FindMapEntry(d)
            If (res.Key Is Nothing) Then Throw New KeyNotFoundException("The date " &
            d.ToString() & " is not contained in any ranges in the map.")
            Return res.Value
        End Get
    End Property

    Public Sub Add(ByVal key As DateRange, ByVal value As T) Implements IDictionary(Of DateRange, T).Add
        ' This throws only when key sits inside a single existing entry. A key that partly
        ' overlaps entries is accepted and overwrites the overlapped dates, as the item setter
        ' does.
        If ContainsKey(key) Then Throw New ArgumentException("An entry with key " + key.ToString("F") + " already exists in the map.")
        AlterDateRangeMap(key, value)
    End Sub

    Public Function IntersectsAnyRanges(ByVal key As DateRange) As Boolean Implements IReadOnlyDateRangeMap(Of T).IntersectsAnyRanges
        For Each rvp As KeyValuePair(Of DateRange, T) In Me._guts
            If rvp.Key.Intersects(key) Then
                Return True
            End If
            ' Entries are sorted by Lower, so once one starts at or after key.Upper no later entry
            ' can reach key. That entry itself was already tested above.
            If rvp.Key.Lower >= key.Upper Then Return False
        Next
        'for objects that are in list already
        Return False

    End Function
    Public Function IsAdjacentToAnyRanges(ByVal key As DateRange) As Boolean Implements IReadOnlyDateRangeMap(Of T).IsAdjacentToAnyRanges

        For Each rvp As KeyValuePair(Of DateRange, T) In Me._guts
            If rvp.Key.IsAdjacent(key) Then
                Return True
            End If
            ' The same early exit applies as in IntersectsAnyRanges, and the entry that triggers
            ' it has already been tested.
            If rvp.Key.Lower >= key.Upper Then Return False
        Next

        Return False
    End Function

    ''' <summary>
    ''' This clears the dates of key from every entry they touch, whatever the values are, and is
    ''' True when any entry was dropped or trimmed.
    ''' </summary>
    Public Function Remove(ByVal key As DateRange) As Boolean Implements IDictionary(Of DateRange, T).Remove
        Dim oldGuts As Common.Collections.List(Of KeyValuePair(Of DateRange, T)) = Me._guts
        Me.AlterDateRangeMap(key, Nothing, True)

        If Me._guts.Count <> oldGuts.Count Then Return True
        ' Trimmed entries get new DateRange objects; untouched ones keep theirs.
        For i As Integer = 0 To Me._guts.Count - 1
            If Me._guts(i).Key IsNot oldGuts(i).Key Then Return True
        Next
        Return False
    End Function

    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of DateRange, T)).Clear
        _guts.Clear()
    End Sub

#Region "KeyValue Collection Access"


#Region "Readonly Keys"
    ''' <summary>
    ''' The wrapper holds the list object that is current at this call. AlterDateRangeMap and Reduce
    ''' replace that list, so a wrapper taken before them keeps showing the old entries.
    ''' </summary>
    ReadOnly Property ReadOnlyKeys() As Common.Collections.IReadOnlyCollection(Of DateRange) Implements Common.Collections.IReadOnlyDictionary(Of DateRange, T).Keys, Common.Collections.IDictionary(Of DateRange, T).Keys
        Get
            Return New KeyCollectionWrap(Of DateRange, T)(_guts)
        End Get
    End Property
#End Region 'Readonly keys

#Region "Unprotected Keys"

    ''' <summary>
    ''' This behaves like ReadOnlyKeys: the view is tied to the list object current at this call.
    ''' </summary>
    Public ReadOnly Property Keys() As ICollection(Of DateRange) Implements IDictionary(Of DateRange, T).Keys
        Get
            Return New KeyCollectionWrap(Of DateRange, T)(_guts)
        End Get
    End Property
#End Region 'Unprotected keys

#Region "TryGetValue"
    ''' <summary>
    ''' This follows the same rule as the DateRange indexer, but any exception, including a Nothing
    ''' key, yields False.
    ''' </summary>
    Public Function TryGetValue(ByVal key As DateRange, ByRef value As T) As Boolean Implements IDictionary(Of DateRange, T).TryGetValue, Common.Collections.IDictionary(Of DateRange, T).TryGetValue, Common.Collections.IReadOnlyDictionary(Of DateRange, T).TryGetValue
        Try
            Dim found As KeyValuePair(Of DateRange, T) = FindItem(key)
            If found.Key Is Nothing Then
                value = Nothing
                Return False
            End If
            value = found.Value
            Return True
        Catch ex As Exception
            value = Nothing
            Return False
        End Try
    End Function

#End Region 'Try Get Value

#Region "TryGetValue Exact"
    Public Function TryGetValueExact(ByVal key As DateRange, ByRef value As T) As Boolean Implements IReadOnlyDateRangeMap(Of T).TryGetValueExact
        Dim found As KeyValuePair(Of DateRange, T) = FindItem(key, True)
        If found.Key Is Nothing Then
            value = Nothing
            Return False
        Else
            value = found.Value
            Return True
        End If
    End Function
#End Region 'Try Get Value Exact

#Region "TryGetValue for a date"
    Public Function TryGetValue(ByVal d As DateTime, ByRef value As T) As Boolean Implements IReadOnlyDateRangeMap(Of T).TryGetValue
        Dim res As Pair(Of Integer, Boolean) = Search(d)
        If Not res.Second Then
            value = Nothing
            Return False
        Else
            value = _guts(res.First).Value
            Return True
        End If
    End Function
#End Region 'TryGetValue for a date

#End Region 'Key Values

#Region "MapEntry adjacent to a point."

    ''' <summary>
    ''' This returns the default pair, with Key Nothing, when no entry holds aroundDate, so callers
    ''' test Key for Nothing.
    ''' </summary>
    Public Function FindMapEntry(ByVal aroundDate As DateTime) As KeyValuePair(Of DateRange, T) Implements IReadOnlyDateRangeMap(Of T).FindMapEntry

        Dim res = Search(aroundDate)
        If Not res.second Then Return Nothing
        Return _guts(res.first)

    End Function

#End Region 'MapEntry adjacent to a point

#Region "MapEntry equal to or containing a range"

    ''' <summary>
    ''' This returns the default pair (Key Nothing) unless one entry holds both ends of forDR. With
    ''' exact set, that entry's range must also equal forDR.
    ''' </summary>
    Public Function FindItem(ByVal forDR As DateRange, Optional ByVal exact As Boolean = False) As KeyValuePair(Of DateRange, T) Implements IReadOnlyDateRangeMap(Of T).FindItem

        Dim res = Search(forDR.Lower)
        If Not res.Second Then
            Return Nothing
        End If

        ' Can find things outside the thing in question... make sure 
        ' the thing is inside the thing in question

        Dim kvp = _guts.Item(res.First)

        ' Search lands on the entry holding forDR.Lower, which may end before forDR.Upper.
        If Not kvp.Key.Contains(forDR.Upper) Then
            Return Nothing
        End If

        If exact AndAlso Not kvp.Key = forDR Then
            Return Nothing
        End If
        Return kvp

    End Function

#End Region 'MapEntry equal to or containing a range

#Region "If the Map is contains a key or a point"

    Public Function ContainsKeyExact(ByVal key As DateRange) As Boolean Implements IReadOnlyDateRangeMap(Of T).ContainsKeyExact
        Dim pr As Pair(Of Integer, Boolean) = Search(key.Lower)
        If Not pr.second Then Return False
        Return key = _guts(pr.first).Key
    End Function

    Public Function ContainsDate(ByVal d As DateTime) As Boolean Implements IReadOnlyDateRangeMap(Of T).ContainsDate
        Return Search(d).second
    End Function

#End Region 'If the Map contains a key

#Region "IDictionary Modification"
    ''' <summary>
    ''' The entry is removed without merging its former neighbours, even with AutoReduce on.
    ''' </summary>
    Public Sub RemoveAt(index As Integer) Implements IList(Of KeyValuePair(Of DateRange, T)).RemoveAt
        _guts.RemoveAt(index)
    End Sub
#End Region 'Modification

#Region "Manual Addition and Removal"
    ''' <summary>
    ''' The caller must ensure key overlaps no entry. Without AutoReduce nothing is checked, and the
    ''' entry goes into the slot found for key.Lower.
    ''' </summary>
    Public Sub AddNoConflict(ByVal key As DateRange, ByVal value As T, Optional ByVal safeDR As Boolean = False)
        If _autoReduce Then
            AddNoConflictReduce(key, value, safeDR)
        Else
            _guts.Insert(Search(key.Lower).first, New KeyValuePair(Of DateRange, T)(
                             If(safeDR, key, New DateRange(key)), value))
        End If
    End Sub

    ''' <summary>
    ''' The caller must ensure key starts after the last entry; no order check is made.
    ''' </summary>
    Public Sub AddLastNoConflict(ByVal key As DateRange, ByVal value As T, Optional ByVal safeDR As Boolean = False)
        If _autoReduce Then
            AddLastNoConflictReduce(key, value, safeDR)
        Else
            _guts.Add(New KeyValuePair(Of DateRange, T)(
             If(safeDR, key, New DateRange(key)), value))
        End If
    End Sub

#End Region 'Manual Addition and Removal

#Region "Values collection"
    ReadOnly Property ReadOnlyValues() As Common.Collections.IReadOnlyCollection(Of T) Implements Common.Collections.IReadOnlyDictionary(Of DateRange, T).Values, Common.Collections.IDictionary(Of DateRange, T).Values
        Get
            Return New ValueCollectionWrap(Of DateRange, T)(Me._guts)
        End Get
    End Property

    ''' <summary>
    ''' Like Keys, this view keeps reading the list that was current when it was taken.
    ''' </summary>
    Public ReadOnly Property Values() As ICollection(Of T) Implements IDictionary(Of DateRange, T).Values
        Get
            Return New ValueCollectionWrap(Of DateRange, T)(Me._guts)
        End Get
    End Property

    ''' <summary>
    ''' The sorted views are snapshots in range order, taken from the list current at this call.
    ''' </summary>
    Private ReadOnly Property SortedKeys() As Common.Collections.IReadOnlyList(Of DateRange) Implements Common.Collections.IReadOnlySortedDictionary(Of DateRange, T).Keys
        Get
            Return New Common.Collections.List(Of DateRange)(_guts.Select(Function(kvp) kvp.Key))
        End Get
    End Property

    Private ReadOnly Property SortedValues() As Common.Collections.IReadOnlyList(Of T) Implements Common.Collections.IReadOnlySortedDictionary(Of DateRange, T).Values
        Get
            Return New Common.Collections.List(Of T)(_guts.Select(Function(kvp) kvp.Value))
        End Get
    End Property

#End Region 'Values collection

#End Region 'Dictionary Implementation

#Region "Collection (sorted) Methods"

#Region "GetIndex"
    ''' <summary>
    ''' The position counts only if the stored value is also equal under _eqComp; otherwise the
    ''' result is -1.
    ''' </summary>
    Public Function IndexOf(item As KeyValuePair(Of DateRange, T)) As Integer _
      Implements IList(Of KeyValuePair(Of DateRange, T)).IndexOf, Common.Collections.IList(Of KeyValuePair(Of DateRange, T)).IndexOf, Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, T)).IndexOf

        Dim findAt = Search(item.Key)
        If Not findAt.Second Then Return -1

        Dim kvp = _guts(findAt.First)
        Return If(_eqComp.Equals(item.Value, kvp.Value), findAt.First, -1)
    End Function

    Public Function IndexOf(item As KeyValuePair(Of DateRange, T),
                            comparer As IEqualityComparer(Of KeyValuePair(Of DateRange, T))) As Integer Implements Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, T)).IndexOf

        For i As Integer = 0 To (Me._guts.Count - 1)
            Dim rvp As KeyValuePair(Of DateRange, T) = _guts.Item(i)
            If comparer.Equals(item, rvp) Then
                Return i
            End If
        Next

        Return -1
    End Function
#End Region 'GetIndex

#End Region 'Collection Methods


#Region "IOverlappableRangeMap Methods"


#Region "Break Into"
    ''' <summary>
    ''' The keys of both maps are walked together. Each step emits one range from the later Lower to
    ''' the earlier Upper, then advances whichever key ends first, or both on a tie. For example,
    ''' map1 {[a, d]} and map2 {[a, b], [c, d]} give [a, b] then [c, d].
    ''' </summary>
    Public Shared Function BreakIntoRanges(Of T1, T2)(ByVal drm1 As IReadOnlyDateRangeMap(Of T1), ByVal drm2 As IReadOnlyDateRangeMap(Of T2)) As Common.Collections.SortedIndexSet(Of DateRange)

        ' Each step advances at least one side, so drm1.Count + drm2.Count is enough capacity for
        ' every range added.
        Dim toRet As New Common.Collections.SortedIndexSet(Of DateRange)(drm1.Count + drm2.Count, Common.Collections.RangeComparer(Of DateTime, DateRange).INSTANCE)
        Dim map1KeyEnum, map2KeyEnum As IEnumerator(Of DateRange)

        ' Check for a special case where one or both enums are empty:
        If (drm1.Count = 0) Then
            ' With one map empty, the result is copies of the other map's keys.
            If (drm2.Count = 0) Then
                Return toRet
            Else
                For Each dr In drm2.Keys
                    toRet.Add(New DateRange(dr))
                Next
                Return toRet
            End If
        Else
            If (drm2.Count = 0) Then
                For Each dr In drm1.Keys
                    toRet.Add(New DateRange(dr))
                Next
                Return toRet
            End If
        End If

        ' Nope, both contain multiple keys.
        map1KeyEnum = drm1.Keys.GetEnumerator()
        map2KeyEnum = drm2.Keys.GetEnumerator()

        If Not map1KeyEnum.MoveNext() Then
            ' Note that the program shouldn't ever terminate here, because this is really to be used in a while situation
            ' where the initial situation has already established that both have data, so we should never get here...
            Throw New ApplicationError("Could not make an initial advance of the map 1 enumerator when it should have been possible.")
        End If
        If Not map2KeyEnum.MoveNext() Then
            Throw New ApplicationError("Could not make an initial advance of the map 2 enumerator when it should have been possible.")
        End If
        Dim canAdvance1 As Boolean = True, canAdvance2 As Boolean = True
        While (canAdvance1 Or canAdvance2)
            Dim d1 As DateRange = map1KeyEnum.Current, d2 As DateRange = map2KeyEnum.Current
            Dim m As DateTime = MathExt.Max(d1.Lower, d2.Lower)
            Dim compResult As Integer = d2.Upper.CompareTo(d1.Upper)
            ' A tie sets both flags, so both sides move on together.
            canAdvance2 = compResult <= 0
            canAdvance1 = compResult >= 0
            ' c is the smaller of the two Uppers.
            Dim c As DateTime = If(compResult < 0, d2.Upper, d1.Upper)

            toRet.Add(New DateRange(m, c, True))


            If canAdvance2 Then
                canAdvance2 = map2KeyEnum.MoveNext()
            End If
            If canAdvance1 Then
                canAdvance1 = map1KeyEnum.MoveNext()
            End If
        End While

        Return toRet
    End Function
#End Region 'Break Into

#End Region 'IOverlappableRangeMap Methods

#Region "Fields"

#Region "Const and Static Fields and constructor"
    ''' <summary>
    ''' Lists with fewer entries than this are scanned linearly instead of binary searched; both
    ''' give the same (index, found) result.
    ''' </summary>
    Private Shared ReadOnly BS_THRESHOLD As Integer = 8

#End Region 'Const and Static Fields

#Region "Constructors and supporting code and objects"


#Region "Equality Overloads"
    Private Function ResetEqualityComparer(ByVal toEqComp As IEqualityComparer(Of T)) As IEqualityComparer(Of T)
        ' Nothing selects EqualityComparer(Of T).Default, so _eqComp is never Nothing after this.
        _eqComp = If(toEqComp, DateRangeMap(Of T).DEF_COMP)
        Return _eqComp
    End Function

#End Region 'Equality Overloads

#End Region 'Constructors and supporting code and objects

#End Region 'Fields

#Region "Searching for the index"

#Region "Search For"
    ''' <summary>
    ''' Every Search overload returns (index, found). When found is True, the entry at index holds
    ''' the target. Otherwise index is the slot where the target would be inserted, which is Count
    ''' when the target lies past every entry.
    ''' </summary>
    Private Function Search(ByVal toFind As DateRange) As Pair(Of Integer, Boolean)
        Return If(_guts.Count < BS_THRESHOLD, LinearSearch(toFind), BinarySearch(toFind))
    End Function
    Private Function Search(ByVal toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)
        Return If(_guts.Count < BS_THRESHOLD, LinearSearch(toFind), BinarySearch(toFind))
    End Function
    Private Function Search(ByVal toFind As DateTime) As Pair(Of Integer, Boolean)
        Return If(_guts.Count < BS_THRESHOLD, LinearSearch(toFind), BinarySearch(toFind))
    End Function
#End Region 'Search For

#Region "Linear Search for"
    Private Function LinearSearch(ByVal toFind As DateRange) As Pair(Of Integer, Boolean)
        Return LinearSearch(New KeyValuePair(Of DateRange, T)(toFind, Nothing))
    End Function

    ''' <summary>
    ''' This returns the first entry that does not sort before toFind under the key comparer, with
    ''' found set when they compare equal. What counts as equal is decided by RangeComparer.
    ''' </summary>
    Private Function LinearSearch(ByVal toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)
        For i As Integer = 0 To (_guts.Count - 1)
            Dim currRVP As KeyValuePair(Of DateRange, T) = _guts(i)
            Dim compRslt As Integer = DateRangeKVPComparer.INSTANCE.Compare(toFind, currRVP)
            If compRslt < 1 Then
                Return New Pair(Of Integer, Boolean)(i, compRslt = 0)
            End If
        Next

        Return New Pair(Of Integer, Boolean)(_guts.Count, False)
    End Function
    ''' <summary>
    ''' Worked case with entries [a, b] and [c, d]: x between a and b gives (0, True), x = c gives
    ''' (1, True), and b &lt; x &lt; c gives (1, False).
    ''' </summary>
    Private Function LinearSearch(ByVal toFind As DateTime) As Pair(Of Integer, Boolean)
        Dim lc As Integer = _guts.Count
        For i As Integer = 0 To (lc - 1)
            Dim currDr As DateRange = _guts.Item(i).Key
            Dim compRslt As Integer = toFind.CompareTo(currDr.Lower)
            ' Earlier entries all ended before toFind, so being at or before this Lower means
            ' toFind sits in the gap before this entry, or exactly on its Lower.
            If compRslt < 1 Then
                Return New Pair(Of Integer, Boolean)(i, compRslt = 0)
            End If
            If toFind <= currDr.Upper Then
                Return New Pair(Of Integer, Boolean)(i, True)
            End If
        Next

        Return New Pair(Of Integer, Boolean)(lc, False)
    End Function
#End Region 'Linear Search

#Region "Binary Search for"
    Private Function BinarySearch(ByVal toFind As DateRange) As Pair(Of Integer, Boolean)
        Return BinarySearch(New KeyValuePair(Of DateRange, T)(toFind, Nothing))
    End Function
    Private Function BinarySearch(ByVal toFind As KeyValuePair(Of DateRange, T)) As Pair(Of Integer, Boolean)

        ' Need to go through and compare possible doubles.

        Return Common.Collections.UtilFuncs.BinarySearch(CType(_guts, Common.Collections.IReadOnlyList(Of KeyValuePair(Of DateRange, T))), toFind, DateRangeKVPComparer.INSTANCE, 0, Integer.MaxValue)

    End Function

    ''' <summary>
    ''' This gives the same result as LinearSearch(DateTime). The first and last entries are checked
    ''' up front so the loop can keep two facts: entries before low end before toFind, and the entry
    ''' at high starts after it.
    ''' </summary>
    Private Function BinarySearch(ByVal toFind As DateTime) As Pair(Of Integer, Boolean)
        If _guts.Count = 0 Then Return MakePair(0, False)

        Dim low As Integer = 0
        Dim lowRes As Integer = _guts.Item(low).Key.Lower.CompareTo(toFind)
        ' If the first entry starts at or after toFind, nothing precedes toFind. found is True
        ' only on an exact hit on that entry's Lower.
        If lowRes >= 0 Then Return MakePair(low, lowRes = 0)
        Dim high As Integer = _guts.Count - 1

        Dim highDr As DateRange = _guts.Item(high).Key
        Dim highRes As Integer = highDr.Upper.CompareTo(toFind)


        ' toFind lies past the last entry, so the slot is Count.
        If highRes < 0 Then Return MakePair(high + 1, False)
        ' this could be equals, in which case we don't care... we need the 
        ' earliest one that we can find.
        If highRes = 0 OrElse highDr.Lower.CompareTo(toFind) <= 0 Then Return MakePair(high, True)
        highDr = Nothing

        While (low < high)
            ' Taking low plus half the distance, rather than (low + high) / 2, keeps the sum from
            ' overflowing Integer.
            Dim mid As Integer = low + ((high - low) >> 1)
            Dim midDr As DateRange = _guts.Item(mid).Key
            Dim midRes As Integer = midDr.Lower.CompareTo(toFind)

            ' this could be equals, in which case we don't care... we need the 
            ' earliest one that we can find.
            If midRes = 0 Then Return MakePair(mid, True)


            If midRes = 1 Then
                ' If we have a starting point > to find, then we don't care.
                high = mid
            ElseIf midDr.Upper < toFind Then
                low = mid + 1
            Else
                ' this could be equals, in which case we don't care... we need the 
                ' earliest one that we can find.
                midDr = Nothing
                Return MakePair(mid, True)
            End If
        End While

        ' When low meets high, no entry holds toFind, and low is the first entry that starts after
        ' it.
        Return MakePair(low, False)
    End Function 'BinarySearch(toFind As DateTime)

#End Region 'Binary Search

#End Region 'Searching for index

#Region "Construction and initialization"

#Region "Initialization Functions"
    Shared Sub New()
        DEF_COMP = EqualityComparer(Of T).[Default]
        Dim tType As Type = GetType(T)
        ' An interface-typed T holds references, so its values can be Nothing just like a class.
        CLASS_COMP = tType.IsClass OrElse tType.IsInterface
    End Sub

#End Region 'Initialization Functions

#Region "Constructors"
    Public Sub New(Optional ByVal autoReduce As Boolean = True)
        Me.New(0, autoReduce)
    End Sub

    Public Sub New(ByVal eqComp As IEqualityComparer(Of T))
        Me.New(0, True, eqComp)
    End Sub

    Public Sub New(ByVal initCap As Integer, Optional ByVal autoReduce As Boolean = True)
        Me.New(initCap, autoReduce, Nothing)
    End Sub

    Public Sub New(ByVal initCap As Integer, ByVal eqComp As IEqualityComparer(Of T))
        Me.New(initCap, True, eqComp)
    End Sub
    Public Sub New(ByVal initCap As Integer, ByVal autoReduce As Boolean, ByVal eqComp As IEqualityComparer(Of T))
        ResetEqualityComparer(eqComp)
        _autoReduce = autoReduce
        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(initCap)
    End Sub

    Public Sub New(ByVal copy As IReadOnlyDateRangeMap(Of T), Optional ByVal autoReduce As Boolean = True)
        ResetEqualityComparer(Nothing)
        _autoReduce = autoReduce

        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(copy)

        If (_autoReduce) Then
            Reduce()
        End If
    End Sub
    Public Sub New(ByVal copy As IReadOnlyDateRangeMap(Of T), ByVal eqComp As IEqualityComparer(Of T))
        _autoReduce = True
        ResetEqualityComparer(eqComp)

        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(copy)

        If (_autoReduce) Then
            Reduce()
        End If
    End Sub
    Public Sub New(ByVal copy As IReadOnlyDateRangeMap(Of T), ByVal autoReduce As Boolean, ByVal eqComp As IEqualityComparer(Of T))
        _autoReduce = autoReduce
        ' The comparer is set before Reduce, which uses it to decide merges.
        ResetEqualityComparer(eqComp)

        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(copy)

        If (_autoReduce) Then
            Reduce()
        End If
    End Sub


    Public Sub New(ByVal copy As DateRangeMap(Of T))
        Me.New(copy, copy._autoReduce, copy._eqComp)
    End Sub
    Public Sub New(ByVal copy As DateRangeMap(Of T), ByVal autoReduce As Boolean)
        Me.New(copy, autoReduce, copy._eqComp)
    End Sub
    Public Sub New(ByVal copy As DateRangeMap(Of T), ByVal autoReduce As Boolean, ByVal eqComp As IEqualityComparer(Of T))
        _autoReduce = autoReduce
        ResetEqualityComparer(eqComp)

        ' The keys are copied too, so merges that widen keys in place leave the source's ranges alone.
        _guts = New Common.Collections.List(Of KeyValuePair(Of DateRange, T))(copy._guts.Count)
        For Each rvp In copy._guts
            _guts.Add(New KeyValuePair(Of DateRange, T)(New DateRange(rvp.Key), rvp.Value))
        Next

        ' A source that was already reducing is taken as merged, so Reduce runs only when
        ' switching reduction on. Entries that are equal only under a new eqComp then stay
        ' separate.
        If Not copy._autoReduce AndAlso _autoReduce Then
            Reduce()
        End If
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Try
            _guts = DirectCast(info.GetValue("_guts", GetType(Common.Collections.List(Of KeyValuePair(Of DateRange, T)))), Common.Collections.List(Of KeyValuePair(Of DateRange, T)))
            _autoReduce = info.GetBoolean("_autoReduce")
            _eqComp = DirectCast(info.GetValue("_eqComp", GetType(IEqualityComparer(Of T))), IEqualityComparer(Of T))
        Catch ex As Exception
            ' If the short names are missing from the stream, the type-qualified member names are
            ' read instead. GetObjectData writes only the short names.
            _guts = DirectCast(info.GetValue("DateRangeMap`1+_guts", GetType(Common.Collections.List(Of KeyValuePair(Of DateRange, T)))), Common.Collections.List(Of KeyValuePair(Of DateRange, T)))
            _autoReduce = info.GetBoolean("DateRangeMap`1+_autoReduce")
            _eqComp = DirectCast(info.GetValue("DateRangeMap`1+_eqComp", GetType(IEqualityComparer(Of T))), IEqualityComparer(Of T))
        End Try
    End Sub 'New

#End Region 'Constructors

#End Region 'Construction and initialization

#Region "Collection wrapping classes"
#Region "Generic Key/Value Collection Wrappers"

    'For Both Keys and Values

    Private Class KeyCollectionWrap(Of KeyT, ValT)
        Implements Common.Collections.ICollection(Of KeyT)
        Private Class Enumerator
            Implements IEnumerator(Of KeyT)
            Private ReadOnly _guts As IEnumerator(Of KeyValuePair(Of KeyT, ValT))

            Public ReadOnly Property Current As KeyT Implements IEnumerator(Of KeyT).Current
                Get
                    Return _guts.Current.Key
                End Get
            End Property

            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Me.Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Return _guts.MoveNext()
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                _guts.Reset()
            End Sub

            ' IDisposable
            Private _disposedValue As Boolean = False        ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not Me._disposedValue Then
                    If disposing Then
                    End If
                End If
                Me._disposedValue = True
            End Sub

#Region " IDisposable Support "
            ' This code added by Visual Basic to correctly implement the disposable pattern.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

            Public Sub New(ByVal wrapped As IEnumerator(Of KeyValuePair(Of KeyT, ValT)))
                _guts = wrapped
            End Sub

        End Class

        ''' <summary>
        ''' This is a read-only view over the list passed in, and Contains scans every entry.
        ''' </summary>
        Private ReadOnly _guts As Common.Collections.ICollection(Of KeyValuePair(Of KeyT, ValT))
        Public Function Contains(item As KeyT) As Boolean Implements ICollection(Of KeyT).Contains, Common.Collections.ICollection(Of KeyT).Contains, Common.Collections.IReadOnlyCollection(Of KeyT).Contains
            Return Contains(item, EqualityComparer(Of KeyT).Default)
        End Function
        Public Function Contains(item As KeyT, comparer As IEqualityComparer(Of KeyT)) As Boolean Implements Common.Collections.IReadOnlyCollection(Of KeyT).Contains
            If comparer Is Nothing Then comparer = EqualityComparer(Of KeyT).Default

            For Each kvp In _guts
                If comparer.Equals(kvp.Key, item) Then Return True
            Next
            Return False
        End Function

        Public ReadOnly Property Count As Integer Implements ICollection(Of KeyT).Count, Common.Collections.ICollection(Of KeyT).Count, IReadOnlyCollection(Of KeyT).Count
            Get
                Return Me._guts.Count
            End Get
        End Property

        Public Sub CopyTo(array() As KeyT, arrayIndex As Integer) Implements ICollection(Of KeyT).CopyTo, Common.Collections.IReadOnlyCollection(Of KeyT).CopyTo
            For Each kvp In _guts
                array(arrayIndex) = kvp.Key
                arrayIndex += 1
            Next
        End Sub

        Public Sub Add(item As KeyT) Implements ICollection(Of KeyT).Add
            Throw New NotSupportedException("Cannot add items to the collection returned from the ""Keys"" property of a dictionary.")
        End Sub

        Public Sub Clear() Implements ICollection(Of KeyT).Clear
            Throw New NotSupportedException("Cannot clear the items of the collection returned from the ""Keys"" property of a dictionary.")
        End Sub

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyT).IsReadOnly
            Get
                Return True
            End Get
        End Property

        Public Function Remove(item As KeyT) As Boolean Implements ICollection(Of KeyT).Remove
            Throw New NotSupportedException("Cannot remove items from the collection returned from the ""Keys"" property of a dictionary.")
        End Function

        Public Function GetEnumerator() As IEnumerator(Of KeyT) Implements IEnumerable(Of KeyT).GetEnumerator
            Return New Enumerator(Me._guts.GetEnumerator)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function
        Public Sub New(ByVal wrapped As Common.Collections.ICollection(Of KeyValuePair(Of KeyT, ValT)))
            _guts = wrapped
        End Sub
    End Class

    ''' <summary>
    ''' This is a read-only view over the list passed in, and Contains scans every value.
    ''' </summary>
    Private Class ValueCollectionWrap(Of KeyT, ValT)
        Implements Common.Collections.ICollection(Of ValT)
        Private Class Enumerator
            Implements IEnumerator(Of ValT)
            Private ReadOnly _guts As IEnumerator(Of KeyValuePair(Of KeyT, ValT))

            Public ReadOnly Property Current As ValT Implements IEnumerator(Of ValT).Current
                Get
                    Return _guts.Current.Value
                End Get
            End Property

            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Me.Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Return _guts.MoveNext()
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                _guts.Reset()
            End Sub

            ' IDisposable
            Private _disposedValue As Boolean = False        ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not Me._disposedValue Then
                    If disposing Then
                    End If
                End If
                Me._disposedValue = True
            End Sub

#Region " IDisposable Support "
            ' This code added by Visual Basic to correctly implement the disposable pattern.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

            Public Sub New(ByVal wrapped As IEnumerator(Of KeyValuePair(Of KeyT, ValT)))
                _guts = wrapped
            End Sub

        End Class

        Private ReadOnly _guts As Common.Collections.ICollection(Of KeyValuePair(Of KeyT, ValT))

        Public Function Contains(item As ValT) As Boolean Implements ICollection(Of ValT).Contains, Common.Collections.ICollection(Of ValT).Contains, Common.Collections.IReadOnlyCollection(Of ValT).Contains
            Return Contains(item, EqualityComparer(Of ValT).Default)
        End Function
        Public Function Contains(item As ValT, comparer As IEqualityComparer(Of ValT)) As Boolean Implements Common.Collections.IReadOnlyCollection(Of ValT).Contains
            If comparer Is Nothing Then comparer = EqualityComparer(Of ValT).Default

            For Each kvp In _guts
                If comparer.Equals(kvp.Value, item) Then Return True
            Next
            Return False
        End Function

        Public ReadOnly Property Count As Integer Implements ICollection(Of ValT).Count, Common.Collections.ICollection(Of ValT).Count, IReadOnlyCollection(Of ValT).Count
            Get
                Return Me._guts.Count
            End Get
        End Property

        Public Sub CopyTo(array() As ValT, arrayIndex As Integer) Implements ICollection(Of ValT).CopyTo, Common.Collections.IReadOnlyCollection(Of ValT).CopyTo
            For Each kvp In _guts
                array(arrayIndex) = kvp.Value
                arrayIndex += 1
            Next
        End Sub

        Public Sub Add(item As ValT) Implements ICollection(Of ValT).Add
            Throw New NotSupportedException("Cannot add items to the collection returned from the ""Keys"" property of a dictionary.")
        End Sub

        Public Sub Clear() Implements ICollection(Of ValT).Clear
            Throw New NotSupportedException("Cannot clear the items of the collection returned from the ""Keys"" property of a dictionary.")
        End Sub

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of ValT).IsReadOnly
            Get
                Return True
            End Get
        End Property

        Public Function Remove(item As ValT) As Boolean Implements ICollection(Of ValT).Remove
            Throw New NotSupportedException("Cannot remove items from the collection returned from the ""Keys"" property of a dictionary.")
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ValT) Implements IEnumerable(Of ValT).GetEnumerator
            Return New Enumerator(Me._guts.GetEnumerator)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function
        Public Sub New(ByVal wrapped As Common.Collections.ICollection(Of KeyValuePair(Of KeyT, ValT)))
            _guts = wrapped
        End Sub

    End Class

#End Region 'Generic key/value collection wrappers

#Region "DateTime Range Comparer"

    ''' <summary>
    ''' Pairs are ordered and equated by key alone, ignoring values, which lets searches pass
    ''' Nothing as a placeholder value.
    ''' </summary>
    Private Class DateRangeKVPComparer
        Implements IComparer(Of KeyValuePair(Of DateRange, T)),
            IEqualityComparer(Of KeyValuePair(Of DateRange, T))

        Public Shared ReadOnly INSTANCE As New DateRangeKVPComparer
        Public Function Compare(x As KeyValuePair(Of DateRange, T), y As KeyValuePair(Of DateRange, T)) As Integer Implements IComparer(Of KeyValuePair(Of DateRange, T)).Compare
            Return Common.Collections.RangeComparer(Of DateTime, DateRange).INSTANCE.Compare(x.Key, y.Key)
        End Function
        Public Overloads Function Equals(x As KeyValuePair(Of DateRange, T), y As KeyValuePair(Of DateRange, T)) As Boolean Implements IEqualityComparer(Of KeyValuePair(Of DateRange, T)).Equals
            Return x.Key.Equals(y.Key)
        End Function
        Public Overloads Function GetHashCode(obj As KeyValuePair(Of DateRange, T)) As Integer Implements IEqualityComparer(Of KeyValuePair(Of DateRange, T)).GetHashCode
            Return obj.Key.GetHashCode
        End Function

    End Class 'DateRangeComparer

#End Region 'DateTime Range Comparer

#End Region 'Collection wrapping classes

End Class 'DateTimeRangeMap
