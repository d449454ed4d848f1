Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' A dictionary whose mutators take an <see cref="IUndoPack"/>: while the call runs the pack is
''' the dictionary's LastUndoPack, for the handlers of its change events to record into.
''' </summary>
Public Interface IDictionaryWithUndo(Of KeyT, T)
    Inherits IDictionary(Of KeyT, T), IUndoRedo

    Overloads Sub Add(key As KeyT, item As T, undos As IUndoPack)

    Overloads Function Remove(key As KeyT, undos As IUndoPack) As Boolean

    Overloads Sub Clear(undos As IUndoPack)

    Overloads WriteOnly Property Item(key As KeyT, undos As IUndoPack) As T

End Interface
