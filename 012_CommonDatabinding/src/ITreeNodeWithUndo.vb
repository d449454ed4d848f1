Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' A tree node whose mutators take an <see cref="IUndoPack"/>; it is also the undoable list of
''' its own children.
''' </summary>
Public Interface ITreeNodeWithUndo(Of T)
    Inherits ITreeNode(Of T), IListWithUndo(Of ITreeNode(Of T))

    Overloads WriteOnly Property Value(undos As IUndoPack) As T

    Overloads WriteOnly Property ParentNode(undos As IUndoPack) As ITreeNode(Of T)

    Overloads Function AddChild(child As T, undos As IUndoPack) As ITreeNode(Of T)

    Overloads Sub AddChild(child As ITreeNode(Of T), undos As IUndoPack)

    Overloads Sub AddChildren(undos As IUndoPack, ParamArray children() As T)

    Overloads Function Insert(index As Integer, child As T, undos As IUndoPack) As ITreeNode(Of T)

    Overloads Function RemoveChild(child As ITreeNode(Of T), undos As IUndoPack) As Boolean

    Overloads Function RemoveChildren(undos As IUndoPack, ParamArray children() As ITreeNode(Of T)) As Boolean

    Overloads Function RemoveSelf(undos As IUndoPack) As Boolean

    Overloads Function AddSelf(toPrnt As ITreeNode(Of T), undos As IUndoPack) As Boolean

End Interface
