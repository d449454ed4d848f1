''' <summary>
''' A special <see cref="IComparer(Of T)"/> that uses a special order in which the elements should be sorted.
''' </summary>
''' <typeparam name="T">The type of the elements that should be compared.</typeparam>
<Serializable()>
Public Class SpecificOrderComparer(Of T)
    Inherits Common.Util.ReferenceEqualityComparer(Of T)
    Implements Generic.IComparer(Of T)

    ''' <summary>
    ''' Maps each inserted item to its rank of first insertion.
    ''' </summary>
    Private _orderMap As Dictionary(Of T, Integer)
    Private _hiIndex As Integer = 0
    ''' <summary>
    ''' Both items must have been inserted, or the lookup throws. For example, after inserting b
    ''' and then a, Compare(b, a) is 0.CompareTo(1), which is -1.
    ''' </summary>
    Public Function Compare(x As T, y As T) As Integer Implements Generic.IComparer(Of T).Compare
        Return _orderMap(x).CompareTo(_orderMap(y))
    End Function
    ''' <summary>
    ''' Inserts an enumerable of <typeparamref name="T1"/> that are sorted in the order given by this enumerable.
    ''' </summary>
    Public Sub Insert(Of T1 As T)(items As Generic.IEnumerable(Of T1))
        For Each item In items
            Insert(CType(item, T))
        Next
    End Sub
    Public Sub Insert(Of T1 As T)(item As T1)
        ' Add throws on a duplicate before the counter moves, so a rejected item uses up no
        ' rank.
        _orderMap.Add(item, _hiIndex)
        _hiIndex += 1
    End Sub
    Public Sub New(l As Generic.IEnumerable(Of T), Optional tHasher As Generic.IEqualityComparer(Of T) = Nothing)
        ' Without a hasher, this instance's inherited equality comparer decides item identity.
        If tHasher Is Nothing Then
            tHasher = Me
        End If
        ' Count enumerates l once and Insert enumerates it again, so l must yield the same
        ' items both times.
        _orderMap = New Dictionary(Of T, Integer)(l.Count, tHasher)
        Insert(l)
    End Sub
    Public Sub New(l As IReadOnlyCollection(Of T), Optional tHasher As Generic.IEqualityComparer(Of T) = Nothing)
        If tHasher Is Nothing Then
            tHasher = Me
        End If
        _orderMap = New Dictionary(Of T, Integer)(l.Count, tHasher)
        Insert(l)
    End Sub
#Region "Serialization"
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New()
    End Sub
#End Region
End Class
