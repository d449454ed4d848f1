Imports System


''' <summary>
''' Exposes a derived view of the PersistentList over to a base collection.
''' </summary>
''' <typeparam name="DerivedT">The type of items to return from the Persistent List.</typeparam>
''' <typeparam name="BaseT">The type to wrap the list to.</typeparam>
''' <remarks>DerivedT must be a class derived from BaseT.</remarks>
<Serializable> _
Public Class ListDerivedView(Of BaseT, DerivedT As BaseT)
    Inherits ReadOnlyListDerivedView(Of BaseT, DerivedT)
    Implements Common.Collections.IList(Of DerivedT)


    ''' <summary>
    ''' Every item read through this view is narrowed from BaseT to DerivedT, so the wrapped list
    ''' must hold only DerivedT items. Writes widen and need no check.
    ''' </summary>
    Public Sub New(ByVal wrapped As IList(Of BaseT))
        MyBase.New(wrapped)
        _guts = wrapped
    End Sub


    Public Overloads Function IndexOf(ByVal item As DerivedT) As Integer Implements IList(Of DerivedT).IndexOf, System.Collections.Generic.IList(Of DerivedT).IndexOf
        Return _guts.IndexOf(item)
    End Function


    ''' <summary>
    ''' Gets or sets the item at the specified index.
    ''' </summary>
    ''' <doc_note>Documentation COMPLETE.</doc_note>
    Default Public Shadows Property Item(ByVal index As Integer) As DerivedT Implements System.Collections.Generic.IList(Of DerivedT).Item, IList(Of DerivedT).Item
        Get
            ' Throws InvalidCastException if the stored item is a BaseT that is not a DerivedT.
            Return CType(_guts.Item(index), DerivedT)
        End Get
        Set(ByVal Value As DerivedT)
            _guts(index) = Value
        End Set
    End Property


    Public Shadows Sub Insert(ByVal index As Integer, ByVal item As DerivedT) Implements System.Collections.Generic.IList(Of DerivedT).Insert
        _guts.Insert(index, item)
    End Sub


    Public Shadows Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of DerivedT).RemoveAt
        _guts.RemoveAt(index)
    End Sub


    Public Overloads Function Contains(ByVal item As DerivedT) As Boolean Implements ICollection(Of DerivedT).Contains, System.Collections.Generic.ICollection(Of DerivedT).Contains
        ' The cast selects the single-argument Contains of ICollection(Of BaseT) on the wrapped
        ' list.
        Return CType(_guts, ICollection(Of BaseT)).Contains(item)
    End Function


    ''' <summary>
    ''' Copies to an array, the collection or a section of it.
    ''' </summary>
    ''' <param name="array">The one-dimensional System.Array that is the destination of the elements copied from System.Collections.ICollection. The System.Array must have zero-based indexing.</param>
    ''' <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
    ''' <remarks>Documentation COMPLETE.</remarks>
    Public Overloads Sub CopyTo(ByVal array() As DerivedT, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of DerivedT).CopyTo
        ' Each item is narrowed to DerivedT as it is copied, one slot at a time. An array that is
        ' too short therefore throws IndexOutOfRangeException after the earlier slots have been
        ' filled.
        Dim itm As DerivedT
        For Each itm In _guts
            array(arrayIndex) = itm
            arrayIndex += 1
        Next itm
    End Sub


    ''' <summary>
    ''' Gets the number of elements contained in the collection.
    ''' </summary>
    ''' <doc_note>Documenation COMPLETE.</doc_note>
    Public Shadows ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of DerivedT).Count, ICollection(Of DerivedT).Count
        Get
            Return _guts.Count
        End Get
    End Property


    Public Shadows Sub Clear() Implements System.Collections.Generic.ICollection(Of DerivedT).Clear
        _guts.Clear()
    End Sub


    Public Shadows Sub Add(ByVal item As DerivedT) Implements System.Collections.Generic.ICollection(Of DerivedT).Add
        _guts.Add(item)
    End Sub


    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of DerivedT).IsReadOnly
        Get
            Return _guts.IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' Removes the first occurrence of a specific object from the collection.
    ''' </summary>
    ''' <returns>True if item is successfully removed; otherwise, false. This method also returns false if item was not found in the collection.</returns>
    ''' <remarks>Documentation COMPLETE.</remarks>
    Public Shadows Function Remove(ByVal item As DerivedT) As Boolean Implements System.Collections.Generic.ICollection(Of DerivedT).Remove
        ' DerivedT widens to BaseT, so removal uses the wrapped list's own equality.
        Return _guts.Remove(item)
    End Function


    Private _guts As IList(Of BaseT)
End Class
