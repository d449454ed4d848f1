Imports Common.Undoing

''' <summary>
''' EventArgs used to indicate that a child node is about to be added to or removed from a tree
''' node.  This is sent before the change to allow listeners to veto it.  Item is the child node
''' and Index its place among the children of ParentNode.
''' </summary>
''' <typeparam name="T">The type of the values held by the tree's nodes.</typeparam>
Public Class ModifyingTreeNodeEventArgs(Of T)
  Inherits ModifyingListEventArgs(Of Common.Collections.ITreeNode(Of T))

  ''' <summary> The node whose children are being changed </summary>
  Private _ParentNode As Common.Collections.ITreeNode(Of T)

  ''' <summary> The node whose children are being changed </summary>
  Public ReadOnly Property ParentNode() As Common.Collections.ITreeNode(Of T)
    Get
      Return _ParentNode
    End Get
  End Property ' ParentNode

  ''' <summary>
  ''' Constructor that takes the parent node, the child and its index, passing the other values
  ''' in as they are.
  ''' </summary>
  ''' <param name="parent">The node whose children are being changed</param>
  ''' <param name="child">The child node being added or removed</param>
  ''' <param name="index">Where among the children the node is added or removed</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal parent As Common.Collections.ITreeNode(Of T),
      ByVal child As Common.Collections.ITreeNode(Of T), ByVal index As Integer,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    MyBase.New(index, child, context, initCanceled)
    _ParentNode = parent
  End Sub ' New ( parent, child, index (, as string-opt ) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyingTreeNodeEventArgs(Of T))
    MyBase.New(CType(copy, ModifyingListEventArgs(Of Common.Collections.ITreeNode(Of T))))
    _ParentNode = copy.ParentNode
  End Sub ' New ( ModifyingTreeNodeEventArgs(T) )

End Class ' ModifyingTreeNodeEventArgs

''' <summary>
''' EventArgs used to indicate that a child node was added to or removed from a tree node.
''' </summary>
''' <typeparam name="T">The type of the values held by the tree's nodes.</typeparam>
Public Class ModifiedTreeNodeEventArgs(Of T)
  Inherits ModifiedListEventArgs(Of Common.Collections.ITreeNode(Of T))

  ''' <summary> The node whose children were changed </summary>
  Private _ParentNode As Common.Collections.ITreeNode(Of T)

  ''' <summary> The node whose children were changed </summary>
  Public ReadOnly Property ParentNode() As Common.Collections.ITreeNode(Of T)
    Get
      Return _ParentNode
    End Get
  End Property ' ParentNode

  ''' <summary>
  ''' Constructor that takes the parent node, the child and its index.
  ''' </summary>
  ''' <param name="parent">The node whose children were changed</param>
  ''' <param name="child">The child node that was added or removed</param>
  ''' <param name="index">Where among the children the node was added or removed</param>
  Public Sub New(ByVal parent As Common.Collections.ITreeNode(Of T),
                 ByVal child As Common.Collections.ITreeNode(Of T), ByVal index As Integer)
    MyBase.New(index, child)
    _ParentNode = parent
  End Sub ' New ( parent, child, index )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedTreeNodeEventArgs(Of T))
    MyBase.New(CType(copy, ModifiedListEventArgs(Of Common.Collections.ITreeNode(Of T))))
    _ParentNode = copy.ParentNode
  End Sub ' New ( ModifiedTreeNodeEventArgs(T) )

End Class ' ModifiedTreeNodeEventArgs

''' <summary>
''' EventArgs used to indicate that a child node was added to or removed from a tree node, along
''' with the undo pack that holds the undo of that change.
''' </summary>
''' <typeparam name="T">The type of the values held by the tree's nodes.</typeparam>
Public Class ModifiedTreeNodeWithUndoEventArgs(Of T)
  Inherits ModifiedListWithUndoEventArgs(Of Common.Collections.ITreeNode(Of T))

  ''' <summary> The node whose children were changed </summary>
  Private _ParentNode As Common.Collections.ITreeNode(Of T)

  ''' <summary> The node whose children were changed </summary>
  Public ReadOnly Property ParentNode() As Common.Collections.ITreeNode(Of T)
    Get
      Return _ParentNode
    End Get
  End Property ' ParentNode

  ''' <summary>
  ''' Constructor that takes the parent node, the child, its index and the undo pack.
  ''' </summary>
  ''' <param name="parent">The node whose children were changed</param>
  ''' <param name="child">The child node that was added or removed</param>
  ''' <param name="index">Where among the children the node was added or removed</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal parent As Common.Collections.ITreeNode(Of T),
                 ByVal child As Common.Collections.ITreeNode(Of T), ByVal index As Integer,
                 ByVal undos As IUndoPack)
    MyBase.New(index, child, undos)
    _ParentNode = parent
  End Sub ' New ( parent, child, index, IUndoPack )

  ''' <summary>
  ''' Adds the undo pack to the args of a completed tree change.
  ''' </summary>
  ''' <param name="args">The tree change that took place</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifiedTreeNodeEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(CType(args, ModifiedListEventArgs(Of Common.Collections.ITreeNode(Of T))), undos)
    _ParentNode = args.ParentNode
  End Sub ' New ( ModifiedTreeNodeEventArgs(T), IUndoPack )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedTreeNodeWithUndoEventArgs(Of T))
    ' Shares the source's pack.
    MyBase.New(CType(copy, ModifiedListWithUndoEventArgs(Of Common.Collections.ITreeNode(Of T))))
    _ParentNode = copy.ParentNode
  End Sub ' New ( ModifiedTreeNodeWithUndoEventArgs(T) )

End Class ' ModifiedTreeNodeWithUndoEventArgs

''' <summary>
''' Similar to ModifyingTreeNodeEventArgs' Cancel but one step after that.  This is sent when the
''' addition or removal of a child node was vetoed, and holds the reasons given for the veto.
''' </summary>
''' <typeparam name="T">The type of the values held by the tree's nodes.</typeparam>
Public Class ModifyTreeNodeCanceledEventArgs(Of T)
  Inherits ModifyListCanceledEventArgs(Of Common.Collections.ITreeNode(Of T))

  ''' <summary> The node whose children were to be changed </summary>
  Private _ParentNode As Common.Collections.ITreeNode(Of T)

  ''' <summary> The node whose children were to be changed </summary>
  Public ReadOnly Property ParentNode() As Common.Collections.ITreeNode(Of T)
    Get
      Return _ParentNode
    End Get
  End Property ' ParentNode

  ''' <summary> A copy constructor for the modify canceled event. </summary>
  ''' <param name="canceledArgs">the args of the cancel event we are recording.</param>
  Public Sub New(ByVal canceledArgs As ModifyingTreeNodeEventArgs(Of T))
    ' Carries the source's Cancel flag and shares its reason log.
    MyBase.New(CType(canceledArgs, ModifyingListEventArgs(Of Common.Collections.ITreeNode(Of T))))
    _ParentNode = canceledArgs.ParentNode
  End Sub ' New ( ModifyingTreeNodeEventArgs(T) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyTreeNodeCanceledEventArgs(Of T))
    MyBase.New(CType(copy, ModifyListCanceledEventArgs(Of Common.Collections.ITreeNode(Of T))))
    _ParentNode = copy.ParentNode
  End Sub ' New ( ModifyTreeNodeCanceledEventArgs(T) )

End Class ' ModifyTreeNodeCanceledEventArgs
