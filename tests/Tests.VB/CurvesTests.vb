Imports System.Windows.Forms
Imports Common.Curves
Imports Common.Curves.GUI
Imports Common.Undoing

''' <summary>
''' Checks that a cancelled coefficient change records nothing for undo, and that the curve chooser
''' keeps a line's second point after Escape.
''' </summary>
Public Class CurvesTests
    <Fact>
    Public Sub CancelledCoefficientChangeLeavesNoUndoEntry()
        Dim bathtub As New BathtubCurve()
        ' The handler cancels every C0 change, so the assignment below must leave the pack as it
        ' found it.
        AddHandler bathtub.ChangingC0, Sub(s, e) e.Cancel = True
        Dim pack As New UndoPack("C0")
        bathtub.C0(pack) = 5
        Assert.Empty(pack.Undoables)

        ' The same pack is reused, so the check below covers all three cancelled changes at once.
        Dim line As New LinearCurve()
        AddHandler line.ChangingSlope, Sub(s, e) e.Cancel = True
        AddHandler line.ChangingLowerBound, Sub(s, e) e.Cancel = True
        line.Slope(pack) = 3
        line.LowerBound(pack) = -7
        Assert.Empty(pack.Undoables)
    End Sub

    <Fact>
    Public Sub FlatLineShowsItsSecondPointOnTheLine()
        Dim line As New LinearCurve(0, 10, 0, 2, 3)
        Using f As New Form()
            Dim ccc As New CurveChooserControl(line) With {.Dock = DockStyle.Fill}
            ' Showing the form and pumping messages lets the control fill its boxes before they
            ' are read.
            f.Controls.Add(ccc) : f.Show() : Application.DoEvents()
            Dim txtX2 As TextBox = DirectCast(ccc.Controls.Find("txtX2", True)(0), TextBox)
            Dim txtY2 As TextBox = DirectCast(ccc.Controls.Find("txtY2", True)(0), TextBox)
            Assert.Equal(5.0, Double.Parse(txtX2.Text)) : Assert.Equal(3.0, Double.Parse(txtY2.Text))
            ' Escape in the X box of point 2 refills it from the Y box.
            GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(txtX2, {New KeyPressEventArgs(ChrW(Keys.Escape))})
            ' The same (5, 3) as before: refilling from the Y box neither moves the point nor
            ' changes Y.
            Assert.Equal(5.0, Double.Parse(txtX2.Text)) : Assert.Equal(3.0, Double.Parse(txtY2.Text))
            f.Close()
        End Using
    End Sub
End Class
