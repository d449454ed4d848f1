Imports System.ComponentModel
Imports Common.Collections
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Util

<Serializable()>
Partial Public Class ObservableTreeNode(Of T)
    Implements ITreeNode(Of T), IRaiseItemChangedEvents, IBindingList(Of ITreeNode(Of T))

    ''' <summary>
    ''' Computed once per closed generic type from the declared T. When T is Object or another type
    ''' that does not itself implement INotifyPropertyChanged, this is False even if the stored
    ''' values implement it.
    ''' </summary>
    Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = GetType(T).GetInterface("INotifyPropertyChanged") IsNot Nothing

    <NonSerialized()> Public Event ListChanged(sender As Object, eventArgs As ListChangedEventArgs) Implements IBindingList.ListChanged

#Region " Events "
    <NonSerialized()> Public Event ChangingItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of T)) Implements ITreeNode(Of T).ChangingItem
    <NonSerialized()> Public Event AfterChangingItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of T)) Implements ITreeNode(Of T).AfterChangingItem
    <NonSerialized()> Public Event ChangedItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifiedValueEventArgs(Of T)) Implements ITreeNode(Of T).ChangedItem
    <NonSerialized()> Public Event ChangeItemCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyValueCanceledEventArgs(Of T)) Implements ITreeNode(Of T).ChangeItemCanceled
    '<param name="sender">The node that is about to be added to.</param>
    '<param name="args">
    'Provides the index of the node being added to, the new child node, and allows the add action to be
    'cancelled.
    '</param>
    <NonSerialized()> Public Event AddingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).AddingChild
    '<param name="sender">The node that was added to.</param>
    '<param name="args">
    'Provides the index and node that were added.
    '</param>
    <NonSerialized()> Public Event AfterAddingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).AfterAddingChild
    '<param name="sender">The node that was added to.</param>
    '<param name="args">
    'Provides the index and node that were added.
    '</param>
    <NonSerialized()> Public Event AddedChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifiedTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).AddedChild
    '<param name="sender">The node that is not added to.</param>
    '<param name="args">
    'Provides the index of the node being added to, if the add action were to be executed, and allows it to be cancelled.
    'This should behave the same as if the node were added. The index can be dynamic as well based on where the child is being added.
    'But it should always reflect whether what the index would be if the node were added. This allows a newly added child node to be
    'repositioned, and so to avoid firing additional child added events.
    '</param>
    <NonSerialized()> Public Event AddChildCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyTreeNodeCanceledEventArgs(Of T)) Implements ITreeNode(Of T).AddChildCanceled
    '<param name="sender">The node that is about to remove a child.</param>
    '<param name="args">
    'Provides the index of the node being removed, the node being removed, and allows the delete action to be
    'cancelled.
    '</param>
    <NonSerialized()> Public Event RemovingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).RemovingChild
    '<param name="sender">The node that removed a child.</param>
    '<param name="args">
    'Provides the index of the node being removed, and allows the delete action to be
    'cancelled.
    '</param>
    <NonSerialized()> Public Event AfterRemovingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).AfterRemovingChild
    '<param name="sender">The node that removed a child.</param>
    '<param name="args">
    'Provides the index of the node being removed, and the node object that was removed.
    '</param>
    <NonSerialized()> Public Event RemovedChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifiedTreeNodeEventArgs(Of T)) Implements ITreeNode(Of T).RemovedChild
    '<param name="sender">Tho node that is not removing a child node.</param>
    '<param name="args">
    'Provides the index of the node being removed, if it were to remove a child, and allows the remove to be cancelled. The index
    'can be fluid, reflecting where the child node would be removed from if it were to be removed, or the index of the child.
    'Either way, it should reflect what the index would be if the child node were to be removed from its parent.
    '</param>
    <NonSerialized()> Public Event RemoveChildCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyTreeNodeCanceledEventArgs(Of T)) Implements ITreeNode(Of T).RemoveChildCanceled
    '<param name="sender">The node which is about to be changed.</param>
    '<param name="args">Provides the current and new values, and allows the change to be canceled.</param>
    <NonSerialized()> Public Event ChangingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingListValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangingChild
    '<param name="sender">The node which is about to be changed.</param>
    '<param name="args">Provides the current and new values, and allows the change to be canceled.</param>
    <NonSerialized()> Public Event AfterChangingChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingListValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).AfterChangingChild
    '<param name="sender">The node which was changed.</param>
    '<param name="args">Provides the old and new value of the node.</param>
    <NonSerialized()> Public Event ChangedChild As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifiedListValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangedChild
    '<param name="sender">The node which was not changed.</param>
    '<param name="args">Provides the current and new values (which are what the current and new values would be if the change took came to fruition), and allows the change to be canceled.</param>
    <NonSerialized()> Public Event ChangeChildCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyListValueCanceledEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangeChildCanceled
    <NonSerialized()> Public Event ChangingParent As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangingParent
    <NonSerialized()> Public Event AfterChangingParent As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).AfterChangingParent
    <NonSerialized()> Public Event ChangedParent As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifiedValueEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangedParent
    <NonSerialized()> Public Event ChangeParentCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), ModifyValueCanceledEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).ChangeParentCanceled
    '<param name="sender">The node which is about to be moved.</param>
    '<param name="args">
    'args—Provides the old and new indices of the child node, the value of hte child node which is being moved, and allows
    'the move to be canceled.
    '</param>
    <NonSerialized()> Public Event MovingItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), MovingListItemEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).MovingItem
    '<param name="sender">The node which is about to be moved.</param>
    '<param name="args">
    'args—Provides the old and new indices of the child node, and the value of hte child node which was moved.
    '</param>
    <NonSerialized()> Public Event AfterMovingItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), MovingListItemEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).AfterMovingItem
    '<param name="sender">The node which was not moved.</param>
    '<param name="args">
    'args—Provides the old and new indices of the child node, and the value of hte child node which would have been moved if
    'the move were to come to fruition, and allows the move to be canceled.
    '</param>
    <NonSerialized()> Public Event MovedItem As UtilFuncs.EventHandler(Of ITreeNode(Of T), MovedListItemEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).MovedItem
    '<param name="sender">The node which was not moved.</param>
    '<param name="args">
    'args—Provides the old and new indices of the child node, and the value of hte child node which would have been moved if
    'the move were to come to fruition.
    '</param>
    <NonSerialized()> Public Event MoveItemCanceled As UtilFuncs.EventHandler(Of ITreeNode(Of T), MoveListItemCanceledEventArgs(Of ITreeNode(Of T))) Implements ITreeNode(Of T).MoveItemCanceled
#End Region

#Region " Bools "

    ''' <summary>
    ''' A flag is a bit mask. Reading is True if any of its bits is set, and writing sets or clears
    ''' all of them. Example: with _bools = 7, setting flag 2 to False leaves 5.
    ''' </summary>
    Private Property BoolValue(ByVal flag As Bools) As Boolean
        Get
            Return (_bools And flag) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _bools = _bools Or flag
            Else
                _bools = _bools And Not flag
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Gets the value of this node.
    ''' </summary>
    Public Property Value As T Implements ITreeNode(Of T).Value
        Get
            Return _item
        End Get
        Set(ByVal value As T)
            Dim args As ModifyingValueEventArgs(Of T) = Nothing
            ' With no handlers attached, or while events are suspended, nothing can set this, so
            ' the new value is always stored.
            Dim cancel = False
            ' Both before events share one args object, so an AfterChangingItem handler sees the
            ' Cancel left by ChangingItem and can overturn it; only the Cancel value after the
            ' last raised event decides.
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso ChangingItemEvent IsNot Nothing Then
                args = New ModifyingValueEventArgs(Of T)(_item, value)
                RaiseEvent ChangingItem(Me, args)
                cancel = args.Cancel
            End If
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterChangingItemEvent IsNot Nothing Then
                If args Is Nothing Then args = New ModifyingValueEventArgs(Of T)(_item, value)
                RaiseEvent AfterChangingItem(Me, args)
                cancel = args.Cancel
            End If
            If Not cancel Then
                Dim oldValue = _item
                _item = value
                If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                    If CObj(oldValue) IsNot Nothing Then RemoveHandler DirectCast(CObj(oldValue), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                    If CObj(value) IsNot Nothing Then AddHandler DirectCast(CObj(value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                End If
                ' The ItemChanged index is this node's position in its parent, or -1 when it has
                ' no parent.
                OnListChanged(ListChangedType.ItemChanged, If(_parent Is Nothing, -1, _parent.IndexOf(Me)))
                If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ChangedItem(Me, New ModifiedValueEventArgs(Of T)(oldValue, value))
            ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent ChangeItemCanceled(Me, New ModifyValueCanceledEventArgs(Of T)(args))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the parent node of this node. Alterations to the node from this property, will
    ''' not cause any tree events to be fired. It will simply change the conceptual parent.
    ''' (You will need to manually insert into the other collection it is being removed from.)
    ''' </summary>
    Public Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode
        Get
            Return _parent
        End Get
        Set(ByVal value As ITreeNode(Of T))
            ' Same cancel rule as Value: one shared args object, and the last raised before event
            ' decides.
            Dim args As ModifyingValueEventArgs(Of ITreeNode(Of T)) = Nothing
            Dim cancel = False
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso ChangingParentEvent IsNot Nothing Then
                args = New ModifyingValueEventArgs(Of ITreeNode(Of T))(_parent, value)
                RaiseEvent ChangingParent(Me, args)
                cancel = args.Cancel
            End If
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterChangingParentEvent IsNot Nothing Then
                If args Is Nothing Then args = New ModifyingValueEventArgs(Of ITreeNode(Of T))(_parent, value)
                RaiseEvent AfterChangingParent(Me, args)
                cancel = args.Cancel
            End If
            If Not cancel Then
                Dim oldValue = _parent
                ' Only the parent reference changes here. No child list is touched, so Insert and
                ' RemoveAt do the list work around this call.
                _parent = value
                If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ChangedParent(Me, New ModifiedValueEventArgs(Of ITreeNode(Of T))(oldValue, value))
            ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent ChangeParentCanceled(Me, New ModifyValueCanceledEventArgs(Of ITreeNode(Of T))(args))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the topmost node of the tree.
    ''' </summary>
    Public ReadOnly Property TopNode As ITreeNode(Of T) Implements ITreeNode(Of T).TopNode
        Get
            ' Recurses once per ancestor. The root is the first node whose parent is Nothing.
            Return If(_parent Is Nothing, Me, _parent.TopNode)
        End Get
    End Property

    ''' <summary>
    ''' When called, detaches this node and attaches it to the newly provided parent node.
    ''' Suitable for drag and drop functionality.
    ''' </summary>
    Public Function AddSelf(ByVal toPrnt As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).AddSelf
        If _parent IsNot Nothing AndAlso _parent.IndexOf(Me) >= 0 AndAlso Not _parent.RemoveChild(Me) Then Return False
        toPrnt.AddChild(Me)
        Return _parent Is toPrnt
    End Function

    ''' <summary>
    ''' A Nothing comparer falls back to reference identity.
    ''' </summary>
    Public Function IndexOf(ByVal item As ITreeNode(Of T), ByVal comparer As System.Collections.Generic.IEqualityComparer(Of ITreeNode(Of T))) As Integer Implements ITreeNode(Of T).IndexOf
        Dim n = _children.Count - 1
        For i = 0 To n
            If If(comparer Is Nothing, item Is _children(i), comparer.Equals(item, _children(i))) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Always matches by reference identity, never by an Equals override.
    ''' </summary>
    Public Function IndexOf(ByVal item As ITreeNode(Of T)) As Integer Implements Common.Collections.IList(Of ITreeNode(Of T)).IndexOf
        Dim n = _children.Count - 1
        For i = 0 To n
            If item Is _children(i) Then Return i
        Next
        Return -1
    End Function

    Public ReadOnly Property ChildNodes As Common.Collections.IReadOnlyList(Of ITreeNode(Of T)) Implements ITreeNode(Of T).ChildNodes
        Get
            ' A new ListWrapper is created on every read.
            Return New ListWrapper(Of ITreeNode(Of T))(_children)
        End Get
    End Property

    Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
        Get
            Return True
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As ITreeNode(Of T) Implements Common.Collections.IList(Of ITreeNode(Of T)).Item
        Get
            Return _children(index)
        End Get
        Set(ByVal val As ITreeNode(Of T))
            ' Same cancel rule as Value, applied to the child at this index.
            Dim args As ModifyingListValueEventArgs(Of ITreeNode(Of T)) = Nothing
            Dim cancel = False
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso ChangingChildEvent IsNot Nothing Then
                args = New ModifyingListValueEventArgs(Of ITreeNode(Of T))(index, _children(index), val)
                RaiseEvent ChangingChild(Me, args)
                cancel = args.Cancel
            End If
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterChangingChildEvent IsNot Nothing Then
                If args Is Nothing Then args = New ModifyingListValueEventArgs(Of ITreeNode(Of T))(index, _children(index), val)
                RaiseEvent AfterChangingChild(Me, args)
                cancel = args.Cancel
            End If
            If Not cancel Then
                ' An index outside 0..Count-1 makes the BindingList throw here or at the Changing
                ' args, before the list changes.
                Dim oldValue = _children(index)
                _children(index) = val
                If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                    RemoveHandler DirectCast(CObj(oldValue.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                    AddHandler DirectCast(CObj(val.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                End If
                OnListChanged(ListChangedType.ItemChanged, index)
                If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ChangedChild(Me, New ModifiedListValueEventArgs(Of ITreeNode(Of T))(index, oldValue, val))
            ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent ChangeChildCanceled(Me, New ModifyListValueCanceledEventArgs(Of ITreeNode(Of T))(args))
            End If
        End Set
    End Property

    Public ReadOnly Property Count As Integer Implements ICollection(Of ITreeNode(Of T)).Count, IReadOnlyCollection(Of ITreeNode(Of T)).Count, ICollection.Count
        Get
            Return _children.Count
        End Get
    End Property

    ''' <summary>
    ''' Appends through Insert, so the same add events and cancel rules apply.
    ''' </summary>
    Public Sub AddChild(ByVal child As ITreeNode(Of T)) Implements ITreeNode(Of T).AddChild, ICollection(Of ITreeNode(Of T)).Add
        Me.Insert(Me.Count, child)
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether you can add items to the list.
    ''' </summary>
    ''' <returns>true if you can add items to the list; otherwise, false.</returns>
    ''' <implements>IBindingList.AllowNew</implements>
    Public Overridable ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return BoolValue(Bools.ALLOW_NEW)
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether you can edit items in the list.
    ''' </summary>
    ''' <returns>true if you can edit the items in the list; otherwise, false.</returns>
    ''' <implements>IBindingList.AllowEdit</implements>
    Public ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            Return BoolValue(Bools.ALLOW_EDIT)
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether you can remove items from the collection.
    ''' </summary>
    ''' <returns>true if you can remove items from the list; otherwise, false.</returns>
    ''' <implements>IBindingList.AllowRemove</implements>
    Public ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            Return BoolValue(Bools.ALLOW_REMOVE)
        End Get
    End Property

    ''' <summary>
    ''' Wraps the value in a new TreeNode and appends it through Insert(Integer, T).
    ''' </summary>
    Public Function AddChild(ByVal child As T) As ITreeNode(Of T) Implements ITreeNode(Of T).AddChild
        Return Insert(Me.Count, child)
    End Function

    Public Sub AddChildren(ByVal ParamArray children As T())
        For Each c In children
            AddChild(c)
        Next
    End Sub

    ''' <summary>
    ''' Returns True only if Count actually dropped, so both a canceled removal and a child not
    ''' found by identity return False.
    ''' </summary>
    Public Function RemoveChild(ByVal child As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).RemoveChild, ICollection(Of ITreeNode(Of T)).Remove
        Dim cnt = Me.Count
        Dim index = Me.IndexOf(child)
        If index >= 0 Then RemoveAt(index)
        Return Me.Count < cnt
    End Function

    Public Function RemoveChildren(ByVal ParamArray children As ITreeNode(Of T)()) As Boolean Implements ITreeNode(Of T).RemoveChildren
        Dim removed = False
        For Each c In children
            If RemoveChild(c) Then removed = True
        Next
        Return removed
    End Function

    Public Sub RemoveAt(ByVal index As Integer) Implements Common.Collections.IList(Of ITreeNode(Of T)).RemoveAt, IList.RemoveAt
        ' The child is read before any event, so an invalid index throws before handlers run or
        ' anything changes.
        Dim oldChild = _children(index)

        Dim args As ModifyingTreeNodeEventArgs(Of T) = Nothing
        Dim cancel = False

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso RemovingChildEvent IsNot Nothing Then
            args = New ModifyingTreeNodeEventArgs(Of T)(Me, oldChild, index)
            RaiseEvent RemovingChild(Me, args)
            cancel = args.Cancel
        End If

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterRemovingChildEvent IsNot Nothing Then
            If args Is Nothing Then args = New ModifyingTreeNodeEventArgs(Of T)(Me, oldChild, index)
            RaiseEvent AfterRemovingChild(Me, args)
            cancel = args.Cancel
        End If

        If Not cancel Then
            ' The child's ParentNode is cleared through its own setter before it leaves the list,
            ' so any parent events on the child fire while it is still listed here.
            oldChild.ParentNode = Nothing
            _children.RemoveAt(index)
            If T_RAISES_PROP_CHNG Then RemoveHandler DirectCast(CObj(oldChild.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            OnListChanged(ListChangedType.ItemDeleted, index)
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent RemovedChild(Me, New ModifiedTreeNodeEventArgs(Of T)(Me, oldChild, index))
        ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent RemoveChildCanceled(Me, New ModifyTreeNodeCanceledEventArgs(Of T)(args))
        End If
    End Sub

    ''' <summary>
    ''' Walks from the end so each index stays valid as the list shrinks. Example: with three
    ''' children it removes 2, 1, then 0. If removing index 1 is canceled, index 0 still names the
    ''' original first child.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of ITreeNode(Of T)).Clear, IList.Clear
        For i = Count - 1 To 0 Step -1
            Me.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Precondition: the node must have a parent.
    ''' </summary>
    Public Function RemoveSelf() As Boolean Implements ITreeNode(Of T).RemoveSelf
        Return _parent.RemoveChild(Me)
    End Function

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of ITreeNode(Of T)).IsReadOnly, IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        CType(_children, ICollection).CopyTo(array, index)
    End Sub

    Public Sub CopyTo(ByVal array() As ITreeNode(Of T), ByVal arrayIndex As Integer) Implements ICollection(Of ITreeNode(Of T)).CopyTo
        _children.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of ITreeNode(Of T)) Implements IEnumerable(Of ITreeNode(Of T)).GetEnumerator
        Return _children.GetEnumerator()
    End Function

    Public Function Contains(ByVal item As ITreeNode(Of T)) As Boolean Implements ICollection(Of ITreeNode(Of T)).Contains
        Return _children.Contains(item)
    End Function

    ''' <summary>
    ''' comparer is required here. Unlike IndexOf, there is no fallback when it is Nothing.
    ''' </summary>
    Public Function Contains(ByVal item As ITreeNode(Of T), ByVal comparer As System.Collections.Generic.IEqualityComparer(Of ITreeNode(Of T))) As Boolean Implements ITreeNode(Of T).Contains
        For Each c In _children
            If comparer.Equals(c, item) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Inserts an item in this list at a particular index.
    ''' </summary>
    ''' <param name="index">The zero-based index at which <paramref name="item"/> should be inserted.</param>
    ''' <param name="item">The object to insert into the list.</param>
    ''' <implements>IList(Of T).Insert(Integer, T)</implements>
    ''' <version>1.0</version>
    Public Sub Insert(ByVal index As Integer, ByVal item As ITreeNode(Of T)) Implements Common.Collections.IList(Of ITreeNode(Of T)).Insert

        Dim args As ModifyingTreeNodeEventArgs(Of T) = Nothing
        Dim cancel = False

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AddingChildEvent IsNot Nothing Then
            args = New ModifyingTreeNodeEventArgs(Of T)(Me, item, index)
            RaiseEvent AddingChild(Me, args)
            cancel = args.Cancel
        End If

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterAddingChildEvent IsNot Nothing Then
            If args Is Nothing Then args = New ModifyingTreeNodeEventArgs(Of T)(Me, item, index)
            RaiseEvent AfterAddingChild(Me, args)
            cancel = args.Cancel
        End If

        If Not cancel Then
            ' The new child's ParentNode is set to this node before it appears in the list.
            item.ParentNode = Me
            ' The first insert into a childless node replaces the shared empty list with a private
            ' one here.
            MutableChildren.Insert(index, item)

            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then AddHandler DirectCast(CObj(item.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            OnListChanged(ListChangedType.ItemAdded, index)
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent AddedChild(Me, New ModifiedTreeNodeEventArgs(Of T)(Me, item, index))
        ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent AddChildCanceled(Me, New ModifyTreeNodeCanceledEventArgs(Of T)(args))
        End If
    End Sub

    ''' <summary>
    ''' The returned node exists whether or not a handler canceled the insert, so callers cannot
    ''' rely on it having been added.
    ''' </summary>
    Public Function Insert(ByVal index As Integer, ByVal child As T) As ITreeNode(Of T)

        ' The node is built with Me as its parent, and Insert then sets ParentNode to Me again.
        Dim itemNode = New TreeNode(Of T)(child, Me)
        Insert(index, itemNode)
        Insert = itemNode

    End Function

    ''' <summary>
    ''' Returns the first child whose value is the same reference as item.
    ''' </summary>
    Public Function IndexOf(ByVal item As T) As Integer
        Dim n = _children.Count - 1
        For i = 0 To n
            Dim c = _children(i)
            If COMPARER.Equals(c.Value, item) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Gets a value indicating whether this list is a fixed size.
    ''' </summary>
    ''' <returns>true if the <see cref="T:System.Collections.IList"></see> has a fixed size; otherwise, false.</returns>
    ''' <filterpriority>2</filterpriority>
    ''' <version version="1.0.1">Added.</version>
    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Produces a copy through the copy constructor, whose children are cloned one by one.
    ''' </summary>
    Public Overridable Function Clone() As ITreeNode(Of T) Implements ITreeNode(Of T).Clone
        Return New ObservableTreeNode(Of T)(Me)
    End Function

    ''' <summary>
    ''' Equal indices return at once and raise no events at all.
    ''' </summary>
    Public Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer) Implements Common.Collections.IList(Of ITreeNode(Of T)).Move
        If fromIndex = toIndex Then Exit Sub
        Dim args As MovingListItemEventArgs(Of ITreeNode(Of T)) = Nothing
        Dim cancel = False
        Dim item = _children(fromIndex)

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso MovingItemEvent IsNot Nothing Then
            args = New MovingListItemEventArgs(Of ITreeNode(Of T))(fromIndex, toIndex, item)
            RaiseEvent MovingItem(Me, args)
            cancel = args.Cancel
        End If

        If (Not BoolValue(Bools.EVENTS_SUSPENDED)) AndAlso AfterMovingItemEvent IsNot Nothing Then
            If args Is Nothing Then args = New MovingListItemEventArgs(Of ITreeNode(Of T))(fromIndex, toIndex, item)
            RaiseEvent AfterMovingItem(Me, args)
            cancel = args.Cancel
        End If

        If Not cancel Then
            ' Called only for its side effect of giving this node a private child list.
            MutableChildren()
            ' The item is removed first and then inserted, so toIndex is its position in the final
            ' list. Example: [A, B, C] with Move(0, 2) gives [B, C, A].
            _children.RemoveAt(fromIndex)
            _children.Insert(toIndex, item)
            If T_RAISES_PROP_CHNG Then RemoveHandler DirectCast(CObj(item.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then AddHandler DirectCast(CObj(item.Value), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            ' ListChanged takes the new index first and the old index second.
            OnListChanged(ListChangedType.ItemMoved, toIndex, fromIndex)
            If (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent MovedItem(Me, New MovedListItemEventArgs(Of ITreeNode(Of T))(toIndex, fromIndex, item))
        ElseIf Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent MoveItemCanceled(Me, New MoveListItemCanceledEventArgs(Of ITreeNode(Of T))(args))
        End If
    End Sub

    Public Sub AddIndex(ByVal propDesc As System.ComponentModel.PropertyDescriptor) Implements IBindingList.AddIndex
        CType(_children, IBindingList).AddIndex(propDesc)
    End Sub

    Public Sub ApplySort(ByVal propDesc As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements IBindingList.ApplySort
        CType(_children, IBindingList).ApplySort(propDesc, direction)
    End Sub

    Public Function Find(ByVal propDesc As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find
        Return CType(_children, IBindingList).Find(propDesc, key)
    End Function

    Public Sub RemoveIndex(ByVal propDesc As System.ComponentModel.PropertyDescriptor) Implements IBindingList.RemoveIndex
        CType(_children, IBindingList).RemoveIndex(propDesc)
    End Sub

    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        CType(_children, IBindingList).RemoveSort()
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the list is sorted.
    ''' </summary>
    ''' <returns>true if the list is sorted; otherwise, false.</returns>
    ''' <implements>System.ComponentModel.IBindingList.IsSorted</implements>
    ''' <version version="1.0">Added.</version>
    Public ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            Return CType(_children, IBindingList).IsSorted
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="T:System.ComponentModel.PropertyDescriptor"></see> that is being used for sorting.
    ''' </summary>
    ''' <returns>The <see cref="T:System.ComponentModel.PropertyDescriptor"></see> that is being used for sorting.</returns>
    ''' <implements>System.ComponentModel.IBindingList.SortProperty</implements>
    ''' <version version="1.0">Added.</version>
    Public ReadOnly Property SortProperty As System.ComponentModel.PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return CType(_children, IBindingList).SortProperty
        End Get
    End Property

    ''' <summary>
    ''' Gets the direction of the sort operation.
    ''' </summary>
    ''' <returns>
    ''' One of the <see cref="T:System.ComponentModel.ListSortDirection"></see> values.
    ''' </returns>
    ''' <implements>System.ComponentModel.IBindingList.SortDirection</implements>
    ''' <version version="1.0">Added.</version>
    Public ReadOnly Property SortDirection As System.ComponentModel.ListSortDirection Implements IBindingList.SortDirection
        Get
            Return CType(_children, IBindingList).SortDirection
        End Get
    End Property

    ''' <summary>
    ''' Returns true when Obj is a ITreeNode(Of T) with an equal item to the item
    ''' in this node and with the same number of child nodes whose corresponding
    ''' children are equal. Note that it is possible to get a stack overflow if
    ''' comparing two trees that are in a cyclic list.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Anything that is not an ITreeNode(Of T) becomes Nothing and compares unequal. Values are
        ' compared by reference.
        Return Equals(TryCast(obj, ITreeNode(Of T)), COMPARER)
    End Function

    ''' <summary>
    ''' Equality needs equal values under valueComp and pairwise equal children in the same order,
    ''' checked recursively.
    ''' </summary>
    Public Overridable Overloads Function Equals(ByVal val As ITreeNode(Of T), ByVal valueComp As IEqualityComparer(Of T)) As Boolean Implements ITreeNode(Of T).Equals
        Return val IsNot Nothing AndAlso
            valueComp.Equals(val.Value, _item) AndAlso
            ChildListEquality(_children, val.ChildNodes, valueComp)
    End Function

    ''' <summary>
    ''' Only senders of type T are accepted, and any other sender throws.
    ''' </summary>
    Protected Sub OnItemPropertyChanged(ByVal item As Object, ByVal e As PropertyChangedEventArgs)
        If Not TypeOf item Is T Then _
            Throw New ApplicationError("Received an item property changed notification for an item of type """ & item.GetType.Name _
                                       & """ in an observable tree node holding items of type """ & GetType(T).Name & """")
        Dim itm = CType(item, T)
        Dim prop = T_PROPS.Find(e.PropertyName, True)
        ' The index is the position of the child whose value is this sender by reference, or -1 if
        ' no child holds it.
        If prop IsNot Nothing Then OnListChanged(ListChangedType.ItemChanged, Me.IndexOf(itm), prop)
    End Sub

    ''' <summary>
    ''' Every ListChanged goes through one of these overloads. While events are suspended, bound
    ''' controls receive no notification of any change.
    ''' </summary>
    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal index As Integer)
        If SupportsChangeNotification AndAlso (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, index))
    End Sub

    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal newIndex As Integer, ByVal oldIndex As Integer)
        If SupportsChangeNotification AndAlso (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, oldIndex))
    End Sub

    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal propDesc As PropertyDescriptor)
        If SupportsChangeNotification AndAlso (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, propDesc))
    End Sub
    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal newIndex As Integer, ByVal propDesc As PropertyDescriptor)
        If SupportsChangeNotification AndAlso (Not BoolValue(Bools.EVENTS_SUSPENDED)) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, propDesc))
    End Sub

    ''' <summary>
    ''' The non-generic IList members below act on the child list directly. They raise no tree events and
    ''' set no ParentNode.
    ''' </summary>
    Private Function Add(ByVal value As Object) As Integer Implements IList.Add
        Return CType(MutableChildren(), IList).Add(value)
    End Function

    Private Sub Remove(ByVal value As Object) Implements IList.Remove
        CType(_children, IList).Remove(value)
    End Sub

    Private Property ObjectItem(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return Me(index)
        End Get
        Set(ByVal value As Object)
            CType(_children, IList)(index) = value
        End Set
    End Property

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Private Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return CType(_children, IList).Contains(value)
    End Function

    Private ReadOnly Property SupportsChangeNotification As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property SupportsSearching As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property SupportsSorting As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property

    Private Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        Return CType(_children, IBindingList).AddNew
    End Function

    Private Sub Insert1(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        CType(MutableChildren(), IList).Insert(index, value)
    End Sub

    Private ReadOnly Property Item1(ByVal index As Integer) As ITreeNode(Of T) Implements System.Collections.Generic.IReadOnlyList(Of ITreeNode(Of T)).Item
        Get
            Return Me(index)
        End Get
    End Property

    ''' <summary>
    ''' IList.IndexOf accepts a listed node, matched by reference through IndexOf(ITreeNode), or a
    ''' value of type T, matched by reference through IndexOf(T). Any other argument fails the cast.
    ''' </summary>
    Private Function IndexOf1(ByVal value As Object) As Integer Implements IList.IndexOf
        Dim node = TryCast(value, ITreeNode(Of T))
        If node IsNot Nothing Then Return IndexOf(node)
        Return IndexOf(CType(value, T))
    End Function

    Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
        Get
            Dim c = TryCast(_children, ICollection)
            Return If(c IsNot Nothing, c.SyncRoot, _children)
        End Get
    End Property

    Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
        Get
            Dim c = TryCast(_children, ICollection)
            Return c IsNot Nothing AndAlso c.IsSynchronized
        End Get
    End Property

    ''' <summary>
    ''' Gets the child nodes modifably. If the child nodes are the same as the empty children collection, then it will instantiate
    ''' the child nodes collection and return it.
    ''' </summary>
    Private Function MutableChildren() As BindingList(Of ITreeNode(Of T))
        ' Nothing is treated the same as the shared empty list.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then _children = New BindingList(Of ITreeNode(Of T))
        Return _children
    End Function

    ''' <summary>
    ''' Returns true if the two enumerables are both empty, both null,
    ''' or have the same number of objects in them and all items in corresponding
    ''' orders are equal.
    ''' </summary>
    ''' <param name="d1">The first enumerable to compare.</param>
    ''' <param name="d2">The second enumerable to compare.</param>
    Private Shared Function ChildListEquality(ByVal d1 As IEnumerable(Of ITreeNode(Of T)), ByVal d2 As IEnumerable(Of ITreeNode(Of T)),
                                      Optional ByVal valueComp As IEqualityComparer(Of T) = Nothing) As Boolean
        ' Same instance, including both Nothing, is equal. After that, one Nothing and one not is
        ' unequal.
        If d1 Is d2 Then Return True
        If d1 Is Nothing OrElse d2 Is Nothing Then
            Return d1 Is d2 'weirdness that evaluates to false. Return False.
        End If
        ' Count here is the LINQ extension, so a sequence that is not a collection is enumerated
        ' once just to count it.
        If d1.Count <> d2.Count Then Return False
        'Two empty lists are equal.
        If d1.Count = 0 Then Return True
        Dim e = d1.GetEnumerator
        ' Moves onto the first element of d1. The counts match, so each d2 step has a d1 partner.
        e.MoveNext() 'We know there are exactly enough, so this will be true when d1 ends.
        ' When no comparer is passed, default equality applies here, unlike the reference COMPARER
        ' used by Equals(Object).
        If valueComp Is Nothing Then valueComp = EqualityComparer(Of T).Default
        For Each c In d2
            ' The d2 child's own Equals is called with the d1 child, so the comparison recurses
            ' through every level of both subtrees.
            If Not c.Equals(e.Current, valueComp) Then Return False
            e.MoveNext()
        Next
        Return True
    End Function

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only records the parent. The node is not inserted into the parent's child list.
    ''' </summary>
    Public Sub New(ByVal value As T, ByVal parent As ITreeNode(Of T))
        _item = value
        _parent = parent
    End Sub

    ''' <summary>
    ''' The copy keeps the same value reference, the same parent reference and the same flags,
    ''' including event suspension. Only the children are cloned.
    ''' </summary>
    Public Sub New(ByVal copy As ObservableTreeNode(Of T))
        _item = copy._item
        _parent = copy._parent
        _bools = copy._bools
        ' A childless source keeps the shared empty list, so the copy stays childless without
        ' allocating.
        If copy._children Is Nothing OrElse copy._children Is EMPTY_CHILDREN Then
            _children = EMPTY_CHILDREN
        Else
            _children = New BindingList(Of ITreeNode(Of T))
            For Each n In copy._children
                Dim c = n.Clone()
                c.ParentNode = Me
                _children.Add(c)
            Next
        End If
    End Sub

End Class
