Imports System.ComponentModel

''' <summary>
''' A slider with two handles on one track that together pick a range between Min and Max: the
''' bottom handle holds the lower end (BottomPosition) and the top handle the upper end
''' (TopPosition). Each handle shows its value as a label, read through DataMap where the map holds
''' the value. Dragging a handle keeps Min &lt;= BottomPosition &lt;= TopPosition &lt;= Max and rounds
''' to DecimalPrecision places. Mouse events on a handle are the slider's own; anywhere else they
''' are raised as usual, so an owner can still react to clicks on the track.
''' </summary>
<DefaultEvent("TopPositionChanged")>
Public Class TwoSidedSlider
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' The direction of the track. Vertical puts Max at the top; Horizontal puts Max at the right.
    ''' </summary>
    Public Enum OrientationEnum
        Horizontal = 0
        Vertical = 1
    End Enum

    ''' <summary>
    ''' Where a handle's label sits inside the handle, across the track.
    ''' </summary>
    Public Enum PositionEnum
        Left = 0
        Center = 1
        Right = 2
    End Enum

    ''' <summary>
    ''' The parts of the slider that HitTest reports.
    ''' </summary>
    Public Enum Parts
        None = 0
        Top = 1
        Bottom = 2
        Track = 3
    End Enum

    ''' <summary>
    ''' The part under a point and the slider value at that point along the track.
    ''' </summary>
    Public Class HitTestInfo
        Private ReadOnly _part As Parts
        Private ReadOnly _position As Double

        Public ReadOnly Property Part() As Parts
            Get
                Return _part
            End Get
        End Property

        Public ReadOnly Property Position() As Double
            Get
                Return _position
            End Get
        End Property

        Friend Sub New(ByVal part As Parts, ByVal position As Double)
            _part = part
            _position = position
        End Sub
    End Class

    Public Event TopSliderGrabbed As EventHandler
    Public Event TopSliderReleased As EventHandler
    Public Event BottomSliderGrabbed As EventHandler
    Public Event BottomSliderReleased As EventHandler
    ''' <summary>
    ''' Raised when TopPosition changes through its property or a drag; data bindings listen to it.
    ''' </summary>
    Public Event TopPositionChanged As EventHandler
    Public Event BottomPositionChanged As EventHandler

    ' Extent of a handle along the track, by orientation.
    Private Const V_HANDLE_EXTENT As Integer = 16
    Private Const H_HANDLE_EXTENT As Integer = 48

    Private _min As Double = 0.0
    Private _max As Double = 1.0
    Private _bottom As Double = 0.0
    Private _top As Double = 1.0
    Private _decPrec As Integer = 6
    Private _labelFmt As String = "0.00#"
    Private _labelPos As PositionEnum = PositionEnum.Center
    Private _orientation As OrientationEnum = OrientationEnum.Vertical
    Private _drawStem As Boolean = True
    Private _showRngHilight As Boolean = False
    Private _rngHilightColor As Color = Color.FromArgb(255, 255, 192)
    Private _btnForeColor As Color = Color.Black
    Private _labForeColor As Color = Color.Black
    Private _slidersEnabled As Boolean = True
    Private _dataMap As System.Collections.IDictionary = Nothing
    Private _popupMap As System.Collections.IDictionary = Nothing
    Private _toolTip As ToolTip = Nothing

    Private _suspendCt As Integer = 0
    Private _grabbed As Parts = Parts.None
    Private _grabOffset As Integer = 0

#Region "Properties"

    Public Property Min() As Double
        Get
            Return _min
        End Get
        Set(ByVal value As Double)
            ' Not checked against Max, so Min and Max can be set in either order.
            _min = value
            Invalidate()
        End Set
    End Property

    Public Property Max() As Double
        Get
            Return _max
        End Get
        Set(ByVal value As Double)
            _max = value
            Invalidate()
        End Set
    End Property

    Public Property BottomPosition() As Double
        Get
            Return _bottom
        End Get
        Set(ByVal value As Double)
            If value <> _bottom Then
                _bottom = value
                Invalidate()
                If Not EventsSuspended Then RaiseEvent BottomPositionChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property TopPosition() As Double
        Get
            Return _top
        End Get
        Set(ByVal value As Double)
            If value <> _top Then
                _top = value
                Invalidate()
                If Not EventsSuspended Then RaiseEvent TopPositionChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal places that a dragged handle's value is rounded to (0 to 15).
    ''' </summary>
    Public Property DecimalPrecision() As Integer
        Get
            Return _decPrec
        End Get
        Set(ByVal value As Integer)
            _decPrec = value
        End Set
    End Property

    ''' <summary>
    ''' Number format of the handle labels for values the DataMap does not hold.
    ''' </summary>
    Public Property LabelFormat() As String
        Get
            Return _labelFmt
        End Get
        Set(ByVal value As String)
            _labelFmt = value
            Invalidate()
        End Set
    End Property

    Public Property LabelPosition() As PositionEnum
        Get
            Return _labelPos
        End Get
        Set(ByVal value As PositionEnum)
            _labelPos = value
            Invalidate()
        End Set
    End Property

    Public Property Orientation() As OrientationEnum
        Get
            Return _orientation
        End Get
        Set(ByVal value As OrientationEnum)
            _orientation = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Whether to draw the stem, the line along the middle of the track.
    ''' </summary>
    Public Property DrawStem() As Boolean
        Get
            Return _drawStem
        End Get
        Set(ByVal value As Boolean)
            _drawStem = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Whether to fill the span between the handles with RangeHilightColor.
    ''' </summary>
    Public Property ShowRangeHilightColor() As Boolean
        Get
            Return _showRngHilight
        End Get
        Set(ByVal value As Boolean)
            _showRngHilight = value
            Invalidate()
        End Set
    End Property

    Public Property RangeHilightColor() As Color
        Get
            Return _rngHilightColor
        End Get
        Set(ByVal value As Color)
            _rngHilightColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Colour of the handle borders and grips.
    ''' </summary>
    Public Property ButtonForeColor() As Color
        Get
            Return _btnForeColor
        End Get
        Set(ByVal value As Color)
            _btnForeColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Colour of the handle labels.
    ''' </summary>
    Public Property LabelForeColor() As Color
        Get
            Return _labForeColor
        End Get
        Set(ByVal value As Color)
            _labForeColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Whether the handles can be dragged. Disabled handles are drawn greyed.
    ''' </summary>
    Public Property SlidersEnabled() As Boolean
        Get
            Return _slidersEnabled
        End Get
        Set(ByVal value As Boolean)
            _slidersEnabled = value
            If Not value Then ReleaseGrab()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Maps a value to the text its label shows; values it does not hold use LabelFormat.
    ''' </summary>
    <Browsable(False)>
    Public Property DataMap() As System.Collections.IDictionary
        Get
            Return _dataMap
        End Get
        Set(ByVal value As System.Collections.IDictionary)
            _dataMap = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Maps a value to the text of the tooltip shown over its handle; other values show as they
    ''' are.
    ''' </summary>
    <Browsable(False)>
    Public Property PopupMap() As System.Collections.IDictionary
        Get
            Return _popupMap
        End Get
        Set(ByVal value As System.Collections.IDictionary)
            _popupMap = value
        End Set
    End Property

    ''' <summary>
    ''' The tooltip used for the handle popups; Nothing shows none.
    ''' </summary>
    <Browsable(False)>
    Public Property ToolTip() As ToolTip
        Get
            Return _toolTip
        End Get
        Set(ByVal value As ToolTip)
            _toolTip = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the range and moves the handles inside it, raising no position events.
    ''' </summary>
    Public Sub SetMinMax(ByVal minVal As Double, ByVal maxVal As Double)
        If minVal > maxVal Then
            Throw New ArgumentException("The minimum of a two-sided slider must be less than or equal to its maximum.")
        End If
        _min = minVal
        _max = maxVal
        _bottom = System.Math.Min(System.Math.Max(_bottom, _min), _max)
        _top = System.Math.Min(System.Math.Max(_top, _bottom), _max)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Sets both handle positions at once, raising no position events.
    ''' </summary>
    Public Sub SetBottomTop(ByVal bottomVal As Double, ByVal topVal As Double)
        If bottomVal > topVal Then
            Throw New ArgumentException("The bottom position of a two-sided slider must be less than or equal to its top position.")
        End If
        _bottom = bottomVal
        _top = topVal
        Invalidate()
    End Sub

    ''' <summary>
    ''' Stops the slider's events until the matching ResumeEvents; calls nest.
    ''' </summary>
    Public Sub SuspendEvents()
        _suspendCt += 1
    End Sub

    Public Sub ResumeEvents()
        If _suspendCt > 0 Then _suspendCt -= 1
    End Sub

    ''' <summary>
    ''' The pixel along the track (Y when vertical, X when horizontal) where a value lies. A zero
    ''' range puts every value in the middle of the track.
    ''' </summary>
    Public Function PositionToPixel(ByVal pos As Double) As Integer
        Dim frac As Double = 0.5
        If _max <> _min Then frac = (pos - _min) / (_max - _min)
        If _orientation = OrientationEnum.Vertical Then
            Return HandleExtent + CInt(System.Math.Round((1.0 - frac) * TrackLength))
        Else
            Return HandleExtent + CInt(System.Math.Round(frac * TrackLength))
        End If
    End Function

    ''' <summary>
    ''' The value at a pixel along the track; the inverse of PositionToPixel.
    ''' </summary>
    Public Function PixelToPosition(ByVal pix As Integer) As Double
        Dim len As Integer = TrackLength
        If len <= 0 OrElse _max = _min Then Return _min
        Dim frac As Double = (pix - HandleExtent) / CDbl(len)
        If _orientation = OrientationEnum.Vertical Then frac = 1.0 - frac
        Return _min + frac * (_max - _min)
    End Function

    ''' <summary>
    ''' The X pixel of the stem of a vertical slider.
    ''' </summary>
    Public Function StemLocationX() As Integer
        Return ClientSize.Width \ 2
    End Function

    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
        Dim along As Integer = If(_orientation = OrientationEnum.Vertical, y, x)
        Dim part As Parts = Parts.None
        If TopHandleRect.Contains(x, y) Then
            part = Parts.Top
        ElseIf BottomHandleRect.Contains(x, y) Then
            part = Parts.Bottom
        ElseIf ClientRectangle.Contains(x, y) AndAlso along >= HandleExtent AndAlso along <= HandleExtent + TrackLength Then
            part = Parts.Track
        End If
        Return New HitTestInfo(part, PixelToPosition(along))
    End Function

#End Region

#Region "Painting"

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim pTop As Integer = PositionToPixel(_top)
        Dim pBot As Integer = PositionToPixel(_bottom)
        Dim vert As Boolean = (_orientation = OrientationEnum.Vertical)
        Dim stem As Integer = If(vert, StemLocationX(), ClientSize.Height \ 2)

        If _showRngHilight Then
            Using br As New SolidBrush(_rngHilightColor)
                If vert Then
                    g.FillRectangle(br, stem - 3, pTop, 7, pBot - pTop)
                Else
                    g.FillRectangle(br, pBot, stem - 3, pTop - pBot, 7)
                End If
            End Using
        End If

        If _drawStem Then
            If vert Then
                g.DrawLine(Pens.Black, stem, HandleExtent, stem, HandleExtent + TrackLength)
            Else
                g.DrawLine(Pens.Black, HandleExtent, stem, HandleExtent + TrackLength, stem)
            End If
        End If

        PaintHandle(g, BottomHandleRect, _bottom)
        PaintHandle(g, TopHandleRect, _top)
    End Sub

    Private Sub PaintHandle(ByVal g As Graphics, ByVal rect As Rectangle, ByVal value As Double)
        Dim enabled As Boolean = _slidersEnabled AndAlso Me.Enabled
        Using bg As New SolidBrush(If(enabled, SystemColors.Control, SystemColors.ControlLight))
            g.FillRectangle(bg, rect)
        End Using
        Using pn As New Pen(If(enabled, _btnForeColor, SystemColors.GrayText))
            g.DrawRectangle(pn, rect)
        End Using
        Using fmt As New StringFormat(StringFormatFlags.NoWrap)
            fmt.LineAlignment = StringAlignment.Center
            fmt.Trimming = StringTrimming.EllipsisCharacter
            Select Case _labelPos
                Case PositionEnum.Left
                    fmt.Alignment = StringAlignment.Near
                Case PositionEnum.Right
                    fmt.Alignment = StringAlignment.Far
                Case Else
                    fmt.Alignment = StringAlignment.Center
            End Select
            Using br As New SolidBrush(If(enabled, _labForeColor, SystemColors.GrayText))
                g.DrawString(LabelText(value), Font, br, rect, fmt)
            End Using
        End Using
    End Sub

#End Region

#Region "Mouse"

    ''' <summary>
    ''' A left press on an enabled handle grabs it; the press is then not raised as MouseDown.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left AndAlso _slidersEnabled AndAlso Me.Enabled Then
            Dim hti As HitTestInfo = HitTest(e.X, e.Y)
            If hti.Part = Parts.Top OrElse hti.Part = Parts.Bottom Then
                _grabbed = hti.Part
                _grabOffset = Along(e) - PositionToPixel(If(_grabbed = Parts.Top, _top, _bottom))
                Capture = True
                If Not EventsSuspended Then
                    If _grabbed = Parts.Top Then
                        RaiseEvent TopSliderGrabbed(Me, EventArgs.Empty)
                    Else
                        RaiseEvent BottomSliderGrabbed(Me, EventArgs.Empty)
                    End If
                End If
                Exit Sub
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If _grabbed <> Parts.None Then
            Dim pos As Double = PixelToPosition(Along(e) - _grabOffset)
            Dim prec As Integer = System.Math.Max(0, System.Math.Min(15, _decPrec))
            If _grabbed = Parts.Top Then
                pos = System.Math.Min(System.Math.Max(pos, _bottom), _max)
                TopPosition = System.Math.Min(System.Math.Max(System.Math.Round(pos, prec), _bottom), _max)
            Else
                pos = System.Math.Min(System.Math.Max(pos, _min), _top)
                BottomPosition = System.Math.Min(System.Math.Max(System.Math.Round(pos, prec), _min), _top)
            End If
            Exit Sub
        End If

        Dim hti As HitTestInfo = HitTest(e.X, e.Y)
        Dim onHandle As Boolean = (hti.Part = Parts.Top OrElse hti.Part = Parts.Bottom)
        If onHandle AndAlso _slidersEnabled Then
            Cursor = If(_orientation = OrientationEnum.Vertical, Cursors.SizeNS, Cursors.SizeWE)
        Else
            Cursor = Cursors.Default
        End If
        If _toolTip IsNot Nothing Then
            Dim tip As String = Nothing
            If onHandle Then tip = PopupText(If(hti.Part = Parts.Top, _top, _bottom))
            If _toolTip.GetToolTip(Me) <> tip Then _toolTip.SetToolTip(Me, tip)
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If _grabbed <> Parts.None Then
            ReleaseGrab()
            Exit Sub
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseCaptureChanged(ByVal e As EventArgs)
        ' A lost capture (e.g. another window taking the mouse) ends a drag as a release would.
        If Not Capture Then ReleaseGrab()
        MyBase.OnMouseCaptureChanged(e)
    End Sub

#End Region

#Region "Private"

    Private ReadOnly Property EventsSuspended() As Boolean
        Get
            Return _suspendCt > 0
        End Get
    End Property

    Private ReadOnly Property HandleExtent() As Integer
        Get
            Return If(_orientation = OrientationEnum.Vertical, V_HANDLE_EXTENT, H_HANDLE_EXTENT)
        End Get
    End Property

    ''' <summary>
    ''' Pixels between the two track ends; a handle's room is kept free at each end.
    ''' </summary>
    Private ReadOnly Property TrackLength() As Integer
        Get
            Dim full As Integer = If(_orientation = OrientationEnum.Vertical, ClientSize.Height, ClientSize.Width)
            Return System.Math.Max(0, full - 2 * HandleExtent - 1)
        End Get
    End Property

    ''' <summary>
    ''' The top handle sits above (vertical) or right of (horizontal) its value's pixel, and the
    ''' bottom handle below or left of it, so equal positions never overlap.
    ''' </summary>
    Private ReadOnly Property TopHandleRect() As Rectangle
        Get
            Dim p As Integer = PositionToPixel(_top)
            If _orientation = OrientationEnum.Vertical Then
                Return New Rectangle(0, p - HandleExtent, ClientSize.Width - 1, HandleExtent)
            Else
                Return New Rectangle(p, 0, HandleExtent, ClientSize.Height - 1)
            End If
        End Get
    End Property

    Private ReadOnly Property BottomHandleRect() As Rectangle
        Get
            Dim p As Integer = PositionToPixel(_bottom)
            If _orientation = OrientationEnum.Vertical Then
                Return New Rectangle(0, p, ClientSize.Width - 1, HandleExtent)
            Else
                Return New Rectangle(p - HandleExtent, 0, HandleExtent, ClientSize.Height - 1)
            End If
        End Get
    End Property

    Private Function Along(ByVal e As MouseEventArgs) As Integer
        Return If(_orientation = OrientationEnum.Vertical, e.Y, e.X)
    End Function

    Private Function LabelText(ByVal value As Double) As String
        If _dataMap IsNot Nothing AndAlso _dataMap.Contains(value) Then
            Dim o As Object = _dataMap(value)
            If o Is Nothing Then Return String.Empty
            If TypeOf o Is Double Then Return CDbl(o).ToString(_labelFmt)
            Return o.ToString()
        End If
        Return value.ToString(_labelFmt)
    End Function

    Private Function PopupText(ByVal value As Double) As String
        If _popupMap IsNot Nothing AndAlso _popupMap.Contains(value) Then
            Dim o As Object = _popupMap(value)
            Return If(o Is Nothing, String.Empty, o.ToString())
        End If
        Return value.ToString()
    End Function

    Private Sub ReleaseGrab()
        If _grabbed = Parts.None Then Exit Sub
        Dim part As Parts = _grabbed
        _grabbed = Parts.None
        Capture = False
        If EventsSuspended Then Exit Sub
        If part = Parts.Top Then
            RaiseEvent TopSliderReleased(Me, EventArgs.Empty)
        Else
            RaiseEvent BottomSliderReleased(Me, EventArgs.Empty)
        End If
    End Sub

#End Region

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                 ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.Selectable, False)
        BackColor = Color.Transparent
    End Sub

End Class
