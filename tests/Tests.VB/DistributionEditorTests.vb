Imports System.Windows.Forms
Imports Common.Distributions

Public Class DistributionEditorTests
    ''' <summary>
    ''' Depth-first search of the whole control tree: a parent is tested before its children, the
    ''' first match wins, and Nothing means no TextBox of that name exists anywhere below c.
    ''' </summary>
    Private Shared Function FindBox(c As Control, name As String) As TextBox
        For Each child As Control In c.Controls
            ' A same-named control that is not a TextBox is skipped, but its children are still
            ' searched.
            If child.Name = name AndAlso TypeOf child Is TextBox Then Return DirectCast(child, TextBox)
            Dim found = FindBox(child, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ExponentialEditorShowsAndSetsTheMean()
        Dim ed As New MDT.GUI.ucEditDistribution()
        ed.Distribution = New Exponential(2.0, 0.0)
        ed.Show() : Application.DoEvents()
        Dim box = FindBox(ed, "txtLambda")
        ' The box named txtLambda holds the mean, 1/Lambda: Lambda 2 shows 0.5, and typing 4 then
        ' calling StoreInput gives Lambda 1/4 = 0.25.
        Assert.Equal("0.5", box.Text)
        box.Text = "4" : ed.StoreInput()
        Assert.Equal(0.25, DirectCast(ed.Distribution, Exponential).Lambda, 12)
        ed.Close()
    End Sub

    <Fact>
    Public Sub ExponentialEditorRefusesANegativeMeanOnceAndRevertsAlsoAfterACurveSwitch()
        Dim dist As New Exponential(0.5, 0.0), refused = 0, ed As New MDT.GUI.ucEditDistribution()
        AddHandler dist.ChangeLambdaCanceled, Sub(d, a) refused += 1
        ' The message manager is a shared field, so its WillShow is set back to True before the
        ' last assertion, leaving messages on for other tests.
        Dim mm = GetType(Common.Distributions.GUI.DistributionInputControl).GetField("MMPropChangeCanceled", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        mm.WillShow = False ' each refusal would queue a modal message
        ed.Distribution = dist ' as a failure mode's MTTR cell opens it
        ed.AllowedDistributions = MDT.FailureMode.MTTR_DISTS : ed.CurveType = MDT.GUI.ucEditDistribution.CurveTypeEnum.PDF
        ed.Show() : Application.DoEvents()
        Dim box = FindBox(ed, "txtLambda")
        ' Leaving the box validates it: the mean -7 is refused once, the box goes back to 2 (the
        ' mean of Lambda 0.5), and Lambda stays 0.5.
        box.Focus() : box.Text = "-7" : FindBox(ed, "txtLocation").Focus() : Application.DoEvents()
        Assert.Equal((1, "2", 0.5), (refused, box.Text, dist.Lambda))
        ed.CurveType = MDT.GUI.ucEditDistribution.CurveTypeEnum.CDF : Application.DoEvents() ' the new box is rebound from Lambda to Mean while shown
        ' The box is looked up again after the curve switch; the second refusal brings the count
        ' to 2, with the same reverted text and Lambda.
        box = FindBox(ed, "txtLambda")
        box.Focus() : box.Text = "-7" : FindBox(ed, "txtLocation").Focus() : Application.DoEvents()
        mm.WillShow = True
        Assert.Equal((2, "2", 0.5), (refused, box.Text, dist.Lambda))
        ed.Close()
    End Sub

    <Fact>
    Public Sub LowderCurveRisesOverItsDomain()
        Dim c As New Common.Curves.LowderCurve(10)
        ' The curve rises evenly from 0 to 1 over 0 to 10; raising the lower bound to 2 moves the
        ' midpoint to 6, where it samples 0.5.
        Assert.Equal({0.0, 0.5, 1.0}, {c.Sample(0), c.Sample(5), c.Sample(10)})
        c.LowerBound = 2
        Assert.Equal(0.5, c.Sample(6))
    End Sub
End Class
