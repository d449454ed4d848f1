#Region "Imports"

Imports System.Collections.Generic

#End Region 'Imports

''' <summary>
''' A tree node that is also the list of its own children, so the list members work directly on
''' the children.
''' </summary>
Public Interface ITreeNode(Of T)
    Inherits IList(Of ITreeNode(Of T))

    Property Value As T

    Property ParentNode As ITreeNode(Of T)

    ''' <summary>
    ''' The root of the tree this node is in; a node without a parent is its own top node.
    ''' </summary>
    ReadOnly Property TopNode As ITreeNode(Of T)

    ReadOnly Property ChildNodes As IReadOnlyList(Of ITreeNode(Of T))

    ''' <summary>
    ''' Compares this node's value and, in order, its child subtrees with valueComp.
    ''' </summary>
    Overloads Function Equals(ByVal other As ITreeNode(Of T), ByVal valueComp As IEqualityComparer(Of T)) As Boolean

    Function Clone() As ITreeNode(Of T)

    ''' <summary>
    ''' Overloads that take a T value return the node holding that value; overloads that take a
    ''' node return nothing.
    ''' </summary>
    Overloads Function AddChild(child As T) As ITreeNode(Of T)
    Overloads Sub AddChild(child As ITreeNode(Of T))
    Overloads Sub AddChildren(ParamArray children() As T)
    Overloads Function Insert(index As Integer, child As T) As ITreeNode(Of T)
    Overloads Sub Insert(index As Integer, child As ITreeNode(Of T))

    Overloads Function RemoveChild(child As ITreeNode(Of T)) As Boolean
    Overloads Function RemoveChildren(ParamArray children() As ITreeNode(Of T)) As Boolean
    Function RemoveSelf() As Boolean
    Overloads Function AddSelf(toPrnt As ITreeNode(Of T)) As Boolean

    Overloads Function IndexOf(val As T) As Integer

End Interface 'ITreeNode
