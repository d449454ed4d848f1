Imports System.Collections.Generic

''' <summary>
''' Collection interface for key-based collections where the key is to be retrieved from the item itself.
''' </summary>
Public Interface IKeyedCollection(Of KeyT, T)
    Inherits IList(Of T), IReadOnlyKeyedCollection(Of KeyT, T)

    ''' <summary>
    ''' Shadowed so Count is reached directly through this interface instead of through the list
    ''' bases.
    ''' </summary>
    Shadows ReadOnly Property Count As Integer

    ''' <summary>
    ''' Removes the item with the given key.
    ''' </summary>
    ''' <returns>True if an item with the given key was found and removed, false otherwise.</returns>
    Shadows Function Remove(ByVal key As KeyT) As Boolean

    ''' <summary>
    ''' Moves the item from the given index to to the new position with the input index .
    ''' If fromIndex is a valid index, this will always succeed (regardless of the value of toIndex).
    ''' Otherwise, nothing happens.
    ''' </summary>
    Shadows Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer)

    ''' <summary>
    ''' Finds the index of the given item.
    ''' </summary>
    ''' <returns>Negative one if the item is not present, the item's index position otherwise.</returns>
    Shadows Function IndexOf(ByVal item As T) As Integer

    ''' <summary>
    ''' Finds the index of the given item.
    ''' </summary>
    ''' <returns>Negative one if the item is not present, the item's index position otherwise.</returns>
    Shadows Function IndexOf(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Integer

    ''' <summary>
    ''' Attempt to retrieve an element from the collection using its key.
    ''' </summary>
    ''' <exception cref="KeyNotFoundException">Thrown when the key does not exist in the collection.</exception>
    Shadows Default ReadOnly Property Item(ByVal key As KeyT) As T

    ''' <summary>
    ''' Attempt to retrieve an element from the collection using its index position.
    ''' </summary>
    ''' <exception cref="ArgumentOutOfRangeException">Thrown when the index is out of range for the collectio
    ''' n.</exception>
    Shadows Default Property Item(ByVal index As Integer) As T

    ''' <summary>
    ''' Determines if exactly one item with the given key exists within the collection.
    ''' </summary>
    Shadows Function ContainsKey(ByVal key As KeyT) As Boolean

    ''' <summary>
    ''' Determines if the item is in the collection, using the collection's default equality
    ''' testing mechanism.
    ''' </summary>
    Shadows Function Contains(ByVal item As T) As Boolean

    ''' <summary>
    ''' Determines if the item is in the collection, using the given equality comparer.
    ''' </summary>
    Shadows Function Contains(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Boolean

    ''' <summary>
    ''' Named accessor by position. When KeyT is Integer, the two default Item overloads share
    ''' one signature, so this is the only unambiguous way to index by position. Prefer it in
    ''' generic code that may be given Integer keys.
    ''' </summary>
    Property ItemByIndex(ByVal index As Integer) As T

End Interface
