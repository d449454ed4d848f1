Imports System.Runtime.Serialization
Imports Common.Identified

Namespace Global.Common.Databinding

    ''' <summary>
    ''' A keyed collection of UniquelyIdentified objects, keyed by their <c>GUID</c>.
    ''' </summary>
    ''' <typeparam name="T">The type of objects in the collection.</typeparam>
    <Serializable()> _
    Public Class UIDKeyedCollection(Of T As IUniquelyIdentified)
        Inherits Common.Collections.KeyedCollection(Of Guid, T)

        ''' <summary>
        ''' The key is read from the item's GUID when the item is added, so an item moved to a new
        ''' GUID by ResetUID while in the collection stays under its old key.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As T) As Guid
            Return item.GUID
        End Function

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The comparer decides which GUID keys count as equal; it and the threshold are handed on
        ''' to the base collection unchanged.
        ''' </summary>
        Public Sub New(ByVal comparer As IEqualityComparer(Of Guid), _
         Optional ByVal threshold As Integer = 0)
            MyBase.New(comparer, threshold)
        End Sub

        Public Sub New(ByVal copy As IEnumerable(Of T), _
         Optional ByVal threshold As Integer = 0)
            MyBase.New(copy, threshold)
        End Sub

        ''' <summary>
        ''' Deserialization calls this constructor to rebuild a serialized collection.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, _
         ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
