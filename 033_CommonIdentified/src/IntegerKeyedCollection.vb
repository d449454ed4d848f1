' Holds IIntegerIdentified items in a keyed collection whose key is each item's ID, so items can
' be looked up by integer. Each constructor passes its comparer, threshold and starting items to
' the base keyed collection.
Imports System.Runtime.Serialization

''' <summary>
''' A keyed collection of IntegerIdentified objects, keyed by their <c>ID</c>.
''' </summary>
''' <typeparam name="T">The type of objects in the collection.</typeparam>
<Serializable()> _
Public Class IntegerKeyedCollection(Of T As IIntegerIdentified)
    Inherits Common.Collections.KeyedCollection(Of Integer, T)

    ''' <summary>
    ''' The key is read from ID, which the interface expects never to change while the item is held.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal item As T) As Integer
        Return item.ID
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal comparer As IEqualityComparer(Of Integer))
        ' A threshold of 0 is passed when only a comparer is given.
        MyBase.New(comparer, 0)
    End Sub

    Public Sub New(ByVal comparer As IEqualityComparer(Of Integer), _
     ByVal threshold As Integer)
        MyBase.New(comparer, threshold)
    End Sub

    Public Sub New(ByVal copy As IEnumerable(Of T), _
     Optional ByVal threshold As Integer = 0)
        MyBase.New(copy, threshold)
    End Sub

    Public Sub New(ByVal copy As IEnumerable(Of T), _
     ByVal compare As IEqualityComparer(Of Integer), _
     Optional ByVal threshold As Integer = 0)
        MyBase.New(copy, compare, threshold)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, _
     ByVal context As StreamingContext)
    End Sub

End Class
