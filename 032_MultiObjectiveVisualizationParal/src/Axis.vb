' Holds one axis of a parallel coordinate control. It keeps a full range (LowerBound to
' UpperBound) and a visible filter window inside it (Bottom to Top), plus display options and
' optional maps from values to label and popup text. Each property setter raises PropertyChanged,
' and the bound and window setters also call back into Owner so the control can react. The batch
' setters write the fields directly, push them to the axis's AxisControl when one exists, and then
' notify. When AutoScale is on, the line hooks keep the bounds fitted to every line's value at
' this axis's Index, caching the lines that hold the extremes.
Imports System.Drawing

Public Class Axis
    Inherits AxisLine
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _caption As String = String.Empty
    Private _name As String
    ''' <summary>
    ''' With the defaults, the range and the window both run from 0 to 1, so a new axis starts fully
    ''' open.
    ''' </summary>
    Private _upperBound As Double = 1D
    Private _lowerBound As Double
    Private _top As Double = 1D
    Private _bottom As Double
    ''' <summary>
    ''' A .NET custom format string; for example 2.5 renders as "2.50" and 1.23456 as "1.235".
    ''' </summary>
    Private _labelFmt As String = "0.00#"
    Private _decPrec As Integer = 3
    Private _rngHilightColor As Color = Color.LightYellow
    Private _showRngHilight As Boolean = True
    Private _showStem As Boolean = True
    Private _headerPushed As Boolean = False

    Private _dataMap As System.Collections.IDictionary = Nothing
    Private _popupMap As System.Collections.IDictionary = Nothing

    Private _allowSliding As Boolean = True
    Private _autoScale As Boolean = False

    Public Property Caption() As String
        Get
            Return _caption
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so changing between
            ' the two raises no event.
            If _caption <> value Then
                _caption = value
                RaisePropertyChanged("Caption")
            End If
        End Set
    End Property

    Public Property AllowSliding() As Boolean
        Get
            Return _allowSliding
        End Get
        Set(value As Boolean)
            ' Unlike the other setters, this one raises the event even when the value is
            ' unchanged.
            _allowSliding = value
            RaisePropertyChanged("AllowSliding")
        End Set
    End Property

    Public Property AutoScale() As Boolean
        Get
            Return _autoScale
        End Get
        Set(value As Boolean)
            If _autoScale <> value Then
                _autoScale = value
                RaisePropertyChanged("AutoScale")
                ' Turning the flag off also rescans, so the bounds and the window are refitted to
                ' the lines either way.
                ResetScale()
            End If
        End Set
    End Property

    Public Sub ResetScale()
        ' Refits the bounds to the current lines and opens the window to the whole range,
        ' discarding any filter.
        DiscoverLowerUpper()
    End Sub

    Public Property DataMap() As System.Collections.IDictionary
        Get
            Return _dataMap
        End Get
        Set(value As System.Collections.IDictionary)
            ' The compare is by reference, so assigning the same dictionary again does nothing,
            ' even if its contents were edited.
            If value IsNot _dataMap Then
                _dataMap = value
                RaisePropertyChanged("DataMap")
                Owner.OnDataMapChanged(Me)
            End If
        End Set
    End Property
    Public Property PopupMap() As System.Collections.IDictionary
        Get
            Return _popupMap
        End Get
        Set(value As System.Collections.IDictionary)
            If _popupMap IsNot value Then
                _popupMap = value
                RaisePropertyChanged("PopupMap")
            End If
        End Set
    End Property
    Public Property RangeHilightColor() As Color
        Get
            Return _rngHilightColor
        End Get
        Set(value As Color)
            If _rngHilightColor <> value Then
                _rngHilightColor = value
                RaisePropertyChanged("RangeHilightColor")
            End If
        End Set
    End Property
    Public Property ShowRangeHilight() As Boolean
        Get
            Return _showRngHilight
        End Get
        Set(value As Boolean)
            If _showRngHilight <> value Then
                _showRngHilight = value
                RaisePropertyChanged("ShowRangeHilight")
            End If
        End Set
    End Property
    Public Property ShowStem() As Boolean
        Get
            Return _showStem
        End Get
        Set(value As Boolean)
            If _showStem <> value Then
                _showStem = value
                RaisePropertyChanged("ShowStem")
            End If
        End Set
    End Property
    Public Property HeaderPushed() As Boolean
        Get
            Return _headerPushed
        End Get
        Set(value As Boolean)
            If _headerPushed <> value Then
                _headerPushed = value
                RaisePropertyChanged("HeaderPushed")
            End If
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            If _name <> value Then
                _name = value
                RaisePropertyChanged("Name")
            End If
        End Set
    End Property
    Public Property UpperBound() As Double
        Get
            Return _upperBound
        End Get
        Set(value As Double)
            ' When checks are on, this checks only against the lower bound. Owner is notified on
            ' every assignment, even an unchanged one.
            If _checking AndAlso value < _lowerBound Then
                Throw New ArgumentException("The upper bound must be greater than or equal to the lower bound for a parallel coordinate control axis.")
            End If
            _upperBound = value
            RaisePropertyChanged("UpperBound")
            Owner.OnMaxChanged(Me)
        End Set
    End Property
    Public Property LowerBound() As Double
        Get
            Return _lowerBound
        End Get
        Set(value As Double)
            If _checking AndAlso value > _upperBound Then
                Throw New ArgumentException("The lower bound must be less than or equal to the upper bound for a parallel coordinate control axis.")
            End If
            _lowerBound = value
            RaisePropertyChanged("LowerBound")
            Owner.OnMinChanged(Me)
        End Set
    End Property
    Public Property Top() As Double
        Get
            Return _top
        End Get
        Set(value As Double)
            ' Assigning the current value returns early, so no filter callback fires.
            If value <> _top Then
                If _checking AndAlso value > _upperBound Then
                    Throw New ArgumentException("The top value must be less than or equal to the upper bound value for a parallel coordinate control axis.")
                End If
                If _checking AndAlso value < _bottom Then
                    Throw New ArgumentException("The top value must be greater than or equal to the bottom value for a parallel coordinate control axis.")
                End If
                Dim oldTop As Double = _top
                _top = value
                RaisePropertyChanged("Top")
                ' For example, moving Top from 5 to 7 gives TopRaised and 7 to 5 gives TopLowered;
                ' an equal value never reaches here.
                Dim filterMode As ParallelCoordinateControl.FilterOperation = If(oldTop < _top, ParallelCoordinateControl.FilterOperation.TopRaised, ParallelCoordinateControl.FilterOperation.TopLowered)
                Owner.OnTopChanged(Me, filterMode)
            End If
        End Set
    End Property
    Public Property Bottom() As Double
        Get
            Return _bottom
        End Get
        Set(value As Double)
            If value <> _bottom Then
                If _checking AndAlso value < _lowerBound Then
                    Throw New ArgumentException("The bottom value must be greater than or equal to the lower bound value for a parallel coordinate control axis.")
                End If
                If _checking AndAlso value > _top Then
                    Throw New ArgumentException("The bottom value must be less than or equal to the top value for a parallel coordinate control axis.")
                End If
                Dim oldBottom As Double = _bottom
                _bottom = value
                RaisePropertyChanged("Bottom")
                ' The direction is passed so the owner knows whether the window widened or
                ' narrowed at the bottom end.
                Dim filterMode As ParallelCoordinateControl.FilterOperation = If(oldBottom < _bottom, ParallelCoordinateControl.FilterOperation.BottomRaised, ParallelCoordinateControl.FilterOperation.BottomLowered)
                Owner.OnBottomChanged(Me, filterMode)
            End If
        End Set
    End Property
    Public ReadOnly Property IsMaximized() As Boolean
        Get
            ' This uses exact Double equality, so a window only a rounding error away from the
            ' bounds does not count as maximized.
            Return _bottom = _lowerBound AndAlso _top = _upperBound
        End Get
    End Property
    Public ReadOnly Property FullRange() As Double
        Get
            Return _upperBound - _lowerBound
        End Get
    End Property
    Public ReadOnly Property VisibleRange() As Double
        Get
            Return _top - _bottom
        End Get
    End Property
    Public Overloads Function IsInVisibleRange(ByVal value As Double) As Boolean
        Return value >= _bottom AndAlso value <= _top
    End Function
    ''' <summary>
    ''' Reads the line's vertex at this axis's Index; both ends are inclusive.
    ''' </summary>
    Public Overloads Function IsInVisibleRange(ByVal l As Line) As Boolean
        Return IsInVisibleRange(l.Vertices(Index))
    End Function
    Public Overloads Function IsInFullRange(ByVal value As Double) As Boolean
        Return value >= _lowerBound AndAlso value <= _upperBound
    End Function
    Public Overloads Function IsInFullRange(ByVal l As Line) As Boolean
        Return IsInFullRange(l.Vertices(Index))
    End Function
    Public Property NumberFormat() As String
        Get
            Return _labelFmt
        End Get
        Set(value As String)
            If _labelFmt <> value Then
                _labelFmt = value
                RaisePropertyChanged("NumberFormat")
            End If
        End Set
    End Property
    Public Property DecimalPrecision() As Integer
        Get
            Return _decPrec
        End Get
        Set(value As Integer)
            If _decPrec <> value Then
                _decPrec = value
                RaisePropertyChanged("DecimalPrecision")
            End If
        End Set
    End Property
    ''' <summary>
    ''' These ordering checks run even while checks are suspended. The fields are written directly,
    ''' so the per-property Owner callbacks are skipped in favour of the combined ones below.
    ''' </summary>
    Public Sub SetLowerUpperBottomTop(ByVal lower As Double, ByVal upper As Double, ByVal bot As Double, ByVal top As Double)
        If lower > upper Then
            Throw New ArgumentException("The lower bound must be less than or equal to the upper bound for a parallel coordinate control axis.")
        End If
        If bot > top Then
            Throw New ArgumentException("The bottom value must be less than or equal to the top value for a parallel coordinate control axis.")
        End If
        _upperBound = upper
        _lowerBound = lower
        _bottom = bot
        _top = top
        Dim c As AxisControl = Owner.Control(Me)
        If c IsNot Nothing Then
            c.tssData.SetMinMax(lower, upper)
            ' SetBottomTop raises the Bottom and Top events and calls OnBottomTopChanged itself,
            ' so with a control present these happen again below.
            SetBottomTop(bot, top)
        End If
        RaisePropertyChanged("LowerBound")
        RaisePropertyChanged("UpperBound")
        RaisePropertyChanged("Bottom")
        RaisePropertyChanged("Top")
        Owner.OnMinMaxChanged(Me, ParallelCoordinateControl.FilterOperation.Unspecified)
        Owner.OnBottomTopChanged(Me)
    End Sub
    Public Sub SetLowerUpper(ByVal lower As Double, ByVal upper As Double)
        If lower > upper Then
            Throw New ArgumentException("The lower bound must be less than or equal to the upper bound for a parallel coordinate control axis.")
        End If
        _upperBound = upper
        _lowerBound = lower
        RaisePropertyChanged("LowerBound")
        RaisePropertyChanged("UpperBound")
        Dim c As AxisControl = Owner.Control(Me)
        If c IsNot Nothing Then
            c.tssData.SetMinMax(lower, upper)
            ' The window is read back from tssData after its min and max change, so Bottom and Top
            ' take whatever positions the control ends with. With no control, the window fields
            ' keep their old values.
            SetBottomTop(c.tssData.BottomPosition, c.tssData.TopPosition)
        End If
        Owner.OnMinMaxChanged(Me, ParallelCoordinateControl.FilterOperation.Unspecified)
    End Sub
    Public Sub SetBottomTop(ByVal bot As Double, ByVal top As Double)
        If bot > top Then
            Throw New ArgumentException("The bottom value must be less than or equal to the top value for a parallel coordinate control axis.")
        End If
        _bottom = bot
        _top = top
        Dim c As AxisControl = Owner.Control(Me)
        If c IsNot Nothing Then
            c.tssData.SetBottomTop(bot, top)
        End If
        ' Here the owner is notified before the property events are raised, the reverse of the
        ' single-property setters.
        Owner.OnBottomTopChanged(Me)
        RaisePropertyChanged("Bottom")
        RaisePropertyChanged("Top")
    End Sub

    ''' <summary>
    ''' As the default property, axis(3.0) returns the label for 3.0. Keys must be boxed Doubles: an
    ''' Integer key 3 does not match 3.0. A mapped Double uses NumberFormat, a mapped Nothing gives
    ''' an empty string, and any other object uses its own ToString.
    ''' </summary>
    Public ReadOnly Default Property DataText(ByVal forVal As Double) As String
        Get
            If _dataMap IsNot Nothing AndAlso _dataMap.Contains(forVal) Then
                Dim so As Object = _dataMap.Item(forVal)
                If so Is Nothing Then
                    Return String.Empty
                End If
                If TypeOf (so) Is Double Then
                    Return CDbl(so).ToString(_labelFmt)
                End If
                Return so.ToString()
            Else
                Return forVal.ToString(_labelFmt)
            End If
        End Get
    End Property
    Public ReadOnly Property PopupText(ByVal forVal As Double) As String
        Get
            If _popupMap IsNot Nothing AndAlso _popupMap.Contains(forVal) Then
                Dim so As Object = _popupMap.Item(forVal)
                If so Is Nothing Then Return String.Empty
                ' Unlike DataText, Doubles here use the default ToString and ignore NumberFormat.
                If TypeOf (so) Is Double Then Return CDbl(so).ToString()
                Return so.ToString
            Else
                Return forVal.ToString()
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Lets lists and combo boxes show the axis by its caption.
        Return Caption
    End Function

    ''' <summary>
    ''' Governs only the four bound and window property setters. Turning it off lets a caller pass
    ''' through states that break the ordering, such as moving 0..1 to 5..6 by setting LowerBound to
    ''' 5 before UpperBound.
    ''' </summary>
    Private _checking As Boolean = True
    Friend Sub SuspendChecks()
        _checking = False
    End Sub
    Friend Sub ResumeChecks()
        _checking = True
    End Sub

    ''' <summary>
    ''' These cache the lines holding the highest and lowest value at this axis's Index, so one
    ''' added line can be checked without rescanning all lines.
    ''' </summary>
    Private _topLine As Line = Nothing
    Private _botLine As Line = Nothing

    Friend Sub OnLineAdded(ByVal l As Line)
        If Not _autoScale Then : Return : End If
        ' With no cached extremes, a full scan sets both caches and the bounds.
        If _topLine Is Nothing OrElse _botLine Is Nothing Then
            DiscoverLowerUpper()
            Return
        End If
        ' Compares against the cached lines' current values, not against UpperBound and
        ' LowerBound.
        Dim currTop As Double = _topLine.Vertices(Index)
        Dim currBot As Double = _botLine.Vertices(Index)
        Dim newTop As Double = System.Math.Max(currTop, l.Vertices(Index))
        Dim newBot As Double = System.Math.Min(currBot, l.Vertices(Index))
        If newTop > currTop Then _topLine = l
        If newBot < currBot Then _botLine = l
        If newTop > currTop OrElse newBot < currBot Then
            ' For example, with cached extremes 2 and 8, adding a line at 10 makes it _topLine and
            ' calls SetLowerUpper(2, 10).
            SetLowerUpper(Math.Min(currBot, newBot), Math.Max(currTop, newTop))
        End If
    End Sub
    Friend Sub OnLineRemoved(ByVal l As Line)
        If Not _autoScale Then Return
        ' A full rescan happens only when the removed value exactly equals a bound; otherwise the
        ' bounds stay as they are.
        If l.Vertices(Index) = UpperBound OrElse l.Vertices(Index) = LowerBound Then
            DiscoverLowerUpper()
        End If
    End Sub
    Friend Sub OnVertexChanged(ByVal l As Line)
        If Not _autoScale Then Return
        ' A new value above the bound becomes the bound through the property, which raises the
        ' event and notifies Owner.
        If l.Vertices(Index) > UpperBound Then
            _topLine = l
            UpperBound = l.Vertices(Index)
        ElseIf _topLine Is Nothing OrElse _topLine Is l Then
            DiscoverLowerUpper()
            Return
        End If
        If l.Vertices(Index) < LowerBound Then
            _botLine = l
            LowerBound = l.Vertices(Index)
        ElseIf _botLine Is Nothing OrElse _botLine Is l Then
            DiscoverLowerUpper()
        End If
    End Sub
    Friend Sub DiscoverLowerUpper()
        Dim hi As Double = Double.MinValue
        Dim lo As Double = Double.MaxValue
        ' The comparisons are strict, so when several lines tie, the first one found becomes the
        ' cached extreme.
        For Each l As Line In Owner.Lines
            Dim val As Double = l.Vertices(Me.Index)
            If val > hi Then
                hi = val
                _topLine = l
            End If
            If val < lo Then
                lo = val
                _botLine = l
            End If
        Next
        ' With no lines, or only NaN values (which no comparison passes), the loop leaves lo =
        ' Double.MaxValue and hi = Double.MinValue, which would fail the lower <= upper check. The
        ' default 0 to 1 range is used instead.
        If lo > hi Then : lo = 0 : hi = 1 : End If
        ' Bottom and Top are set equal to the new bounds, so any filter window on this axis is
        ' cleared.
        SetLowerUpperBottomTop(lo, hi, lo, hi)
    End Sub

    Protected Sub RaisePropertyChanged(ByVal propName As String)
        ' Protected so subclasses can raise the event for their own properties.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
    End Sub

    Friend Sub New(ByVal pcc As ParallelCoordinateControl, ByVal index As Integer)
        MyBase.New(pcc, index)
        ' Replaces the field's True default with the owner's ShowStems setting.
        _showStem = Owner.ShowStems
    End Sub
End Class
