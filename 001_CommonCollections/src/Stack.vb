''' <summary>
''' Extends the framework generic stack so it can be passed as an IReadOnlyStack, with each
''' read-only interface member forwarding to the base stack's own behaviour.
''' </summary>
<Serializable()>
Public Class Stack(Of T)
    Inherits Generic.Stack(Of T)
    Implements IReadOnlyStack(Of T)

    ''' <summary>
    ''' Walks the stack in enumeration order, top element first, and returns True at the first
    ''' element the given comparer deems equal; an empty stack yields False.
    ''' </summary>
    Public Overloads Function Contains(item As T, comparer As Generic.IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
        For Each val As T In Me
            If comparer.Equals(val, item) Then Return True
        Next
        Return False
    End Function

    Private Function ReadOnlyContains(item As T) As Boolean Implements IReadOnlyCollection(Of T).Contains
        Return MyBase.Contains(item)
    End Function

    ''' <summary>
    ''' Forwards to the base Peek, which throws InvalidOperationException when the stack is empty.
    ''' </summary>
    Private Function ReadOnlyPeek() As T Implements IReadOnlyStack(Of T).Peek
        Return MyBase.Peek
    End Function

    Private Overloads Sub CopyTo(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo
        MyBase.CopyTo(array, arrayIndex)
    End Sub

    Private ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(copy As Generic.IEnumerable(Of T))
        MyBase.New(copy)
    End Sub

    Public Sub New(initCap As Integer)
        MyBase.New(initCap)
    End Sub

#Region "Serialization"


    ''' <summary>
    ''' Reads nothing from info or context, so the resulting stack starts empty.
    ''' </summary>
    Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New()
    End Sub
#End Region
End Class
