Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Common.Wizard.GUI
Imports MDT
Imports MDT.GUI

Public Class MdtGuiTests
    Friend Const F As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    Friend Shared Function M(o As Object, n As String) As Object ' a designer control of a form
        Dim t As Type = o.GetType()
        Do Until t.GetProperty(n, F Or BindingFlags.DeclaredOnly) IsNot Nothing : t = t.BaseType : Loop
        Return t.GetProperty(n, F Or BindingFlags.DeclaredOnly).GetValue(o)
    End Function
    Friend Shared Sub Handle(o As Object, n As String, ParamArray args As Object()) ' a handler of a form
        Dim t As Type = o.GetType()
        Do Until t.GetMethod(n, F Or BindingFlags.DeclaredOnly) IsNot Nothing : t = t.BaseType : Loop
        Try
            t.GetMethod(n, F Or BindingFlags.DeclaredOnly).Invoke(o, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub
    Friend Shared Function Entry(wg As WizardGrid, form As String) As WizardTreeEntry
        Return wg.Entries.First(Function(en) If(en.Content, "").StartsWith("MDT.GUI." & form & ";"))
    End Function

    <Fact> Public Sub MainFormAddsMicrogridAndItsBus()
        SpecDbServer.InitializeModelDB()
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
            Try
                Dim main As New frmMDT() : main.Show() : Application.DoEvents()
                ' Asked whether to save the input (the driver holds other tests' model), the answer is No.
                Dim answer As New Timer With {.Interval = 200}
                AddHandler answer.Tick, Sub()
                    For Each frm In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.GetType().Name = "MessageBoxForm").ToArray()
                        frm.DialogResult = DialogResult.No
                    Next
                End Sub
                answer.Start()
                Handle(main, "OnFileNew", EventArgs.Empty)
                Dim site As Site = Driver.INSTANCE.Site, before As Integer = site.Microgrids.Count
                Handle(main, "cmsItemAddMicrogrid_Click", Nothing, EventArgs.Empty) ' the input tree's "Add Microgrid"
                Assert.Equal(before + 1, site.Microgrids.Count)
                Dim mg As Microgrid = site.Microgrids.Last()

                Dim wg = DirectCast(M(main, "wgInput"), WizardGrid)
                wg.CurrentEntry = Entry(wg, "frmMGListing") : Application.DoEvents()
                Dim listing = Application.OpenForms.OfType(Of frmMGListing)().Single()
                Dim tmr As New Timer With {.Interval = 200} ' drives the modal microgrid wizard
                AddHandler tmr.Tick, Sub()
                    Dim wiz = Application.OpenForms.OfType(Of frmMicrogridWizardMain)().FirstOrDefault()
                    If wiz Is Nothing Then Return
                    tmr.Stop()
                    Dim wwg = DirectCast(M(wiz, "wgInput"), WizardGrid)
                    wwg.CurrentEntry = Entry(wwg, "frmBusses") : Application.DoEvents()
                    Dim grid = DirectCast(M(Application.OpenForms.OfType(Of frmBusses)().Single(), "gridBusses"), C1FlexGrid)
                    grid.StartEditing(grid.Rows.Count - 1, grid.Cols("StringID").Index) ' typing on the new-row line adds a bus
                    grid.FinishEditing()
                    DirectCast(M(wiz, "btnFinish"), Button).PerformClick()
                End Sub
                tmr.Start()
                Handle(listing, "EditMicrogrid", mg) ' returns when the wizard closes
                Assert.Equal(1, mg.Busses.Count)
                main.Close() : answer.Stop() ' as the user closes it, so it leaves Application.Idle
                Assert.True(main.IsDisposed)
            Catch ex As Exception
                failure = ex
            End Try
        End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA) : th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    ' A generator's Specifications drop-down: checking a spec's Selected cell gives the generator that spec.
    <Fact> Public Sub SpecSelectorChecksASpecIntoTheGenerator()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim bus As New Bus(mg, "Bus1") : mg.Busses.Add(bus)
        Dim spec As New DieselGeneratorSpec("DG 100 kW selected") With {.Capacity = 100} : d.DieselGeneratorSpecifications.Add(spec)
        Dim dg As New DieselGenerator(bus, "DG1") : bus.DieselGenerators.Add(dg)
        Using sel As New ucDieselGenSpecSelector(False)
            sel.Show() : Application.DoEvents()
            sel.DieselGenerator = dg
            Dim grid = sel.Grid
            Dim row = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).First(Function(i) grid.Rows(i).DataSource Is spec)
            grid.SetCellCheck(row, grid.Cols("Selected").Index, CheckEnum.Checked)
            Assert.Contains(spec, dg.Specifications)
            sel.Close()
        End Using
    End Sub

    ' A line's Specifications drop-down opens: its grid holds the impedance columns its OnLoad merges.
    <Fact> Public Sub LineSpecSelectorOpens()
        SpecDbServer.InitializeModelDB()
        Using sel As New ucLineSpecSelector(False)
            sel.Show() : Application.DoEvents()
            Assert.False(DirectCast(M(sel, "gridSpecs"), C1FlexGrid).Cols("Reactance").Visible)
            sel.Close()
        End Using
    End Sub

    ' The sizing inputs' interest rate box shows the stored fraction as a percent, and focus passing through keeps it.
    <Fact> Public Sub InterestRateBoxKeepsTheRate()
        SpecDbServer.InitializeModelDB()
        Dim msc = Driver.INSTANCE.MicrogridSizingCapability
        msc.InterestRate = 0.06
        Using frm As New frmMSCGeneral(msc)
            frm.Show() : Application.DoEvents()
            Dim box = DirectCast(M(frm, "txtInterestRate"), TextBox)
            Assert.Equal(FormatPercent(0.06), box.Text)
            box.DataBindings("Text").WriteValue()
            Assert.Equal(0.06, msc.InterestRate, 9)
        End Using
    End Sub

    Friend Shared Sub OnMainWindow(body As Action(Of frmMDT)) ' a GUI test's body, on a thread of its own, with the main window
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
            Dim main As New frmMDT() : main.Show() : Application.DoEvents()
            Dim answer As New Timer With {.Interval = 200} ' save questions are answered No
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList().ForEach(Sub(x) x.DialogResult = DialogResult.No)
            answer.Start()
            Try : body(main) : Catch ex As Exception : failure = ex : End Try
            main.Close() : answer.Stop()
        End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA) : th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    Private Shared Function NewListingGrid(main As frmMDT) As C1FlexGrid ' a new model's microgrid listing grid
        Handle(main, "OnFileNew", EventArgs.Empty)
        Handle(main, "cmsItemAddMicrogrid_Click", Nothing, EventArgs.Empty)
        Dim wg = DirectCast(M(main, "wgInput"), WizardGrid)
        wg.CurrentEntry = Entry(wg, "frmMGListing") : Application.DoEvents()
        Return DirectCast(M(Application.OpenForms.OfType(Of frmMGListing)().Single(), "gridMicrogrids"), C1FlexGrid)
    End Function

    <Fact> Public Sub ListingNameAndNotesCellsReachTheChecks()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim grid = NewListingGrid(main)
            For i As Integer = 1 To 5 : Application.RaiseIdle(EventArgs.Empty) : Next ' the checks so far are done
            grid(grid.Rows.Fixed, "StringID") = "" ' the user empties the name cell and writes a to-do note
            grid(grid.Rows.Fixed, "Notes") = "TODO size the generator"
            For i As Integer = 1 To 5 : Application.RaiseIdle(EventArgs.Empty) : Next
            Dim errs = DirectCast(M(main, "legMain"), Common.Logging.GUI.LogEntryGrid).Log
            Assert.Contains(errs, Function(en) en.Message.Contains("must be given non-empty names"))
            Assert.Equal(1, DirectCast(M(main, "legTasks"), Common.Logging.GUI.LogEntryGrid).Log.Count)
        End Sub)
    End Sub

    <Fact> Public Sub ListingRefusesAClearedSpinningReserve()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim grid = NewListingGrid(main)
            grid(grid.Rows.Fixed, "SpinningReserveCol") = "20 %"
            grid(grid.Rows.Fixed, "SpinningReserveCol") = "" ' the user clears the cell
            Assert.Equal(0.2, CDbl(grid(grid.Rows.Fixed, "SpinningReserveCol")), 9)
        End Sub)
    End Sub

    ' The spinning reserve cell shows the percent its setter reads, so typing the shown text back keeps the value.
    <Fact> Public Sub ListingShowsSpinningReserveAsThePercentItReads()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim grid = NewListingGrid(main), r As Integer = grid.Rows.Fixed, c As Integer = grid.Cols("SpinningReserveCol").Index
            grid(r, c) = "25"
            Assert.Equal("25 %", grid.GetDataDisplay(r, c))
            grid(r, c) = grid.GetDataDisplay(r, c)
            Assert.Equal(0.25, Driver.INSTANCE.Site.Microgrids(0).SpinningReserve, 9)
        End Sub)
    End Sub

    ' A microgrid deleted from the listing: Undo, Redo and Undo again each take their step (the redo's cascaded removals count as done).
    <Fact> Public Sub ListingDeleteUndoesAgainAfterItsRedo()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim grid = NewListingGrid(main)
            Dim mgs = Driver.INSTANCE.Site.Microgrids, mg As Microgrid = mgs(0), n As Integer = mgs.Count
            grid.Select(grid.Rows.Fixed, grid.Cols("StringID").Index)
            Handle(Application.OpenForms.OfType(Of frmMGListing)().Single(), "gridMicrogrids_KeyDown", grid, New KeyEventArgs(Keys.Delete))
            Assert.Equal(n - 1, mgs.Count)
            Assert.True(main.UndoStack.Undo()) : Assert.True(main.UndoStack.Redo()) : Assert.DoesNotContain(mg, mgs)
            Assert.True(main.UndoStack.Undo()) : Assert.Contains(mg, mgs) : Assert.Equal(n, mgs.Count)
        End Sub)
    End Sub

    ' Design options: after the middle one is removed and the removal undone, each option row holds one View/Edit button.
    <Fact> Public Sub DesignOptionButtonsFollowTheirRowsAfterUndo()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            NewListingGrid(main)
            Dim mg As Microgrid = Driver.INSTANCE.Site.Microgrids(0), wg = DirectCast(M(main, "wgInput"), WizardGrid)
            wg.CurrentEntry = Entry(wg, "frmMGDesignOptions") : Application.DoEvents()
            Dim uc = M(Application.OpenForms.OfType(Of frmMGDesignOptions)().Single(), "ucEditDesOpts"), grid = DirectCast(M(uc, "gridDesOpts"), C1FlexGrid)
            For Each n In {"A", "B", "C"} : mg.DesignOptions.Add(New MicrogridDesignOption(mg, n)) : Next
            grid.Select(grid.Rows.Fixed + 1, grid.Cols("StringID").Index) ' the middle option is deleted
            Handle(uc, "gridDesOpts_KeyDown", grid, New KeyEventArgs(Keys.Delete))
            Assert.Equal(2, mg.DesignOptions.Count)
            Assert.True(main.UndoStack.Undo())
            Dim rows = grid.Controls.OfType(Of Button)().Select(Function(b) DirectCast(b.Tag, C1Common.FlexGrid.HostedControlManager(Of Button)).RowIndex)
            Assert.Equal(Enumerable.Range(grid.Rows.Fixed, 3), rows.OrderBy(Function(r) r))
        End Sub)
    End Sub

    ' Design options: a UPS copy-down of the Notes column alone leaves the load sections below, and the editor empties when no microgrid is chosen.
    <Fact> Public Sub DesignOptionUPSCopyDownAndClearedEditor()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            NewListingGrid(main)
            Dim mg As Microgrid = Driver.INSTANCE.Site.Microgrids(0), wg = DirectCast(M(main, "wgInput"), WizardGrid)
            wg.CurrentEntry = Entry(wg, "frmMGDesignOptions") : Application.DoEvents()
            Dim uc = DirectCast(M(Application.OpenForms.OfType(Of frmMGDesignOptions)().Single(), "ucEditDesOpts"), ucEditMGDesignOptions)
            Dim opt As New MicrogridDesignOption(mg, "A"), bus As New Bus(mg, "B1"), bdo As New BusDesignOption(bus)
            Dim u1 As New UninterruptiblePowerSupply(bus, "U1"), u2 As New UninterruptiblePowerSupply(bus, "U2"), ls2 As New LoadSection(bus, "L2")
            u1.LoadSection = New LoadSection(bus, "L1") : u2.LoadSection = ls2 : u1.Notes = "checked"
            bdo.UninterruptiblePowerSupplies.Add(u1) : bdo.UninterruptiblePowerSupplies.Add(u2)
            opt.BusOptions.Add(bdo) : mg.DesignOptions.Add(opt)
            For Each g In {"gridDesOpts", "gridBusOpts"} : Dim gr = DirectCast(M(uc, g), C1FlexGrid) : gr.Select(gr.Rows.Fixed, 1) : Next
            Dim ups = DirectCast(M(uc, "gridUPSs"), C1FlexGrid)
            ups.Select(ups.Rows.Fixed, ups.Cols("Notes").Index)
            Handle(uc, "cmsItemCopyDownUPSs_Click", Nothing, EventArgs.Empty)
            Assert.Equal("checked", u2.Notes) : Assert.Same(ls2, u2.LoadSection)
            Dim dg = DirectCast(M(uc, "gridDesOpts"), C1FlexGrid)
            uc.Microgrid = Nothing ' as when no single microgrid is selected
            Assert.Null(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of MicrogridDesignOption)(dg, dg.Rows.Fixed))
        End Sub)
    End Sub

    ' Two design options added before the next idle pass each get a selector.
    <Fact> Public Sub OptionSelectorShowsEveryOptionAddedBeforeIdle()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Using panel As New ucDesignOptionSelectorPanel()
            panel.Microgrid = mg
            mg.DesignOptions.Add(New MicrogridDesignOption(mg, "A")) : mg.DesignOptions.Add(New MicrogridDesignOption(mg, "B"))
            Handle(panel, "OnApplicationIdle")
            Assert.Equal(2, panel.Controls.OfType(Of ucDesignOptionSelectorControl)().Count())
        End Using
    End Sub

    ' The bus picker of a design option lists that option's busses only, and keeps its header row when none is left.
    <Fact> Public Sub BusPickerListsTheIncludedOptionOnly()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim a As New MicrogridDesignOption(mg, "A"), b As New MicrogridDesignOption(mg, "B")
        mg.DesignOptions.Add(a) : mg.DesignOptions.Add(b)
        Dim busA As New Bus(mg, "BusA"), busB As New Bus(mg, "BusB")
        a.BusOptions.Add(New BusDesignOption(busA)) : b.BusOptions.Add(New BusDesignOption(busB))
        Using frm As New frmSelectBus(mg)
            frm.IncludedDesignOptions = New Global.Common.Databinding.UIDHashSet(Of MicrogridDesignOption)(1) From {a}
            frm.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(frm, "gridBusses"), C1FlexGrid)
            Assert.Equal(grid.Rows.Fixed + 1, grid.Rows.Count)
            Assert.Same(busA, grid(grid.Rows.Fixed, "Bus"))
            frm.TabooBusses = New Global.Common.Databinding.UIDHashSet(Of Bus)(1) From {busA}
            Assert.Equal(grid.Rows.Fixed, grid.Rows.Count)
            Assert.True(grid.Rows.Fixed > 0)
            frm.Close()
        End Using
    End Sub

    ' The sizing market form built with only the capability opens on its market.
    <Fact> Public Sub MarketFormOpensOnTheCapabilitysMarket()
        SpecDbServer.InitializeModelDB()
        Using frm As New frmMarket(Driver.INSTANCE.MicrogridSizingCapability)
            frm.Show() : Application.DoEvents()
            Assert.Same(Driver.INSTANCE.MicrogridSizingCapability.Market, DirectCast(M(frm, "UcMarket1"), ucMarket).Market)
            frm.Close()
        End Using
    End Sub

    <Fact> Public Sub TitleNamesTheOpenChildOnce()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim wg = DirectCast(M(main, "wgInput"), WizardGrid)
            wg.CurrentEntry = Entry(wg, "frmMGListing") : Application.DoEvents() ' a maximized child window
            main.GetType().GetField("_currFile", F).SetValue(main, "model.mbf")
            Handle(main, "ManageFormTitle") : Handle(main, "ManageFormTitle") ' as a save and the next one do
            Assert.Equal(1, main.Text.Split("["c).Length - 1)
        End Sub)
    End Sub

    ' The data grids keep one row per time period; a row past a shorter data list (the period just
    ' lengthened, the data not yet filled) reads 0 as the grid paints it, and a write to it is dropped.
    <Fact> Public Sub LoadDataRowsPastTheirDataReadZero()
        SpecDbServer.InitializeModelDB()
        Dim tl As New ThermalLoad(DirectCast(Nothing, Microgrid)), wr As New WindResource()
        For i As Integer = 1 To 3 : tl.LoadDataList.Add(1.0) : wr.LoadDataList.Add(1.0) : Next
        Dim row As New ucSingleLoadContainer.LoadDataRow(tl, TimeSpan.Zero, 100000)
        Assert.Equal(0.0, row(0)) : row(0) = 5.0
        Dim tRow As New ucThermalLoad.LoadDataRow(tl, TimeSpan.Zero, 100000)
        Assert.Equal(0.0, tRow(0)) : tRow(0) = 5.0
        Dim wRow As New ucWindResource.WindDataRow(wr, TimeSpan.Zero, 100000)
        Assert.Equal(0.0, wRow(0)) : wRow(0) = 5.0
    End Sub

    ' The log viewer's Taboo set to False takes a tagged entry off the taboo list again.
    <Fact> Public Sub LogEntryTabooSetFalseUnhidesTheEntry()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        Dim p As New LogEntryPrototypeProvider(), le As New Common.Logging.LogEntry(Common.Logging.LogCategories.Warning, "a warning", "TabooSetFalseTestTag")
        p.Taboo(le) = True
        Assert.True(p.Taboo(le))
        p.Taboo(le) = False
        Assert.False(p.Taboo(le))
    End Sub

    ' Random deployment timing: a 365-day deployment (the most the form allows) gives a usable timing model,
    ' and a duration typed afterwards reaches the model.
    <Fact> Public Sub DeploymentRandomTimingTakesEachAllowedDuration()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Using frm As New frmDeploymentSettings(d.Site)
            frm.Show() : Application.DoEvents()
            Dim dur = DirectCast(M(frm, "txtDepDur"), TextBox)
            dur.Text = "365" : Handle(frm, "txtDepDur_Validated", Nothing, EventArgs.Empty)
            DirectCast(M(frm, "rbRandomTiming"), RadioButton).Checked = True
            Dim fm = d.Site.PowerUtility.FailureModes(0)
            Assert.IsType(Of Common.Distributions.Exponential)(fm.MTBF)
            Assert.False(fm.MTBF.CheckDistribution().HasErrors)
            dur.Text = "200" : Handle(frm, "txtDepDur_Validated", Nothing, EventArgs.Empty)
            Assert.Equal(200 * 24.0, d.Site.PowerUtility.MTTR, 9)
            Assert.Equal(8760 - 200 * 24.0, fm.MTBF.Mean(), 6)
            frm.Close()
        End Using
    End Sub

    ' Copy Down over the pumps grid's Elevation column gives the pumps below the chosen pump's elevation.
    <Fact> Public Sub WaterPumpCopyDownCopiesElevation()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1")
        Dim p1 As New WaterPump(wn, "P1"), p2 As New WaterPump(wn, "P2")
        wn.Pumps.Add(p1) : wn.Pumps.Add(p2) : p1.Elevation = 12.5
        Using frm As New frmWaterPumps(wn)
            frm.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(frm, "gridPumps"), C1FlexGrid)
            grid.Select(grid.Rows.Fixed, grid.Cols("Elevation").Index)
            Handle(frm, "cmsItemCopyDown_Click", Nothing, EventArgs.Empty)
            Assert.Equal(12.5, p2.Elevation, 9)
            frm.Close()
        End Using
    End Sub

    ' A junction editor, once closed, no longer hears its junction: a load data set added later goes on no closed form's undo stack.
    <Fact> Public Sub ClosedJunctionEditorLeavesTheJunction()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1"), wj As New WaterJunction(wn, "J1")
        wn.Junctions.Add(wj)
        Dim undos As New Global.Common.Undoing.UndoStack
        Using frm As New frmEditWaterJunction(wj, New SubformUtilities(undos))
            frm.Show() : Application.DoEvents()
            frm.Close()
        End Using
        wj.LoadDataSets.Add(New WaterDemand("D1", wj))
        Assert.Equal(0, undos.Undos.Count)
    End Sub

    ' A group box keeps the dash style and pen it is given through each repaint, and the dash style stays its own.
    <Fact> Public Sub GroupBoxKeepsItsOutlineThroughPaint()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim view As New MDTGoView()
        Dim ga As New SiteNodeGroup(d.Site, "A") With {.Bounds = New RectangleF(0, 0, 40, 40)}, gb As New SiteNodeGroup(d.Site, "B") With {.Bounds = New RectangleF(0, 0, 40, 40)}
        Dim a As New MDTGoGroupBox(ga, view, False), b As New MDTGoGroupBox(gb, view, False)
        Dim drawn = Function(box As MDTGoGroupBox) DirectCast(GetType(MDTGoGroupBox).GetField("_rect", F).GetValue(box), Northwoods.Go.GoShape).Pen
        Using bmp As New Bitmap(60, 60), g As Graphics = Graphics.FromImage(bmp)
            a.HighlightColor = Color.Yellow : a.OutlineDashStyle = Drawing2D.DashStyle.Dash ' as the diagram highlights a box
            a.Paint(g, view) : b.Paint(g, view)
            Assert.Equal(Drawing2D.DashStyle.Dash, drawn(a).DashStyle)
            Assert.Equal(Drawing2D.DashStyle.Solid, drawn(b).DashStyle)
            Dim custom As New Pen(Color.Red, 2)
            b.Pen = custom : b.Paint(g, view)
            Assert.Same(custom, drawn(b))
        End Using
    End Sub

    ' M typed as text that is no number leaves M as it was, and the double-click does not throw.
    <Fact> Public Sub MofNNodeIgnoresTextThatIsNoNumber()
        Dim failure As Exception = Nothing
        Dim n As New DRANONO.MofNNode(2)
        Dim th As New Threading.Thread(Sub()
            Try
                Dim view As New MDTGoView(), node As New MofNDiagramNode(n, view)
                Dim tmr As New Timer With {.Interval = 200}
                AddHandler tmr.Tick, Sub()
                    Dim dlg = Application.OpenForms.OfType(Of Global.Common.GUI.Util.BasicDialog(Of TextBox))().FirstOrDefault()
                    If dlg Is Nothing Then Return
                    tmr.Stop()
                    dlg.Content.Text = "two"
                    dlg.DialogResult = DialogResult.OK
                End Sub
                tmr.Start()
                Assert.True(node.OnDoubleClick(Nothing, view))
                Assert.Equal(2, n.M)
            Catch ex As Exception
                failure = ex
            End Try
        End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA) : th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    ' Text that is no number typed into a junction's Base Demand cell leaves the demand as it was.
    <Fact> Public Sub JunctionBaseDemandIgnoresTextThatIsNoNumber()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1"), wj As New WaterJunction(wn, "J1"), wd As New WaterDemand("D1", wj)
        wn.Junctions.Add(wj) : wj.LoadDataSets.Add(wd) : wd.BaseDemand = 3.0
        Using frm As New frmEditWaterJunction(wj)
            frm.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(M(frm, "ucLoadData"), "gridConfig"), C1FlexGrid)
            Dim row = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).First(Function(i) grid.Rows(i).DataSource Is wd)
            grid(row, "BaseDemand") = "three"
            Assert.Equal(3.0, wd.BaseDemand, 9)
            frm.Close()
        End Using
    End Sub
End Class
