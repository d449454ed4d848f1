' Shows one axis as a fixed 98 by 22 caption header above a two-sided slider, and keeps both bound
' to the Axis it wraps. Mouse events from the slider are shifted into this control's coordinates
' and passed, with its own mouse events, to the owning ParallelCoordinateControl. Grabbing a
' slider starts a filter on the owner. Releasing it compares the new position with the one saved
' at grab time to choose the filter operation. Property changes on the axis are pushed back into
' this control's bindings by hand.
#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.CompilerServices

#End Region

Friend Class AxisControl

    ' Styles for the header.
    Private Shared ReadOnly CAP_STR_FMT As StringFormat
    Private Shared ReadOnly CAP_STR_FONT As Font
    Shared Sub New()
        CAP_STR_FMT = New StringFormat
        CAP_STR_FONT = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point)
        CAP_STR_FMT.Alignment = StringAlignment.Center
        CAP_STR_FMT.LineAlignment = StringAlignment.Center
        CAP_STR_FMT.FormatFlags = StringFormatFlags.NoWrap
    End Sub

    ''' <summary>
    ''' The <see cref="Axis"/> being controlled.
    ''' </summary>
    Private WithEvents myAxis As Axis
    ''' <summary>
    ''' Set when the lower slider is grabbed, and used when the lower slider is released to figure out
    ''' what changes the slider made.
    ''' </summary>
    Dim _botGrabPos As Double
    ''' <summary>
    ''' Set when the upper slider is grabbed, and used when the upper slider is released to figure out
    ''' what changes the slider made.
    ''' </summary>
    Dim _topGrabPos As Double

    ''' <summary>
    ''' The text appearing in the caption.
    ''' </summary>
    Private _captionText As String

    ''' <summary>
    ''' True if the caption text in the header fits into the header box.
    ''' </summary>
    Private _captionFits As Boolean = False

    <Bindable(True), Category("Appearance")> _
    Public Property Caption() As String
        Get
            Return _captionText
        End Get
        Set(ByVal value As String)
            ' The fit test is only re-measured when the text really changes.
            If value <> _captionText Then
                _captionText = value
                ResetCaptionFitsValue()
            End If
        End Set
    End Property

    <Bindable(True), Category("Behavior")> _
    Public Property AutoScale() As Boolean
        Get
            Return myAxis.AutoScale
        End Get
        Set(ByVal value As Boolean)
            myAxis.AutoScale = value
        End Set
    End Property

    Public ReadOnly Property Axis() As Axis
        Get
            Return myAxis
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return myAxis.Index
        End Get
    End Property

    Public ReadOnly Property Owner() As ParallelCoordinateControl
        Get
            Return myAxis.Owner
        End Get
    End Property

    Public Function PositionToPixel(ByVal posLocY As Double) As Integer
        ' Converts a slider-local pixel into this control's coordinates. With the slider at Top
        ' 22, a slider pixel of 100 becomes 122; PixelToPosition subtracts the same offset.
        Return tssData.PositionToPixel(posLocY) + tssData.Top
    End Function

    Public Function PixelToPosition(ByVal pixLocY As Integer) As Double
        Return tssData.PixelToPosition(pixLocY - tssData.Top)
    End Function

    Public Function IsPointInLabel(ByVal x As Integer, ByVal y As Integer) As Boolean
        Return GetLabelRectangle.Contains(x, y)
    End Function

    Public Function StemLocationX() As Integer
        Return tssData.StemLocationX() + tssData.Left
    End Function

    Public Sub ManageSliderButtons()
        ' Slider buttons are enabled only when the owner allows sliding and this axis does too. It
        ' is called on load and whenever the axis raises AllowSliding.
        tssData.SlidersEnabled = Owner.SlidersEnabled AndAlso myAxis.AllowSliding
    End Sub

    Public Sub OnLineAdded(ByVal l As Line)
        myAxis.OnLineAdded(l)
    End Sub

    Public Sub OnLineRemoved(ByVal l As Line)
        myAxis.OnLineRemoved(l)
    End Sub

    Public Sub OnVertexChanged(ByVal l As Line)
        myAxis.OnVertexChanged(l)
    End Sub

    Public Property ButtonForeColor() As Color
        Get
            Return tssData.ButtonForeColor
        End Get
        Set(ByVal value As Color)
            tssData.ButtonForeColor = value
        End Set
    End Property

    <Bindable(True), Category("Appearance")> _
    Public Property LabelForeColor() As Color
        Get
            Return tssData.LabelForeColor
        End Get
        Set(ByVal value As Color)
            tssData.LabelForeColor = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DataBindings.Add(New Binding("Caption", AxisBindingSource, "Caption", True))
        ' Bounds are given to the slider before its bottom and top values.
        tssData.SetMinMax(myAxis.LowerBound, myAxis.UpperBound)
        tssData.SetBottomTop(myAxis.Bottom, myAxis.Top)
        ' The binding source gets its data source between these suspend and resume pairs, so the
        ' first value transfer runs while axis checks and slider events are paused.
        Axis.SuspendChecks()
        tssData.SuspendEvents()
        AxisBindingSource.DataSource = myAxis 'Initiates the binding; this and the next, and prev lines are required.
        tssData.ResumeEvents()
        Axis.ResumeChecks()
        ManageSliderButtons()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Draw the header box and its caption.
        Dim bndRect As Rectangle = GetLabelRectangle()
        Dim labelbgBrush As Brush
        ' The header is drawn darker while the axis reports it as pushed; the HeaderPushed change
        ' handler repaints just this rectangle.
        If Axis.HeaderPushed Then
            labelbgBrush = Brushes.DarkGray
        Else
            labelbgBrush = Brushes.LightGray
        End If
        With e.Graphics
            .FillRectangle(labelbgBrush, bndRect)
            .DrawRectangle(Pens.Black, bndRect)
            .DrawString(_captionText, CAP_STR_FONT, Brushes.Black, bndRect, CAP_STR_FMT)
        End With

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Redetermine whether or not the caption fits.
        ResetCaptionFitsValue()

    End Sub


    Friend Overloads Function HitTest(ByVal pt As System.Drawing.Point) As Common.CustomControls.TwoSidedSlider.HitTestInfo
        Return tssData.HitTest(pt.X, pt.Y)
    End Function

    Friend Overloads Function HitTest(ByVal x As Integer, ByVal y As Integer) As Common.CustomControls.TwoSidedSlider.HitTestInfo
        Return tssData.HitTest(x, y)
    End Function


    Private Shared Function ComputeColorComplement(ByVal toColor As Color) As Color
        ' Inverts each colour channel and keeps alpha, for example (255, 10, 200, 0) becomes (255,
        ' 245, 55, 255).
        Return Color.FromArgb(toColor.A, 255 - toColor.R, 255 - toColor.G, 255 - toColor.B)
    End Function

    Private Sub me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Owner.OnAxisControlMouseDown(Me, e)
    End Sub

    Private Sub me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim tt As ToolTip = myAxis.Owner.toolTip
        ' 22 is the header height, so the tooltip shows the full caption only while the pointer is
        ' over a header too small for it. Everywhere else the tooltip is cleared.
        If e.Y < 22 AndAlso Not _captionFits Then
            If tt.GetToolTip(Me) <> _captionText Then _
                tt.SetToolTip(Me, _captionText)
        Else
            tt.SetToolTip(Me, Nothing)
        End If
        Owner.OnAxisControlMouseMove(Me, e)
    End Sub

    Private Sub me_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Owner.OnAxisControlMouseUp(Me, e)
    End Sub

    Private Sub tssData_BottomSliderGrabbed(ByVal sender As Object, ByVal e As System.EventArgs) Handles tssData.BottomSliderGrabbed
        _botGrabPos = tssData.BottomPosition
        Owner.OnBeginFilter(Nothing)
    End Sub

    Private Sub tssData_BottomSliderReleased(ByVal sender As Object, ByVal e As System.EventArgs) Handles tssData.BottomSliderReleased
        Dim pos As Double = tssData.BottomPosition
        Dim op As ParallelCoordinateControl.FilterOperation
        ' Positions are compared exactly. Grabbed at 0.2 and released at 0.5 gives DisjunctBottom,
        ' because raising the bottom narrows the kept range. Released at 0.1 gives ExtendsBottom,
        ' and an unmoved handle gives None.
        If pos = _botGrabPos Then
            op = ParallelCoordinateControl.FilterOperation.None
        ElseIf _botGrabPos < pos Then
            op = ParallelCoordinateControl.FilterOperation.DisjunctBottom
        Else
            op = ParallelCoordinateControl.FilterOperation.ExtendsBottom
        End If
        Owner.OnEndFilter(Axis, op)
    End Sub

    Private Sub tssData_TopSliderGrabbed(ByVal sender As Object, ByVal e As System.EventArgs) Handles tssData.TopSliderGrabbed
        _topGrabPos = tssData.TopPosition
        Owner.OnBeginFilter(Axis)
    End Sub

    ''' <summary>
    ''' A raised top value widens the kept range (ExtendsTop) and a lowered one narrows it
    ''' (DisjunctTop). An unmoved top handle still ends the filter, with None.
    ''' </summary>
    Private Sub tssData_TopSliderReleased(ByVal sender As Object, ByVal e As System.EventArgs) Handles tssData.TopSliderReleased
        Dim pos As Double = tssData.TopPosition
        Dim op As ParallelCoordinateControl.FilterOperation
        If pos = _topGrabPos Then
            op = ParallelCoordinateControl.FilterOperation.None
        ElseIf _topGrabPos < pos Then
            op = ParallelCoordinateControl.FilterOperation.ExtendsTop
        Else
            op = ParallelCoordinateControl.FilterOperation.DisjunctTop
        End If
        Owner.OnEndFilter(Axis, op)
    End Sub

    Private Sub tssData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseDown
        me_MouseDown(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Sub tssData_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseMove
        me_MouseMove(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Sub tssData_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseUp
        me_MouseUp(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Function TransformTSSMouseEvent(ByVal e As System.Windows.Forms.MouseEventArgs) As System.Windows.Forms.MouseEventArgs
        ' Adds the slider's offset so the owner's handlers always get points relative to this
        ' control, whichever child raised the event.
        Return New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, e.X + tssData.Left, e.Y + tssData.Top, e.Delta)
    End Function

    Private Sub myAxis_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myAxis.PropertyChanged

        ' Mono's CurrencyManager hands an item's change on to its bindings only while it edits the
        ' item, so the bindings of the changed property read it here (the caption, the slider's format).
        For Each bc As ControlBindingsCollection In {DataBindings, tssData.DataBindings}
            For Each b As Binding In bc
                If b.BindingMemberInfo.BindingField = e.PropertyName Then b.ReadValue()
            Next
        Next
        If e.PropertyName = "HeaderPushed" Then
            Invalidate(GetLabelRectangle())
        ElseIf e.PropertyName = "AllowSliding" Then

            ManageSliderButtons()

        End If
    End Sub

    Private Function GetLabelRectangle() As Rectangle
        Return New Rectangle(0, 0, 98, 22)
    End Function

    Private Sub ResetCaptionFitsValue()
        Dim reqSz As Size = TextRenderer.MeasureText(_captionText, CAP_STR_FONT)
        Dim aSz As Rectangle = GetLabelRectangle()
        ' Both dimensions must be strictly smaller than the header, so a caption measuring exactly
        ' 98 pixels wide counts as not fitting.
        _captionFits = reqSz.Width < aSz.Width AndAlso reqSz.Height < aSz.Height
    End Sub

    Public Sub New(ByVal ax As Axis)
        myAxis = ax
        InitializeComponent()
        ' The slider shares the owner's tooltip. The fit test runs here because the caption may be
        ' measured before any resize occurs.
        tssData.ToolTip = ax.Owner.toolTip
        ResetCaptionFitsValue()
    End Sub

End Class
