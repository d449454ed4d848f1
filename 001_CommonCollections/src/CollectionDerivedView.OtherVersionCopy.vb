Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' CollectionDerivedView is designed to allow viewing of a baseT ICollection as if it *only* had derivedT elements.
''' </summary>
Public Class CollectionDerivedView(Of BaseT, DerivedT As BaseT)
  Inherits ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)
  Implements ICollection(Of DerivedT)

  '//constructors

  ''' <summary>
  ''' Creates a CollectionDerivedView to wrap the given ICollection (toWrap).
  ''' </summary>
  Public Sub New(toWrap As ICollection(Of BaseT))
    MyBase.New(toWrap)
    ' Keeps the wrapped collection for writes. The base view reads the same object, so changes
    ' show through both.
    _guts = toWrap
  End Sub

  #Region "Add"
  ''' <summary>
  ''' Adds item to the CollectionDerivedView. If the ICollection can be modified, the CollectionDerivedView will add item to its ICollection.
  ''' </summary>
  Public Sub Add(item As DerivedT) Implements ICollection(Of DerivedT).Add
    ' A DerivedT always widens to BaseT. Add fails only on the wrapped collection's own rules,
    ' such as being read-only.
    _guts.Add(item)
  End Sub
  #End Region

  #Region "Clear"
  Public Sub Clear() Implements ICollection(Of DerivedT).Clear
    _guts.Clear()
  End Sub
  #End Region

  #Region "Contains"
  Public Function Contains(item As DerivedT) As Boolean Implements ICollection(Of DerivedT).Contains, System.Collections.Generic.ICollection(Of DerivedT).Contains
    ' Uses the wrapped collection's equality for BaseT.
    Return _guts.Contains(item)
  End Function
  #End Region

  #Region "CopyTo"
  Public Sub CopyTo(array() As DerivedT, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of DerivedT).CopyTo
    ' The DerivedT loop variable casts each element, so an element that is not a DerivedT throws
    ' InvalidCastException. The array needs room for every element from arrayIndex on.
    For Each item As DerivedT In _guts
      array(arrayIndex) = item
      arrayIndex += 1
    Next item
  End Sub
  #End Region

  #Region "Count"
  Public Overloads ReadOnly Property Count As Integer Implements ICollection(Of DerivedT).Count, IReadOnlyCollection(Of DerivedT).Count
    Get
      ' Counts every element of the wrapped collection, whatever its type.
      Return _guts.Count
    End Get
  End Property
  #End Region

  #Region "IsReadOnly"
  Public Shadows ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of DerivedT).IsReadOnly
    Get
      Return _guts.IsReadOnly
    End Get
  End Property
  #End Region

  '//remove
  Public Overloads Function Remove(item As DerivedT) As Boolean Implements ICollection(Of DerivedT).Remove
    Return _guts.Remove(item)
  End Function

End Class
