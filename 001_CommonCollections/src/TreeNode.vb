''' <summary>
''' Node holding a value, a parent link and its child list. The node itself also acts as the list of
''' its children.
''' </summary>
<Serializable()> Public Class TreeNode(Of T)

    Implements ITreeNode(Of T)

#Region "Privates"

    ''' <summary>
    ''' Shared by every childless node to avoid allocating a list per leaf. It must never gain
    ''' items, so MutableChildren swaps in a private list before any add or insert.
    ''' </summary>
    Private Shared ReadOnly EMPTY_CHILDREN As New List(Of ITreeNode(Of T))
    ''' <summary>
    ''' Value lookups in Remove(T) and IndexOf(T) use this shared comparer rather than the default
    ''' equality of T.
    ''' </summary>
    Private Shared ReadOnly COMPARER As System.Collections.Generic.IEqualityComparer(Of T) = Common.Util.ReferenceEqualityComparer(Of T).INSTANCE

    Private _item As T
    Private _parent As ITreeNode(Of T)
    ''' <summary>
    ''' Starts as the shared empty list. It is replaced on the first add or insert.
    ''' </summary>
    Private _children As List(Of ITreeNode(Of T)) = EMPTY_CHILDREN

#End Region

#Region "Properties"

    ''' <summary>value of this tree node.</summary>
    Public Property Value As T Implements ITreeNode(Of T).Value

        Get

            Return _item

        End Get

        Set(ByVal value As T)

            _item = value

        End Set

    End Property

    ''' <summary>Parent node of this tree node.</summary>
    ''' <value>The parent node of this tree node.</value>
    Public Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode

        Get

            Return _parent

        End Get

        Set(ByVal value As ITreeNode(Of T))

            _parent = value

        End Set

    End Property

    ''' <summary>The root of the tree holding this node.</summary>
    ''' <value>This node when it has no parent, otherwise the parent's top node.</value>
    Public ReadOnly Property TopNode As ITreeNode(Of T) Implements ITreeNode(Of T).TopNode

        Get

            Return If(_parent Is Nothing, Me, _parent.TopNode)

        End Get

    End Property

    ''' <summary>The child nodes of this tree node.</summary>
    ''' <value>The child nodes of this tree node.</value>
    Public ReadOnly Property ChildNodes As IReadOnlyList(Of ITreeNode(Of T)) _
        Implements ITreeNode(Of T).ChildNodes

        Get

            ' Returns the live list, not a copy, so callers see later changes.
            Return _children

        End Get

    End Property

#End Region

#Region "Public Methods"

    ''' <summary>Add a child to this tree node.</summary>
    ''' <param name="child">The value of the child item to add.</param>
    ''' <return>The node which was added.</return>
    Public Function AddChild(child as T) As ITreeNode(Of T) Implements ITreeNode(Of T).AddChild
        ' The new node is created with this node already set as its parent.
        Dim retVal As New TreeNode(Of T)(child, Me)
        Me.MutableChildren.Add(retVal)
        Return retVal
    End Function

    Public Sub AddChild(child As ITreeNode(Of T)) Implements ITreeNode(Of T).AddChild, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Add
        ' Only the child's ParentNode is reset here. The caller must detach the child from any
        ' earlier parent's list first.
        child.ParentNode = Me
        Me.MutableChildren.Add(child)
    End Sub

    Public Overridable Function Clone() As ITreeNode(Of T) Implements ITreeNode(Of T).Clone
        Return New TreeNode(Of T)(Me)
    End Function

    ''' <summary>Add children.</summary>
    ''' <param name="children">Children to add.</param>
    Public Sub AddChildren(ByVal ParamArray children() As T) Implements ITreeNode(Of T).AddChildren

        ' A Nothing array is ignored.
        If Not children Is Nothing Then
            For Each child In children
                Me.AddChild(child)
            Next
        End If

    End Sub

    ''' <summary>Remove a specific child value from the children.</summary>
    ''' <param name="index">Index of item to remove.</param>
    Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of ITreeNode(Of T)).RemoveAt

        ' Goes through the child's RemoveSelf, so its parent link is cleared as well. An index out
        ' of range throws ArgumentOutOfRangeException from List.
        _children(index).RemoveSelf

    End Sub

    ''' <summary>Remove a child value from the children.</summary>
    ''' <param name="value">Child value.</param>
    ''' <return>True if the child value was found and removed, false if it wasn't.</return>
    Public Overloads Function Remove(ByVal value As T) As Boolean

        ' The shared empty list holds nothing, so there is nothing to scan.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then
            ' > nothing to remove!
            Return False
        End If

        ' > scan child values manually using our comparer for removal ...
        Dim node As ITreeNode(Of T) = Nothing
        Dim foundIndex As Integer = -1

        ' > search for our node for removal 
        For _i As Integer = 0 To _children.Count - 1
            Dim cNode As ITreeNode(Of T) = _children.Item(_i)
            ' Only the first child whose value matches is removed.
            If COMPARER.Equals(cNode.Value, value) Then
                node = cNode
                foundIndex = _i
                Exit For
            End If
        Next

        ' > node we're going to delete ?
        If foundIndex >= 0 Then

            ' > remove node
            _children.RemoveAt(foundIndex)
            ' The removed node no longer points back at this node.
            node.ParentNode = Nothing

            ' > return true
            Return True

        End If

        ' > no node was found
        Return False

    End Function

    ''' <summary>Remove a child item.</summary>
    ''' <param name="child">Child to be removed.</param>
    ''' <return>True if the child was found and removed, false if it wasn't.</return>
    Public Function RemoveChild(child As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).RemoveChild, System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Remove

        ' As in Remove(T), the removed child no longer points back at this node.
        Dim removed As Boolean = _children.Remove(child)
        If removed Then child.ParentNode = Nothing
        Return removed

    End Function

    ''' <summary>Remove child items.</summary>
    ''' <param name="children">Children to be removed.</param>
    ''' <return>True if all the children were found and removed, false if they weren't.</return>
    Public Function RemoveChildren(ByVal ParamArray children() As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).RemoveChildren

        Dim retVal As Boolean = True

        For Each child In children
            ' Keeps going after a miss so every child is still attempted. Example: removing 3
            ' children with 1 missing removes 2 and returns False.
            retVal = If(Not RemoveChild(child), False, retVal)
        Next

        Return retVal

    End Function

    ''' <summary>Remove a set of child values from the children.</summary>
    ''' <param name="children">Child values.</param>
    ''' <return>True if the child values were found and removed, false if they weren't.</return>
    Public Overloads Function Remove(ByVal ParamArray children() As T) As Boolean

        Dim retVal As Boolean = True

        For Each child In children
            ' Every value is attempted. The result is False if any single value had no matching
            ' child.
            retVal = If(Not Remove(child), False, retVal)
        Next

        Return retVal

    End Function

    ''' <summary>Set the given node's parent to nothing, meaning it will be
    ''' deleted when GC does its thing.</summary>
    ''' <return>True if this node had a parent, false otherwise.</return>
    Public Function RemoveSelf() As Boolean Implements ITreeNode(Of T).RemoveSelf

        Dim _retVal As Boolean

        If _parent Is Nothing Then

            _retVal = False

        Else

            Dim _prnt As ITreeNode(Of T) = _parent
            ' The link is cleared even if the parent's list turns out not to hold this node. In
            ' that case the result is False.
            _parent = Nothing
            _retVal = Not _prnt Is Nothing AndAlso _prnt.RemoveChild(Me)

        End If

        Return _retVal

    End Function

    ''' <summary>Add this node to the given parent.</summary>
    ''' <param name="toPrnt">The parent to attach this node to.</param>
    ''' <return>True if this node has this added node as it's parent, 
    '''         false otherwise.</return>
    Public Function AddSelf(ByVal toPrnt As ITreeNode(Of T)) As Boolean Implements ITreeNode(Of T).AddSelf

        ' Passing Nothing clears only this node's link. Any old parent's list is not touched.
        _parent = toPrnt
        If Not toPrnt Is Nothing Then

            toPrnt.AddChild(Me)

        End If
        Return Not toPrnt Is Nothing AndAlso _parent Is toPrnt

    End Function

    ''' <summary>Get the index of a given child in this parent's children.</summary>
    ''' <param name="val">Item to search for index in this parents children.</param>
    ''' <return>Index of the item given, or -1 if the item wasn't found.</return>
    Public Overloads Function IndexOf(ByVal val As T) As Integer Implements ITreeNode(Of T).IndexOf

        For _i As Integer = 0 To _children.Count - 1
            Dim cNode As ITreeNode(Of T) = _children.Item(_i)
            If COMPARER.Equals(cNode.Value, val) Then Return _i
        Next

        Return -1 ' not found

    End Function

    Public Overloads Function Contains(item As ITreeNode(Of T)) As Boolean _
        Implements ICollection(Of ITreeNode(Of T)).Contains, _
                   IReadOnlyCollection(Of ITreeNode(Of T)).Contains, _
                   System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Contains

        ' Scans the child list by reference identity.
        Return Me.IndexOf(item) >= 0

    End Function

    Public Overloads Function Contains( _
        item As ITreeNode(Of T), _
        comparer As IEqualityComparer(Of ITreeNode(Of T)) _
    ) As Boolean Implements IReadOnlyCollection(Of ITreeNode(Of T)).Contains

        ' Scans the children with the caller's comparer.
        For Each _ch In Me
            If comparer.Equals(_ch, item) Then Return True
        Next

        Return False

    End Function

    Public ReadOnly Property Count As Integer _
        Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Count, _
                   IReadOnlyCollection(Of ITreeNode(Of T)).Count, _
                   ICollection(Of ITreeNode(Of T)).Count

        Get

            Return _children.Count

        End Get

    End Property

    ''' <summary>Delete all child nodes.</summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Clear

        ' Each pass empties the last child's subtree, then detaches that child. The list therefore
        ' shrinks by one per pass, clearing depth first from the end.
        Do Until _children.Count <= 0

            Dim lastChild As ITreeNode(Of T) = _children.Last
            lastChild.Clear
            lastChild.RemoveSelf

        Loop

        _children.Clear

    End Sub

    ''' <summary>Get the enumerator.</summary>
    ''' <return>Enumerator which enumerates the child nodes of this tree node.</return>
    Public Overloads Function GetEnumerator() As IEnumerator(Of ITreeNode(Of T)) _
        Implements System.Collections.Generic.IEnumerable(Of ITreeNode(Of T)).GetEnumerator

        ' The List enumerator throws InvalidOperationException if the children change during
        ' enumeration.
        Return _children.GetEnumerator

    End Function

    ''' <return>False always, - this collection shouldn't ever be read-only.</return>
    Public ReadOnly Property IsReadOnly As Boolean _
        Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).IsReadOnly

        Get

            Return False ' always false

        End Get

    End Property

    ''' <summary>Copy children to array.</summary>
    Public Overloads Sub CopyTo( _
        ByVal array() As ITreeNode(Of T), _
        ByVal arrayIndex As Integer _
    ) Implements _
        System.Collections.Generic.ICollection(Of ITreeNode(Of T)).CopyTo, _
        IReadOnlyCollection(Of ITreeNode(Of T)).CopyTo

        _children.CopyTo(array, arrayIndex)

    End Sub

    ''' <summary>Get the index of the given child, or -1 if this node
    ''' doesn't have the given child.</summary>
    ''' <param name="item">Item to get the index of.</param>
    ''' <return>Given child index.</return>
    Public Overloads Function IndexOf(ByVal item As ITreeNode(Of T)) As Integer _
        Implements IList(Of ITreeNode(Of T)).IndexOf, _
                   IReadOnlyList(Of ITreeNode(Of T)).IndexOf, _
                   System.Collections.Generic.IList(Of ITreeNode(Of T)).IndexOf

        For _i = 0 To _children.Count - 1

            ' Matches by reference identity only, never by value equality.
            If item Is _children(_i) Then

                Return _i

            End If

        Next

        Return -1

    End Function

    ''' <summary>Get the index of a given child, or -1 if this node doesn't have the given child.</summary>
    ''' <remarks>This is useful when children only are considered if they have particular 
    ''' value properties - while the above IndexOf(ITreeNode) overload will determine the
    ''' index of a node reference which already exists, this will determine if the value was
    ''' added.</remarks>
    ''' <param name="item">Item to get the index of in the children.</param>
    ''' <param name="comparer">Comparer to use.</param>
    ''' <return>Index of item given, or -1 if this node has no child given.</return>
    Public Overloads Function IndexOf( _
        ByVal item As ITreeNode(Of T), _
        ByVal comparer As IEqualityComparer(Of ITreeNode(Of T)) _
      ) As Integer Implements IReadOnlyList(Of ITreeNode(Of T)).IndexOf

        Return _children.IndexOf(item, comparer)

    End Function

    ''' <summary>Index operator for the children of this tree node.</summary>
    ''' <param name="index">Index of child we'd like to access.</param>
    ''' <value>Get or set the child value at the given index.</value>
    Default Public Property Item(ByVal index As Integer) As ITreeNode(Of T) Implements _
        System.Collections.Generic.IList(Of ITreeNode(Of T)).Item, _
        IList(Of ITreeNode(Of T)).Item

        Get

            Return _children(index)

        End Get

        Set(ByVal value As ITreeNode(Of T)) 

            ' The old child is detached before being replaced. An out-of-range index throws here,
            ' before anything has changed.
            _children(index).ParentNode = Nothing
            _children(index) = value
            ' The new child is linked to this node after it takes the slot.
            value.ParentNode = Me

        End Set

    End Property

    ''' <summary>Insert a child node at the given position.</summary>
    ''' <param name="index">Index to insert child at.</param>
    ''' <param name="item">Child to add.</param>
    Public Sub Insert( _
        ByVal index As Integer, _
        ByVal item As ITreeNode(Of T) _
    ) Implements _
        System.Collections.Generic.IList(Of ITreeNode(Of T)).Insert, ITreeNode(Of T).Insert

        ' MutableChildren runs first so the shared empty list is never inserted into. An index
        ' greater than Count throws ArgumentOutOfRangeException.
        Me.MutableChildren.Insert(index, item)
        item.ParentNode = Me

    End Sub

    ''' <summary>Insert a node with the given value as a child
    ''' at the given index.</summary>
    ''' <param name="index">Where the value should be inserted
    ''' in the children.</param>
    ''' <param name="child">Child to insert.</param> 
    ''' <return>The node which was added, with value of the child provided.</return>
    Public Function Insert(ByVal index As Integer, ByVal child As T) As ITreeNode(Of T) Implements ITreeNode(Of T).Insert

        ' The node is created already linked to this parent. Insert sets the same link again.
        Dim retVal As New TreeNode(Of T)(child, Me)
        Insert(index, retVal)
        Return retVal

    End Function

    ''' <summary>Compare this subtree with another one.</summary>
    ''' <remarks>Order sensitive: the values are compared with valueComp, then the children
    ''' pairwise in order. Parents are not compared.</remarks>
    ''' <param name="other">Node to compare with.</param>
    ''' <param name="valueComp">Comparer for the node values; Nothing means the default comparer.</param>
    ''' <return>True if both subtrees hold equal values in the same shape.</return>
    Public Overridable Overloads Function Equals(ByVal other As ITreeNode(Of T), ByVal valueComp As IEqualityComparer(Of T)) As Boolean Implements ITreeNode(Of T).Equals

        If other Is Nothing Then Return False
        If valueComp Is Nothing Then valueComp = EqualityComparer(Of T).Default

        If Not valueComp.Equals(other.Value, _item) Then Return False

        Dim otherChildren As IReadOnlyList(Of ITreeNode(Of T)) = other.ChildNodes
        If otherChildren Is _children Then Return True
        If otherChildren Is Nothing OrElse otherChildren.Count <> _children.Count Then Return False

        For _i As Integer = 0 To _children.Count - 1
            If Not otherChildren(_i).Equals(_children(_i), valueComp) Then Return False
        Next

        Return True

    End Function

    ''' <summary>Get the enumerator.</summary>
    ''' <return>Enumerator which enumerates the child nodes of this tree node.</return>
    Private Function GetEnumeratorSys() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function


#End Region

#Region "Privates"

    ''' <summary>Ensure children list won't throw on change.</summary>
    ''' <return>Mutable children - the given child list updated to a list
    ''' which can be changed without throwing.</return>
    Private Function MutableChildren() As List(Of ITreeNode(Of T))

        ' Copy-on-first-write: the shared empty list, or a missing one, is replaced with a private
        ' list of initial capacity 4.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then

            _children = New List(Of ITreeNode(Of T))(4)

        End If

        Return _children

    End Function

    ''' <summary>Compare a struct type.</summary>
    ''' <return>The result of o1.Equals(o2).</return>
    Private Shared Function StructEquals(ByVal o1 As T, ByVal o2 As T) As Boolean

        Return o1.Equals(o2)

    End Function

    ''' <summary>Compare reference types.</summary>
    Private Shared Function ClassEquals(ByVal o1 As T, ByVal o2 As T) As Boolean

        If CObj(o1) Is CObj(o2) Then

            Return True

        ElseIf o1 Is Nothing Then

            Return o2.Equals(o1)

        Else

            Return o1.Equals(o2)

        End If

    End Function

    ''' <summary>Get the node at the given index.</summary>
    ''' <param name="index">Index to find child at.</param>
    ''' <return>Child at given index.</return>
    Private ReadOnly Property IReadOnlyList_this(ByVal index As Integer) As ITreeNode(Of T) Implements _
        IReadOnlyList(Of ITreeNode(Of T)).Item
        Get
            ' Same lookup as the default Item property.
            Return Me(index)
        End Get
    End Property

#End Region

#Region "Ctors / Dtors"
    ''' <summary>Default constructor for a new tree.</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Constructor which lets us set value of the item being created.</summary>
    ''' <param name="value">Value of the tree node.</param>
    ''' <param name="parent">Parent of this tree node.</param>
    Public Sub New(ByVal value As T, ByVal parent As ITreeNode(Of T))

        _item = value
        _parent = parent

    End Sub

    ''' <summary>Copy constructor.</summary>
    ''' <param name="copy">Root node to copy from.</param>
    Public Sub New(ByVal copy As TreeNode(Of T))

        ' A reference-type value is shared with the original, not duplicated.
        _item = copy._item
        ' The copy points at the same parent, although that parent's child list does not contain
        ' the copy.
        _parent = copy._parent

        If copy._children Is Nothing OrElse _
            copy._children Is EMPTY_CHILDREN Then

            ' A childless copy shares the empty list too.
            _children = EMPTY_CHILDREN

        Else

            _children = New List(Of ITreeNode(Of T))(copy._children.Count)
            For Each child In copy._children

                ' Children are copied through Clone, so each one is copied together with its whole
                ' subtree.
                Dim childCopy As ITreeNode(Of T) = child.Clone
                childCopy.ParentNode = Me
                _children.Add(childCopy)

            Next

        End If

    End Sub

#End Region

End Class
