' Presents a collection of BaseT as a writable collection of DerivedT by forwarding each call to
' the wrapped collection. The same wrapped collection is also handed to the read-only base view,
' so both layers work on the same data. Writes pass DerivedT items straight through as BaseT.
' Reads that hand items out cast each one back to DerivedT.
#Region "Imports"

Imports System.Collections.Generic

#End Region 'Imports

Public Class CollectionDerivedView(Of BaseT, DerivedT As BaseT)
    Inherits ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)
    Implements ICollection(Of DerivedT)

#Region "Fields"

    Private _guts As ICollection(Of BaseT)

#End Region 'Fields

#Region "Methods"

    Public Sub Add(item As DerivedT) Implements System.Collections.Generic.ICollection(Of DerivedT).Add
        _guts.Add(item)
    End Sub 'Add

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of DerivedT).Clear
        _guts.Clear()
    End Sub 'Clear

    Public Shadows Function Contains(item As DerivedT) As Boolean Implements ICollection(Of DerivedT).Contains, System.Collections.Generic.ICollection(Of DerivedT).Contains
        Return _guts.Contains(item)
    End Function 'Contains

    ''' <summary>
    ''' Walks the wrapped collection and casts each element with CType, so an element that is not a
    ''' DerivedT throws InvalidCastException partway through. There is no up-front length check, so
    ''' a target array that is too short fails at the first index past its end.
    ''' </summary>
    Public Sub CopyTo(ary As DerivedT(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of DerivedT).CopyTo
        Dim item As BaseT
        Using enclosed = _guts.GetEnumerator()
            While (enclosed.MoveNext())
                item = enclosed.Current
                ary(arrayIndex) = CType(item, DerivedT)
                arrayIndex += 1
            End While
        End Using 'enclosed
    End Sub 'CopyTo

    Public Shadows Function Remove(item As DerivedT) As Boolean Implements System.Collections.Generic.ICollection(Of DerivedT).Remove
        Return _guts.Remove(item)
    End Function 'Remove

#End Region 'Methods

#Region "Properties"

    Public Overloads ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of DerivedT).Count, ICollection(Of DerivedT).Count
        Get
            Return _guts.Count
        End Get
    End Property 'Count

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of DerivedT).IsReadOnly
        Get
            Return _guts.IsReadOnly
        End Get
    End Property 'IsReadOnly

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' The base view receives the collection first; this class then keeps the same reference for
    ''' its write members.
    ''' </summary>
    Public Sub New(toWrap As ICollection(Of BaseT))
        MyBase.New(toWrap)
        _guts = toWrap
    End Sub 'New(ICollection(Of BaseT))

#End Region 'Constructors

End Class 'CollectionDerivedView(Of BaseT, DerivedT)
