Imports System.ComponentModel
Imports Common.Collections
Imports Common.Exceptions

' The members of ObservableTreeNode that ObservableTreeNode.vb uses or its ITreeNode interface asks
' for and the file does not hold: the flag set and the CreateNewItem delegate, and, taken over
' from the other version of the class (ObservableTreeNode.OtherVersionCopy.vb), TopNode, the equality members
' and the item PropertyChanged handler.
Partial Public Class ObservableTreeNode(Of T)

    ''' <summary>
    ''' The flags kept in _bools. The default 7 sets the three allowances; EVENTS_SUSPENDED is not
    ''' in it, so a new node raises its events.
    ''' </summary>
    <Flags>
    Private Enum Bools As Byte
        ALLOW_REMOVE = 1
        ALLOW_EDIT = 2
        ALLOW_NEW = 4
        EVENTS_SUSPENDED = 8
    End Enum

    ''' <summary>
    ''' Asks a listener for a new child node.
    ''' </summary>
    Public Delegate Sub CreateNewItemDelegate(sender As ObservableTreeNode(Of T), ByRef item As ITreeNode(Of T))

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
        If d1 Is Nothing OrElse d2 Is Nothing Then Return False
        If d1.Count <> d2.Count Then Return False
        'Two empty lists are equal.
        If d1.Count = 0 Then Return True
        Dim e = d1.GetEnumerator
        ' Moves onto the first element of d1. The counts match, so each d2 step has a d1 partner.
        e.MoveNext()
        If valueComp Is Nothing Then valueComp = EqualityComparer(Of T).Default
        For Each c In d2
            ' The d2 child's own Equals is called with the d1 child, so the comparison recurses
            ' through every level of both subtrees.
            If Not c.Equals(e.Current, valueComp) Then Return False
            e.MoveNext()
        Next
        Return True
    End Function

End Class
