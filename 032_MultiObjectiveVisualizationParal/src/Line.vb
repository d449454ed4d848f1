#Region " Imports "

Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

#End Region

''' <summary>
''' Holds the state and data for a line in a ParallelCoordinateControl.
''' </summary>
''' <remarks>Recommended usage for identification of an element in the parallel coordinates plot is 
''' to specify the Line instance itself.  This Line instance is not constructible and is owned by the
''' ParallelCoordinateControl instance to which the datapoint is added.</remarks>
''' <seealso cref="Vertex">Vertex Class</seealso>
Public Class Line : Inherits AxisLine

    Public ReadOnly Property Vertices() As VertexCollection
        Get
            Return _Vertices
        End Get
    End Property
    Private ReadOnly _Vertices As VertexCollection

    ''' <summary>
    ''' Notifies the owner on every set, even when the colour is unchanged.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
            Owner.OnLineChangedColor(Me)
        End Set
    End Property
    Private _color As Color = Color.Red

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal value As Integer)
            ' Like Color, notifies the owner on every set. The width itself is not checked
            ' here.
            _width = value
            Owner.OnLineChangedWidth(Me)
        End Set
    End Property
    Private _width As Integer = 1

    ''' <summary>
    ''' Selection is not stored in the line. It is membership in Owner.SelectedLines, so it
    ''' always reflects that collection.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return Owner.SelectedLines.Contains(Me)
        End Get
        Set(ByVal value As Boolean)
            If value Then Owner.SelectedLines.Add(Me) Else Owner.SelectedLines.Remove(Me)
        End Set
    End Property

    ''' <summary>
    ''' Reads membership in Owner.VisibleLines. With setWant False, only the current visibility
    ''' changes and WantVisible is left as it was.
    ''' </summary>
    Public Property Visible(Optional ByVal setWant As Boolean = True) As Boolean
        Get
            Return Owner.VisibleLines.Contains(Me)
        End Get
        Set(ByVal value As Boolean)
            If setWant Then _wantVisible = value
            If value Then Owner.VisibleLines.Add(Me) Else Owner.VisibleLines.Remove(Me)
        End Set
    End Property
    ''' <summary>
    ''' This flag is checked to see if the line should be visible if it isn't completely filtered
    ''' out of the list of visible lines.
    ''' </summary>
    ''' <remarks>When setting Visible, the value set is stored here unless setWant is false.
    ''' When Updating the values filtered out, the <see cref="VisibleLines">VisibleLines</see> are set
    ''' according to the AND of the WantVisible flag with the filters.
    ''' </remarks>
    Protected Friend Property WantVisible() As Boolean
        Get
            Return _wantVisible
        End Get
        Friend Set(ByVal value As Boolean)
            _wantVisible = value
        End Set
    End Property
    ''' <summary>
    ''' Stays False until Visible is set with setWant True.
    ''' </summary>
    Private _wantVisible As Boolean

    ''' <summary>
    ''' The vertex collection is created with this line as its owner.
    ''' </summary>
    Friend Sub New(ByVal pcc As ParallelCoordinateControl, ByVal index As Integer)
        MyBase.New(pcc, index)
        _Vertices = New VertexCollection(Me)
    End Sub
End Class

''' <summary>
''' Ordered set of the lines in one control, keyed by the instance like AxisCollection. Insert
''' and Remove go through the owner, which may refuse by returning Nothing.
''' </summary>
Public Class LineCollection : Implements IEnumerable(Of Line)

    Private ReadOnly _guts As KeyedCollection(Of Line, Line)

    ''' <summary>
    ''' Gets the ParallelCoordinateControl that owns this dataset.
    ''' </summary>
    Private ReadOnly Property Owner() As ParallelCoordinateControl
        Get
            Return _Owner
        End Get
    End Property
    Private _Owner As ParallelCoordinateControl

    Private Class InnerCol : Inherits KeyedCollection(Of Line, Line)
        Public Sub New()
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As Line) As Line
            Return item
        End Function
    End Class

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Line) Implements System.Collections.Generic.IEnumerable(Of Line).GetEnumerator
        Return _guts.GetEnumerator
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As Line
        Get
            Return _guts(index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _guts.Count
        End Get
    End Property

    Public Function Add() As Line
        Return Owner.OnInsertLine(_guts.Count, True)
    End Function

    Public Function Contains(ByVal l As Line) As Boolean
        Return _guts.Contains(l)
    End Function

    Public Function IndexOf(ByVal l As Line) As Integer
        Return _guts.IndexOf(l)
    End Function

    Public Function Insert(ByVal index As Integer) As Line
        Return Owner.OnInsertLine(index, True)
    End Function

    Public Function InsertRange(ByVal index As Integer, ByVal count As Integer) As Integer
        Dim nEnum As Integer = 0
        For i As Integer = 0 To count - 1
            If Insert(index + i) Is Nothing Then Return nEnum
            nEnum += 1
        Next
        Return nEnum
    End Function

    ''' <summary>
    ''' Relies on the line's stored Index matching its position in the list.
    ''' </summary>
    Public Function Remove(ByVal l As Line) As Line
        Return Remove(l.Index)
    End Function

    Public Function Remove(ByVal index As Integer) As Line
        Return Owner.OnRemoveLine(index)
    End Function

    Public Function RemoveRange(ByVal index As Integer, ByVal count As Integer) As Integer
        Dim nEnum As Integer = 0
        For i As Integer = 0 To count - 1
            ' Removes at the same index each time because later lines shift down, and stops at
            ' the first refusal.
            If Remove(index) Is Nothing Then Return nEnum
            nEnum += 1
        Next
        Return nEnum
    End Function

    ''' <summary>
    ''' Removes from the last line back to the first so pending indexes stay valid. A refusal
    ''' leaves the remaining lines in place.
    ''' </summary>
    Public Sub Clear()
        Dim nEnum As Integer
        nEnum = _guts.Count - 1
        While nEnum >= 0
            If Remove(nEnum) Is Nothing Then Exit Sub
            nEnum -= 1
        End While
    End Sub

    ''' <summary>
    ''' Does not renumber the lines after the insert point. The owner must do that and raise
    ''' events.
    ''' </summary>
    Friend Function SimpleInsert(ByVal index As Integer) As Line
        Dim l As New Line(Owner, index)
        _guts.Insert(index, l)
        Return l
    End Function

    Friend Function SimpleRemove(ByVal index As Integer) As Line
        Dim l As Line = _guts(index)
        _guts.RemoveAt(index)
        Return l
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Initializes a LineCollection object for the passed ParallelCoordinateControl.
    ''' </summary>
    ''' <param name="pcc"></param>
    ''' <remarks>Insert and Remove for this object do not raise change events; the owning class must
    ''' do this instead.</remarks>
    Friend Sub New(ByVal pcc As ParallelCoordinateControl)
        _Owner = pcc
        _guts = New InnerCol
    End Sub
End Class
