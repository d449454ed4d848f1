Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised after the axes panel is painted, with the panel's paint arguments, so that a host
    ''' can draw over the lines.
    ''' </summary>
    Public Delegate Sub PaintAxisPanelEventHandler(ByVal sender As Object, ByVal e As PaintEventArgs)

    ''' <summary>
    ''' Raised when the main (scrolling) panel is painted, with that panel's paint arguments.
    ''' </summary>
    Public Delegate Sub PaintMainPanelEventHandler(ByVal sender As Object, ByVal e As PaintEventArgs)

    ''' <summary>
    ''' Raised when the header box of an axis is clicked; e.Axis is the axis index.
    ''' </summary>
    Public Delegate Sub AxisHeaderClickedEventHandler(ByVal sender As Object, ByVal e As AxisEventArgs)

    ''' <summary>
    ''' Named states of the control read and set through the default property, Me(prop). Each is
    ''' one of the bits of _bools.
    ''' </summary>
    Friend Enum PROPS As Byte
        ''' <summary>
        ''' Layout work is held back while axes are being loaded (BeginLoadingAxes to
        ''' EndLoadingAxes); status labels are not refreshed meanwhile.
        ''' </summary>
        HoldingLayouts = Bools.LoadingAxes
    End Enum

    Default Friend Property Item(ByVal prop As PROPS) As Boolean
        Get
            Return _bools(prop)
        End Get
        Set(ByVal value As Boolean)
            _bools(prop) = value
        End Set
    End Property

    ''' <summary>
    ''' While True (between BeginLoadingData and EndLoadingData), added lines and changed vertices
    ''' are only stored: the axes do not rescale and the point cache is not rebuilt.
    ''' </summary>
    Private Property IgnoreChanges() As Boolean
        Get
            Return _bools(Bools.LoadingData)
        End Get
        Set(ByVal value As Boolean)
            _bools(Bools.LoadingData) = value
        End Set
    End Property

End Class
