Imports System
Imports System.Runtime.Serialization


''' <summary>
''' An IList which wraps around an existing IList, forwarding calls to
''' the wrapped list.
''' </summary>
<Serializable> _
Public Class ListWrapper(Of T)
    Inherits CollectionWrapper(Of T)
    Implements Common.Collections.IList(Of T), System.Collections.IList


    ''' <summary>
    ''' The same list goes to the base class and to _guts. Members served by the base (Count, Clear,
    ''' Add, Contains) and the indexed members here therefore act on one object, and changes through
    ''' either show in the wrapped list itself.
    ''' </summary>
    Public Sub New(ByVal guts As System.Collections.Generic.IList(Of T))
        MyBase.New(guts)
        _guts = guts
    End Sub


    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub


    ''' <summary>
    ''' Returns the number of items in the list.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer
        Get
            Return MyBase.Count
        End Get
    End Property


    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item, Common.Collections.IList(Of T).Item
        Get
            Return _guts(index)
        End Get
        Set(ByVal Value As T)
            _guts(index) = Value
        End Set
    End Property


    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        _guts.Insert(index, item)
    End Sub


    ''' <summary>
    ''' Calls <see cref="IList.RemoveAt(System.Int32)" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.RemoveAt(System.Int32)" /></returns>
    ''' 
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt, System.Collections.IList.RemoveAt
        _guts.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Calls <see cref="IList.Clear" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.Clear" /></returns>
    ''' 
    Public Shadows Sub Clear() Implements System.Collections.IList.Clear
        MyBase.Clear()
    End Sub


    ''' <summary>
    ''' Calls <see cref="IList.IndexOf" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.IndexOf" /></returns>
    ''' 
    Public Overloads Function IndexOf(ByVal item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf, Common.Collections.IList(Of T).IndexOf
        Return _guts.IndexOf(item)
    End Function

    ''' <summary>
    ''' Calls <see cref="IReadOnlyList(Of T).IndexOf" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IReadOnlyList(Of T).IndexOf" /></returns>
    ''' 
    Private Function IndexOfReadOnly(ByVal item As T) As Integer Implements IReadOnlyList(Of T).IndexOf
        ' Routes the read-only interface's lookup through the same IndexOf as the generic list, so
        ' both interfaces give the same answer.
        Return Me.IndexOf(item)
    End Function


    ''' <summary>
    ''' Calls <see cref="IList.IsFixedSize" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.IsFixedSize" /></returns>
    ''' 
    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            ' IList(Of T) has no IsFixedSize, so the question is only asked of a wrapped list that
            ' also implements the non-generic IList; any other list is reported as not fixed size.
            If TypeOf _guts Is System.Collections.IList Then
                Return CType(_guts, System.Collections.IList).IsFixedSize
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Obtains the index of item in the list.  
    ''' </summary>
    ''' <returns>-1 if item is not in the list; the index otherwise.</returns>
    ''' <param name="comparer">An alternative comparer function; if null, use default</param>
    Overloads Function IndexOf(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf
        ' A null comparer falls back to EqualityComparer(Of T).Default.
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.EqualityComparer(Of T).Default
        End If

        ' Linear scan in enumeration order that returns the first match. For items a, b, c and a
        ' search for c the result is 2; it is -1 when nothing matches or the list is empty.
        Dim index As Integer = 0
        For Each itm As T In _guts
            If comparer.Equals(itm, item) Then
                Return index
            End If
            index += 1
        Next itm

        Return -1
    End Function


    ''' <summary>
    ''' Non-generic reads go straight to the wrapped list; assignments are type-checked before they
    ''' reach it.
    ''' </summary>
    Private Property NonGenericItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return _guts(index)
        End Get
        Set(ByVal Value As Object)
            ' Checking the type first turns a mismatched value into an ArgumentException naming
            ' both types, instead of an InvalidCastException from the cast below.
            If Value IsNot Nothing AndAlso Not TypeOf Value Is T Then
                Throw New ArgumentException("An attempt was made to assign an item of type """ + _
                                            Value.GetType.Name + """ to a location in a list that holds items of type """ + _
                                            GetType(T).Name + """.")
            End If
            _guts(index) = CType(Value, T)
        End Set
    End Property


    ''' <summary>
    ''' Calls <see cref="IList.Contains" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.Contains" /></returns>
    ''' <remarks>If id is not of type T, this throws an exception.</remarks>
    ''' 
    Private Function NonGenericContains(ByVal item As Object) As Boolean Implements System.Collections.IList.Contains
        ' A value of the wrong type is rejected with an exception rather than reported as absent,
        ' the same rule the other non-generic members follow.
        If item IsNot Nothing AndAlso Not TypeOf item Is T Then
            Throw New ArgumentException("An attempt was made to determine containment an item of ""type " + _
                                        item.GetType.Name + """ in a list that holds items of type """ + _
                                        GetType(T).Name + """.")
        End If
        Return Contains(CType(item, T))
    End Function


    ''' <summary>
    ''' Calls <see cref="IList.Remove" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.Remove" /></returns>
    ''' <remarks>If id is not of type T, this throws an exception.</remarks>
    ''' 
    Private Sub NonGenericRemove(ByVal item As Object) Implements System.Collections.IList.Remove
        If Not TypeOf item Is T Then
            Throw New ArgumentException("An attempt was made to remove an item of type """ + _
                                        item.GetType.Name + """ from a list that holds items of type """ + _
                                        GetType(T).Name + """.")
        End If
        _guts.Remove(CType(item, T))
    End Sub


    ''' <summary>
    ''' Calls <see cref="IList.Add" /> on the wrapped object.
    ''' </summary>
    ''' <returns>The index at which the item was added.</returns>
    ''' <remarks>If id is not of type T, this throws an exception.</remarks>
    ''' 
    Private Function NonGenericAdd(ByVal item As Object) As Integer Implements System.Collections.IList.Add
        If Not TypeOf item Is T Then
            Throw New ArgumentException("An attempt was made to add an item of type """ + _
                                        item.GetType.Name + """ to a list that holds items of type """ + _
                                        GetType(T).Name + """.")
        End If
        ' The wrapped list appends the new item, so its position is the last index after adding.
        Add(CType(item, T))
        Return Count - 1
    End Function


    ''' <summary>
    ''' Calls <see cref="System.Collections.IList.Insert(System.Int32,System.Object)" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="System.Collections.IList.Insert(System.Int32,System.Object)" /></returns>
    ''' <remarks>If id is not of type T, this throws an exception.</remarks>
    ''' 
    Private Sub NonGenericInsert(ByVal index As Integer, ByVal item As Object) Implements System.Collections.IList.Insert
        If Not TypeOf item Is T Then
            Throw New ArgumentException("An attempt was made to add an item of type """ + _
                                        item.GetType.Name + """ to a list that holds items of type """ + _
                                        GetType(T).Name + """.")
        End If
        Insert(index, CType(item, T))
    End Sub


    ''' <summary>
    ''' Calls <see cref="IList.IndexOf" /> on the wrapped object.
    ''' </summary>
    ''' <returns><see cref="IList.IndexOf" /></returns>
    ''' <remarks>If id is not of type T, this throws an exception.</remarks>
    Private Function NonGenericIndexOf(ByVal item As Object) As Integer Implements System.Collections.IList.IndexOf
        If Not TypeOf item Is T Then
            Throw New ArgumentException("An attempt was made to determine the index of an item of ""type " + _
                                        item.GetType.Name + """ in a list that holds items of type """ + _
                                        GetType(T).Name + """.")
        End If
        Return Me.IndexOf(CType(item, T))
    End Function

    Private ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T Implements IReadOnlyList(Of T).Item
        Get
            Return _guts(index)
        End Get
    End Property

    Private ReadOnly Property NonGenericIsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            ' Read-only state comes from the wrapped list, not from the wrapper.
            Return _guts.IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' The same list handed to the base constructor, kept with its IList(Of T) type for indexed
    ''' access.
    ''' </summary>
    Private _guts As System.Collections.Generic.IList(Of T)
End Class
