Imports Common.Collections
Imports Common.Undoing

''' <summary>An observable, bindable <see cref="ITreeNode(Of T)"/>, that supports passing of <see cref="IUndoPack"/>s to its methods to properly handle undos during multi-threaded environments</summary>
<Serializable()>
Public Class ObservableTreeNodeWithUndo(Of T)
    Inherits ObservableTreeNode(Of T)
    Implements ITreeNodeWithUndo(Of T)

#Region "Overloads-with-Undo"

    ''' <summary>Sets the <see cref="Value"/> of this object to <paramref name="value"/>. Provides for tracking and management using <paramref name="undos"/></summary>
    ''' <param name="undos"><see cref="IUndoPack"/> to add the action to. Should add this object to the newly created <see cref="IUndoable"/>s.</param>
    ''' <param name="value"><inheritdoc cref="Value" select="//value"/></param>
    Public Overloads WriteOnly Property Value(undos As IUndoPack) As T Implements ITreeNodeWithUndo(Of T).Value
        Set(value As T)
            ' Every undo-taking member follows the same steps: store undos in _lastUndos, run the
            ' plain member, then reset it to Nothing. undos can be read through LastUndoPack only
            ' while the plain call runs.
            _lastUndos = undos
            Me.Value = value
            _lastUndos = Nothing
        End Set
    End Property

    ''' <summary>Sets the <see cref="ParentNode"/> of this object to <paramref name="value"/>. Provides for tracking and management using <paramref name="undos"/></summary>
    ''' <param name="undos"><see cref="IUndoPack"/> to add the action to. Should add this object to the newly created <see cref="IUndoable"/>s.</param>
    ''' <param name="value"><inheritdoc cref="ParentNode" select="//value"/></param>
    Public Overloads WriteOnly Property ParentNode(undos As IUndoPack) As ITreeNode(Of T) Implements ITreeNodeWithUndo(Of T).ParentNode
        Set(value As ITreeNode(Of T))
            ' Same store, call, reset steps as Value(undos).
            _lastUndos = undos
            Me.ParentNode = value
            _lastUndos = Nothing
        End Set
    End Property

    ''' <summary>The pack of the undo-taking call that is running; Nothing between such calls.</summary>
    Private _lastUndos As IUndoPack = Nothing

    ''' <summary>Gets or sets the <see cref="IUndoPack"/> which the last <see cref="IUndoable"/>s were added to</summary>
    Public Property LastUndoPack As IUndoPack Implements ITreeNodeWithUndo(Of T).LastUndoPack
        Get
            ' Outside an undo-taking call this is Nothing, because each such call resets it on
            ' return.
            Return _lastUndos
        End Get
        Set(value As IUndoPack)
            ' A value set here stays until the next undo-taking call replaces it and then resets
            ' it to Nothing.
            _lastUndos = value
        End Set
    End Property

    ''' <summary>Retrieves or replaces the child at position <paramref name="index"/></summary>
    ''' <param name="index">Index of the child to retrieve or replace</param>
    Default Public Overloads Property Item(index As Integer) As ITreeNode(Of T)
        Get
            ' Plain indexer: it neither sets nor clears _lastUndos, so a change made here runs
            ' with whatever pack is currently stored.
            Return MyBase.Item(index)
        End Get
        Set(value As ITreeNode(Of T))
            MyBase.Item(index) = value
        End Set
    End Property

    ''' <summary>Retrieves or replaces the child at position <paramref name="index"/></summary>
    ''' <param name="index">Index of the child to retrieve or replace</param>
    ''' <param name="value">Desired replacement node</param>
    ''' <param name="undos"><inheritdoc cref="AddChild(T, Optional) Undos param"/></param>
    ''' <returns><inheritdoc cref="Item(Integer) Returns"/></returns>
    ''' <exception cref="ArgumentOutOfRangeException"></exception>
    Default Public Overloads Property Item(index As Integer, undos As IUndoPack) As ITreeNode(Of T) Implements ITreeNodeWithUndo(Of T).Item
        Get
            ' Reading ignores undos. Only the setter stores the pack.
            Return MyBase.Item(index)
        End Get
        Set(value As ITreeNode(Of T))
            _lastUndos = undos
            Try
                MyBase.Item(index) = value
            Finally
                _lastUndos = Nothing
            End Try
        End Set
    End Property

    ''' <summary>Inserts <paramref name="item"/> into this <see cref="ObservableTreeNodeWithUndo(Of T)"/>'s <see cref="ChildNodes"/> at <paramref name="index"/></summary>
    ''' <inheritdoc cref="IListWithUndo(Of ITreeNode(Of T))"/>
    ''' <inheritdoc cref="IListWithMoving(Of ITreeNode(Of T))"/>
    ''' <returns><c>True</c> if an item was successfully inserted</returns>
    Public Overloads Function Insert(index As Integer, item As ITreeNode(Of T), undos As IUndoPack) As Boolean Implements ITreeNodeWithUndo(Of T).Insert
        ' Success comes from the change in Count, not from Insert. An insert that leaves Count
        ' unchanged returns False.
        Dim prevCount = Count()
        _lastUndos = undos
        Try
            Insert(index, item)
        Finally
            _lastUndos = Nothing
        End Try
        Return prevCount < Count
    End Function

    ''' <summary>Moves an item from one index to another</summary>
    ''' <inheritdoc cref="IListWithUndo(Of ITreeNode(Of T))"/>
    ''' <inheritdoc cref="IListWithMoving(Of ITreeNode(Of T))"/>
    Public Overloads Sub Move(fromIndex As Integer, toIndex As Integer, undos As IUndoPack) Implements ITreeNodeWithUndo(Of T).Move
        _lastUndos = undos
        Try
            Move(fromIndex, toIndex)
        Finally
            _lastUndos = Nothing
        End Try
    End Sub

    ''' <inheritdoc cref="IList(Of ITreeNode(Of T)).Add(ITreeNode(Of T))" select="summary"/>
    ''' <inheritdoc cref="IListWithUndo(Of ITreeNode(Of T))"/>
    ''' <returns>The index at which <paramref name="item"/> was added or <c>-1</c> otherwise</returns>
    Public Overloads Function Add(item As ITreeNode(Of T), undos As IUndoPack) As Integer Implements ITreeNodeWithUndo(Of T).Add
        ' The index is derived from Count. For example, going from 3 children to 4 returns 3. If
        ' Count did not grow, the result is -1.
        Dim prevCount = Count()
        _lastUndos = undos
        ' The single-argument overload is the base AddChild, so this does not call back into the
        ' undo overload.
        Try
            AddChild(item)
        Finally
            _lastUndos = Nothing
        End Try
        If prevCount < Count Then
            Return Count - 1
        Else
            Return -1
        End If
    End Function

#Region "TreeNode"

    ''' <summary>Creates a new <see cref="ITreeNode(Of T)"/> from <paramref name="item"/> and adds it to this <see cref="ITreeNode(Of T)"/>'s<see cref="ChildNodes"/>. Provides for tracking and management using <paramref name="undos"/></summary>
    ''' <param name="item">Value to be converted into a newly created <see cref="ITreeNode(Of T)"/> and added to this <see cref="ITreeNode(Of T)"/>'s<see cref="ChildNodes"/>.</param>
    ''' <param name="undos"><inheritdoc cref="AddChild(ITreeNode(Of T), IUndoPack)" select="param[@name='undos']"/></param>
    ''' <returns>The <see cref="ITreeNode(Of T)"/> that is added</returns>
    Public Overloads Function AddChild(item As T, undos As IUndoPack) As ITreeNode(Of T) Implements ITreeNodeWithUndo(Of T).AddChild
        _lastUndos = undos
        Dim lastSort As ITreeNode(Of T)
        Try
            lastSort = MyBase.AddChild(item)
        Finally
            _lastUndos = Nothing
        End Try

        Return lastSort
    End Function

    ''' <summary>Adds <paramref name="child"/> to this <see cref="ITreeNode(Of T)"/>'s<see cref="ChildNodes"/>. Provides for tracking and management using <paramref name="undos"/>.</summary>
    ''' <inheritdoc cref="AddChild(ITreeNode(Of T))" select="param[@name='child']"/>
    ''' <param name="undos"><inheritdoc cref="IListWithUndo(Of ITreeNode(Of T)).Add(ITreeNode(Of T), IUndoPack)" select="param[@name='undos']"/></param>
    Public Overloads Sub AddChild(child As ITreeNode(Of T), undos As IUndoPack) Implements ITreeNodeWithUndo(Of T).AddChild
        _lastUndos = undos
        Try
            MyBase.AddChild(child)
        Finally
            _lastUndos = Nothing
        End Try
    End Sub

    ''' <summary>Inserts <paramref name="child"/> into this <see cref="ObservableTreeNodeWithUndo(Of T)"/>'s <see cref="ChildNodes"/> at <paramref name="index"/></summary>
    ''' <param name="index">Desired index at which to add <paramref name="child"/></param>
    ''' <inheritdoc cref="AddChild(ITreeNode(Of T), IUndoPack)" select="param[@name='child']"/>
    ''' <param name="undos"><inheritdoc cref="AddChild(ITreeNode(Of T), IUndoPack)" select="param[@name='undos']"/></param>
    ''' <returns><inheritdoc cref="AddChild(ITreeNode(Of T), IUndoPack)" select="returns"/></returns>
    Public Overloads Function Insert(index As Integer, child As T, undos As IUndoPack) As ITreeNode(Of T) Implements ITreeNodeWithUndo(Of T).Insert
        _lastUndos = undos
        ' Returns the node that the base creates for child.
        Dim lastSort As ITreeNode(Of T)
        Try
            lastSort = MyBase.Insert(index, child)
        Finally
            _lastUndos = Nothing
        End Try
        Return lastSort
    End Function

    ''' <summary>Adds the provided values to the <see cref="ChildNodes"/> of this tree</summary>
    ''' <inheritdoc cref="AddChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <param name="children">New values to add to the <see cref="ChildNodes"/> of this tree</param>
    Public Overloads Sub AddChildren(undos As IUndoPack, ParamArray children() As T) Implements ITreeNodeWithUndo(Of T).AddChildren
        ' Each value goes through AddChild with the same undos. An empty array adds nothing and
        ' leaves _lastUndos untouched.
        For Each child In children
            AddChild(child, undos)
        Next
    End Sub

    ''' <summary>Removes<paramref name="child"/> from this <see cref="ITreeNode(Of T)"/>'s<see cref="ChildNodes"/>. Provides for tracking and management using <paramref name="undos"/>.</summary>
    ''' <remarks>This method defers to <see cref="RemoveChild(ITreeNode(Of T))"/> for removal from the list</remarks>
    ''' <param name="child"><inheritdoc cref="RemoveChild(ITreeNode(Of T))" select="param[@name='child']"/></param>
    ''' <param name="undos"><inheritdoc cref="IListWithUndo(Of ITreeNode(Of T)).Remove(ITreeNode(Of T), IUndoPack)" select="param[@name='undos']"/></param>
    ''' <returns><inheritdoc cref="RemoveChild(ITreeNode(Of T))" select="returns"/></returns>
    Public Overloads Function RemoveChild(child As ITreeNode(Of T), undos As IUndoPack) As Boolean
        _lastUndos = undos
        ' Returns whatever the base RemoveChild reports. The count is not checked here.
        Dim lastSort = MyBase.RemoveChild(child)
        _lastUndos = Nothing
        Return lastSort
    End Function

    ''' <inheritdoc cref="ITreeNodeWithUndo(Of T).RemoveChild(ITreeNode(Of T), IUndoPack)" select="summary"/>
    ''' <inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <returns><inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="returns"/></returns>
    Private Function ITreeNodeWithUndo_RemoveChild(child As ITreeNode(Of T), undos As IUndoPack) As Boolean Implements ITreeNodeWithUndo(Of T).RemoveChild
        ' Explicit interface member that routes to the public RemoveChild, so interface callers
        ' get the same pack handling.
        Return RemoveChild(child, undos)
    End Function

    ''' <inheritdoc cref="IListWithUndo(Of ITreeNode(Of T)).Remove(ITreeNode(Of T), IUndoPack)" select="summary"/>
    ''' <inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <returns><inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="returns"/></returns>
    Private Function Remove(child As ITreeNode(Of T), undos As IUndoPack) As Boolean Implements IListWithUndo(Of ITreeNode(Of T)).Remove
        ' Private, so it can only be reached through IListWithUndo. It behaves exactly like
        ' RemoveChild(child, undos).
        Return RemoveChild(child, undos)
    End Function

    ''' <summary>Removes the provided <paramref name="children"/> from the <see cref="ChildNodes"/> of this tree</summary>
    ''' <inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <param name="children">New values to remove from the <see cref="ChildNodes"/> of this tree</param>
    ''' <returns><c>True</c> if any <see cref="ITreeNode(Of T)"/> was removed</returns>
    Public Overloads Function RemoveChildren(undos As IUndoPack, ParamArray children() As ITreeNode(Of T)) As Boolean Implements ITreeNodeWithUndo(Of T).RemoveChildren
        ' res starts False and becomes True on the first successful removal. Every child is still
        ' tried after a failure, and an empty array returns False.
        Dim res As Boolean
        For Each Child In children
            If RemoveChild(Child, undos) Then res = True
        Next
        Return res
    End Function

    ''' <inheritdoc cref="RemoveSelf"/>
    ''' <inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <returns><c>True</c> if this <see cref="ITreeNode(Of T)"/> was successfully removed from its <see cref="ParentNode"/></returns>
    ''' <exception cref="InvalidOperationException">Raised in the event that <see cref="RemoveSelf"/> is called on a node who has no meaningful parent. For example, a <see cref="TopItem"/> node or a sorted <see cref="ChildNodes"/> list item</exception>
    Public Overloads Function RemoveSelf(undos As IUndoPack) As Boolean Implements ITreeNodeWithUndo(Of T).RemoveSelf
        ' A parent that takes undo packs receives undos. Any other parent gets the plain
        ' RemoveChild, so undos is not used. With no parent, the Else branch calls RemoveChild on
        ' Nothing and throws.
        Dim Prnt = TryCast(MyBase.ParentNode, ITreeNodeWithUndo(Of T))
        If Prnt IsNot Nothing Then
            Return Prnt.RemoveChild(Me, undos)
        Else
            Return MyBase.ParentNode.RemoveChild(Me)
        End If
    End Function

    ''' <summary>Adds this <see cref="ITreeNode(Of T)"/> to <paramref name="toPrnt"/>'s<see cref="ChildNodes"/> collection, removing it first from its current <see cref="ParentNode"/>, if applicable.</summary>
    ''' <inheritdoc cref="ITreeNodeWithUndo(Of T).AddChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <returns><c>True</c> if adding this <see cref="ITreeNode(Of T)"/> to <paramref name="toPrnt"/>'s<see cref="ChildNodes"/> collection</returns>
    ''' <remarks>
    ''' This method is not to be confused with a similar method on the generic <see cref="Tree(Of T)"/> class that adds child nodes of values from any <see cref="ITreeNode(Of T)"/>, not only this one.<br/>
    ''' NOTE: This method does not remove this object from its <see cref="ParentNode"/>'s<see cref="ChildNodes"/> if <see cref="ChildNodes"/> isn't already sorted</remarks>
    Public Overloads Function AddSelf(toPrnt As ITreeNode(Of T), undos As IUndoPack) As Boolean Implements ITreeNodeWithUndo(Of T).AddSelf
        _lastUndos = undos
        ' Returns the base result unchanged. Any removal from the old parent happens inside the
        ' base call, while undos is stored.
        Dim lastSort = MyBase.AddSelf(toPrnt)
        _lastUndos = Nothing
        Return lastSort
    End Function

    ''' <summary>Removes the child at <paramref name="index"/> from this <see cref="ITreeNode(Of T)"/>'s<see cref="ChildNodes"/>. Provides for tracking and management using <paramref name="undos"/>.</summary>
    ''' <inheritdoc cref="RemoveChild(ITreeNode(Of T), IUndoPack)" select="param"/>
    ''' <returns><c>True</c> if successfully removed</returns>
    Public Overloads Function RemoveAt(index As Integer, undos As IUndoPack) As Boolean Implements ITreeNodeWithUndo(Of T).RemoveAt
        ' Success comes from Count dropping, for example from 4 to 3.
        Dim prevCount = Count
        _lastUndos = undos
        Try
            RemoveAt(index)
        Finally
            _lastUndos = Nothing
        End Try
        Return prevCount > Count
    End Function

    ''' <inheritdoc cref="ICollection.Clear" select="summary"/>
    ''' <inheritdoc cref="IListWithUndo(Of ITreeNode(Of T))"/>
    Public Overloads Sub Clear(undos As IUndoPack) Implements ITreeNodeWithUndo(Of T).Clear
        ' undos stays stored for the whole base Clear, so every removal it makes runs with the
        ' same pack.
        _lastUndos = undos
        Clear()
        _lastUndos = Nothing
    End Sub

#End Region

#End Region

#Region "Constructors"

    Public Sub New()
        ' Each node starts with no stored pack.
        _lastUndos = Nothing
    End Sub

    Public Sub New(value As T, parent As ITreeNode(Of T))
        MyBase.New(value, parent)
        _lastUndos = Nothing
    End Sub

    Public Sub New(copy As ObservableTreeNodeWithUndo(Of T))
        MyBase.New(copy)
        ' The copy's stored pack is not carried over. The new node starts with Nothing.
        _lastUndos = Nothing
    End Sub

#End Region

End Class
