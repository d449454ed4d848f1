Imports Common.Curves
Imports Common.Undoing

Public Class CurvesTests
    <Fact>
    Public Sub CancelledCoefficientChangeLeavesNoUndoEntry()
        Dim bathtub As New BathtubCurve()
        AddHandler bathtub.ChangingC0, Sub(s, e) e.Cancel = True
        Dim pack As New UndoPack("C0")
        bathtub.C0(pack) = 5
        Assert.Empty(pack.Undoables)

        Dim line As New LinearCurve()
        AddHandler line.ChangingSlope, Sub(s, e) e.Cancel = True
        AddHandler line.ChangingLowerBound, Sub(s, e) e.Cancel = True
        line.Slope(pack) = 3
        line.LowerBound(pack) = -7
        Assert.Empty(pack.Undoables)
    End Sub
End Class
