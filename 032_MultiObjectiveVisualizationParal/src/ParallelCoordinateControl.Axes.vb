' Exposes the control's axis collection through a read-only property backed by the _Axes field.
Imports CustomControls
Imports System.ComponentModel

Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

#Region " Events "

#End Region

#Region " Lengthy Events that should migrate to separate panels eventually "

#End Region


#Region " Properties "

    ''' <summary>
    ''' Browsable(False) keeps this property out of the designer's property grid.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Axes() As ParallelCoordinates.AxisCollection
        Get
            Return _Axes
        End Get
    End Property

#End Region

End Class
