Imports System.Runtime.Serialization
Imports Common.Identified

Namespace Global.Common.Databinding

    ''' <summary>
    ''' A dictionary keyed by UniquelyIdentified objects, which compares keys by their GUIDs
    ''' (<see cref="IUniquelyIdentified.GUIDEquals"/> and <see cref="IUniquelyIdentified.GUIDHashCode"/>),
    ''' so two objects with the same GUID are the same key.
    ''' </summary>
    ''' <typeparam name="KeyT">The key type.</typeparam>
    ''' <typeparam name="T">The value type.</typeparam>
    <Serializable()> _
    Public Class UIDDictionary(Of KeyT As IUniquelyIdentified, T)
        Inherits Common.Collections.Dictionary(Of KeyT, T)

        Public Sub New()
            MyBase.New(New UniquelyIdentifiedComparer(Of KeyT)(False))
        End Sub

        Public Sub New(ByVal initCap As Integer)
            MyBase.New(initCap, New UniquelyIdentifiedComparer(Of KeyT)(False))
        End Sub

        Public Sub New(ByVal copy As Generic.IDictionary(Of KeyT, T))
            MyBase.New(copy, New UniquelyIdentifiedComparer(Of KeyT)(False))
        End Sub

        Public Sub New(ByVal copy As Common.Collections.IReadOnlyDictionary(Of KeyT, T))
            MyBase.New(copy, New UniquelyIdentifiedComparer(Of KeyT)(False))
        End Sub

        ''' <summary>Chosen for copies of another Common.Collections.Dictionary (or UIDDictionary).</summary>
        Public Sub New(ByVal copy As Common.Collections.Dictionary(Of KeyT, T))
            MyBase.New(DirectCast(copy, Generic.IDictionary(Of KeyT, T)), New UniquelyIdentifiedComparer(Of KeyT)(False))
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
