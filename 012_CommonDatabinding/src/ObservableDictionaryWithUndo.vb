Imports Common.Undoing
Imports Common.Collections
Imports Common.Events

''' <summary>
''' An dictionary object which implements the observable of the actions happening
''' (add and remove)
''' </summary>
''' <typeparam name="KeyT">The type of the key of the dictionary</typeparam>
''' <typeparam name="T">The type of the elements in the dictionary</typeparam>
<Serializable>
Partial Public Class ObservableDictionaryWithUndo(Of KeyT, T)
    Inherits ObservableDictionary(Of KeyT, T)
    Implements IDictionaryWithUndo(Of KeyT, T)

    Public Property LastUndoPack As IUndoPack Implements IUndoListener.LastUndoPack
        Get
            Return _lastUndos
        End Get
        Set(value As IUndoPack)
            _lastUndos = value
        End Set
    End Property


#Region "Constructors"
    Public Sub New()
        MyBase.New()
        ' New instances start with no pack until an undo overload sets one.
        LastUndoPack = Nothing
    End Sub

    Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T))
        MyBase.New(copy)
        LastUndoPack = Nothing
    End Sub

    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T))
        ' Passes Nothing as the comparer to the two-argument overload, which also clears
        ' LastUndoPack.
        Me.New(copy, Nothing)
    End Sub

    Public Sub New(comparer As IEqualityComparer(Of KeyT))
        MyBase.New(comparer)
        LastUndoPack = Nothing
    End Sub

    Public Sub New(initCap As Integer)
        MyBase.New(initCap)
        LastUndoPack = Nothing
    End Sub

    Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
        MyBase.New(copy, comparer)
        LastUndoPack = Nothing
    End Sub

    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
        MyBase.New(copy, comparer)
        LastUndoPack = Nothing
    End Sub

    Public Sub New(initCap As Integer, comparer As IEqualityComparer(Of KeyT))
        MyBase.New(initCap, comparer)
        LastUndoPack = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Removes the key, recording the change in the given undo pack
    ''' </summary>
    ''' <param name="key">The key which will be removed</param>
    ''' <returns>If the key was successfully found and removed</returns>
    Public Overloads Function Remove(key As KeyT, undos As IUndoPack) As Boolean Implements IDictionaryWithUndo(Of KeyT, T).Remove
        ' Exposes undos through LastUndoPack only while the base Remove runs, then resets it
        ' to Nothing so later plain calls do not record into this pack.
        LastUndoPack = undos
        Dim result As Boolean = Remove(key)
        LastUndoPack = Nothing
        Return result
    End Function
    Public Overloads Sub Add(key As KeyT, item As T, undos As IUndoPack) Implements IDictionaryWithUndo(Of KeyT, T).Add
        ' Same pattern as Remove: undos is current only during this Add.
        LastUndoPack = undos
        Add(key, item)
        LastUndoPack = Nothing
    End Sub
    Public Overloads Sub Clear(undos As IUndoPack) Implements ICollectionWithUndo(Of KeyValuePair(Of KeyT, T)).Clear
        ' Removes entries one at a time through the undo overload, so each removal is recorded
        ' in undos as its own change. Keys.First() is read again on each pass because the
        ' previous removal changed the key set.
        While Count > 0
            Dim key = Keys.First()
            Remove(key, undos)
        End While
    End Sub
    Public Overloads WriteOnly Property Item(key As KeyT, undos As IUndoPack) As T Implements IDictionaryWithUndo(Of KeyT, T).Item
        Set(value As T)
            ' The replacement happens while undos is current, then the pack is cleared.
            LastUndoPack = undos
            Item(key) = value
            LastUndoPack = Nothing
        End Set
    End Property
End Class
