Imports System.Runtime.Serialization

''' <summary>
''' A keyed collection of StringIdentified objects, keyed by their <c>StringID</c>. The key is
''' read when an item is added, so an item renamed while in the collection keeps its old key.
''' </summary>
''' <typeparam name="T">The type of objects in the collection.</typeparam>
<Serializable()> _
Public Class StringIDKeyedCollection(Of T As IStringIdentified)
    Inherits Common.Collections.KeyedCollection(Of String, T)

    Protected Overrides Function GetKeyForItem(ByVal item As T) As String
        Return item.StringID
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal comparer As IEqualityComparer(Of String), _
     Optional ByVal threshold As Integer = 0)
        MyBase.New(comparer, threshold)
    End Sub

    Public Sub New(ByVal copy As IEnumerable(Of T), _
     Optional ByVal threshold As Integer = 0)
        MyBase.New(copy, threshold)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, _
     ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
