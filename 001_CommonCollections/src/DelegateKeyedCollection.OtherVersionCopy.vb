' Keeps items in a KeyedCollection whose keys come from a caller-supplied function rather than an
' overridden method, so one class serves any item type and key rule. Every constructor except the
' serialization one stores the function and rejects Nothing with an ArgumentException before any
' item is added, because the base class calls GetKeyForItem during each Add.
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Imports Common.Util.UtilFuncs

''' <summary>
''' A KeyedCollection that takes the key of each item from a supplied extractor delegate.
''' </summary>
<Serializable>
Public Class DelegateKeyedCollection(Of KeyT, T)
  Inherits KeyedCollection(Of KeyT, T)

  Public ReadOnly Property Extractor As UnaryFunction(Of KeyT, T)
    Get
      Return _extractor
    End Get
  End Property

  ''' <summary>
  ''' Called by the base class on each insert and each lookup by item; the key is whatever the
  ''' stored function returns for that item.
  ''' </summary>
  Protected Overrides Function GetKeyForItem(item As T) As KeyT
    Return _extractor(item)
  End Function

  '//constructors
  Public Sub New(extractor As UnaryFunction(Of KeyT, T))
    _extractor = extractor
    If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
  End Sub

  Public Sub New(extractor As UnaryFunction(Of KeyT, T), compare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0)
    MyBase.New(compare, threshold)
    _extractor = extractor
    If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
  End Sub

  ''' <summary>
  ''' Passing Nothing as the comparer makes the base class use the default equality comparer for
  ''' KeyT. Items are added in enumeration order, so a duplicate key in copy makes the base Add
  ''' throw partway through.
  ''' </summary>
  Public Sub New(extractor As UnaryFunction(Of KeyT, T), copy As IEnumerable(Of T), Optional threshold As Integer = 0)
    MyBase.New(CType(Nothing, IEqualityComparer(Of KeyT)), threshold)
    _extractor = extractor
    If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
    For Each item As T In copy
      MyBase.Add(item)
    Next item
  End Sub

  Public Sub New(extractor As UnaryFunction(Of KeyT, T), copy As IEnumerable(Of T), compare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0)
    MyBase.New(compare, threshold)
    _extractor = extractor
    If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
    For Each item As T In copy
      MyBase.Add(item)
    Next item
  End Sub

  Protected Sub New(info As SerializationInfo, context As StreamingContext)
    MyBase.New(info, context)
  End Sub

  '//data members
  Private _extractor As UnaryFunction(Of KeyT, T)

End Class
