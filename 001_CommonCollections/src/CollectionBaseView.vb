Imports Out = System.Collections.Generic

''' <summary>A Covariant Read-Only View of a Collection Class</summary>
<System.Serializable()> _
Public Class CollectionBaseView(Of TrueT As BaseT, BaseT)
    Inherits EnumerableBaseView(Of TrueT, BaseT)
    Implements IReadOnlyCollection(Of BaseT)
#Region "Member Data"
    ''' <summary>The actual guts of what we are faking covariance to</summary>
    Private ReadOnly _guts As IReadOnlyCollection(Of TrueT)
#End Region
#Region "Methods"
#Region "ICollection(Of T) Implementation"
    ''' <summary>Determines whether the collection contains a specific value.</summary><param name="item">The object to locate in the collection.</param>
    Function Contains(ByVal item As BaseT) As Boolean Implements IReadOnlyCollection(Of BaseT).Contains
        ' The default comparer for BaseT is used here, so no comparer from the wrapped collection
        ' takes part.
        Dim c2 = Out.EqualityComparer(Of BaseT).Default
        Return Contains(item, c2)
    End Function


    ''' <summary>Determines whether the collection contains an item that equals a specific value.</summary>
    ''' <param name="item">The object to locate in the collection.</param>
    ''' <param name="comparer">An equality comparer that we will use to determine equality
    ''' between the item and items in the collection.</param>
    Function Contains(ByVal item As BaseT, ByVal comparer As IEqualityComparer(Of BaseT)) As Boolean Implements IReadOnlyCollection(Of BaseT).Contains
        ' This is a linear scan over the wrapped collection, even when that collection could look
        ' items up faster itself.
        For Each i In _guts
            If comparer.Equals(i, item) Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>Copies the elements of the Collection to an array, starting
    ''' at a particular index.</summary>
    Public Sub CopyTo(ByVal array() As BaseT, ByVal arrayIndex As Integer) Implements IReadOnlyCollection(Of BaseT).CopyTo
        For Each i In _guts
            ' There is no bounds check. The array must have Count free slots from arrayIndex, or
            ' it throws after the earlier slots are already written.
            array(arrayIndex) = i
            arrayIndex = arrayIndex + 1
        Next
    End Sub


    ''' <summary>Gets the number of elements contained in the collection.</summary>
    Public ReadOnly Property Count() As Integer Implements IReadOnlyCollection(Of BaseT).Count
        Get
            Return _guts.Count
        End Get
    End Property


#End Region
#End Region
#Region "Constructors"
    Public Sub New(ByVal wrapped As IReadOnlyCollection(Of TrueT))
        MyBase.New(wrapped)
        ' The base class and this class keep the same reference. The base enumerates it, and this
        ' class counts and searches it.
        _guts = wrapped
    End Sub
#End Region
End Class
