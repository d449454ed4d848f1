Imports System.Windows.Forms
Imports Common.Wizard.GUI
Imports MDT
Imports MDT.GUI
Imports T = Tests.VB.MdtGuiTests

Public Class MdtSpecAndDropTests
    ' Edit > All Specifications, as OnEditSpecs builds it: a new spec, saved from the wizard's toolbar with a spec
    ' form open (whose after-save handler runs with the wizard's detector-less utilities), reaches the database.
    <Fact> Public Sub SpecWizardSavesANewSpecToTheDatabase()
        Dim dir = SpecDbServer.InitializeModelDB()
        Dim name = "DG saved " & Guid.NewGuid().ToString("N")
        Using wiz As New frmSpecWizardMain(New SubformUtilities(New Common.Undoing.UndoStack(), New frmMDT.SpecDBOnlySaver(), Nothing, Nothing, Nothing))
            wiz.Show() : Application.DoEvents()
            Dim wg = DirectCast(T.M(wiz, "wgInput"), WizardGrid)
            wg.CurrentEntry = T.Entry(wg, "frmDieselGenSpecs") : Application.DoEvents()
            Driver.INSTANCE.DieselGeneratorSpecifications.Add(New DieselGeneratorSpec(name))
            DirectCast(T.M(wiz, "tsbFileSave"), ToolStripButton).PerformClick()
            DirectCast(T.M(wiz, "btnFinish"), Button).PerformClick()
        End Using
        Using conn As New SqlClient.SqlConnection("Data Source=127.0.0.1,14330;AttachDbFilename=" & IO.Path.Combine(dir, "SpecificationDB.mdf") & ";User ID=mdt;Password=mdt"),
              cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM DieselGeneratorSpecs WHERE StringID = @n", conn)
            conn.Open() : cmd.Parameters.AddWithValue("@n", name)
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub

    ' A generator dropped from the diagram's palette has no spec yet; its microgrid's fixed weight still reads.
    <Fact> Public Sub PaletteGeneratorOnABusKeepsTheFixedWeight()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite() : Dim site As Site = Driver.INSTANCE.Site
        Dim mg As New Microgrid(site, "MG1") : site.Microgrids.Add(mg)
        Dim bus As New Bus(mg, "Bus1") : mg.Busses.Add(bus)
        bus.DieselGenerators.Add(New DieselGeneratorDropRep("Diesel Generator").MakeItem(bus))
        Assert.Equal(0.0, mg.FixedWeight)
    End Sub

    ' The new-row line of a bus's generator grid has no generator: its baseline spec cell opens no editor, which still
    ' holds the generator edited before.
    <Fact> Public Sub GeneratorGridNewRowOpensNoBaselineSpecEditor()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite() : Dim site As Site = Driver.INSTANCE.Site
        Dim mg As New Microgrid(site, "MG1") : site.Microgrids.Add(mg)
        Dim bus As New Bus(mg, "Bus1") : mg.Busses.Add(bus)
        bus.DieselGenerators.Add(New DieselGenerator(bus, "DG1"))
        Using frm As New frmDieselGens(bus)
            frm.Show() : Application.DoEvents()
            Dim grid = DirectCast(T.M(frm, "gridGens"), C1.Win.C1FlexGrid.C1FlexGrid), col = grid.Cols("BaselineSpecCol").Index
            T.Handle(frm, "gridGens_BeforeEdit", grid, New C1.Win.C1FlexGrid.RowColEventArgs(grid.Rows.Fixed, col))
            Dim e As New C1.Win.C1FlexGrid.RowColEventArgs(grid.Rows.Count - 1, col)
            T.Handle(frm, "gridGens_BeforeEdit", grid, e)
            Assert.True(e.Cancel)
        End Using
    End Sub

    ' A transformer specification's impedance is changed and undone, as its spec form does.
    <Fact> Public Sub TransformerSpecImpedanceChangesAndUndoes()
        Dim spec As New TransformerSpec("T1"), before = spec.Impedance, pack As New Common.Undoing.UndoPack("impedance")
        spec.Impedance(pack) = New Numerics.Complex(0.01, 0.05)
        Assert.Equal(New Numerics.Complex(0.01, 0.05), spec.Impedance)
        Assert.True(pack.Undo())
        Assert.Equal(before, spec.Impedance)
    End Sub

    ' A tank spec's level vs. volume pairs hold level first: an edited row and a new row keep that order.
    <Fact> Public Sub LevelVsVolumeEditorKeepsLevelFirst()
        Dim spec As New WaterStorageTankSpec("T1")
        spec.LevelVsVolumeValues.Add(Common.Util.UtilFuncs.MakePair(1.0, 10.0))
        Dim ed = GetType(ucLevelVsVolumeEditor), f = Reflection.BindingFlags.NonPublic
        Dim row = Activator.CreateInstance(ed.GetNestedType("LVEntry", f), spec, 0)
        row.GetType().GetProperty("Volume").SetValue(row, 20.0)
        Dim newRow = Activator.CreateInstance(ed.GetNestedType("NewLVEntry", f), spec, 1)
        newRow.GetType().GetProperty("Level").SetValue(newRow, 2.0)
        newRow.GetType().GetProperty("Volume").SetValue(newRow, 30.0)
        newRow.GetType().GetMethod("Install").Invoke(newRow, Nothing)
        Assert.Equal({1.0, 20.0, 2.0, 30.0}, spec.LevelVsVolumeValues.SelectMany(Function(p) {p.First, p.Second}))
    End Sub

    ' A generated specification is named from the cost generated for it, as its name pattern's <Cost> asks.
    <Fact> Public Sub GeneratedSpecIsNamedFromItsGeneratedCost()
        SpecDbServer.InitializeModelDB()
        Dim id = Guid.NewGuid().ToString("N")
        Call New PropaneTankSpecGenerator() With {.NamePattern = "Tank <Cost> " & id, .LowCapacity = 100, .HighCapacity = 100, .BaseCost = 7, .CostMultiplier = 2}.Generate()
        Assert.Contains(Driver.INSTANCE.PropaneTankSpecifications, Function(s) s.StringID = "Tank 207 " & id)
    End Sub

    ' A UPS or inverter copy-dropped onto a transformer that reaches no bus is refused, as the replacement needs one.
    <Fact> Public Sub ReplaceDropOntoATransformerWithNoBusIsRefused()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite() : Dim site As Site = Driver.INSTANCE.Site
        Dim mg As New Microgrid(site, "MG1") : site.Microgrids.Add(mg)
        Dim tr As New Transformer(mg, "T1") : mg.Transformers.Add(tr)
        Dim node As New TransformerDiagramNode(tr, New MDTGoView())
        Dim copy As New DragEventArgs(New DataObject(), 4, 0, 0, DragDropEffects.Copy Or DragDropEffects.Link, DragDropEffects.Copy)
        Assert.True(node.IsDropEffectAllowed(New UPSDropRep("UPS"), copy).Second.HasErrors)
        Assert.True(node.IsDropEffectAllowed(New InverterDropRep("Inverter"), copy).Second.HasErrors)
    End Sub

    ' Copy Down from a spec's row gives every selected column's value to the specs below; one Undo takes each copy back.
    <Fact> Public Sub SpecCopyDownCopiesEachColumnAndUndoes()
        SpecDbServer.InitializeModelDB()
        Dim d = Driver.INSTANCE, us As New Common.Undoing.UndoStack(), id = Guid.NewGuid().ToString("N")
        Dim ua As New UPSSpec("UA" & id) With {.MaxChargeRate = 7, .Notes = "copied"}, ub As New UPSSpec("UB" & id)
        Dim sa As New SwitchSpec("SA" & id) With {.Notes = "copied"}, sb As New SwitchSpec("SB" & id)
        d.UninterruptiblePowerSupplySpecifications.Add(ua) : d.UninterruptiblePowerSupplySpecifications.Add(ub)
        d.SwitchSpecifications.Add(sa) : d.SwitchSpecifications.Add(sb)
        Dim copyDown = Sub(frm As Form, row As Integer)
                           frm.Show() : Application.DoEvents()
                           Dim grid = DirectCast(T.M(frm, "gridSpecs"), C1.Win.C1FlexGrid.C1FlexGrid)
                           grid.Select(grid.Rows.Fixed + row, grid.Cols.Fixed, grid.Rows.Fixed + row + 1, grid.Cols.Count - 1)
                           T.Handle(frm, "cmsItemCopyDown_Click", Nothing, EventArgs.Empty)
                           frm.Dispose()
                       End Sub
        copyDown(New frmUPSSpecs(Nothing, New SubformUtilities(us)), d.UninterruptiblePowerSupplySpecifications.IndexOf(ua))
        Assert.Equal(7.0, ub.MaxChargeRate) : Assert.Equal("copied", ub.Notes)
        copyDown(New frmSwitchSpecs(Nothing, New SubformUtilities(us)), d.SwitchSpecifications.IndexOf(sa))
        Assert.Equal("copied", sb.Notes)
        Assert.True(us.Undo()) : Assert.Equal("", sb.Notes)
        Assert.True(us.Undo()) : Assert.Equal("", ub.Notes)
    End Sub

    ' Delete on a wind generator's cells from its wind resource to its specifications clears both.
    <Fact> Public Sub WindGenDeleteClearsResourceAndSpecs()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite() : Dim site As Site = Driver.INSTANCE.Site
        Dim mg As New Microgrid(site, "MG1") : site.Microgrids.Add(mg)
        Dim bus As New Bus(mg, "Bus1") : mg.Busses.Add(bus)
        Dim wr As New WindResource("WR1") : site.WindResources.Add(wr)
        Dim spec As New WindGeneratorSpec("WS" & Guid.NewGuid().ToString("N")) : Driver.INSTANCE.WindGeneratorSpecifications.Add(spec)
        Dim g As New WindGenerator(bus, "WG1") With {.WindResource = wr} : bus.WindGenerators.Add(g) : g.Specifications.Add(spec)
        Using frm As New frmWindGens(bus)
            frm.Show() : Application.DoEvents()
            Dim grid = DirectCast(T.M(frm, "gridGens"), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim c1 = grid.Cols("WindResource").Index, c2 = grid.Cols("SpecificationsCol").Index
            grid.Select(grid.Rows.Fixed, Math.Min(c1, c2), grid.Rows.Fixed, Math.Max(c1, c2))
            T.Handle(frm, "gridGens_KeyDown", grid, New KeyEventArgs(Keys.Delete))
            Assert.Null(g.WindResource) : Assert.Empty(g.Specifications)
        End Using
    End Sub

    ' A general purpose valve whose curve gives one flow twice is reported for it.
    <Fact> Public Sub GPVWithARepeatedFlowIsReported()
        Dim spec As New WaterValveSpec("V1") With {.ValveType = WaterValveSpec.Types.GPV}
        spec.HeadLossValues.Add(Common.Util.UtilFuncs.MakePair(1.0, 2.0))
        spec.HeadLossValues.Add(Common.Util.UtilFuncs.MakePair(1.0, 3.0))
        Assert.Contains("duplicate flow rate values", spec.CheckHeadLossValues().ToString())
    End Sub
End Class
