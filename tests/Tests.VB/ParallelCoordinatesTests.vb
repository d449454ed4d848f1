Imports System.Drawing
Imports System.Windows.Forms
Imports MultiObjectiveVisualization.ParallelCoordinates

''' <summary>
''' Each test hosts a ParallelCoordinateControl on a shown form and pumps messages with
''' Application.DoEvents before asserting, so layout and any handle-dependent work have run; every
''' test closes its form at the end.
''' </summary>
Public Class ParallelCoordinatesTests
    <Fact>
    Public Sub ControlShowsAxesAndLinesAndFilters()
        Using f As New Form With {.Size = New Size(800, 600)}
            Dim pcc As New ParallelCoordinateControl With {.Dock = DockStyle.Fill}
            For Each c As String In {"Cost", "Risk", "Weight"}
                ' Axes.Add returns the new axis, so its caption is set in the same statement; the
                ' check that index 1 is "Risk" relies on axes keeping the order they were added
                ' in.
                pcc.Axes.Add().Caption = c
            Next
            ' Four rows of three values, one per axis; of the Risk values 20, 10, 30 and 25, only
            ' the second row's 10 falls outside the 15 to 30 filter applied below.
            Dim data As Double()() = {New Double() {1, 20, 300}, New Double() {2, 10, 100},
                                      New Double() {3, 30, 200}, New Double() {4, 25, 150}}
            ' The vertices are filled between BeginLoadingData and EndLoadingData, and the Cost
            ' axis is then expected to span exactly 1 to 4, the smallest and largest loaded Cost
            ' values.
            pcc.BeginLoadingData()
            For Each row As Double() In data
                Dim l As Line = pcc.Lines.Add()
                For i As Integer = 0 To row.Length - 1 : l.Vertices(i) = row(i) : Next
            Next
            pcc.EndLoadingData()
            f.Controls.Add(pcc) : f.Show() : Application.DoEvents()
            Assert.Equal(3, pcc.Axes.Count)
            Assert.Equal("Risk", pcc.Axes(1).Caption)
            Assert.Equal(4, pcc.Lines.Count)
            Assert.Equal(30.0, pcc.Lines(2).Vertices(1))
            Assert.Equal(1.0, pcc.Axes(0).LowerBound) : Assert.Equal(4.0, pcc.Axes(0).UpperBound)
            ' Narrowing Risk to 15..30 keeps 20, 30 and 25, so three lines stay visible; 30 sits
            ' on the top bound and still counts as inside.
            pcc.Axes(1).SetBottomTop(15, 30)
            Assert.Equal(3, pcc.VisibleLines.Count)
            Assert.False(pcc.VisibleLines.Contains(pcc.Lines(1)))
            ' Widening the axes again must bring the hidden second line back, giving all four.
            pcc.MaximizeAxisRanges()
            Assert.Equal(4, pcc.VisibleLines.Count)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AutoScaledAxisOverNaNValuesOpens() ' a response group whose fitness is NaN for every solution
        Using f As New Form With {.Size = New Size(400, 300)}
            Dim pcc As New ParallelCoordinateControl With {.Dock = DockStyle.Fill}
            f.Controls.Add(pcc) : f.Show()
            ' The axis is added after the form is shown, and both lines hold NaN at its only
            ' vertex, so auto-scaling has no finite value to work from; the test asks only that
            ' the bounds come out in order.
            Dim ax As Axis = pcc.Axes.Add() : ax.AutoScale = True
            For i As Integer = 1 To 2 : pcc.Lines.Add().Vertices(0) = Double.NaN : Next
            Application.DoEvents()
            Assert.True(ax.LowerBound <= ax.UpperBound)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AxisKeepsCheckingTheOrderOfItsBoundsOnceShown()
        Using f As New Form With {.Size = New Size(400, 300)}
            Dim pcc As New ParallelCoordinateControl With {.Dock = DockStyle.Fill}
            f.Controls.Add(pcc) : f.Show()
            ' The new axis reads 0 to 1; 5 would put LowerBound above the upper value, and Top
            ' above it, so once shown each setter must throw ArgumentException and leave the
            ' values as they were.
            Dim ax As Axis = pcc.Axes.Add() : Application.DoEvents()
            Assert.Throws(Of ArgumentException)(Sub() ax.LowerBound = 5)
            Assert.Throws(Of ArgumentException)(Sub() ax.Top = 5)
            Assert.Equal(0.0, ax.LowerBound) : Assert.Equal(1.0, ax.Top)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UnmovedTopHandleLeavesLaterFiltersWorking()
        Using f As New Form With {.Size = New Size(800, 600)}
            Dim pcc As New ParallelCoordinateControl With {.Dock = DockStyle.Fill}
            ' Two axes and three lines; the second axis's values 20, 10 and 30 mean the 15..30
            ' filter later hides only the second line.
            For i As Integer = 1 To 2 : pcc.Axes.Add() : Next
            pcc.BeginLoadingData()
            For Each row As Double() In {New Double() {1, 20}, New Double() {2, 10}, New Double() {3, 30}}
                Dim l As Line = pcc.Lines.Add()
                For i As Integer = 0 To row.Length - 1 : l.Vertices(i) = row(i) : Next
            Next
            pcc.EndLoadingData()
            f.Controls.Add(pcc) : f.Show() : Application.DoEvents()
            Assert.Equal(3, pcc.VisibleLines.Count)
            ' A press on the first axis's top handle, released at once without a move.
            Dim tss As Common.CustomControls.TwoSidedSlider = Nothing
            ' Breadth-first walk of the control tree that stops at the first TwoSidedSlider; the
            ' loop ends only once a slider is found.
            Dim todo As New Queue(Of Control)({pcc})
            While tss Is Nothing
                For Each c As Control In todo.Dequeue().Controls
                    If TypeOf c Is Common.CustomControls.TwoSidedSlider Then tss = DirectCast(c, Common.CustomControls.TwoSidedSlider) Else todo.Enqueue(c)
                Next
            End While
            ' The press point is on the slider's stem, two pixels above the pixel of its top
            ' position, which HitTest must report as the Top part.
            Dim press As New MouseEventArgs(MouseButtons.Left, 1, tss.StemLocationX(), tss.PositionToPixel(tss.TopPosition) - 2, 0)
            Assert.Equal(Common.CustomControls.TwoSidedSlider.Parts.Top, tss.HitTest(press.X, press.Y).Part)
            ' The mouse handlers are not public, so they are called by reflection with the same
            ' arguments: a press and a release with no move between.
            For Each name As String In {"OnMouseDown", "OnMouseUp"}
                GetType(Common.CustomControls.TwoSidedSlider).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                    .Invoke(tss, {press})
            Next
            ' After that press and release, filtering the second axis must still work, hiding the
            ' line whose value is 10 and leaving two of three.
            pcc.Axes(1).SetBottomTop(15, 30)
            Assert.Equal(2, pcc.VisibleLines.Count)
            Assert.False(pcc.VisibleLines.Contains(pcc.Lines(1)))
            f.Close()
        End Using
    End Sub
End Class
