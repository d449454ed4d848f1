#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.CompilerServices

#End Region

#Region " AxisLine "

''' <summary>
''' A simple base class for <see cref="Line">Line</see> segments and 
''' <see cref="Axis">Axis'</see> that provides a weak linkage to applications and a single reference to the source parallel coordinates control.
''' </summary>
Public Class AxisLine

    ''' <summary>
    ''' Gets the owner of the axis-line.
    ''' </summary>
    Public ReadOnly Property Owner() As ParallelCoordinateControl
        Get
            ' The owner is fixed at construction and has no setter.
            Return _Owner
        End Get
    End Property
    Private _Owner As ParallelCoordinateControl

    ''' <summary>
    ''' The index is stored, not looked up. It stays correct only while whoever inserts or
    ''' removes items renumbers the others, and Remove(item) in both collections uses this
    ''' stored value.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
    ''' <summary>
    ''' The index within the <seealso cref="ParallelCoordinateControl">parallel coordinate control</seealso> of the axis or line.
    ''' </summary>
    ''' <remarks>Indexes range between [0, <see cref="Owner">Owner</see>.<see cref="ParallelCoordinateControl.Axes">Axes</see>.Count).</remarks>
    Private _Index As Integer

    ''' <summary>
    ''' Gets or sets application specific data.
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property
    Private _Tag As Object

    ''' <summary>
    ''' Friend, so only this assembly creates axes and lines.
    ''' </summary>
    Friend Sub New(ByVal pcc As ParallelCoordinateControl, ByVal index As Integer)
        _Owner = pcc
        Me.Index = index
    End Sub

End Class

#End Region
