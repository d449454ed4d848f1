' Holds the ordered axes of a ParallelCoordinateControl and routes every public add, insert and
' remove through that owning control rather than changing the list directly. The owner can then
' use the Friend SimpleInsert and SimpleRemove methods to touch only the inner list. A null result
' from the owner's insert or remove hook is taken as a refusal, which stops the range and clear
' operations early. Axes are found by position, by instance or by caption.
#Region " Imports "

Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

#End Region

#Region " AxisCollection "

Public Class AxisCollection : Implements IEnumerable(Of Axis)

    ''' <summary>
    ''' Keyed by the Axis instance itself, so Contains and IndexOf on an axis are lookups rather
    ''' than scans.
    ''' </summary>
    Private ReadOnly _guts As KeyedCollection(Of Axis, Axis)
    Private ReadOnly _pcc As ParallelCoordinateControl

    Private Class InnerCol : Inherits KeyedCollection(Of Axis, Axis)
        Public Sub New()
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As Axis) As Axis
            Return item
        End Function
    End Class

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Axis) Implements System.Collections.Generic.IEnumerable(Of Axis).GetEnumerator
        Return _guts.GetEnumerator
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As Axis
        Get
            Return _guts(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal caption As String) As Axis
        Get
            ' Linear scan that returns the first axis whose caption matches, or Nothing when none
            ' does.
            For Each ax As Axis In _guts
                If ax.Caption = caption Then Return ax
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _guts.Count
        End Get
    End Property

    Public Function Add() As Axis
        Return _pcc.OnInsertAxis(_guts.Count)
    End Function

    Public Function Contains(ByVal ax As Axis) As Boolean
        Return _guts.Contains(ax)
    End Function

    Public Function IndexOf(ByVal ax As Axis) As Integer
        Return _guts.IndexOf(ax)
    End Function

    Public Function IndexOf(ByVal caption As String) As Integer
        For i As Integer = 0 To _guts.Count - 1
            If _guts(i).Caption = caption Then Return i
        Next
        Return -1
    End Function

    Public Function Insert(ByVal index As Integer) As Axis
        Return _pcc.OnInsertAxis(index)
    End Function

    ''' <summary>
    ''' Inserts at consecutive positions: index 2 with count 3 asks for axes at 2, 3 and 4. Returns
    ''' how many succeeded and stops at the first refusal.
    ''' </summary>
    Public Function InsertRange(ByVal index As Integer, ByVal count As Integer) As Integer
        Dim nEnum As Integer = 0
        For i As Integer = 0 To count - 1
            If Insert(index + i) Is Nothing Then Return nEnum
            nEnum += 1
        Next
        Return nEnum
    End Function

    Public Function Remove(ByVal ax As Axis) As Axis
        Return Remove(ax.Index)
    End Function

    Public Function Remove(ByVal index As Integer) As Axis
        Return _pcc.OnRemoveAxis(index)
    End Function

    Public Function Remove(ByVal caption As String) As Axis
        Return Remove(IndexOf(caption))
    End Function

    ''' <summary>
    ''' Removes at the same index each time because later axes shift down. Index 1 with count 2
    ''' removes the original items 1 and 2.
    ''' </summary>
    Public Function RemoveRange(ByVal index As Integer, ByVal count As Integer) As Integer
        Dim nEnum As Integer = 0
        For i As Integer = 0 To count - 1
            If Remove(index) Is Nothing Then Return nEnum
            nEnum += 1
        Next
        Return nEnum
    End Function

    ''' <summary>
    ''' Removes from the last axis backwards so the remaining indexes stay valid, and leaves the
    ''' rest in place once a removal is refused.
    ''' </summary>
    Public Sub Clear()
        Dim nEnum As Integer
        nEnum = _guts.Count - 1
        While nEnum >= 0
            If Remove(nEnum) Is Nothing Then Exit Sub
            nEnum -= 1
        End While
    End Sub

    Friend Function SimpleInsert(ByVal index As Integer) As Axis
        ' Only the new axis is given its index here; the indexes of axes after it are not touched
        ' by this method.
        Dim ax As New Axis(_pcc, index)
        _guts.Insert(index, ax)
        Return ax
    End Function

    Friend Function SimpleRemove(ByVal index As Integer) As Axis
        Dim ax As Axis = _guts(index)
        _guts.RemoveAt(index)
        Return ax
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Friend Sub New(ByVal pcc As ParallelCoordinateControl)
        _pcc = pcc
        _guts = New InnerCol
    End Sub

End Class

#End Region
