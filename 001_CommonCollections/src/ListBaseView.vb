Imports Out = System.Collections.Generic

''' <summary>A Covariant Read-Only View of a List Class: a list of TrueT seen as a list of BaseT.</summary>
<System.Serializable()> _
Public Class ListBaseView(Of TrueT As BaseT, BaseT)
    Inherits CollectionBaseView(Of TrueT, BaseT)
    Implements IReadOnlyList(Of BaseT)
#Region "Member Data"
    ''' <summary>The wrapped list, kept typed as a list for positional access.</summary>
    Private ReadOnly _guts As IReadOnlyList(Of TrueT)
#End Region
#Region "IReadOnlyList(Of T) Implementation"
    ''' <summary>Gets the element at the given index of the wrapped list.</summary>
    Public ReadOnly Property Item(ByVal index As Integer) As BaseT Implements IReadOnlyList(Of BaseT).Item
        Get
            Return _guts(index)
        End Get
    End Property


    ''' <summary>Index of the first element equal to item under the default comparer for BaseT, or -1.</summary>
    Public Function IndexOf(ByVal item As BaseT) As Integer Implements IReadOnlyList(Of BaseT).IndexOf
        Return IndexOf(item, Out.EqualityComparer(Of BaseT).Default)
    End Function


    ''' <summary>Index of the first element equal to item under the given comparer, or -1.</summary>
    Public Function IndexOf(ByVal item As BaseT, ByVal comparer As IEqualityComparer(Of BaseT)) As Integer Implements IReadOnlyList(Of BaseT).IndexOf
        If comparer Is Nothing Then comparer = Out.EqualityComparer(Of BaseT).Default
        For i As Integer = 0 To _guts.Count - 1
            If comparer.Equals(_guts(i), item) Then Return i
        Next
        Return -1
    End Function
#End Region
#Region "Constructors"
    Public Sub New(ByVal wrapped As IReadOnlyList(Of TrueT))
        MyBase.New(wrapped)
        _guts = wrapped
    End Sub
#End Region
End Class
