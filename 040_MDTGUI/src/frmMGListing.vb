' Shows a site's microgrids in an editable grid, with a diagram of the one selected microgrid, and
' checks them for errors and to-do notes. The nested tester walks each microgrid and its
' components. It merges every problem into one log and tags each entry with navigation targets: a
' row or cell of gridMicrogrids, and where there is one, a path, voltage area or component in
' ucCurrMGDiagram. The form binds the grid to the site's microgrid list and keeps change
' subscriptions on each microgrid. Site add, remove and move events are marshalled onto the form,
' where they update subscriptions and push undo packs. Editing a microgrid opens a wizard with its
' own undo stack, which is merged back into the form's stack afterwards.
Imports MDT
Imports MDT.UtilFuncs
Imports DRANONO
Imports DRANONO.UtilFuncs
Imports DRANONO.Common.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Data.UtilFuncs
Imports Common.Data.Expressions
Imports Common.Databinding
Imports Common.DirectoryExtensions
Imports Common.Wizard.GUI
Imports Common.EnumerableExtensions
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports Common.Undoing
Imports Common.Tuples
Imports Common.Util
Imports Common.Units
Imports Common.GUI.DeploymentExtensions
Imports Common.Math
Imports Common.GUI
Imports C1.Win.C1FlexGrid
Imports Common.Events
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Entities.GUI
Imports Common.Application.GUI
Imports Common.Logging.GUI
Imports Common.Entities
Imports Common.Documentation.GUI
Imports Common.GUI.Util
Imports Common.GUI.Images
Imports Common.GUI.MessageManager
Imports Common.Math.Clamp
Imports Common.Identified

Partial Public Class frmMGListing
    Inherits MDTSiteForm

    ''' <summary>
    ''' Factory for the nested tester. The tester keeps only the site reference, so each run reads
    ''' the site as it is at that moment.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function

    'Data tester that looks for errors.
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' Set once by the constructor. Both TestEntry overrides pass it to the shared checks, so
        ''' the instance and shared entry points run the same logic.
        ''' </summary>
        Private ReadOnly _site As Site

        ''' <summary>
        ''' Error pass for a wizard entry. The manager argument plays no part in the result.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Logging.Log
            Return ErrorTest(entry, _site)
        End Function

        ''' <summary>
        ''' Builds one error log for the whole site. The site-level model check becomes the
        ''' accumulator. Then, for each microgrid, the method merges in microgrid-level checks,
        ''' component checks, dependency checks, and path and voltage-area checks. Each sub-log is
        ''' tagged before merging, so selecting an entry can navigate to the microgrid's grid row
        ''' and, for item-level problems, also to the item in the diagram.
        ''' </summary>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal s As Site) As Logging.Log
            ' Passing Nothing makes this call create the log that every later result is merged
            ' into.
            Dim retInvalidLoads As Logging.Log = s.CheckHasModels(Nothing)
            ' Site-level problems point at grid row 0 with no column.
            Dim rowColNav As C1FlexGridRowColNavigation = New C1FlexGridRowColNavigation(0, Nothing, 0)

            DataTester.UpdateUserData(retInvalidLoads, entry, New Common.Util.Pair(Of String, BasicNavigation)("gridMicrogrids", rowColNav))

            ' The loop index i is used as the navigation row for every problem found in this
            ' microgrid, so it relies on the grid rows being in the same order as s.Microgrids.
            For i As Integer = 0 To s.Microgrids.Count - 1
                Dim mg As Microgrid = s.Microgrids(i)
                rowColNav = New C1FlexGridRowColNavigation(i, Nothing, 0)

                ' Microgrid-level checks get their own log so only they receive the row-only
                ' navigation. Component problems below are tagged separately with a cell and a
                ' diagram target.
                Dim retMicrogrid As New Log

                mg.CheckMinRunningFossilGenerators(retMicrogrid)
                retMicrogrid.AddEntry(mg.CheckStringID())
                retMicrogrid.AddEntry(mg.CheckNotes())
                mg.CheckSpinningReserve(retMicrogrid)

                DataTester.UpdateUserData(retMicrogrid, entry, New Common.Util.Pair(Of String, BasicNavigation)("gridMicrogrids", rowColNav))
                retInvalidLoads.Merge(retMicrogrid)

                ' Each reset call returns a pair whose First flag is kept. After all checks, only
                ' the caches whose flag came back True are cleared, so the path data exists for
                ' the checks without being cleared when the flag was False.
                Dim reso As Pair(Of Boolean, IEnumerable(Of Path)) = mg.ResetPathCacheWithOptions(True)
                Dim pathCacheMod As Boolean = reso.First
                reso = mg.ResetDefaultPathCache(True)
                Dim debugPaths As Boolean = reso.First
                Dim defPathsBool As Pair(Of Boolean, IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path))) = mg.ResetDefaultAssetPathCache(True)
                Dim assetCacheMod As Boolean = defPathsBool.First

                ' Column name for component navigation, so a component problem selects the name
                ' cell in its microgrid's row.
                Dim gridDefaults As String = "StringID"

                'Check lines.
                TestMGDiagramObjects(mg.Lines, i, gridDefaults, entry, retInvalidLoads)
                ' Nodes, transformers, switches and thermal loads are checked like lines. Each
                ' failing item is tagged with its microgrid's row and with its own diagram
                ' component.
                TestMGDiagramObjects(mg.Nodes, i, gridDefaults, entry, retInvalidLoads)
                TestMGDiagramObjects(mg.Transformers, i, gridDefaults, entry, retInvalidLoads)
                TestMGDiagramObjects(mg.Switches, i, gridDefaults, entry, retInvalidLoads)
                TestMGDiagramObjects(mg.ThermalLoads, i, gridDefaults, entry, retInvalidLoads)

                'Check dependencies.
                mg.CheckDependencies(retInvalidLoads)

                'Check paths.
                Dim paths As IList(Of Path) = mg.BuildAllPaths(False)
                ' Paths are built fresh with BuildAllPaths(False) and verified one by one. Only
                ' paths with a non-empty log are tagged and merged, so paths without problems add
                ' nothing.
                For j As Integer = 0 To paths.Count - 1
                    Dim p As Path = paths(j)
                    Dim ret As Log = p.VerifyUsability(Nothing)
                    If Not ret.IsEmpty Then
                        ' Unlike components, a path problem navigates to the path itself in
                        ' gridPaths rather than to a microgrid cell. In the diagram it highlights
                        ' the path with Nested set to False.
                        Dim gridNav As C1FlexGridItemNavigation = New C1FlexGridItemNavigation(p, Nothing, 0, Nothing)
                        Dim diagramNav As PathNavigation = New PathNavigation(p, 0) With {.Nested = False}
                        Dim extraInfo As List(Of Pair(Of String, BasicNavigation)) = New List(Of Pair(Of String, BasicNavigation))(2)
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("gridPaths", gridNav))
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("ucCurrMGDiagram", diagramNav))
                        DataTester.UpdateUserData(ret, entry, extraInfo)
                        retInvalidLoads.Merge(ret)
                    End If
                Next

                'Check voltage systems.
                Dim volSyss As IList(Of VoltageArea) = mg.BuildAllVoltageAreas()
                ' Voltage areas follow the same pattern as paths, with gridVoltageAreas as the
                ' grid target.
                For j As Integer = 0 To volSyss.Count - 1
                    Dim vs As VoltageArea = volSyss(j)
                    Dim ret As Log = vs.VerifyUsability(Nothing)
                    If Not ret.IsEmpty Then
                        Dim gridNav As C1FlexGridItemNavigation = New C1FlexGridItemNavigation(vs, Nothing, 0, Nothing)
                        Dim diagramNav As VoltageAreaNavigation = New VoltageAreaNavigation(vs, 0) With {.Nested = False}
                        Dim extraInfo As List(Of Pair(Of String, BasicNavigation)) = New List(Of Pair(Of String, BasicNavigation))(2)
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("gridVoltageAreas", gridNav))
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("ucCurrMGDiagram", diagramNav))
                        DataTester.UpdateUserData(ret, entry, extraInfo)
                        retInvalidLoads.Merge(ret)
                    End If
                Next

                ' Per-bus equipment. The predicate skips load sections that are WaterPump
                ' instances; every other item of each listed collection is verified.
                For Each b As Bus In mg.Busses
                    'Check load sections.
                    TestMGDiagramObjects(b.LoadSections, i, gridDefaults, entry, retInvalidLoads, Function(item As ILoadSection) TypeOf (item) Is WaterPump)

                    'Check generators.
                    TestMGDiagramObjects(b.DieselGenerators, i, gridDefaults, entry, retInvalidLoads)
                    TestMGDiagramObjects(b.NaturalGasGenerators, i, gridDefaults, entry, retInvalidLoads)
                    TestMGDiagramObjects(b.PropaneGenerators, i, gridDefaults, entry, retInvalidLoads)
                    TestMGDiagramObjects(b.SolarGenerators, i, gridDefaults, entry, retInvalidLoads)
                    TestMGDiagramObjects(b.WindGenerators, i, gridDefaults, entry, retInvalidLoads)
                    TestMGDiagramObjects(b.HydroGenerators, i, gridDefaults, entry, retInvalidLoads)

                    'Check batteries.
                    TestMGDiagramObjects(b.Batteries, i, gridDefaults, entry, retInvalidLoads)

                    'Check uninterruptible power supplies.
                    TestMGDiagramObjects(b.UninterruptiblePowerSupplies, i, gridDefaults, entry, retInvalidLoads)

                    'Check inverters.
                    TestMGDiagramObjects(b.Inverters, i, gridDefaults, entry, retInvalidLoads)
                Next

                ' Clears only the caches whose reset reported True, in the order default paths,
                ' paths with options, then asset paths.
                If debugPaths Then mg.ClearDefaultPathCache()
                If pathCacheMod Then mg.ClearPathCacheWithOptions()
                If assetCacheMod Then mg.ClearDefaultAssetPathCache()
            Next

            ' Holds the site-level result plus every tagged sub-log from all microgrids.
            Return retInvalidLoads
        End Function

        ''' <summary>
        ''' Verifies each item of a grid component collection. r and c are the microgrid's row and
        ''' the column to select; every caller passes "StringID". Each item whose VerifyUsability
        ''' log is non-empty is tagged with a gridMicrogrids cell and its ucCurrMGDiagram component,
        ''' then merged into mergeLog.
        ''' </summary>
        Private Shared Sub TestMGDiagramObjects(Of ItemT As {IGridComponent, IEntity})(ByVal items As IEnumerable(Of ItemT), ByVal r As Integer, ByVal c As String, ByVal entry As WizardTreeEntry, ByVal mergeLog As Log, Optional ByVal exceptFunc As Func(Of ItemT, Boolean) = Nothing)
            ' A missing predicate becomes one that rejects nothing, so the loop can call it
            ' without a null check.
            If exceptFunc Is Nothing Then exceptFunc = Function(item As ItemT) False

            For Each item As ItemT In items
                If Not exceptFunc(item) Then
                    Dim ret As Log = item.VerifyUsability(Nothing)
                    If Not ret.IsEmpty Then
                        ' The grid target is the microgrid's cell, not the item, because the
                        ' listing grid has one row per microgrid. The diagram target locates the
                        ' item itself.
                        Dim gridNav As C1FlexGridRowColNavigation = New C1FlexGridRowColNavigation(r, c, 0)
                        Dim diagramNav As DiagramComponentNavigation = New DiagramComponentNavigation(item, 0) With {.Nested = False}
                        Dim extraInfo As List(Of Pair(Of String, BasicNavigation)) = New List(Of Pair(Of String, BasicNavigation))(2)
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("gridMicrogrids", gridNav))
                        extraInfo.Add(New Pair(Of String, BasicNavigation)("ucCurrMGDiagram", diagramNav))
                        DataTester.UpdateUserData(ret, entry, extraInfo)
                        mergeLog.Merge(ret)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks only the microgrid's own VerifyUsability result, without the component walk.
        ''' UpdateRowErrorIndicators uses it as the per-row check.
        ''' </summary>
        Public Shared Function Test(ByVal mg As Microgrid) As Log
            Return mg.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' To-do pass for a wizard entry, using the stored site.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        ''' <summary>
        ''' Collects to-do notes for the site in two passes. The first pass tags each microgrid's
        ''' notes from TaskTest(mg) with its row. The second pass checks the notes of each
        ''' component, tagging it with a cell and a diagram target as in the error pass.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal s As Site) As Log
            Dim retInvalidIO As Log = New Log()

            'Check microgrids.
            For i As Integer = 0 To s.Microgrids.Count - 1
                Dim m As Microgrid = s.Microgrids(i)
                ' Null entries in the microgrid list are skipped in this pass.
                If m IsNot Nothing Then
                    Dim mgLog As Log = TaskTest(m)
                    Dim gridNav As C1FlexGridRowColNavigation = New C1FlexGridRowColNavigation(i, Nothing, 0)
                    DataTester.UpdateUserData(mgLog, entry, New Common.Util.Pair(Of String, BasicNavigation)("gridMicrogrids", gridNav))
                    retInvalidIO.Merge(mgLog)
                End If
            Next

            ' Component to-dos select the name cell of the microgrid's row.
            Dim defaultGridPop As String = "StringID"

            For i As Integer = 0 To s.Microgrids.Count - 1
                Dim mg As Microgrid = s.Microgrids(i)

                ' Same cache handling as in ErrorTest: reset with True and keep each First flag,
                ' then clear after the checks only where the flag is True.
                Dim reso As Pair(Of Boolean, IEnumerable(Of Path)) = mg.ResetPathCacheWithOptions(True)
                Dim pathCacheMod As Boolean = reso.First
                reso = mg.ResetDefaultPathCache(True)
                Dim debugPaths As Boolean = reso.First
                Dim defPathsBool As Pair(Of Boolean, IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path))) = mg.ResetDefaultAssetPathCache(True)
                Dim assetCacheMod As Boolean = defPathsBool.First

                'Check lines.
                TaskTestDiagramObjects(mg.Lines, i, defaultGridPop, entry, retInvalidIO, False)
                ' Lines, nodes, transformers, switches, thermal loads, diesel tanks and propane
                ' tanks use full note checks. Busses pass entityOnly True, so only their
                ' entity-level notes are read here.
                TaskTestDiagramObjects(mg.Nodes, i, defaultGridPop, entry, retInvalidIO, False)
                TaskTestDiagramObjects(mg.Transformers, i, defaultGridPop, entry, retInvalidIO, False)
                TaskTestDiagramObjects(mg.Switches, i, defaultGridPop, entry, retInvalidIO, False)
                TaskTestDiagramObjects(mg.ThermalLoads, i, defaultGridPop, entry, retInvalidIO, False)

                'Check busses.
                TaskTestDiagramObjects(mg.Busses, i, defaultGridPop, entry, retInvalidIO, True)
                'Check diesel tanks.
                TaskTestDiagramObjects(mg.DieselTanks, i, defaultGridPop, entry, retInvalidIO, False)
                'Check propane tank
                TaskTestDiagramObjects(mg.PropaneTanks, i, defaultGridPop, entry, retInvalidIO, False)

                'Check dependencies.
                mg.CheckDependencyNotesForToDos(retInvalidIO, True)

                ' Busses were checked with entity notes only above. Their contained equipment is
                ' checked here, including every load section, with no WaterPump exclusion in this
                ' pass.
                For Each b As Bus In mg.Busses
                    'Check load sections.
                    TaskTestDiagramObjects(b.LoadSections, i, defaultGridPop, entry, retInvalidIO, False)

                    'Check generators.
                    TaskTestDiagramObjects(b.DieselGenerators, i, defaultGridPop, entry, retInvalidIO, False)
                    TaskTestDiagramObjects(b.NaturalGasGenerators, i, defaultGridPop, entry, retInvalidIO, False)
                    TaskTestDiagramObjects(b.PropaneGenerators, i, defaultGridPop, entry, retInvalidIO, False)
                    TaskTestDiagramObjects(b.SolarGenerators, i, defaultGridPop, entry, retInvalidIO, False)
                    TaskTestDiagramObjects(b.WindGenerators, i, defaultGridPop, entry, retInvalidIO, False)
                    TaskTestDiagramObjects(b.HydroGenerators, i, defaultGridPop, entry, retInvalidIO, False)

                    'Check batteries.
                    TaskTestDiagramObjects(b.Batteries, i, defaultGridPop, entry, retInvalidIO, False)

                    'Check uninterruptible power supplies.
                    TaskTestDiagramObjects(b.UninterruptiblePowerSupplies, i, defaultGridPop, entry, retInvalidIO, False)

                    'Check inverters.
                    TaskTestDiagramObjects(b.Inverters, i, defaultGridPop, entry, retInvalidIO, False)
                Next

                ' Clears only the caches this call's reset flagged, matching the error pass.
                If debugPaths Then mg.ClearDefaultPathCache()
                If pathCacheMod Then mg.ClearPathCacheWithOptions()
                If assetCacheMod Then mg.ClearDefaultAssetPathCache()
            Next

            Return retInvalidIO
        End Function

        ''' <summary>
        ''' Chains the microgrid's note checks into one log. The first call receives Nothing and
        ''' returns the log; each later call appends to that same log.
        ''' </summary>
        Public Shared Function TaskTest(ByVal mg As Microgrid) As Log
            Dim retToDo As Log = mg.CheckLineNotesForToDos(Nothing, True)
            mg.CheckNodeNotesForToDos(retToDo, True)
            mg.CheckThermalLoadNotesForToDos(retToDo, True)
            mg.CheckBusNotesForToDos(retToDo, True)
            mg.CheckSwitchNotesForToDos(retToDo, True)
            mg.CheckTransformerNotesForToDos(retToDo, True)
            mg.CheckNodeGroupNotesForToDos(retToDo, True)
            mg.CheckDieselTankNotesForToDos(retToDo, True)
            mg.CheckDependencyNotesForToDos(retToDo, True)
            mg.CheckMicrogridNotesForToDos(retToDo, True)
            Return retToDo
        End Function

        ''' <summary>
        ''' To-do check for a water network, returning a new log with no navigation tags.
        ''' </summary>
        Public Shared Function TaskTest(ByVal wn As WaterNetwork) As Log
            Return wn.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' To-do counterpart of TestMGDiagramObjects, with no skip predicate. entityOnly chooses
        ''' CheckEntityNotesForToDos instead of CheckNotesForToDos; for example, busses are passed
        ''' with True. Non-empty logs get the same cell and diagram tagging.
        ''' </summary>
        Private Shared Sub TaskTestDiagramObjects(Of ItemT As {IGridComponent, IEntity})(ByVal items As IEnumerable(Of ItemT), ByVal r As Integer, ByVal c As String, ByVal entry As WizardTreeEntry, ByVal mergeLog As Log, Optional ByVal entityOnly As Boolean = False)
            For Each item As ItemT In items
                Dim ret As Log = If(entityOnly, item.CheckEntityNotesForToDos(Nothing, True), item.CheckNotesForToDos(Nothing, True))
                If Not ret.IsEmpty Then
                    Dim gridNav As C1FlexGridRowColNavigation = New C1FlexGridRowColNavigation(r, c, 0)
                    Dim diagramNav As DiagramComponentNavigation = New DiagramComponentNavigation(item, 0) With {.Nested = False}
                    Dim extraInfo As List(Of Pair(Of String, BasicNavigation)) = New List(Of Pair(Of String, BasicNavigation))(2)
                    extraInfo.Add(New Pair(Of String, BasicNavigation)("gridMicrogrids", gridNav))
                    extraInfo.Add(New Pair(Of String, BasicNavigation)("ucCurrMGDiagram", diagramNav))
                    DataTester.UpdateUserData(ret, entry, extraInfo)
                    mergeLog.Merge(ret)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Stores the site so both TestEntry overrides can reach it.
        ''' </summary>
        Public Sub New(ByVal s As Site)
            MyBase.New()
            _site = s
        End Sub
    End Class

    ''' <summary>
    ''' Shown by DisplayCancellationReasons when the site cancels removing a microgrid. Both
    ''' managers are shared by all instances of the form.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER,
                                                                            GraphicalMessageManager.Style.OK,
                                                                            New Drawing.Size(500, 125),
                                                                            Nothing,
                                                                            "",
                                                                            "",
                                                                            -1,
                                                                            True,
                                                                            False,
                                                                            "Deletion Failed")
    ''' <summary>
    ''' Shown when the site cancels adding a microgrid.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER,
                                                                            GraphicalMessageManager.Style.OK,
                                                                            New Drawing.Size(500, 125),
                                                                            Nothing,
                                                                            "",
                                                                            "",
                                                                            -1,
                                                                            True,
                                                                            False,
                                                                            "Addition Failed")

    ''' <summary>
    ''' Empty list that the grid is rebound to on close, detaching it from the site's list. It is
    ''' also passed as the second source argument in RebindMicrogridGrid.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MG_SRC As UIDObservableKeyedBindingList(Of Microgrid) = New UIDObservableKeyedBindingList(Of Microgrid)()

    ''' <summary>
    ''' Tooltip texts keyed by column name, filled once by the shared constructor and read by the
    ''' MouseMove handler.
    ''' </summary>
    Private Shared ReadOnly MG_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Created in OnLoad outside design mode and closed in OnFormClosed. It stays Nothing if OnLoad
    ''' skipped it, hence the null check on close.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Fills the column descriptions once per type. The dictionary is assigned before
    ''' AddEntityColumnDescriptions so that call adds the entity columns, described with the word
    ''' "microgrid", to the same instance.
    ''' </summary>
    Shared Sub New()
        Dim descriptions As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        descriptions.Add("SpinningReserveCol", Microgrid.SpinningReserveDescription)
        descriptions.Add("MinRunningFossilGensCol", Microgrid.MinRunningFossilGeneratorsDescription)
        descriptions.Add("FixedVolCol", Microgrid.FixedVolumeDescription)
        descriptions.Add("AvgFixedLoadCol", "The time weighted average of all fixed loads in the microgrid (excluding any loads in complex design options).")
        descriptions.Add("FixedWeightCol", Microgrid.FixedWeightDescription)
        descriptions.Add("FixedCostCol", Microgrid.FixedCostDescription)

        MG_PROP_DESC = descriptions

        AddEntityColumnDescriptions(MG_PROP_DESC, "microgrid")
    End Sub

    ''' <summary>
    ''' Leaves the form with no site. RebindMicrogridGrid and the site handlers read mySite.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mySite = Nothing
    End Sub

    ''' <summary>
    ''' The remaining constructors pass their arguments to the base form and then build the
    ''' controls.
    ''' </summary>
    Public Sub New(ByVal s As Site)
        MyBase.New(s)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form)
        MyBase.New(s, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Base indicators come first, then the diagram's, then the grid's row errors. All of them are
    ''' merged into the same log, which is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ucCurrMGDiagram.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Order matters: the grid is initialized before binding, and the notes editor is tied to the
    ''' "Notes" column only after binding. Design mode skips everything, because no site data exists
    ''' there.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridMicrogrids, True, True)

            RebindMicrogridGrid()
            ucCurrMGDiagram.ResetToolTip(Me.toolTip)

            LoadTabLayout()

            _notesBinder = New FlexGridNoteEditorTie(gridMicrogrids, "Notes")
        End If
    End Sub

    ''' <summary>
    ''' Writes the docking layout to the UI configuration after the base closing logic.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        SaveTabLayout()
    End Sub

    ''' <summary>
    ''' The SelChange handler is removed first, so any selection changes caused by rebinding to the
    ''' empty list no longer reach the diagram.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RemoveHandler gridMicrogrids.SelChange, AddressOf gridMicrogrids_SelChange

        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridMicrogrids,
                                               EMPTY_MG_SRC,
                                               EMPTY_MG_SRC,
                                               AddressOf list_SortApplied(Of Microgrid))

        If _notesBinder IsNot Nothing Then
            _notesBinder.Close()
        End If
    End Sub


    ''' <summary>
    ''' Stores the current layout in the UI configuration before the base save runs.
    ''' </summary>
    Protected Overrides Sub OnBeforeSaveChanges()
        MyBase.OnBeforeSaveChanges()

        SaveTabLayout()
    End Sub

    ''' <summary>
    ''' Reads the layout stored under "frmMGListing:TabLayout". No configuration or no entry leaves
    ''' the default layout. Any exception while applying it is swallowed, so a bad stored layout
    ''' cannot stop the form from opening.
    ''' </summary>
    Protected Sub LoadTabLayout()
        Try
            Dim uiSavedData As CustomSavedData = Utilities.UIConfiguration
            Dim lastEntry = uiSavedData?.ConfigurationEntry(NameOf(frmMGListing) & ":TabLayout")
            If lastEntry Is Nothing Then Exit Sub
            C1Common.Command.UtilFuncs.ApplyDockingTabLayout(Me, lastEntry.ToString())
        Catch
            'An error should not prevent us from opening the form.
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the same key LoadTabLayout reads. With no UI configuration, nothing is saved.
    ''' </summary>
    Protected Sub SaveTabLayout()
        Dim uiSavedData As CustomSavedData = Utilities.UIConfiguration
        If uiSavedData IsNot Nothing Then
            uiSavedData.ConfigurationEntry(NameOf(frmMGListing) & ":TabLayout") = C1Common.Command.UtilFuncs.ExtractDockingTabLayout(Me)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateAllErrorIndicators: clears the base, diagram and grid row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ucCurrMGDiagram.ClearErrorIndicators()
        ClearRowErrors(gridMicrogrids, True, False)
    End Sub

    ''' <summary>
    ''' Subscribes to each microgrid of the site. Water networks are not subscribed here.
    ''' </summary>
    Protected Overrides Sub AddSiteHandlers()
        MyBase.AddSiteHandlers()

        If (mySite IsNot Nothing) Then
            For Each mg As Microgrid In mySite.Microgrids
                AddMicrogridHandlers(mg)
            Next
        End If
    End Sub

    Protected Overrides Sub RemoveSiteHandlers()
        MyBase.RemoveSiteHandlers()

        If (mySite IsNot Nothing) Then
            For Each mg As Microgrid In mySite.Microgrids
                RemoveMicrogridHandlers(mg)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Overridable, and Nothing is ignored. Calls must pair with RemoveMicrogridHandlers:
    ''' EditMicrogrid and the wizard selection handler remove and re-add around the wizard so the
    ''' same microgrid is not subscribed twice.
    ''' </summary>
    Protected Overridable Sub AddMicrogridHandlers(ByVal mg As Microgrid)
        If mg IsNot Nothing Then
            AddAllAffiliatedValueEvents(mg, Me)
            ' The listing's bound name and notes cells change these, which the checks and tasks read.
            AddAllValueChangeEvents(mg, Me, "StringID", "Notes")
        End If
    End Sub
    ''' <summary>
    ''' Exact mirror of AddMicrogridHandlers, including the "StringID" and "Notes" value events.
    ''' </summary>
    Protected Overridable Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)
        If mg IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(mg, Me)
            RemoveAllValueChangeEvents(mg, Me, "StringID", "Notes")
        End If
    End Sub

    ''' <summary>
    ''' Water networks get only the affiliated value events, with no per-property subscriptions.
    ''' </summary>
    Protected Overridable Sub AddWaterNetworkHandlers(ByVal wn As WaterNetwork)
        If wn IsNot Nothing Then
            AddAllAffiliatedValueEvents(wn, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveWaterNetworkHandlers(ByVal wn As WaterNetwork)
        If wn IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(wn, Me)
        End If
    End Sub

    ''' <summary>
    ''' The six computed columns are unbound, so any undo stack change invalidates them to make the
    ''' grid read fresh values.
    ''' </summary>
    Protected Overrides Sub OnUndoStackChanged(ByVal e As EventArgs)
        MyBase.OnUndoStackChanged(e)
        PerformColumnInvalidations()
    End Sub

    ''' <summary>
    ''' Ends any open cell edit before the columns are invalidated after a redo.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridMicrogrids.FinishEditing()
        PerformColumnInvalidations()
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridMicrogrids.FinishEditing()
        PerformColumnInvalidations()
    End Sub

    ''' <summary>
    ''' These are the unbound columns served by GetUnboundValue. Invalidating them makes the grid
    ''' request their values again.
    ''' </summary>
    Private Sub PerformColumnInvalidations()
        gridMicrogrids.Cols("SpinningReserveCol").Invalidate()
        gridMicrogrids.Cols("MinRunningFossilGensCol").Invalidate()
        gridMicrogrids.Cols("FixedVolCol").Invalidate()
        gridMicrogrids.Cols("FixedWeightCol").Invalidate()
        gridMicrogrids.Cols("FixedCostCol").Invalidate()
        gridMicrogrids.Cols("AvgFixedLoadCol").Invalidate()
    End Sub

    ''' <summary>
    ''' Ensures a per-microgrid entry exists under "Diagram:" plus the microgrid's GUID, so
    ''' ApplyDiagramConfig then finds a CustomSavedData for it.
    ''' </summary>
    Private Sub AssertDiagramConfig(ByVal forMG As Microgrid)
        If forMG IsNot Nothing Then
            Dim uiSavedData As CustomSavedData = Utilities.UIConfiguration
            If uiSavedData IsNot Nothing Then
                Dim diagramName = "Diagram:" & forMG.GUID.ToString()
                If uiSavedData.ConfigurationEntry(diagramName) Is Nothing Then
                    uiSavedData.ConfigurationEntry(diagramName) = New CustomSavedData()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' TryCast yields Nothing when the stored entry is not a CustomSavedData, and that Nothing is
    ''' passed on to the diagram.
    ''' </summary>
    Private Sub ApplyDiagramConfig(ByVal forMG As Microgrid)
        If forMG IsNot Nothing Then
            Dim uiSavedData As CustomSavedData = Utilities.UIConfiguration
            If uiSavedData IsNot Nothing Then
                Dim diagramName = "Diagram:" & forMG.GUID.ToString()
                ucCurrMGDiagram.ApplyDiagramConfig(TryCast(uiSavedData.ConfigurationEntry(diagramName), CustomSavedData))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exactly one selected row shows that microgrid. Zero or several rows give Nothing and disable
    ''' the diagram; for example, selecting two rows clears the diagram. The diagram is
    ''' re-initialized only when the choice differs from its current microgrid, so reselecting the
    ''' same row keeps its state.
    ''' </summary>
    Private Sub SetDiagramMicrogrid()
        Dim selectedGridMGs As IReadOnlyCollection(Of Microgrid) = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)

        Dim setMG As Microgrid = (If(selectedGridMGs.Count = 1, selectedGridMGs.First, Nothing))
        If setMG IsNot ucCurrMGDiagram.Microgrid Then
            ucCurrMGDiagram.Initialize(setMG)
            ucCurrMGDiagram.Enabled = (setMG IsNot Nothing)
            ' The entry is asserted before it is applied, so a microgrid shown for the first time
            ' gets a stored configuration.
            AssertDiagramConfig(setMG)
            ApplyDiagramConfig(setMG)
        End If
    End Sub

    ''' <summary>
    ''' Initializing with Nothing and then with the same microgrid makes the diagram re-initialize
    ''' for the microgrid it already shows.
    ''' </summary>
    Private Sub SetDiagramWaterNetwork()
        Dim mg As Microgrid = ucCurrMGDiagram.Microgrid
        ucCurrMGDiagram.Initialize(Nothing)
        ucCurrMGDiagram.Initialize(mg)
    End Sub

    Private Sub gridMicrogrids_SelChange(sender As Object, e As System.EventArgs) Handles gridMicrogrids.SelChange
        SetDiagramMicrogrid()
    End Sub

    ''' <summary>
    ''' Rebinds the microgrid grid to the latest of the <see cref="Site"/>'s data.
    ''' </summary>
    Private Sub RebindMicrogridGrid()
        ' Binds the grid to the site's live microgrid list, with sort changes routed to
        ' list_SortApplied.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridMicrogrids,
                                               mySite.Microgrids,
                                               EMPTY_MG_SRC,
                                               AddressOf list_SortApplied(Of Microgrid))
    End Sub

    ''' <summary>
    ''' A moved model is treated as a property change of the site through the base handler.
    ''' </summary>
    Private Sub mySite_MovedModel(sender As DRANONO.SystemOfSystems, args As MovedListItemWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.MovedModel
        MyBase.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub mySite_MoveModelCanceled(sender As DRANONO.SystemOfSystems, args As MoveListItemCanceledEventArgs(Of DRANONO.Model)) Handles mySite.MoveModelCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Gets the unbound values for the Microgrid flexgrid
    ''' </summary>
    ''' <param name="sender">the sender of this event</param>
    ''' <param name="e">the arguments</param>
    Private Sub gridMicrogrids_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridMicrogrids.GetUnboundValue
        ' Column indexes are looked up by name on each call. Only the six computed columns are
        ' answered; any other column leaves e.Value untouched. The average fixed load is the
        ' Second element of FixedLoadValues.
        Dim spinningReserveCol As Integer = gridMicrogrids.Cols("SpinningReserveCol").Index
        Dim minRunningFossilCol As Integer = gridMicrogrids.Cols("MinRunningFossilGensCol").Index
        Dim fixedVolCol As Integer = gridMicrogrids.Cols("FixedVolCol").Index
        Dim fixedWeightCol As Integer = gridMicrogrids.Cols("FixedWeightCol").Index
        Dim fixedCostCol As Integer = gridMicrogrids.Cols("FixedCostCol").Index
        Dim avgFixedLoadCol As Integer = gridMicrogrids.Cols("AvgFixedLoadCol").Index
        Dim mg As Microgrid = GetBoundRowItem(Of Microgrid)(gridMicrogrids, e.Row)

        If e.Col = spinningReserveCol Then
            e.Value = mg.SpinningReserve
        ElseIf e.Col = minRunningFossilCol Then
            e.Value = mg.MinRunningFossilGenerators
        ElseIf e.Col = fixedVolCol Then
            e.Value = mg.FixedVolume
        ElseIf e.Col = fixedWeightCol Then
            e.Value = mg.FixedWeight
        ElseIf e.Col = fixedCostCol Then
            e.Value = mg.FixedCost
        ElseIf e.Col = avgFixedLoadCol Then
            e.Value = mg.FixedLoadValues.Second
        End If

    End Sub

    ''' <summary>
    ''' Sets the unbound values for the Microgrid flexgrid
    ''' </summary>
    ''' <param name="sender">the sender of this event</param>
    ''' <param name="e">the arguments</param>
    Private Sub gridMicrogrids_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridMicrogrids.SetUnboundValue
        ' Only the spinning reserve and minimum running fossil generator columns are written back;
        ' other columns are ignored.
        Dim spinningReserveCol As Integer = gridMicrogrids.Cols("SpinningReserveCol").Index
        Dim minRunningFossilCol As Integer = gridMicrogrids.Cols("MinRunningFossilGensCol").Index
        Dim mg As Microgrid = GetBoundRowItem(Of Microgrid)(gridMicrogrids, e.Row)
        ' A cleared cell is refused: the microgrid keeps its value, which the cell shows again.
        If String.IsNullOrWhiteSpace(CStr(e.Value)) Then Return

        If e.Col = spinningReserveCol Then
            ' The cell shows a percentage, so the trailing "%" and spaces are trimmed and the
            ' value is divided by 100. For example, "15 %" becomes "15", stored as 0.15.
            Dim str As String = (e.Value.ToString()).TrimEnd("%"c, " "c)
            mg.SpinningReserve = CDbl(str) / 100
        ElseIf e.Col = minRunningFossilCol Then
            mg.MinRunningFossilGenerators = CUInt(e.Value)
        End If

    End Sub

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes, and Delete removes the selected microgrids. Each helper
    ''' decides whether the key counts as handled.
    ''' </summary>
    Private Sub gridMicrogrids_KeyDown(sender As Object, e As KeyEventArgs) Handles gridMicrogrids.KeyDown
        Dim ctrlPressed As Boolean = e.Control

        ' Do the proper actions based on what control key is pressed down.
        If ctrlPressed AndAlso e.KeyCode = Keys.C Then ' Do a copy.
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlPressed AndAlso e.KeyCode = Keys.V Then ' Do a paste.
            PasteSelectedItemsFromClipboard(e)
        ElseIf (e.KeyCode = Keys.Delete) Then 'Delete is pressed. Delete microgrid(s).
            DeleteSelectedItems(e)
        End If
    End Sub
    ''' <summary>
    ''' The key counts as handled only when at least one microgrid was deleted. The type name, with
    ''' each word capitalized, is used in the helper's messages.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, Microgrid)(gridMicrogrids,
                            mySite.Microgrids, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of Microgrid)("Name")), mySite.GetTypeAndIDString(), Nothing, False) > 0
    End Sub

    ''' <summary>
    ''' Pastes into the site's microgrid list with paste errors reported through MMPasteErrors. The
    ''' key is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, Microgrid)(mySite.Microgrids, gridMicrogrids,
                                            True, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of Microgrid)("Name")),
                                            mySite.GetTypeAndIDString(), MMPasteErrors, mySite)

        e.Handled = True
    End Sub

    ''' <summary>
    ''' With nothing selected, Ctrl+C is left unhandled and passes on to the grid.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim items As Common.Collections.IReadOnlyCollection(Of Microgrid) = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, True)
        If items.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(items, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The grid's own row move is cancelled, and the move is made in the site list instead. Grid
    ''' rows are converted to list indexes by subtracting the fixed rows; for example, with 1 fixed
    ''' row, dragging row 3 to row 1 calls Move(2, 0).
    ''' </summary>
    Private Sub gridMicrogrids_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridMicrogrids.BeforeDragRow
        e.Cancel = True
        Dim firstFixed As Integer = gridMicrogrids.Rows.Fixed
        mySite.Microgrids.Move(e.Row - firstFixed, e.Position - firstFixed)
    End Sub

    ''' <summary>
    ''' Carries sort undo state from BeforeGridSort to AfterGridSort, so the two sort handlers work
    ''' as a pair.
    ''' </summary>
    Private _mgSortUndo As UndoableSort(Of Microgrid)
    Private Sub gridMicrogrids_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridMicrogrids.BeforeSort
        UtilFuncs.BeforeGridSort(gridMicrogrids, _mgSortUndo, "microgrid", gridMicrogrids.Cols(e.Col).Caption)
    End Sub

    Private Sub gridMicrogrids_AfterSort(sender As Object, e As SortColEventArgs) Handles gridMicrogrids.AfterSort
        AfterGridSort(gridMicrogrids, _mgSortUndo)
    End Sub

    ''' <summary>
    ''' Runs MyDataTester.Test for the bound microgrids through UpdateRowErrors, merges that result
    ''' into errLog, and returns it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of Microgrid)(gridMicrogrids,
                                            AddressOf frmMGListing.MyDataTester.Test, True, False))
    End Function

    ''' <summary>
    ''' Each added model is cast to both types. The cast that does not match gives Nothing, and that
    ''' handler does nothing. Invoke runs both handlers on the form's thread.
    ''' </summary>
    Private Sub mySite_AddedModel(sender As DRANONO.SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
        Me.Invoke(Sub() OnAddedMicrogrid(TryCast(args.Item, Microgrid), CType(args, UndoPackEventArgs).UndoPack))
        Me.Invoke(Sub() OnAddedWaterNetwork(TryCast(args.Item, WaterNetwork), CType(args, UndoPackEventArgs).UndoPack))
    End Sub

    Private Sub mySite_RemovedModel(sender As DRANONO.SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.RemovedModel
        Me.Invoke(Sub() OnRemovedMicrogrid(TryCast(args.Item, Microgrid), CType(args, UndoPackEventArgs).UndoPack))
        Me.Invoke(Sub() OnRemovedWaterNetwork(TryCast(args.Item, WaterNetwork), CType(args, UndoPackEventArgs).UndoPack))
    End Sub

    ''' <summary>
    ''' A new microgrid is subscribed, its undo pack is pushed onto the form's stack, and the
    ''' diagram selection is refreshed.
    ''' </summary>
    Private Sub OnAddedMicrogrid(ByVal mg As Microgrid, ByVal undos As IUndoPack)
        If mg IsNot Nothing Then
            AddMicrogridHandlers(mg)
            Me(False, True, True, True) = True
            UndoStack.Push(undos)
            Call SetDiagramMicrogrid()
        End If
    End Sub

    ''' <summary>
    ''' A removed microgrid is unsubscribed and its undo pack pushed. The diagram selection is not
    ''' re-evaluated here.
    ''' </summary>
    Private Sub OnRemovedMicrogrid(ByVal mg As Microgrid, ByVal undos As IUndoPack)
        If mg IsNot Nothing Then
            RemoveMicrogridHandlers(mg)
            Me(False, True, True, True) = True
            UndoStack.Push(undos)
        End If
    End Sub

    ''' <summary>
    ''' Only cancelled microgrid additions are reported; other model types are ignored.
    ''' </summary>
    Private Sub mySite_AddModelCanceled(sender As DRANONO.SystemOfSystems, args As ModifyListCanceledEventArgs(Of DRANONO.Model)) Handles mySite.AddModelCanceled
        If TypeOf (args.Item) Is Microgrid Then
            DisplayCancellationReasons(args, MMAddFailed, True)
            Me(False, True, False, True) = True
        End If
    End Sub

    ''' <summary>
    ''' The diagram is re-initialized only when the water network is in the site's models.
    ''' </summary>
    Private Sub OnAddedWaterNetwork(ByVal wn As WaterNetwork, ByVal undos As IUndoPack)
        If wn IsNot Nothing Then
            AddWaterNetworkHandlers(wn)
            Me(False, True, True, True) = True
            If mySite.Models.Contains(wn) Then
                SetDiagramWaterNetwork()
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the water network is still listed in the site's models, the diagram is only flagged to
    ''' rebuild, not re-initialized.
    ''' </summary>
    Private Sub OnRemovedWaterNetwork(ByVal wn As WaterNetwork, ByVal undos As IUndoPack)
        If wn IsNot Nothing Then
            RemoveWaterNetworkHandlers(wn)
            Me(False, True, True, True) = True
            If mySite.Models.Contains(wn) Then
                ucCurrMGDiagram.NeedsRebuild = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports a cancelled microgrid removal with MMRemoveFailed; other model types are ignored.
    ''' </summary>
    Private Sub mySite_RemoveMicrogridCanceled(sender As DRANONO.SystemOfSystems, args As ModifyListCanceledEventArgs(Of DRANONO.Model)) Handles mySite.RemoveModelCanceled
        If TypeOf (args.Item) Is Microgrid Then
            DisplayCancellationReasons(args, MMRemoveFailed, True)
            Me(False, True, False, True) = True
        End If
    End Sub

    ''' <summary>
    ''' A button click in the name cell opens the wizard for that row's microgrid.
    ''' </summary>
    Private Sub gridMicrogrids_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridMicrogrids.CellButtonClick
        If e.Col = gridMicrogrids.Cols("StringID").Index Then
            EditMicrogrid(GetBoundRowItem(Of Microgrid)(gridMicrogrids, e.Row))
        End If
    End Sub

    ''' <summary>
    ''' Shows the MG_PROP_DESC descriptions as tooltips over the grid's columns.
    ''' </summary>
    Private Sub gridMicrogrids_MouseMove(sender As Object, e As MouseEventArgs) Handles gridMicrogrids.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridMicrogrids, MG_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Opens the wizard for one microgrid. The form's handlers are removed while the wizard runs
    ''' and re-added afterwards. Changes are recorded on a separate undo stack and merged into the
    ''' form's stack afterwards, unless the dialog returns Ignore.
    ''' </summary>
    Private Sub EditMicrogrid(ByVal mg As Microgrid)
        If mg Is Nothing Then Exit Sub

        RemoveMicrogridHandlers(mg)

        Dim newUndoStack As New UndoStack()
        Dim dr As DialogResult = DialogResult.None
        ' The wizard gets the new undo stack together with the form's change saver, change
        ' detector, UI configuration and the parent's solver runner, if any.
        Using mgWizFrm As frmMicrogridWizardMain = New frmMicrogridWizardMain(mg, New SubformUtilities(newUndoStack, Utilities.ChangeSaver, Utilities.ChangeDetector, UtilFuncs.GetParentSubformUtilites(Me)?.SolverRunner, Utilities.UIConfiguration))
            mgWizFrm.BottomDockVisible = ParentAppForm().BottomDockVisible
            AddHandler mgWizFrm.SelectedMicrogridChanged, AddressOf mgWizFrm_SelectedMicrogridChanged

            ' The form's undo stack is disabled while the dialog is open. Finally restores its
            ' previous state even if ShowDialog throws.
            Dim isEnabled As Boolean = myUndoStack.Enabled
            myUndoStack.Enabled = False
            Try
                dr = mgWizFrm.ShowDialog()
            Finally
                myUndoStack.Enabled = isEnabled
            End Try
        End Using

        AddMicrogridHandlers(mg)

        ' On Ignore, the wizard's undo history is dropped. Otherwise its redos are cleared and its
        ' undos merged into the form's stack.
        If dr <> DialogResult.Ignore Then
            newUndoStack.ClearRedos()
            UndoStack.Merge(newUndoStack)
        End If
        Me(False, True, True, True) = True
        gridMicrogrids.Invalidate()
    End Sub

    ''' <summary>
    ''' The wizard can move between microgrids. The one it leaves gets the form's handlers back and
    ''' the one it enters loses them, keeping the pairing EditMicrogrid set up. The grid row then
    ''' follows the wizard's choice.
    ''' </summary>
    Private Sub mgWizFrm_SelectedMicrogridChanged(sender As Object, args As ModifiedValueEventArgs(Of Microgrid))
        AddMicrogridHandlers(args.OldValue)
        RemoveMicrogridHandlers(args.NewValue)
        Dim newMG = args.NewValue
        ' Looks up the index by reference in Site.Microgrids. Grid row = index + fixed rows, so index
        ' 2 with 1 fixed row selects row 3. Not found (-1) clears the row.
        Dim mgIndex = mySite.Microgrids.IndexOf(newMG, ReferenceEqualityComparer(Of Microgrid).INSTANCE)
        gridMicrogrids.Row = If(mgIndex = -1, -1, mgIndex + gridMicrogrids.Rows.Fixed)
    End Sub

    ''' <summary>
    ''' Copies the value of the current row's microgrid in column forCol to the selected microgrids
    ''' through the shared helper. li is the source microgrid's index in the site list.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of Microgrid, ValT), ByVal specSet As Action(Of Microgrid, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of Microgrid)(gridMicrogrids, gridMicrogrids.Row), mySite.Microgrids,
                        gridMicrogrids.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the minimum running fossil generators, spinning reserve and notes down the selection.
    ''' Every setter records into mgUndos, and that pack is pushed once, so one undo reverts the
    ''' whole copy.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyDown.Click
        Dim primary As Microgrid = GetBoundRowItem(Of Microgrid)(gridMicrogrids, gridMicrogrids.Row)
        If primary IsNot Nothing Then
            Dim selected As CellRange = gridMicrogrids.Selection
            Dim minRunFossilCol As Integer = gridMicrogrids.Cols("MinRunningFossilGensCol").Index
            Dim spinResCol As Integer = gridMicrogrids.Cols("SpinningReserveCol").Index
            Dim notesCol As Integer = gridMicrogrids.Cols("Notes").Index
            Dim mgIndex As Integer = Site.Microgrids.IndexOf(primary)

            Dim mgUndos As New UndoPack("Copy all selected items from " & primary.GetTypeAndIDString() & " down to all grids below.", ICompoundUndoable.BehaviorType.Sequential)
            DoCopyDown(Of UInteger)(minRunFossilCol, mgIndex, Function(spec) spec.MinRunningFossilGenerators, Sub(spec, val) spec.MinRunningFossilGenerators(mgUndos) = val)
            DoCopyDown(Of Double)(spinResCol, mgIndex, Function(spec) spec.SpinningReserve, Sub(spec, val) spec.SpinningReserve(mgUndos) = val)
            DoCopyDown(Of String)(notesCol, mgIndex, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(mgUndos) = val)
            UndoStack.Push(mgUndos)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past the
    ''' name column. For example, with StringID at index 1, a selection ending at column 1 cancels
    ''' the menu.
    ''' </summary>
    Private Sub cmsMGs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsMGs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridMicrogrids)
        If Not e.Cancel Then
            Dim selRect As CellRange = gridMicrogrids.Selection

            ' If the selection doesn't reach past the ID column.
            If selRect.c2 <= gridMicrogrids.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
