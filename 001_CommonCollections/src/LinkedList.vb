' Extends the framework LinkedList(Of T) with a Contains that takes a comparer. It maps the
' collection interfaces onto base members through private implementations, so the base class's
' public Contains, CopyTo and Count stay as they are.
Imports System.Runtime.Serialization

''' <summary>Adds some tweaks to a LinkedList(Of T):
''' * .Contains(item, comparer)</summary>
<Serializable()> _
Public Class LinkedList(Of T)
  Inherits System.Collections.Generic.LinkedList(Of T)
  Implements ICollection(Of T)

#Region " Public Implementations "

  Public Overloads Function Contains( _
    ByVal item As T, _
    ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) _
  As Boolean Implements IReadOnlyCollection(Of T).Contains
    ' Walks from first node to last and stops at the first match; an empty list returns False.
    ' Unlike List's version, there is no default for a Nothing comparer.
    For Each elem As T In Me
      If comparer.Equals(elem, item) Then Return True
    Next
    Return False
  End Function

#End Region

#Region "Private Implementations"

  Private Overloads Function ReadOnlyContains( _
    ByVal item As T) As Boolean _
    Implements System.Collections.Generic.ICollection(Of T).Contains, ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains
    ' The plain Contains keeps the base's default-equality search.
    Return MyBase.Contains(item)
  End Function

  Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) _
  Implements IReadOnlyCollection(Of T).CopyTo
    MyBase.CopyTo(array, arrayIndex)
  End Sub

  Private ReadOnly Property ReadOnlyCount() As Integer _
    Implements System.Collections.Generic.IReadOnlyCollection(Of T).Count, ICollection(Of T).Count
    Get
      ' Resolves to the base Count.
      Return Count
    End Get
  End Property

#End Region

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal copy As System.Collections.Generic.IEnumerable(Of T))
    MyBase.New(copy)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                    ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class
