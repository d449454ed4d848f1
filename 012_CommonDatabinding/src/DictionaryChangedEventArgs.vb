''' <summary>
''' The kind of change an <see cref="ObservableDictionary(Of KeyT, T)"/> reports through its
''' DictionaryChanged event.
''' </summary>
Public Enum DictionaryChangedType As Byte
    ''' <summary>A key/value pair was added.</summary>
    AddedItem
    ''' <summary>The value stored under a key was replaced, or one of its properties changed.</summary>
    ChangedItem
    ''' <summary>A key/value pair was removed.</summary>
    RemovedItem
End Enum

''' <summary>
''' Tells the listeners of DictionaryChanged what kind of change happened and to which keys:
''' OldKey is the key before the change (Nothing for a single-key change) and NewKey the key
''' affected.
''' </summary>
Public Class DictionaryChangedEventArgs(Of KeyT)
    Inherits EventArgs

    Public ReadOnly Property ChangeType As DictionaryChangedType

    Public ReadOnly Property OldKey As KeyT

    Public ReadOnly Property NewKey As KeyT

    Public Sub New(changeType As DictionaryChangedType, oldKey As KeyT, newKey As KeyT)
        _ChangeType = changeType
        _OldKey = oldKey
        _NewKey = newKey
    End Sub

End Class
