Imports System.Collections.Generic

''' <summary>
''' The keyed collection the maps of this library hold: System.Collections.ObjectModel.KeyedCollection
''' with a lookup that does not throw and a Clone that keeps the concrete collection type, and with
''' it the rule by which keys are taken from items.
''' </summary>
<Serializable()> _
Public MustInherit Class KeyedCollection(Of KeyT, T)
    Inherits System.Collections.ObjectModel.KeyedCollection(Of KeyT, T)

    ''' <summary>
    ''' Finds the item stored under key. On a miss, item is set to the default of T and False is
    ''' returned.
    ''' </summary>
    Public Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean
        ' The base creates its lookup dictionary only once the count passes its threshold; before
        ' that, the key test and the key indexer scan the list.
        If Dictionary IsNot Nothing Then
            Return Dictionary.TryGetValue(key, item)
        End If
        item = Nothing
        If Not Contains(key) Then Return False
        item = Me(key)
        Return True
    End Function

    ''' <summary>
    ''' A new collection of the same concrete type: with this collection's items when withContents
    ''' is True (the items themselves are shared, not cloned), else empty.
    ''' </summary>
    Public MustOverride Function Clone(Optional ByVal withContents As Boolean = True) As KeyedCollection(Of KeyT, T)

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Takes copy's key comparer and adds each of its items in order, each keyed by this
    ''' collection's GetKeyForItem.
    ''' </summary>
    Protected Sub New(ByVal copy As KeyedCollection(Of KeyT, T))
        MyBase.New(copy.Comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub
End Class
