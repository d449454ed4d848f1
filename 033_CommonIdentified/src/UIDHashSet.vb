Imports System.Runtime.Serialization
Imports Common.Identified

Namespace Global.Common.Databinding

    ''' <summary>
    ''' A set of UniquelyIdentified objects that compares them by their GUIDs, so it holds at most
    ''' one object per GUID.
    ''' </summary>
    ''' <typeparam name="T">The item type.</typeparam>
    <Serializable()> _
    Public Class UIDHashSet(Of T As IUniquelyIdentified)
        Inherits Common.Collections.HashSet(Of T)

        Public Sub New()
            MyBase.New(New UniquelyIdentifiedComparer(Of T)(False))
        End Sub

        Public Sub New(ByVal initCap As Integer)
            MyBase.New(initCap, New UniquelyIdentifiedComparer(Of T)(False))
        End Sub

        Public Sub New(ByVal copy As IEnumerable(Of T))
            MyBase.New(copy, New UniquelyIdentifiedComparer(Of T)(False))
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
