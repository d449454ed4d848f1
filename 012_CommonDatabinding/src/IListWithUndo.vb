Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' A list whose mutators take an <see cref="IUndoPack"/>: while the call runs the pack is the
''' list's LastUndoPack, so the handlers of its change events record into it the undoables that
''' reverse the change.
''' </summary>
Public Interface IListWithUndo(Of T)
    Inherits IList(Of T), IUndoRedo

    Overloads Function Add(item As T, undos As IUndoPack) As Integer

    Overloads Function Insert(index As Integer, item As T, undos As IUndoPack) As Boolean

    Overloads Function Remove(item As T, undos As IUndoPack) As Boolean

    Overloads Function RemoveAt(index As Integer, undos As IUndoPack) As Boolean

    Overloads Sub Move(fromIndex As Integer, toIndex As Integer, undos As IUndoPack)

    Overloads Sub Clear(undos As IUndoPack)

    Overloads Property Item(index As Integer, undos As IUndoPack) As T

End Interface
