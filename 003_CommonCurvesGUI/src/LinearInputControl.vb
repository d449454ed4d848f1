' Edits a linear curve through several linked groups of text boxes: the slope and point boxes that
' are bound to the curve, an intercept box, a first-point panel, and a second-point panel that is
' kept on the line. Edits reach the curve in two ways: through the bindings' parse handlers, or
' through handlers that set slope and point directly. The curve's change events then call
' ReloadMinorPanels to refresh the other panels. The _reloadMinor flag holds back those refreshes
' while several curve properties are set in a row, so the panels are rebuilt once from the
' finished state. Pick buttons put the chooser in choose mode and attach a PointChosen handler
' that removes itself after use.
Imports Common.Util
Imports Common.GUI.Util.UtilFuncs
Imports Common.Events
Imports Common.Logging.GUI

'''<summary>Used to edit (and display) a LinearCurve.</summary>
Public Class LinearInputControl : Inherits CurveInputControl
    Public Shared ReadOnly CURVE_TYPE As Type = GetType(LinearCurve)

#Region "GUI and Designer"
#Region "Dependencies"
    ''' <summary>
    ''' Shared by all instances for format errors caught by the X parse handler and the point
    ''' Validating handlers. It shows as an OK dialog titled "Invalid Input", and each use checks
    ''' WillShow first.
    ''' </summary>
    Protected Shared ReadOnly MMInputCheckFailed As LogMessageManager = New LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, _
        "Invalid Input")

#End Region
#Region "Fields"
#Region "Primitive State"
    ''' <summary>
    ''' When False, ReloadMinorPanels returns at once. Each slope or point assignment raises a
    ''' changed event that would refresh the panels from an in-between state. So handlers that set
    ''' several properties clear this flag, set it back afterwards and refresh once.
    ''' </summary>
    Private _reloadMinor As Boolean = True
#End Region
#End Region
#Region "Methods"
    ''' <summary>
    ''' Runs after the base load, so the bindings made in the designer already exist. Each text box
    ''' below must already have a Text binding, because the handlers are attached to that binding.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Pointing the binding source at this curve makes the designer's bindings show and write
        ' this curve's properties.
        LinearCurveBindingSource.DataSource = myLinearCurve

        epGeneral.SetIconAlignment(txtSlope, ErrorIconAlignment.MiddleRight)
        epGeneral.SetIconAlignment(txtIntercept, ErrorIconAlignment.MiddleRight)
        UpdateAllErrorIndicators()

        ReloadMinorPanels()

        ' Each parse handler swaps unparseable text for the curve's current value before the
        ' binding writes it back. X also gets a Format handler so it is shown through the
        ' chooser's formatter, while Y uses the default conversion.
        With txtSlope.DataBindings("Text") : AddHandler .Parse, AddressOf slopeBinding_Parse : End With
        With txtSlopeOfPointSlope.DataBindings("Text") : AddHandler .Parse, AddressOf slopeBinding_Parse : End With
        With txtX.DataBindings("Text") : AddHandler .Parse, AddressOf ptXBinding_Parse : AddHandler .Format, AddressOf ptXBinding_Format : End With
        With txtY.DataBindings("Text") : AddHandler .Parse, AddressOf ptYBinding_Parse : End With
    End Sub

    ''' <summary>
    ''' Rewrites the intercept, first-point and second-point boxes from the curve. Negative infinity
    ''' marks "no ptX given", so that value itself cannot be passed in. The second point is what
    ''' GetPointFor reads from txtX2/txtY2, projected onto the current line. After a slope change,
    ''' the old second point therefore moves to the closest point on the new line.
    ''' </summary>
    Protected Sub ReloadMinorPanels(Optional ptX As Double = Double.NegativeInfinity) 'Does not affect gbPoint.
        If Not _reloadMinor Then Return

        If Double.IsNegativeInfinity(ptX) Then ptX = myLinearCurve.PointX

        txtIntercept.Text = FormatY(myLinearCurve.Intercept)

        txtX1.Text = myChooser.FormatX(ptX)
        txtY1.Text = myLinearCurve.PointY.ToString()

        Dim nearest = NearestPointOnLine(GetPointFor(txtX2, txtY2))
        txtX2.Text = myChooser.FormatX(nearest.First)
        txtY2.Text = nearest.Second.ToString()
    End Sub
    ''' <summary>
    ''' Setting the WithEvents field to Nothing also unhooks every Handles myLinearCurve handler in
    ''' this class before the base detaches.
    ''' </summary>
    Friend Overrides Sub Detach()
        myLinearCurve = Nothing
        MyBase.Detach()
    End Sub
#Region "Helpers"
    ''' <summary>
    ''' Used only for the intercept box, so infinite intercepts show as words rather than the
    ''' default string.
    ''' </summary>
    Private Function FormatY(yVal As Double) As String
        If Double.IsPositiveInfinity(yVal) Then Return "+infinity"
        If Double.IsNegativeInfinity(yVal) Then Return "-infinity"
        Return yVal.ToString()
    End Function
#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' Passes the box that lost focus to RevertBoundTextField with its Text property. Pressing
    ''' Escape in the slope box makes the same call.
    ''' </summary>
    Private Sub txt_Validated(sender As Object, e As EventArgs) Handles txtSlope.Validated, txtIntercept.Validated, _
            txtSlopeOfPointSlope.Validated
        RevertBoundTextField(DirectCast(sender, TextBox), "Text")
    End Sub

    ''' <summary>
    ''' Shows the curve's own cancel log for rejected slope and point changes, but only when the
    ''' message manager is set to show.
    ''' </summary>
    Private Sub myLinearCurve_ChangePropCanceled(who As LinearCurve, args As ModifyValueCanceledEventArgs(Of Double)) _
            Handles myLinearCurve.ChangeSlopeCanceled, myLinearCurve.ChangePointXCanceled, _
            myLinearCurve.ChangePointYCanceled
        If Not MMPropChangeCanceled.WillShow Then Return
        MMPropChangeCanceled.Log = args.Log
        MMPropChangeCanceled.Show()
    End Sub
    Private Sub myLinearCurve_ChangedProp_ForErrors(who As LinearCurve, args As ModifiedValueWithUndoEventArgs(Of Double)) _
            Handles myLinearCurve.ChangedSlope, myLinearCurve.ChangedPointX, myLinearCurve.ChangedPointY
        UpdateAllErrorIndicators()
    End Sub
    ''' <summary>
    ''' Each time the chooser rebuilds its chart, this adds a series drawn as inverted triangles
    ''' with no connecting line. Index 0 is the curve's stored point. Index 1 is the point
    ''' GetPointFor reads from the second-point boxes as they stand.
    ''' </summary>
    Private Sub myChooser_RebuiltChart(sender As CurveChooserControl, args As SingleValueEventArgs(Of C1.Win.C1Chart.C1Chart)) _
            Handles myChooser.RebuiltChart
        Dim chtMain As C1.Win.C1Chart.C1Chart = args.Value
        Dim nearest = GetPointFor(txtX2, txtY2)
        Dim pts = chtMain.ChartGroups.Group0.ChartData.SeriesList

        Dim newSeries = pts.AddNewSeries()
        newSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
        newSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
        Dim xPts As C1.Win.C1Chart.ChartDataArray = newSeries.X
        Dim yPts As C1.Win.C1Chart.ChartDataArray = newSeries.Y

        xPts(0) = myLinearCurve.PointX
        yPts(0) = myLinearCurve.PointY
        xPts(1) = nearest.First
        yPts(1) = nearest.Second
    End Sub
    ''' <summary>
    ''' Keeps the panels in step with each slope or point change, subject to _reloadMinor.
    ''' </summary>
    Private Sub myLinearCurve_ChangedProperty(who As LinearCurve, args As ModifiedValueWithUndoEventArgs(Of Double)) _
            Handles myLinearCurve.ChangedSlope, myLinearCurve.ChangedPointX, myLinearCurve.ChangedPointY
        ReloadMinorPanels()
    End Sub

    ''' <summary>
    ''' Shared by both slope boxes. Bad text is replaced by the current slope only when
    ''' MMPropChangeCanceled.WillShow is True. Otherwise the text is left to the binding's own
    ''' conversion.
    ''' </summary>
    Private Sub slopeBinding_Parse(sender As Object, e As ConvertEventArgs)
        Dim txt As String = e.Value.ToString()
        Dim dTmp As Double = 0
        If MMPropChangeCanceled.WillShow AndAlso Not Double.TryParse(txt, dTmp) Then
            MMPropChangeCanceled.Show( _
            New Common.Logging.Log(Common.Logging.LogCategories.Error, "The supplied input is not in the correct format."))
            e.Value = myLinearCurve.Slope.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the slope parser, falling back to the curve's PointY.
    ''' </summary>
    Private Sub ptYBinding_Parse(sender As Object, e As ConvertEventArgs)
        Dim txt As String = e.Value.ToString()
        Dim dTmp As Double = 0
        If MMPropChangeCanceled.WillShow AndAlso Not Double.TryParse(txt, dTmp) Then
            MMPropChangeCanceled.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, "The supplied input is not in the correct format."))
            e.Value = myLinearCurve.PointY.ToString()
        End If
    End Sub
    ''' <summary>
    ''' Converts through the chooser's ParseX, so X may be typed in whatever form the chooser uses.
    ''' Unlike the slope and Y parsers, the PointX fallback happens on any exception, whether or not
    ''' the message is shown.
    ''' </summary>
    Private Sub ptXBinding_Parse(sender As Object, e As ConvertEventArgs)
        Dim txt As String = e.Value.ToString()
        Try
            e.Value = myChooser.ParseX(txt)
        Catch ex As Exception
            If MMInputCheckFailed.WillShow Then
                MMInputCheckFailed.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, "The supplied input is not in the correct format."))
            End If
            e.Value = myLinearCurve.PointX.ToString()
        End Try
    End Sub
    ''' <summary>
    ''' CDbl expects the bound value to be numeric; it is then shown through the chooser's X
    ''' formatter.
    ''' </summary>
    Private Sub ptXBinding_Format(sender As Object, e As ConvertEventArgs)
        e.Value = myChooser.FormatX(CDbl(e.Value))
    End Sub

    ''' <summary>
    ''' Finds the foot of the perpendicular from the point to the curve's line. Slope 2 and
    ''' intercept 1 with from (3,2) give m1 -0.5, b1 3.5 and x (3.5-1)/(2+0.5) = 1, so the result is
    ''' (1,3). A zero slope would make m1 infinite; the perpendicular is then vertical, so the
    ''' result is the point's X at the intercept.
    ''' </summary>
    Private Function NearestPointOnLine(from As Pair(Of Double, Double)) As Pair(Of Double, Double)
        Dim m0 As Double = myLinearCurve.Slope
        Dim b0 As Double = myLinearCurve.Intercept
        If m0 = 0 Then Return Common.Util.UtilFuncs.MakePair(from.First, b0)
        Dim m1 As Double = (-1) / m0
        ' b1 makes the perpendicular pass through from: y = m1 x + b1, where b1 = from.Y - m1 *
        ' from.X.
        Dim b1 As Double = m1 * (-from.First) + from.Second
        'm0 x + b0 = m1 x + b1 =>
        'm0 x - m1 x = b1 - b0 =>
        'x = (b1 - b0) / (m0 - m1)
        Dim x As Double = (b1 - b0) / (m0 - m1)
        Return Common.Util.UtilFuncs.MakePair(x, m1 * x + b1)
    End Function

    ''' <summary>
    ''' A parsed X wins, and Y comes from the curve when it is missing. If only Y parses, X is found
    ''' by inverting the line, unless the line is flat. Otherwise X is defX or half the span of the
    ''' curve's bounds (bounds 2 to 10 give 4).
    ''' </summary>
    Private Function GetPointFor(txtX As TextBox, txtY As TextBox,
                                 Optional defX As Double = Double.NegativeInfinity) As Pair(Of Double, Double)
        Dim ret As Pair(Of Double, Double) = Nothing
        ' ret.First and ret.Second are the ByRef parse targets, so a successful parse fills the
        ' pair directly. Double.TryParse writes 0 on failure, and the later branches overwrite
        ' that.
        Dim success As Boolean = myChooser.TryParseX(txtX.Text, ret.First)
        Dim success2 As Boolean = Double.TryParse(txtY.Text, ret.Second)

        If success Then
            If Not success2 Then ret.Second = myLinearCurve.Sample(ret.First)
        Else
            ' The flat-line check avoids dividing by zero, since a flat line has no single X for a
            ' given Y. Example: slope 2, intercept 1 and Y "7" give X = (7-1)/2 = 3.
            If success2 AndAlso myLinearCurve.Slope <> 0 Then
                ret.First = (ret.Second - myLinearCurve.Intercept) / myLinearCurve.Slope
            Else
                If Not Double.IsNegativeInfinity(defX) Then ret.First = defX Else _
                    ret.First = (myCurve.UpperBound - myCurve.LowerBound) / 2
                ret.Second = myLinearCurve.Sample(ret.First)
            End If
        End If
        Return ret
    End Function

    Private Sub boundTxt_KeyPress(sender As Object, e As KeyPressEventArgs) _
            Handles txtSlope.KeyPress, txtX.KeyPress, txtY.KeyPress, txtX1.KeyPress, txtY1.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then RevertBoundTextField(DirectCast(sender, TextBox), "Text")
    End Sub

    ''' <summary>
    ''' Both statements after Then belong to the single-line If. Clearing txtX2 makes GetPointFor
    ''' derive X from txtY2, and clearing txtY2 samples Y at txtX2's X. A cleared intercept is
    ''' simply rewritten from the curve.
    ''' </summary>
    Private Sub unboundTxt_KeyPress(sender As Object, e As KeyPressEventArgs) _
            Handles txtIntercept.KeyPress, txtX2.KeyPress, txtY2.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then DirectCast(sender, TextBox).Text = String.Empty : ReloadMinorPanels()
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until its text parses as an X. The parsed value is thrown
    ''' away because the Validated handler parses again.
    ''' </summary>
    Private Sub txtPtX1X2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtX1.Validating, txtX2.Validating
        Dim txt As TextBox = DirectCast(sender, TextBox)
        Try
            myChooser.ParseX(txt.Text)
        Catch ex As Exception
            e.Cancel = True
            If MMInputCheckFailed.WillShow Then _
                MMInputCheckFailed.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, _
                                            "The supplied input is not in the correct format."))
        End Try
    End Sub
    ''' <summary>
    ''' Same check for the Y boxes, using Double.TryParse.
    ''' </summary>
    Private Sub txtPtY1Y2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtY1.Validating, txtY2.Validating
        Dim txt As TextBox = DirectCast(sender, TextBox)
        Dim dTmp As Double = 0
        If Not Double.TryParse(txt.Text, dTmp) Then
            e.Cancel = True
            If MMInputCheckFailed.WillShow Then _
                MMInputCheckFailed.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, _
                                            "The supplied input is not in the correct format."))
        End If
    End Sub

    ''' <summary>
    ''' After any of the four point boxes validates, the curve becomes the line through (x1,y1) and
    ''' (x2,y2), with its stored point set to the first point. Example: (1,3) and (3,7) give slope
    ''' (7-3)/(3-1) = 2 and point (1,3). With equal X values, Double division gives infinity or NaN
    ''' rather than an exception.
    ''' </summary>
    Private Sub txtX1Y1X2Y2_Validated(sender As Object, e As EventArgs) Handles txtX1.Validated, txtY1.Validated, _
            txtX2.Validated, txtY2.Validated
        Dim x1 As Double = myChooser.ParseX(txtX1.Text)
        Dim x2 As Double = myChooser.ParseX(txtX2.Text)
        Dim y1 As Double = Double.Parse(txtY1.Text)
        Dim y2 As Double = Double.Parse(txtY2.Text)
        Dim slope As Double = (y2 - y1) / (x2 - x1)

        ' Refreshes are held off across the three assignments and done once afterwards. The chart
        ' is then rebuilt to show the new line.
        _reloadMinor = False
        myLinearCurve.Slope = slope
        myLinearCurve.PointX = x1
        myLinearCurve.PointY = y1
        _reloadMinor = True
        ReloadMinorPanels()
        myChooser.RebuildChart()
    End Sub
#Region "Choose Mode"
    ''' <summary>
    ''' Attached by btnPickXY_Click. It moves the curve's stored point to the clicked location and
    ''' keeps the slope. The bound X/Y boxes are written before the curve is changed.
    ''' </summary>
    Private Sub myChooser_PointChosen_ForXY(sender As CurveChooserControl, args As ChosenPointEventArgs)
        Dim slope As Double = myLinearCurve.Slope
        txtX.Text = myChooser.FormatX(args.X)
        txtY.Text = args.Y.ToString()

        _reloadMinor = False
        myLinearCurve.PointX = args.X
        myLinearCurve.PointY = args.Y
        _reloadMinor = True
        ReloadMinorPanels()

        myChooser.RebuildChart()
        myChooser.ExitChooseMode()
        ' Because the handler removes itself, later clicks on the chart are not routed here unless
        ' the button is pressed again.
        RemoveHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY
    End Sub
    ''' <summary>
    ''' Uses the clicked point as the first point and keeps the second point from txtX2/txtY2, which
    ''' must parse or Parse throws. Slope and stored point are then set as in the Validated handler.
    ''' </summary>
    Private Sub myChooser_PointChosen_ForXY1(sender As CurveChooserControl, args As ChosenPointEventArgs)
        Dim x1 As Double = args.X
        Dim x2 As Double = myChooser.ParseX(txtX2.Text)
        Dim y1 As Double = args.Y
        Dim y2 As Double = Double.Parse(txtY2.Text)
        Dim slope As Double = (y2 - y1) / (x2 - x1)
        Dim yInt As Double = slope * (-x1) + y1

        _reloadMinor = False
        myLinearCurve.Slope = slope
        myLinearCurve.PointX = x1
        myLinearCurve.PointY = y1
        _reloadMinor = True
        ReloadMinorPanels()

        myChooser.RebuildChart()
        myChooser.ExitChooseMode()
        RemoveHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY1
    End Sub
    ''' <summary>
    ''' Keeps the stored point and only turns the line toward the clicked point. _reloadMinor stays
    ''' True, so the slope change refreshes the panels at once. The second point just written lies
    ''' on the new line, so projecting it changes it little if at all.
    ''' </summary>
    Private Sub myChooser_PointChosen_ForXY2(sender As CurveChooserControl, args As ChosenPointEventArgs)
        Dim x1 As Double = myLinearCurve.PointX
        Dim x2 As Double = args.X
        Dim y1 As Double = myLinearCurve.PointY
        Dim y2 As Double = args.Y
        txtX2.Text = myChooser.FormatX(x2)
        txtY2.Text = y2.ToString()

        'Slope = the only change.
        Dim slope As Double = (y2 - y1) / (x2 - x1)
        myLinearCurve.Slope = slope

        myChooser.ExitChooseMode()
        RemoveHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY2
    End Sub
#End Region
    ''' <summary>
    ''' Each pick button enters choose mode and subscribes its own handler, which detaches itself
    ''' after the first point is chosen.
    ''' </summary>
    Private Sub btnPickXY_Click(sender As Object, e As EventArgs) Handles btnPickXY.Click
        myChooser.EnterChooseMode()
        AddHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY
    End Sub
    Private Sub btnPickXY1_Click(sender As Object, e As EventArgs) Handles btnPickXY1.Click
        myChooser.EnterChooseMode()
        AddHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY1
    End Sub
    Private Sub btnPickXY2_Click(sender As Object, e As EventArgs) Handles btnPickXY2.Click
        myChooser.EnterChooseMode()
        AddHandler myChooser.PointChosen, AddressOf myChooser_PointChosen_ForXY2
    End Sub
#End Region
#End Region
#End Region

    ''' <summary>
    ''' A new LinearCurve is made when none is passed in.
    ''' </summary>
    Public Sub New(chooser As CurveChooserControl, Optional initDist As LinearCurve = Nothing)
        MyBase.New(chooser, If(initDist, New LinearCurve()))
        InitializeComponent()
        ' Assigning the WithEvents field hooks up all the Handles myLinearCurve handlers, so they
        ' are live only from this line on.
        myLinearCurve = DirectCast(myCurve, LinearCurve)
    End Sub

#Region "Basic Input Control"
    ''' <summary>
    ''' Shadows the base Curve property to return the typed instance.
    ''' </summary>
    Public Shadows ReadOnly Property Curve As LinearCurve
        Get
            Return myLinearCurve
        End Get
    End Property
    Public Overrides Function CheckAllInput() As Logging.Log
        ' Validation is handed to the curve's own check, with Nothing as its argument.
        Return myLinearCurve.CheckCurve(Nothing)
    End Function
    ''' <summary>No need.</summary>
    Public Overrides Sub UpdateAllErrorIndicators()
    End Sub
#End Region

    ''' <summary>
    ''' Holds the same object as the base's curve, typed as LinearCurve. Detach clears it.
    ''' </summary>
    Protected WithEvents myLinearCurve As LinearCurve
End Class
