''' <summary>
''' Encpsulates an inclusive range of elements of type T.  The elements must support
''' the IComparable interface, and implement the CompareTo method.
''' </summary>
<Serializable()>
Partial Public Class Range(Of T As IComparable(Of T))
    Implements IEquatable(Of Range(Of T))

    '''
    ''' Properties
    '''
    Private _lower As T
    Private _upper As T

    ''' <summary>
    ''' Access the lower end of the range.
    ''' </summary>
    ''' <value>The low value in the range.</value>
    ''' <remarks>Setting this may adjust the upper value, to ensure that it remains above the lower value.</remarks>
    Public Property Lower As T
        Get
            Return _lower
        End Get
        Set(ByVal value As T)
            ' Normalize runs after every single-bound assignment, so setting one bound can move
            ' the other.
            _lower = value
            Normalize()
        End Set
    End Property

    ''' <summary>
    ''' Access the high value in the range.
    ''' </summary>
    ''' <value>The high value in the range.</value>
    ''' <remarks>Setting this may adjust the lower value, to ensure that it remains below the high value.</remarks>
    Public Property Upper As T
        Get
            Return _upper
        End Get
        Set(ByVal value As T)
            _upper = value
            Normalize()
        End Set
    End Property

    ''' <summary>
    ''' Forces setting lower to the first entry in the pair and upper to the second, regardless of cost.
    ''' </summary>
    ''' <param name="fromPair"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <seealso cref="CopyFromPair(Of T1 As T, T2 As T)"/>
    Public Shared Function CreateFromPair(Of T1 As T, T2 As T)(ByVal fromPair As Pair(Of T1, T2)) As Range(Of T)
        ' Passing False makes the new range run Normalize on the pair's values.
        Return New Range(Of T)(CType(fromPair.First, T), CType(fromPair.Second, T), False)
    End Function

    ''' <summary>
    ''' Forces setting lower and upper from other, regardless of the cost.
    ''' </summary>
    ''' <param name="fromRng"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <seealso cref="CopyFromRange(Of T1 As T)"/>
    Public Shared Function CreateFromRange(Of T1 As {T, IComparable(Of T1)})(ByVal fromRng As Range(Of T1)) As Range(Of T)
        Return New Range(Of T)(CType(fromRng.Lower, T), CType(fromRng.Upper, T), False)
    End Function

    ''' <summary>
    ''' Forces setting lower to the first entry in the pair and upper to the second.
    ''' </summary>
    ''' <param name="fromPair"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <see cref="CreateFromPair(Of T1 As T, T2 As T)">CreateFromPair</see>
    Public Function CopyFromPair(Of T1 As T, T2 As T)(ByVal fromPair As Pair(Of T1, T2)) As Range(Of T)
        Return SetLowerAndUpper(CType(fromPair.First, T), CType(fromPair.Second, T), False)
    End Function

    ''' <summary>
    ''' Forces setting lower and upper from other.
    ''' </summary>
    ''' <param name="fromRng"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <see cref="CreateFromRange(Of T1 As T)">CreateFromRange</see>
    Public Function CopyFromRange(Of T1 As {T, IComparable(Of T1)})(ByVal fromRng As Range(Of T1)) As Range(Of T)
        ' Fields are set directly, skipping Normalize, so the bounds are kept exactly as fromRng
        ' stores them.
        _lower = CType(fromRng._lower, T)
        _upper = CType(fromRng._upper, T)
        Return Me
    End Function

    ''' <summary>
    ''' Set the lower and upper locaitons of the range.
    ''' </summary>
    ''' <param name="newLow"></param>
    ''' <param name="newUpp"></param>
    ''' <param name="normal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetLowerAndUpper(ByVal newLow As T, ByVal newUpp As T, Optional ByVal normal As Boolean = False) As Range(Of T)
        _lower = newLow
        _upper = newUpp
        ' Normalize runs unless normal is True, so True means the caller vouches the bounds are
        ' already in order and they are stored untouched.
        Return If(normal, Me, Normalize())
    End Function

    ''' <summary>
    ''' Determine if the passed value is within the range specified by the low and high points.
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns>True if the value is within range.
    ''' False If the value is less than lower or greater than upper.</returns>
    ''' <remarks>Usees the CompareTo method of the template instance to make the decision.  If
    ''' equals high or low return true, otherwise returns CompVal(v,low) = 1 And CompVal(v,low) = -1.</remarks>
    Public Function Contains(ByVal v As T) As Boolean
        ' Both tests allow equality, so the range is inclusive: [2, 5] contains 2 and 5 but not 6.
        ' Testing against 1 and -1 still works when CompareTo returns larger magnitudes.
        Return _lower.CompareTo(v) < 1 AndAlso _upper.CompareTo(v) > -1
    End Function
    Public Overrides Function ToString() As String
        Return "[" & _lower.ToString & ", " & _upper.ToString & "]"
    End Function

    Public Function Overlaps(Of T1 As {T, IComparable(Of T1)})(ByVal r As Range(Of T1)) As Boolean
        'there is an overlap iff the low point in one is inside the bounds of the other.
        Return OverlapsLow(r) OrElse OverlapsHigh(r)
    End Function

    Private Function OverlapsLow(Of T1 As {T, IComparable(Of T1)})(ByVal r As Range(Of T1)) As Boolean
        Return Contains(r.Lower)
    End Function
    Private Function OverlapsHigh(Of T1 As {T, IComparable(Of T1)})(ByVal r As Range(Of T1)) As Boolean
        Return _lower.CompareTo(r.Lower) >= 0 AndAlso _lower.CompareTo(r.Upper) <= 0
    End Function
    ''' <summary>
    ''' Swaps the bounds where the lower lies above the upper.
    ''' </summary>
    Private Function Normalize() As Range(Of T)
        If _lower.CompareTo(_upper) > 0 Then
            Dim tmp As T = _lower
            _lower = _upper
            _upper = tmp
        End If
        Return Me
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' TryCast yields Nothing for any other type, which makes the result False.
        Return Equals(TryCast(obj, Range(Of T)))
    End Function
    Public Overloads Function Equals(ByVal other As Range(Of T)) As Boolean Implements IEquatable(Of Range(Of T)).Equals
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Shared Operator =(ByVal o1 As Range(Of T), ByVal o2 As Range(Of T)) As Boolean
        If o1 Is Nothing OrElse o2 Is Nothing Then Return o1 Is o2
        Return o1._lower.CompareTo(o2._lower) = 0 AndAlso o1._upper.CompareTo(o2._upper) = 0
    End Operator

    Public Shared Operator <>(ByVal o1 As Range(Of T), ByVal o2 As Range(Of T)) As Boolean
        Return Not (o1 = o2)
    End Operator

    Public Shared Narrowing Operator CType(ByVal rng As Range(Of T)) As Pair(Of T, T)
        Return New Pair(Of T, T)(rng._lower, rng._upper)
    End Operator

    Public Function SplitCreate(ByVal at As T) As Range(Of T)()
        If Contains(at) Then
            Return Split(at)
        End If

        If at.Equals(_lower) OrElse at.Equals(_upper) Then
            Return New Range(Of T)() {Me}
        End If

        ' Here at lies outside the range, and the gap to the nearer bound becomes its own range.
        ' For [5, 8], at 2 gives {[2, 5], [5, 8]} and at 10 gives {[5, 8], [8, 10]}.
        If _lower.CompareTo(at) > 0 Then
            Return New Range(Of T)() {New Range(Of T)(at, _lower, False), Me}
        Else
            Return New Range(Of T)() {Me, New Range(Of T)(_upper, at, False)}
        End If
    End Function

    Public Function Split(ByVal at As T) As Range(Of T)()
        If Contains(at) AndAlso Not at.Equals(_lower) AndAlso Not at.Equals(_upper) Then
            ' Only a strictly interior point splits, and both halves keep at as an endpoint, so
            ' [2, 8] split at 5 gives [2, 5] and [5, 8].
            Return New Range(Of T)() {New Range(Of T)(_lower, at), New Range(Of T)(at, _upper)}
        End If
        ' An endpoint or outside point returns this same instance, not a copy.
        Return New Range(Of T)() {Me}
    End Function


    '''
    ''' Constructors
    '''
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Create a range of the specified values.
    ''' Does no optimization of the data.
    ''' </summary>
    Public Sub New(ByVal lower As T, ByVal upper As T, Optional ByVal normal As Boolean = False)
        SetLowerAndUpper(lower, upper, normal)
    End Sub
    Public Sub New(ByVal copy As Range(Of T))
        ' Copies the bounds as stored without calling Normalize.
        _lower = copy._lower
        _upper = copy._upper
    End Sub
    Public Sub New(ByVal fromPair As Pair(Of T, T))
        _lower = fromPair.First
        _upper = fromPair.Second
        ' Unlike the copy constructor, a pair is normalized after assignment.
        Normalize()
    End Sub
End Class
