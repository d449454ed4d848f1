Imports System.Windows.Forms
Imports DRANONO
Imports DRANONO.GUI

Public Class DranonoMainFormTests
    ''' <summary>
    ''' Shows the discrete response-data editor for a model's cost constraint, types a limit into
    ''' the per-period grid and checks that the constraint itself holds the new value.
    ''' </summary>
    <Fact> Public Sub ResponseDataEditorOpensAndSetsTheConstraintsLimit()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        ' The first date of the system's timeframe is where the per-period limit is read back
        ' after the edit.
        Dim first As Date = sos.EnumerateTimeframe().First()
        Using f As New frmEditDiscreteResponseData(mdl.CostConstraint, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            ' DoEvents lets the form finish loading and painting before its grids are read.
            f.Show() : Application.DoEvents()
            Assert.True(f.Visible) ' OnLoad, which styles the function grid's three Use columns, ran through
            ' DranonoGuiTests.M reaches the form's grid control by its field name.
            Dim per = DirectCast(DranonoGuiTests.M(f, "gridPerRespData"), C1.Win.C1FlexGrid.C1FlexGrid)
            ' Writes 250 into the Limit cell of the first row below the fixed header rows; SetData
            ' returns True when the grid accepts the value.
            Assert.True(per.SetData(per.Rows.Fixed, per.Cols("Limit").Index, 250.0))
            Assert.Equal(250.0, mdl.CostConstraint.PeriodLimit(first))
            f.Close()
        End Using
    End Sub

    <Fact> Public Sub ResponseDataEditorShowsTheSingleValueRowOnceItsUseIsTicked()
        Dim sos As New SystemOfSystems(), mdl As New Model(sos, "Site") : sos.Models.Add(mdl)
        ' With both Use flags off, the single-value grid starts with no row to type into.
        Dim con = mdl.CostConstraint : con.UseCumulativeResponses = False : con.UseSingleValueResponse = False
        Using f As New frmEditDiscreteResponseData(con, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), Nothing))
            f.Show() : Application.DoEvents()
            Dim rf = DirectCast(DranonoGuiTests.M(f, "gridRespFunc"), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim sing = DirectCast(DranonoGuiTests.M(f, "gridSingVal"), C1.Win.C1FlexGrid.C1FlexGrid)
            ' Ticks UseSingleValueResponse in the response-function grid's first data row, as a
            ' user would.
            Assert.True(rf.SetData(rf.Rows.Fixed, rf.Cols("UseSingleValueResponse").Index, True))
            Assert.Equal(sing.Rows.Fixed + 1, sing.Rows.Count) ' the row to type the single value in, at once
            Assert.True(sing.SetData(sing.Rows.Fixed, sing.Cols("Limit").Index, 40.0))
            ' The limit typed into the new row reaches the constraint's SingleValueLimit.
            Assert.Equal(40.0, con.SingleValueLimit)
            f.Close()
        End Using
    End Sub
End Class
