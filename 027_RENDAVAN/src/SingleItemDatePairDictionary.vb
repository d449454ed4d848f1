''' <summary>
''' A dictionary that stores at most one entry, a DatePair key with its value, behind the standard
''' IDictionary interface. Add and the indexer setter replace whatever is stored, so Count is only
''' ever 0 or 1. Lookups through ContainsKey, TryGetValue, Contains and the indexer getter match
''' when the stored DatePair's Contains accepts the given key. ContainsKeyExact and both Remove
''' overloads require equality instead. The nested enumerator reads the dictionary's stored pair
''' directly and yields it once.
''' </summary>
Public Class SingleItemDatePairDictionary(Of T)
    Implements System.Collections.Generic.IDictionary(Of DatePair, T)

    ''' <summary>
    ''' Yields the single entry once. MoveNext flips the flag, so the first call returns True
    ''' when an entry exists and the next returns False.
    ''' </summary>
    Private Class Enumerator
        Implements IEnumerator(Of KeyValuePair(Of DatePair, T))

        Private ReadOnly _theList As SingleItemDatePairDictionary(Of T)
        Private _isCurrent As Boolean = False
        Private _disposedValue As Boolean = False

        Public ReadOnly Property Current As KeyValuePair(Of DatePair, T) Implements IEnumerator(Of KeyValuePair(Of DatePair, T)).Current
            Get
                ' This returns an empty pair before the first MoveNext, after enumeration ends, or
                ' once the dictionary has been emptied.
                If Me._isCurrent AndAlso Me._theList.Count > 0 Then
                    Return Me._theList._theItem
                Else
                    Return New KeyValuePair(Of DatePair, T)(Nothing, Nothing)
                End If
            End Get
        End Property

        Private ReadOnly Property NonGenericCurrent As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The flag toggles on each call. Example with Count 1: the first call gives True, the
            ' second False, and a third would give True again. A For Each loop stops at the first
            ' False.
            Me._isCurrent = Not Me._isCurrent AndAlso Me._theList.Count > 0
            Return Me._isCurrent
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me._isCurrent = False
        End Sub

        ''' <summary>
        ''' The enumerator holds no resources, so disposing only sets the flag.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then
                End If
            End If
            Me._disposedValue = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
            Dispose(disposing:=True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub New(dict As SingleItemDatePairDictionary(Of T))
            Me._theList = dict
        End Sub
    End Class

    ''' <summary>
    ''' While empty, this holds a pair whose key and value are Nothing. The _size field, 0 or 1, is
    ''' what marks whether the pair is real.
    ''' </summary>
    Private _theItem As KeyValuePair(Of DatePair, T) = New KeyValuePair(Of DatePair, T)(Nothing, Nothing)
    Private _size As Integer = 0

    ''' <summary>
    ''' Any stored entry is overwritten whatever its key, so adding never fails on a duplicate.
    ''' </summary>
    Public Sub Add(item As KeyValuePair(Of DatePair, T)) Implements ICollection(Of KeyValuePair(Of DatePair, T)).Add
        Me._theItem = item
        Me._size = 1
    End Sub

    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of DatePair, T)).Clear
        Me._theItem = New KeyValuePair(Of DatePair, T)(Nothing, Nothing)
        Me._size = 0
    End Sub

    ''' <summary>
    ''' A match needs equal values and a stored key whose range Contains the given key, not an
    ''' identical key.
    ''' </summary>
    Public Function Contains(item As KeyValuePair(Of DatePair, T)) As Boolean Implements ICollection(Of KeyValuePair(Of DatePair, T)).Contains
        If (Me._size > 0) Then
            If (Me._theItem.Value.Equals(item.Value)) Then
                Return Me._theItem.Key.Contains(item.Key)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' This writes at most one element, at arrayIndex.
    ''' </summary>
    Public Sub CopyTo(array() As KeyValuePair(Of DatePair, T), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of DatePair, T)).CopyTo
        If (Me._size > 0) Then
            array(arrayIndex) = Me._theItem
        End If
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of DatePair, T)).Count
        Get
            Return Me._size
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of DatePair, T)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The value must match first. The key then has to equal the stored key exactly, through
    ''' Remove(key).
    ''' </summary>
    Public Function Remove(item As KeyValuePair(Of DatePair, T)) As Boolean Implements ICollection(Of KeyValuePair(Of DatePair, T)).Remove
        If item.Value.Equals(Me._theItem.Value) Then
            Return Remove(item.Key)
        Else
            Return False
        End If
    End Function

    Public Sub Add(key As DatePair, value As T) Implements IDictionary(Of DatePair, T).Add
        Me.Add(New KeyValuePair(Of DatePair, T)(key, value))
    End Sub

    Public Function ContainsKey(key As DatePair) As Boolean Implements IDictionary(Of DatePair, T).ContainsKey
        ' ContainsKey uses containment, while ContainsKeyExact uses equality. A key can therefore
        ' be found here yet fail Remove(key), which needs an exact match.
        Return Me._size > 0 AndAlso Me._theItem.Key.Contains(key)
    End Function

    Public Function ContainsKeyExact(key As DatePair) As Boolean
        Return Me._size > 0 AndAlso Me._theItem.Key = key
    End Function

    ''' <summary>
    ''' The setter replaces the single entry through Add, whatever key was stored before.
    ''' </summary>
    Default Public Property Item(key As DatePair) As T Implements IDictionary(Of DatePair, T).Item
        Get
            If Me._size = 0 OrElse Not Me._theItem.Key.Contains(key) Then
                Throw New KeyNotFoundException("Key " & key.ToString & " not found in dictionary.")
            End If
            Return Me._theItem.Value
        End Get
        Set(value As T)
            Me.Add(key, value)
        End Set
    End Property

    Public ReadOnly Property Keys As ICollection(Of DatePair) Implements IDictionary(Of DatePair, T).Keys
        Get
            ' A new one-element array is built on each read from the stored pair, even when Count
            ' is 0.
            Return {Me._theItem.Key}
        End Get
    End Property

    Public ReadOnly Property Values As ICollection(Of T) Implements IDictionary(Of DatePair, T).Values
        Get
            Return {Me._theItem.Value}
        End Get
    End Property

    Public Function Remove(key As DatePair) As Boolean Implements IDictionary(Of DatePair, T).Remove
        ' Removal requires the exact key; a key that is merely contained returns False.
        If Me._size = 0 OrElse Me._theItem.Key <> key Then
            Return False
        Else
            Me.Clear()
            Return True
        End If
    End Function

    ''' <summary>
    ''' This uses the same containment test as ContainsKey. On a miss, value is set to Nothing.
    ''' </summary>
    Public Function TryGetValue(key As DatePair, ByRef value As T) As Boolean Implements IDictionary(Of DatePair, T).TryGetValue
        If Me._size > 0 AndAlso Me._theItem.Key.Contains(key) Then
            value = Me._theItem.Value
            Return True
        Else
            value = Nothing
            Return False
        End If
    End Function

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of DatePair, T)) Implements IEnumerable(Of KeyValuePair(Of DatePair, T)).GetEnumerator
        Return New SingleItemDatePairDictionary(Of T).Enumerator(Me)
    End Function

    Private Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

    Public Sub New()
    End Sub

    Public Sub New(key As DatePair, value As T)
        Me.Add(key, value)
    End Sub
End Class
