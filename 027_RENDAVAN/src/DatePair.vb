''' <summary>
''' A start and an end date that bound one range of a time frame, such as one period. A value type:
''' copies never share state, so a range kept as a dictionary key cannot change under it. Equality,
''' hashing and Comparer all use both dates exactly; Contains tests whether one range lies within
''' another.
''' </summary>
<Serializable()> _
Public Structure DatePair
    Implements IEquatable(Of DatePair)

    ''' <summary>
    ''' Orders ranges by start date, then by end date. Two ranges compare equal only when both dates
    ''' are equal, so sorted lookups find exact ranges only.
    ''' </summary>
    <Serializable()> _
    Public NotInheritable Class Comparer
        Implements IComparer(Of DatePair)

        Public Shared ReadOnly INSTANCE As New Comparer()

        Public Function Compare(ByVal x As DatePair, ByVal y As DatePair) As Integer Implements IComparer(Of DatePair).Compare
            Dim result As Integer = Date.Compare(x._start, y._start)
            If result <> 0 Then Return result
            Return Date.Compare(x._end, y._end)
        End Function

        Private Sub New()
        End Sub
    End Class

    Private _start As Date
    Private _end As Date

    ' Purpose: the first date and time in the range
    Public ReadOnly Property StartDate() As Date
        Get
            Return _start
        End Get
    End Property

    ' Purpose: the last date and time in the range
    Public ReadOnly Property EndDate() As Date
        Get
            Return _end
        End Get
    End Property

    ''' <summary>
    ''' True when the given range lies wholly within this one, ends included. Every range contains
    ''' itself.
    ''' </summary>
    Public Function Contains(ByVal other As DatePair) As Boolean
        Return _start <= other._start AndAlso other._end <= _end
    End Function

    ''' <summary>
    ''' Sets both dates in place. Called on a field, it changes that field; a copy held elsewhere
    ''' keeps its old dates.
    ''' </summary>
    Friend Sub Reset(ByVal startDate As Date, ByVal endDate As Date)
        _start = startDate
        _end = endDate
    End Sub

    Public Overloads Function Equals(ByVal other As DatePair) As Boolean Implements IEquatable(Of DatePair).Equals
        Return _start = other._start AndAlso _end = other._end
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return TypeOf obj Is DatePair AndAlso Equals(DirectCast(obj, DatePair))
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Shifting, unlike multiplying, cannot overflow.
        Return (_start.Ticks Xor (_end.Ticks << 7)).GetHashCode()
    End Function

    Public Shared Operator =(ByVal left As DatePair, ByVal right As DatePair) As Boolean
        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(ByVal left As DatePair, ByVal right As DatePair) As Boolean
        Return Not left.Equals(right)
    End Operator

    ''' <summary>
    ''' Writes the range as "[start, end]" with the dates in the current culture's general format.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "[" & _start.ToString() & ", " & _end.ToString() & "]"
    End Function

    Public Sub New(ByVal startDate As Date, ByVal endDate As Date)
        _start = startDate
        _end = endDate
    End Sub
End Structure
