Imports System.Windows.Forms
Imports DRANONO
Imports DRANONO.GUI

Public Class DranonoMainFormTests
    <Fact> Public Sub ResponseDataEditorOpensAndSetsTheConstraintsLimit()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        Dim first As Date = sos.EnumerateTimeframe().First()
        Using f As New frmEditDiscreteResponseData(mdl.CostConstraint, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Assert.True(f.Visible) ' OnLoad, which styles the function grid's three Use columns, ran through
            Dim per = DirectCast(DranonoGuiTests.M(f, "gridPerRespData"), C1.Win.C1FlexGrid.C1FlexGrid)
            Assert.True(per.SetData(per.Rows.Fixed, per.Cols("Limit").Index, 250.0))
            Assert.Equal(250.0, mdl.CostConstraint.PeriodLimit(first))
            f.Close()
        End Using
    End Sub
End Class
