' Implements a tree node that holds one value of type T and an ordered list of child nodes, and
' exposes those children as IList, IReadOnlyList and IBindingList so data-binding code can show
' and edit them. Insert, RemoveAt, the indexer setter, Move and the Value and ParentNode setters
' all follow one pattern: raise a Changing event and an After event that share one cancelable args
' object, then either apply the change, raise ListChanged and a Changed event, or raise a Canceled
' event. A flag byte holds the events-suspended switch and the Allow answers. Childless nodes
' share one static empty list until MutableChildren gives a node its own. When T implements
' INotifyPropertyChanged, the node attaches OnItemPropertyChanged to its own value and to each
' child's value, and detaches it as values and children leave.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Util

<Serializable>
Partial Public Class ObservableTreeNode(Of T)
    Implements ITreeNode(Of T)
    Implements IRaiseItemChangedEvents
    Implements IBindingList
#Region "Static"
    ''' <summary>
    ''' Shared placeholder used by every childless node of the same T, so a leaf allocates no list;
    ''' any code that adds to the children must go through MutableChildren first so it does not
    ''' write into this shared list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_CHILDREN As New BindingList(Of ITreeNode(Of T))
    ''' <summary>
    ''' Used only by IndexOf(T) to match a child's Value against the searched value.
    ''' </summary>
    Private Shared ReadOnly COMPARER As IEqualityComparer(Of T) = ReferenceEqualityComparer(Of T).INSTANCE
    ''' <summary>
    ''' Computed once per closed type T by looking the interface up by name; when False, every
    ''' AddHandler and RemoveHandler on values is skipped, so values of such a T are never cast to
    ''' INotifyPropertyChanged.
    ''' </summary>
    Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = GetType(T).GetInterface(NameOf(INotifyPropertyChanged)) IsNot Nothing
    Private Shared ReadOnly T_PROPS As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
#End Region
#Region "TreeListBase Implementation"
#Region "List Events"
    ''' <summary>
    ''' The events are NonSerialized, so subscribers are left out when a node is serialized and a
    ''' deserialized node starts with no handlers; ListChanged is raised only through the
    ''' OnListChanged helpers.
    ''' </summary>
    <NonSerialized()> Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged
#Region "Item Events"
    'Alerts a listener of a new item being made
    <NonSerialized()> Public Event CreateNewItem As CreateNewItemDelegate

    'Alerts a parent that a child is going to be/was added.
    <NonSerialized()> Public Event AddingChild As EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T))
    ''' <summary>
    ''' Raised after AddingChild with the same args object, so a handler here sees any Cancel set
    ''' earlier, and the Cancel value it leaves is the one Insert acts on.
    ''' </summary>
    <NonSerialized()> Public Event AfterAddingChild As EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T))
    'Alerts a parent that a child was added in the specified index, and the child.
    <NonSerialized()> Public Event AddedChild As EventHandler(Of ITreeNode(Of T), ModifiedTreeNodeEventArgs(Of T))
    'Alerts a parent that an addition of a child was canceled.
    <NonSerialized()> Public Event AddChildCanceled As EventHandler(Of ITreeNode(Of T), ModifyTreeNodeCanceledEventArgs(Of T))

    'Alerts a parent that a child is going to be/was removed from the specified index, and the child.
    <NonSerialized()> Public Event RemovingChild As EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T))
    ''' <summary>
    ''' Raised after RemovingChild with the same args object; the Cancel value left after this event
    ''' decides whether RemoveAt proceeds.
    ''' </summary>
    <NonSerialized()> Public Event AfterRemovingChild As EventHandler(Of ITreeNode(Of T), ModifyingTreeNodeEventArgs(Of T))
    'Alerts a parent that an child was removed from the specified index, and the child.
    <NonSerialized()> Public Event RemovedChild As EventHandler(Of ITreeNode(Of T), ModifiedTreeNodeEventArgs(Of T))
    'Alerts a parent that a removal of a child was canceled.
    <NonSerialized()> Public Event RemoveChildCanceled As EventHandler(Of ITreeNode(Of T), ModifyTreeNodeCanceledEventArgs(Of T))


    ''' <summary>
    ''' Raised by the Value setter: ChangingItem and AfterChangingItem may cancel, ChangedItem
    ''' follows an applied change with the old and new values, and ChangeItemCanceled follows a
    ''' canceled one.
    ''' </summary>
    <NonSerialized()> Public Event ChangingItem As EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of T))
    <NonSerialized()> Public Event AfterChangingItem As EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of T))
    <NonSerialized()> Public Event ChangedItem As EventHandler(Of ITreeNode(Of T), ModifiedValueEventArgs(Of T))
    <NonSerialized()> Public Event ChangeItemCanceled As EventHandler(Of ITreeNode(Of T), ModifyValueCanceledEventArgs(Of T))

    ''' <summary>
    ''' Raised by the default indexer's setter when one child is replaced at an index.
    ''' </summary>
    <NonSerialized()> Public Event ChangingChild As EventHandler(Of ITreeNode(Of T), ModifyingListValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event AfterChangingChild As EventHandler(Of ITreeNode(Of T), ModifyingListValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event ChangedChild As EventHandler(Of ITreeNode(Of T), ModifiedListValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event ChangeChildCanceled As EventHandler(Of ITreeNode(Of T), ModifyListValueCanceledEventArgs(Of ITreeNode(Of T)))


    ''' <summary>
    ''' Raised by the ParentNode setter; Insert and RemoveAt set ParentNode on the child, so these
    ''' fire on the child node during its parent's edits.
    ''' </summary>
    <NonSerialized()> Public Event ChangingParent As EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event AfterChangingParent As EventHandler(Of ITreeNode(Of T), ModifyingValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event ChangedParent As EventHandler(Of ITreeNode(Of T), ModifiedValueEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event ChangeParentCanceled As EventHandler(Of ITreeNode(Of T), ModifyValueCanceledEventArgs(Of ITreeNode(Of T)))

    ''' <summary>
    ''' Raised by Move, with the same cancel pattern as the other event groups.
    ''' </summary>
    <NonSerialized()> Public Event MovingItem As EventHandler(Of ITreeNode(Of T), MovingListItemEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event AfterMovingItem As EventHandler(Of ITreeNode(Of T), MovingListItemEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event MovedItem As EventHandler(Of ITreeNode(Of T), MovedListItemEventArgs(Of ITreeNode(Of T)))
    <NonSerialized()> Public Event MoveItemCanceled As EventHandler(Of ITreeNode(Of T), MoveListItemCanceledEventArgs(Of ITreeNode(Of T)))
#End Region
#End Region
#End Region
#Region "ITreeNode Implementation"
    Private _item As T
    ''' <summary>
    ''' Set by a parent's Insert and cleared by its RemoveAt through ParentNode; the copy
    ''' constructor copies it without adding the copy to that parent's list.
    ''' </summary>
    Private _parent As ITreeNode(Of T)
    ''' <summary>
    ''' Starts as the shared EMPTY_CHILDREN and is replaced by a private list in MutableChildren on
    ''' the first insert.
    ''' </summary>
    Private _children As BindingList(Of ITreeNode(Of T)) = EMPTY_CHILDREN
    ''' <summary>
    ''' Flag bits tested and changed only through BoolValue with Bools values; starts with a fixed
    ''' set of flags on and is copied as a whole by the copy constructor.
    ''' </summary>
    Private _bools As Byte = 7
    ''' <summary>
    ''' Reads or writes one flag bit without touching the others. Example: with _bools = 1 and flag
    ''' = 4, Get returns False; setting True gives 1 Or 4 = 5, and setting False again gives 5 And
    ''' Not 4 = 1.
    ''' </summary>
    Private Property BoolValue(flag As Bools) As Boolean
        Get
            Return ((_bools And flag) <> 0)
        End Get
        Set
            _bools = If(Value, _bools Or flag, _bools And Not flag)
        End Set
    End Property

    Public Property Value As T Implements ITreeNode(Of T).Value
        Get
            Return _item
        End Get
        Set(value As T)
            Dim modEvArgs As ModifyingValueEventArgs(Of T) = Nothing
            Dim canceled As Boolean = False
            ' ChangingItemEvent is the hidden backing field VB creates for the event, so args are
            ' built only when someone listens; while events are suspended no handler can cancel
            ' and the change always goes through.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso ChangingItemEvent IsNot Nothing Then
                modEvArgs = New ModifyingValueEventArgs(Of T)(_item, value, "")
                RaiseEvent ChangingItem(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If
            ' Reuses the args built for ChangingItem when that event ran, and overwrites canceled:
            ' if a ChangingItem handler sets Cancel to True and an AfterChangingItem handler sets
            ' it back to False, the new value is applied.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterChangingItemEvent IsNot Nothing Then
                If modEvArgs Is Nothing Then modEvArgs = New ModifyingValueEventArgs(Of T)(_item, value, "")
                RaiseEvent AfterChangingItem(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If


            If Not canceled Then
                Dim oldChild As T = _item
                _item = value
                ' Moves the property-changed subscription from the old value to the new one; the
                ' CObj checks skip Nothing values, and nothing is attached when
                ' RaisesItemChangedEvents is False.
                If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                    If CObj(oldChild) IsNot Nothing Then RemoveHandler CType(CType(oldChild, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                    If CObj(value) IsNot Nothing Then AddHandler CType(CType(value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                End If
                ' ListChanged is raised on this node but carries this node's position in its
                ' parent, or -1 when it has no parent.
                Dim index As Integer = If(_parent Is Nothing, -1, _parent.IndexOf(Me))
                OnListChanged(ListChangedType.ItemChanged, index)
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangedItem(Me, New ModifiedValueEventArgs(Of T)(oldChild, value))
            Else
                ' canceled can only be True when one of the two events ran, so modEvArgs is always
                ' set when this line is reached.
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangeItemCanceled(Me, New ModifyValueCanceledEventArgs(Of T)(modEvArgs))
            End If
        End Set
    End Property
    Public Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode
        Get
            Return _parent
        End Get
        Set(value As ITreeNode(Of T))
            Dim modEvArgs As ModifyingValueEventArgs(Of ITreeNode(Of T)) = Nothing
            Dim canceled As Boolean = False
            ' Same cancel pattern as Value; a parent change raises no ListChanged.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso ChangingParentEvent IsNot Nothing Then
                modEvArgs = New ModifyingValueEventArgs(Of ITreeNode(Of T))(_parent, value, "")
                RaiseEvent ChangingParent(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterChangingParentEvent IsNot Nothing Then
                If modEvArgs Is Nothing Then modEvArgs = New ModifyingValueEventArgs(Of ITreeNode(Of T))(_parent, value, "")
                RaiseEvent AfterChangingParent(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If


            If Not canceled Then
                Dim oldChild As ITreeNode(Of T) = _parent
                _parent = value
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangedParent(Me, New ModifiedValueEventArgs(Of ITreeNode(Of T))(oldChild, value))
            Else
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangeParentCanceled(Me, New ModifyValueCanceledEventArgs(Of ITreeNode(Of T))(modEvArgs))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Moves this node under toPrnt: it first removes itself from its current parent if that parent
    ''' lists it, and returns False without touching toPrnt when that removal is canceled; toPrnt
    ''' must not be Nothing.
    ''' </summary>
    Public Function AddSelf(toPrnt As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).AddSelf
        If _parent IsNot Nothing AndAlso _parent.IndexOf(Me) >= 0 AndAlso Not _parent.RemoveChild(Me) Then Return False
        toPrnt.AddChild(Me)
        ' Success is judged by this node's parent afterwards. Example: a node under A calls
        ' AddSelf(B); A.RemoveAt sets its parent to Nothing and B.Insert sets it to B, so the
        ' result is True; if B's AddingChild cancels, the parent stays Nothing, the result is
        ' False and the node is in neither list.
        Return _parent Is toPrnt
    End Function
    ''' <summary>
    ''' Matches children by reference identity with Is, in the same way as the one-argument overload
    ''' below.
    ''' </summary>
    Public Function IndexOf(item As ITreeNode(Of T), comparer As IEqualityComparer(Of ITreeNode(Of T))) As Integer Implements ITreeNode(Of T).IndexOf
        For i As Integer = 0 To _children.Count - 1
            If item Is _children(i) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Linear search by reference, returning -1 when the node is absent; RemoveChild, AddSelf and
    ''' the Value setter (through the parent) depend on it.
    ''' </summary>
    Public Function IndexOf(item As ITreeNode(Of T)) As Integer Implements ITreeNode(Of T).IndexOf, System.Collections.Generic.IList(Of ITreeNode(Of T)).IndexOf, IReadOnlyList(Of ITreeNode(Of T)).IndexOf
        For i As Integer = 0 To _children.Count - 1
            If item Is _children(i) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Builds a new ListWrapper around the current child list on every call.
    ''' </summary>
    Public ReadOnly Property ChildNodes As IReadOnlyList(Of ITreeNode(Of T)) Implements ITreeNode(Of T).ChildNodes
        Get
            Return New ListWrapper(Of ITreeNode(Of T))(_children)
        End Get
    End Property
    ''' <summary>
    ''' Overridable switch: when an override returns False, Insert, the indexer and the Value setter
    ''' attach no handler, and Move detaches an existing one without attaching it again; RemoveAt
    ''' detaches regardless.
    ''' </summary>
    Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
        Get
            Return True
        End Get
    End Property
    Default Public Property Item(index As Integer) As ITreeNode(Of T) Implements IList(Of ITreeNode(Of T)).Item, System.Collections.Generic.IList(Of ITreeNode(Of T)).Item
        Get
            Return _children(index)
        End Get
        Set(val As ITreeNode(Of T))
            Dim modEvArgs As ModifyingListValueEventArgs(Of ITreeNode(Of T)) = Nothing
            Dim canceled As Boolean = False
            ' Replaces one child after the same two cancelable events; an index outside the list
            ' throws from the inner BindingList when the old child is read.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso ChangingChildEvent IsNot Nothing Then
                modEvArgs = New ModifyingListValueEventArgs(Of ITreeNode(Of T))(index, _children(index), val, "")
                RaiseEvent ChangingChild(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterChangingChildEvent IsNot Nothing Then
                If modEvArgs Is Nothing Then modEvArgs = New ModifyingListValueEventArgs(Of ITreeNode(Of T))(index, _children(index), val, "")
                RaiseEvent AfterChangingChild(Me, modEvArgs)
                canceled = modEvArgs.Cancel
            End If


            If Not canceled Then
                Dim oldChild As ITreeNode(Of T) = _children(index)
                _children(index) = val
                ' Swaps the property-changed subscription from the old child's value to the new
                ' child's; both values are cast here, so neither may be Nothing.
                If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                    RemoveHandler CType(CType(oldChild.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                    AddHandler CType(CType(val.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                End If
                OnListChanged(ListChangedType.ItemChanged, index)
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangedChild(Me, New ModifiedListValueEventArgs(Of ITreeNode(Of T))(index, oldChild, val))
            Else
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangeChildCanceled(Me, New ModifyListValueCanceledEventArgs(Of ITreeNode(Of T))(modEvArgs))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Counts direct children only, not deeper descendants.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ITreeNode(Of T).Count, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Count, System.Collections.Generic.IReadOnlyCollection(Of ITreeNode(Of T)).Count, ICollection.Count
        Get
            Return _children.Count
        End Get
    End Property
    ''' <summary>
    ''' Appends by inserting at Count, so it raises the same events as Insert.
    ''' </summary>
    Public Sub AddChild(child As ITreeNode(Of T)) Implements ITreeNode(Of T).AddChild, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Add
        Insert(Count, child)
    End Sub
#End Region
#Region "IBindingList Implementation"
#Region "Operations"
    ''' <summary>
    ''' The three Allow answers each read one flag bit; only AllowNew can be overridden.
    ''' </summary>
    Public Overridable ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return BoolValue(Bools.ALLOW_NEW)
        End Get
    End Property
    Public ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            Return BoolValue(Bools.ALLOW_EDIT)
        End Get
    End Property
    Public ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            Return BoolValue(Bools.ALLOW_REMOVE)
        End Get
    End Property
    ''' <summary>
    ''' Wraps the value in a new node and appends it; the new node is returned whether or not the
    ''' insert was canceled.
    ''' </summary>
    Public Function AddChild(child As T) As ITreeNode(Of T) Implements ITreeNode(Of T).AddChild
        Return Insert(Count, child)
    End Function
    ''' <summary>
    ''' Each value becomes its own appended node, in array order; an empty call adds nothing.
    ''' </summary>
    Public Sub AddChildren(ParamArray children() As T) Implements ITreeNode(Of T).AddChildren
        For Each c As T In children
            AddChild(c)
        Next
    End Sub
    ''' <summary>
    ''' The result comes from comparing counts. Example: with 3 children, a node that is not found
    ''' gives index -1, nothing is removed and 3 &lt; 3 is False; a found node whose RemovingChild
    ''' cancels also leaves 3 and returns False.
    ''' </summary>
    Public Function RemoveChild(child As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).RemoveChild, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Remove
        Dim oldCount As Integer = Count
        Dim index As Integer = IndexOf(child)
        If index >= 0 Then RemoveAt(index)
        Return Count < oldCount
    End Function
    ''' <summary>
    ''' Goes on after a failed removal and returns True if at least one node was removed.
    ''' </summary>
    Public Function RemoveChildren(ParamArray children() As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).RemoveChildren
        Dim removed As Boolean = False
        For Each c As ITreeNode(Of T) In children
            If RemoveChild(c) Then removed = True
        Next
        Return removed
    End Function

    Public Sub RemoveAt(index As Integer) Implements IList(Of ITreeNode(Of T)).RemoveAt, IList.RemoveAt

        ' The child is read before any event, so an invalid index throws before handlers run.
        Dim child As ITreeNode(Of T) = _children(index)
        Dim modEvArgs As ModifyingTreeNodeEventArgs(Of T) = Nothing
        Dim canceled As Boolean = False
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso RemovingChildEvent IsNot Nothing Then
            modEvArgs = New ModifyingTreeNodeEventArgs(Of T)(Me, child, index, "")
            RaiseEvent RemovingChild(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterRemovingChildEvent IsNot Nothing Then
            If modEvArgs Is Nothing Then modEvArgs = New ModifyingTreeNodeEventArgs(Of T)(Me, child, index, "")
            RaiseEvent AfterRemovingChild(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If

        If Not canceled Then
            ' The parent link is cleared before the entry leaves the list, so ChangedParent
            ' handlers on the child still find it in this list.
            child.ParentNode = Nothing
            _children.RemoveAt(index)
            ' Detaches whenever T raises property changes, even if RaisesItemChangedEvents is
            ' False; removing a handler that was never attached does nothing.
            If T_RAISES_PROP_CHNG Then
                RemoveHandler CType(CType(child.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            OnListChanged(ListChangedType.ItemDeleted, index)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemovedChild(Me, New ModifiedTreeNodeEventArgs(Of T)(Me, child, index))
        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemoveChildCanceled(Me, New ModifyTreeNodeCanceledEventArgs(Of T)(modEvArgs))
        End If
    End Sub
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Clear, IList.Clear
        ' Walks from the last index down so the indexes not yet visited stay valid as children are
        ' removed; a canceled removal keeps that child and the loop goes on, so children can
        ' remain afterwards.
        For i As Integer = Count - 1 To 0 Step -1
            RemoveAt(i)
        Next
    End Sub
    ''' <summary>
    ''' Needs a parent: with _parent Nothing the call throws NullReferenceException.
    ''' </summary>
    Public Function RemoveSelf() As Boolean Implements ITreeNode(Of T).RemoveSelf
        Return _parent.RemoveChild(Me)
    End Function
    Public ReadOnly Property IsReadOnly As Boolean Implements IList(Of ITreeNode(Of T)).IsReadOnly, IList.IsReadOnly
        Get
            Return False
        End Get
    End Property
    Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
        CType(_children, ICollection).CopyTo(array, index)
    End Sub
    Sub CopyTo(array() As ITreeNode(Of T), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).CopyTo, IReadOnlyCollection(Of ITreeNode(Of T)).CopyTo
        _children.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of ITreeNode(Of T)) Implements IEnumerable(Of ITreeNode(Of T)).GetEnumerator
        Return _children.GetEnumerator()
    End Function

    ''' <summary>
    ''' Uses the inner list's default equality, which can differ from IndexOf's reference match if a
    ''' node type overrides Equals.
    ''' </summary>
    Public Function Contains(item As ITreeNode(Of T)) As Boolean Implements ICollection(Of ITreeNode(Of T)).Contains, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Contains, IReadOnlyCollection(Of ITreeNode(Of T)).Contains
        Return _children.Contains(item)
    End Function

    ''' <summary>
    ''' Returns True on the first child the given comparer accepts, or False for an empty list.
    ''' </summary>
    Public Function Contains(item As ITreeNode(Of T), comparer As IEqualityComparer(Of ITreeNode(Of T))) As Boolean Implements ITreeNode(Of T).Contains
        For Each child As ITreeNode(Of T) In _children
            If comparer.Equals(child, item) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' An index equal to Count appends; both Adding events see the index and node before anything
    ''' changes.
    ''' </summary>
    Public Sub Insert(index As Integer, item As ITreeNode(Of T)) Implements IList(Of ITreeNode(Of T)).Insert, ITreeNode(Of T).Insert
        Dim modEvArgs As ModifyingTreeNodeEventArgs(Of T) = Nothing
        Dim canceled As Boolean = False
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AddingChildEvent IsNot Nothing Then
            modEvArgs = New ModifyingTreeNodeEventArgs(Of T)(Me, item, index, "")
            RaiseEvent AddingChild(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterAddingChildEvent IsNot Nothing Then
            If modEvArgs Is Nothing Then modEvArgs = New ModifyingTreeNodeEventArgs(Of T)(Me, item, index, "")
            RaiseEvent AfterAddingChild(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If

        If Not canceled Then
            ' ParentNode is set before the node enters the list, so ChangedParent handlers on the
            ' item see the new parent before IndexOf can find it here.
            item.ParentNode = Me
            ' MutableChildren swaps out the shared empty list the first time a child is added.
            MutableChildren.Insert(index, item)
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                ' The child's value is cast here, so it may not be Nothing when T raises property
                ' changes.
                AddHandler CType(CType(item.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            OnListChanged(ListChangedType.ItemAdded, index)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent AddedChild(Me, New ModifiedTreeNodeEventArgs(Of T)(Me, item, index))
        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent AddChildCanceled(Me, New ModifyTreeNodeCanceledEventArgs(Of T)(modEvArgs))
        End If
    End Sub
    Public Function Insert(index As Integer, child As T) As ITreeNode(Of T) Implements ITreeNode(Of T).Insert
        ' Creates the node with this node already given as its parent, then inserts it; the node
        ' is returned even if the insert was canceled.
        Dim ret As TreeNode(Of T) = New TreeNode(Of T)(child, Me)
        Insert(index, ret)
        Return ret
    End Function
    ''' <summary>
    ''' Returns the index of the first child whose Value COMPARER accepts as equal to item, or -1.
    ''' </summary>
    Public Function IndexOf(item As T) As Integer Implements ITreeNode(Of T).IndexOf
        For i As Integer = 0 To _children.Count - 1
            Dim childItem As ITreeNode(Of T) = _children(i)
            If COMPARER.Equals(childItem.Value, item) Then
                Return i
            End If
        Next i
        Return -1
    End Function
#End Region
#Region "ICloneable Implementation"
    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Overridable so a subclass can return its own type; the copy constructor copies no event
    ''' handlers, so a clone starts with no subscribers.
    ''' </summary>
    Public Overridable Function Clone() As ITreeNode(Of T) Implements ITreeNode(Of T).Clone
        Return New ObservableTreeNode(Of T)(Me)
    End Function
#End Region
#Region "List Movements"
    ''' <summary>
    ''' toIndex is applied after the item is removed. Example: children [A, B, C] and Move(0, 2)
    ''' give [B, C] and then [B, C, A].
    ''' </summary>
    Public Sub Move(fromIndex As Integer, toIndex As Integer)
        Dim modEvArgs As MovingListItemEventArgs(Of ITreeNode(Of T)) = Nothing
        Dim canceled As Boolean = False
        Dim child As ITreeNode(Of T) = _children(fromIndex)
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso MovingItemEvent IsNot Nothing Then
            modEvArgs = New MovingListItemEventArgs(Of ITreeNode(Of T))(fromIndex, toIndex, child, "")
            RaiseEvent MovingItem(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterMovingItemEvent IsNot Nothing Then
            If modEvArgs Is Nothing Then modEvArgs = New MovingListItemEventArgs(Of ITreeNode(Of T))(fromIndex, toIndex, child, "")
            RaiseEvent AfterMovingItem(Me, modEvArgs)
            canceled = modEvArgs.Cancel
        End If


        If Not canceled Then
            ' Called only for its effect of making sure _children is this node's own list before
            ' it is changed.
            MutableChildren()
            _children.RemoveAt(fromIndex)
            _children.Insert(toIndex, child)
            ' Detaching and then reattaching leaves exactly one subscription on the moved value,
            ' or none when RaisesItemChangedEvents is False.
            If T_RAISES_PROP_CHNG Then
                RemoveHandler CType(CType(child.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                If RaisesItemChangedEvents Then AddHandler CType(CType(child.Value, Object), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            ' Reports the move with toIndex as the new index and fromIndex as the old one.
            OnListChanged(ListChangedType.ItemMoved, toIndex, fromIndex)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent MovedItem(Me, New MovedListItemEventArgs(Of ITreeNode(Of T))(toIndex, fromIndex, child))
        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent MoveItemCanceled(Me, New MoveListItemCanceledEventArgs(Of ITreeNode(Of T))(modEvArgs))
        End If
    End Sub
#End Region
#Region "BindingList(not implemented)"
    ''' <summary>
    ''' These members forward to the inner BindingList and raise none of this node's own events;
    ''' while the node is childless they act on the shared EMPTY_CHILDREN.
    ''' </summary>
    Public Sub AddIndex(propDesc As PropertyDescriptor) Implements IBindingList.AddIndex
        CType(_children, IBindingList).AddIndex(propDesc)
    End Sub

    Public Sub ApplySort(propDesc As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
        CType(_children, IBindingList).ApplySort(propDesc, direction)
    End Sub

    Public Function Find(propDesc As PropertyDescriptor, key As Object) As Integer Implements IBindingList.Find
        Return CType(_children, IBindingList).Find(propDesc, key)
    End Function

    Public Sub RemoveIndex(propDesc As PropertyDescriptor) Implements IBindingList.RemoveIndex
        CType(_children, IBindingList).RemoveIndex(propDesc)
    End Sub

    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        CType(_children, IBindingList).RemoveSort()
    End Sub

    Public ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            Return CType(_children, IBindingList).IsSorted
        End Get
    End Property

    Public ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return CType(_children, IBindingList).SortProperty
        End Get
    End Property

    Public ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return CType(_children, IBindingList).SortDirection
        End Get
    End Property
#End Region
#Region "List Helper Functions"
    Protected Sub OnListChanged(ltType As ListChangedType, index As Integer)
        ' Every OnListChanged overload returns early when SupportsChangeNotification is False and
        ' raises nothing while events are suspended.
        If Not SupportsChangeNotification Then Exit Sub
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, index))
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, newIndex As Integer, oldIndex As Integer)
        If Not SupportsChangeNotification Then Exit Sub
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, oldIndex))
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, propDesc As PropertyDescriptor)
        If Not SupportsChangeNotification Then Exit Sub
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, propDesc))
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, newIndex As Integer, propDesc As PropertyDescriptor)
        If Not SupportsChangeNotification Then Exit Sub
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, propDesc))
    End Sub
#End Region
#End Region
#Region "IList IBindingList helpers"
    'Mirror the Ilist<ITreeNode(Of T)> methods
    Private Function IListAdd(value As Object) As Integer Implements IList.Add
        ' Non-generic Add goes straight to the inner list: no Adding or Added events, no
        ' ParentNode assignment, no subscription and no ListChanged on this node.
        Return CType(MutableChildren(), IList).Add(value)
    End Function
    Private Sub IListRemove(value As Object) Implements IList.Remove
        ' Removes from the inner list directly, without events, without clearing the child's
        ' parent and without detaching handlers.
        CType(_children, IList).Remove(value)
    End Sub
    Private Property IListIndexer(index As Integer) As Object Implements IList.Item
        Get
            Return Me(index)
        End Get
        Set(value As Object)
            ' Writes the inner list directly, bypassing the events of the typed indexer's setter.
            CType(_children, IList)(index) = value
        End Set
    End Property

    Private Function IEnumerableGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Returns the same enumerator as the typed GetEnumerator.
        Return Me.GetEnumerator()
    End Function

    Private Function IListContains(value As Object) As Boolean Implements IList.Contains
        Return CType(_children, IList).Contains(value)
    End Function

    'Binding list stuff
    Private ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property

    Private Function AddNew() As Object Implements IBindingList.AddNew
        ' Delegates to the inner BindingList's AddNew, so none of this node's add events are
        ' raised.
        Return CType(_children, IBindingList).AddNew
    End Function

    Private Sub IListInsert(index As Integer, value As Object) Implements IList.Insert
        ' Inserts into the inner list directly, after making sure it is this node's own, and
        ' bypasses the Insert events.
        CType(MutableChildren(), IList).Insert(index, value)
    End Sub
    Private ReadOnly Property IReadOnlyListIndexer(index As Integer) As ITreeNode(Of T) Implements IReadOnlyList(Of ITreeNode(Of T)).Item
        Get
            ' Same result as the default indexer's getter.
            Return Me(index)
        End Get
    End Property
    Private Function IListIndexOf(value As Object) As Integer Implements IList.IndexOf
        ' A listed node is found by reference; any other value is searched by child Value, so it
        ' must be a T.
        Dim node = TryCast(value, ITreeNode(Of T))
        If node IsNot Nothing Then Return IndexOf(node)
        ' DirectCast throws InvalidCastException when the value is neither a node nor a T.
        Return IndexOf(DirectCast(value, T))
    End Function
#End Region

    Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
        Get
            Dim c As ICollection = _children
            ' Hands out the inner list's SyncRoot, so all nodes still sharing EMPTY_CHILDREN share
            ' one sync root.
            Return If(c Is Nothing, _children, c.SyncRoot)
        End Get
    End Property
    Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
        Get
            Dim c As ICollection = _children
            Return If(c Is Nothing, False, c.IsSynchronized)
        End Get
    End Property


    Private Function MutableChildren() As BindingList(Of ITreeNode(Of T))
        ' Replaces the placeholder with a private list once; later calls return that same list, so
        ' callers that add children must use this and not _children.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then
            _children = New BindingList(Of ITreeNode(Of T))
        End If
        Return _children
    End Function
    ''' <summary>
    ''' Leaves the value at its default, the parent as Nothing and the children as the shared empty
    ''' list.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets the fields directly, so no ChangingParent event is raised, nothing is subscribed and
    ''' the node is not added to the parent's list.
    ''' </summary>
    Public Sub New(value As T, parent As ITreeNode(Of T))
        _item = value
        _parent = parent
    End Sub

    ''' <summary>
    ''' Copies value, parent and flags, including the events-suspended bit; the children are copied
    ''' in depth by cloning each child.
    ''' </summary>
    Public Sub New(copy As ObservableTreeNode(Of T))
        _item = copy._item
        _parent = copy._parent
        _bools = copy._bools
        ' A childless source makes a childless copy that shares the placeholder list.
        If copy._children Is Nothing OrElse copy._children Is EMPTY_CHILDREN Then
            _children = EMPTY_CHILDREN
        Else
            _children = New BindingList(Of ITreeNode(Of T))
            Using en As IEnumerator(Of ITreeNode(Of T)) = copy._children.GetEnumerator
                While en.MoveNext
                    ' Each child is copied through its own Clone and then given this copy as its
                    ' parent.
                    Dim c As ITreeNode(Of T) = en.Current.Clone
                    c.ParentNode = Me
                    _children.Add(c)
                End While
            End Using
        End If
    End Sub
End Class
