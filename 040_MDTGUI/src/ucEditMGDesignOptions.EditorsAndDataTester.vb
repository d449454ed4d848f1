Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Wizard.GUI

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl
    ''' <summary>
    ''' Each editor is created once per control instance and, being ReadOnly, the field always
    ''' refers to that same control for the life of this user control.
    ''' </summary>
    Private ReadOnly _dTankEditor As New ucDieselTankSelector
    Private ReadOnly _pTankEditor As New ucPropaneTankSelector
    Private ReadOnly _tSpecEditor As New ucTransformerSpecSelector(False)
    Private ReadOnly _dtSpecEditor As New ucDieselTankSpecSelector(False)
    Private ReadOnly _ptSpecEditor As New ucPropaneTankSpecSelector(False)
    Private ReadOnly _lSpecEditor As New ucLineSpecSelector(False)
    Private ReadOnly _lineSelector As New ucLineSelector
    Private ReadOnly _swSpecEditor As New ucSwitchSpecSelector(False)
    Private ReadOnly _dgSpecEditor As New ucDieselGenSpecSelector(False)
    Private ReadOnly _pgSpecEditor As New ucPropaneGenSpecSelector(False)
    ''' <summary>
    ''' The three thermal load selector fields each hold a separate instance of the same control
    ''' type.
    ''' </summary>
    Private ReadOnly _dgThermLoadSelector As New ucThermalLoadSelector
    Private ReadOnly _pgThermLoadSelector As New ucThermalLoadSelector
    Private ReadOnly _ngSpecEditor As New ucNatGasGenSpecSelector(False)
    Private ReadOnly _ngThermLoadSelector As New ucThermalLoadSelector
    Private ReadOnly _wgSpecEditor As New ucWindGenSpecSelector(False)
    Private ReadOnly _hgSpecEditor As New ucHydroGenSpecSelector(False)
    Private ReadOnly _batSpecEditor As New ucBatterySpecSelector(False)
    Private ReadOnly _invSpecEditor As New ucInverterSpecSelector(False)
    Private ReadOnly _upsSpecEditor As New ucUPSSpecSelector(False)
    Private ReadOnly _sgSpecEditor As New ucSolarGenSpecSelector(False)
    Private ReadOnly _sgSResourceEditor As New ucSolarResourceSelector
    Private ReadOnly _wgWResourceEditor As New ucWindResourceSelector
    Private ReadOnly _hgHResourceEditor As New ucHydroResourceSelector
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    ''' <summary>
    ''' Two separate node selector instances of the same type, one per field.
    ''' </summary>
    Private ReadOnly _lineNodeEditor As New ucNodeSelector
    Private ReadOnly _breakNodeEditor As New ucNodeSelector

#Region "Property Grid Description Map"

    ''' <summary>
    ''' Maps each grid to a read-only string-to-string description table; 20 is only an initial
    ''' capacity, and the dictionary grows past it.
    ''' </summary>
    Private ReadOnly _descPropMap As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(20)

#End Region

#Region "Tier 4 Fields"

#Region "Stored Thermal Data Fields"

    ''' <summary>
    ''' Initial capacity of 10 is a sizing hint only; the list grows as entries are added.
    ''' </summary>
    Private ReadOnly _knownStoredThermalConfigs As New List(Of StoredTierLoadConfiguration)(10)

#End Region

#End Region

#Region "Tier 5 Fields"

    Private ReadOnly _sectSelector As New ucLoadSectionSelector(False)

#End Region

#Region "Note Binders"

    ''' <summary>
    ''' Initial capacity of 15 is a sizing hint, not a limit on the number of binders.
    ''' </summary>
    Private ReadOnly _notesBinders As New List(Of FlexGridNoteEditorTie)(15)

#End Region

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first, so any designer-created grid the map is keyed by
        ' already exists when the map is built.
        BuildPropDescMap()
    End Sub

    ''' <summary>
    ''' Checks data validity using standard <see cref="Entity.VerifyUsability(Log)"/> tests.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' Microgrid fixed at construction; both TestEntry overrides test this instance rather than
        ''' anything reached through their arguments.
        ''' </summary>
        Private ReadOnly _mg As Microgrid

        ''' <summary>
        ''' Performs error checking tests on a <see cref="WizardTreeEntry"/>.
        ''' </summary>
        ''' <param name="entry">The <see cref="WizardTreeEntry"/> to test.</param>
        ''' <param name="mgr">The <see cref="WizardTreeManager"/> used to access error testers.</param>
        ''' <returns>The <see cref="Log"/> with the result of the test.</returns>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' Delegates to the shared ErrorTest with the stored microgrid, so the same check can
            ' also be run without a tester instance.
            Return ErrorTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Perform error tests on a <see cref="Microgrid"/> relative to this section of the GUI.
        ''' </summary>
        ''' <param name="entry">
        ''' Every <see cref="WizardTreeEntry"/> has data binding information associated with it.
        ''' The <see cref="WizardTreeEntry"/> is necessary to create the <see cref="Log"/> that will
        ''' be returned from this method. 
        ''' </param>
        ''' <param name="mg">The <see cref="Microgrid"/> to test.</param>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            ' With no design options the loop body never runs, and an empty log is returned.
            Dim result As New Log
            ' The loop index serves both to fetch the option and as the row position for
            ' navigation, so it relies on the grid rows following the DesignOptions order.
            For designOptIndex As Integer = 0 To mg.DesignOptions.Count - 1
                Dim opt As MicrogridDesignOption = mg.DesignOptions(designOptIndex)
                Dim optLog As Log = Test(opt)
                ' The option's index is the first argument; for the third option, index 2 yields a
                ' navigation built with 2, Nothing and 0.
                Dim rowColNav As New C1FlexGridRowColNavigation(designOptIndex, Nothing, 0)
                ' Tags the option's own log with the tree entry and a pair naming the
                ' "gridDesOpts" grid and this row's navigation.
                DataTester.UpdateUserData(optLog, entry,
                                          New Pair(Of String, BasicNavigation)("gridDesOpts", rowColNav))
                ' Merging after tagging means each option's tag is applied only to that option's
                ' entries, not to entries already gathered in result.
                result.Merge(optLog)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Performs error checking tests on a <see cref="MicrogridDesignOption"/>.
        ''' </summary>
        ''' <param name="opt">A <see cref="MicrogridDesignOption"/> to be tested.</param>
        ''' <returns>A <see cref="Log"/> with the results of the test.</returns>
        Public Shared Function Test(opt As MicrogridDesignOption) As Log
            ' Starts with no existing log, so the returned log holds only what the option's own
            ' usability check reports.
            Return opt.VerifyUsability(Nothing)
        End Function
        ''' <summary>
        ''' Each per-type overload below returns the entity's own usability check with no starting
        ''' log; overload resolution picks the one matching the argument's declared type.
        ''' </summary>
        Public Shared Function Test(l As Line) As Log
            Return l.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(t As Transformer) As Log
            Return t.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(t As DieselTank) As Log
            Return t.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(t As PropaneTank) As Log
            Return t.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(t As ThermalLoad) As Log
            Return t.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(sw As Switch) As Log
            Return sw.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(n As Node) As Log
            Return n.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(bdo As BusDesignOption) As Log
            ' A log is pre-filled here instead of passing Nothing, so the bus ID check and the
            ' usability check end up in one log.
            Dim fixedLog As New Log
            ' When the option has no bus, the string ID check is skipped and only the usability
            ' check contributes.
            If bdo.Bus IsNot Nothing Then fixedLog.AddEntry(bdo.Bus.CheckStringID())
            Return bdo.VerifyUsability(fixedLog)
        End Function
        Public Shared Function Test(ni As MicrogridDesignOptionNodeInsertion) As Log
            Return ni.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As DieselGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As PropaneGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As NaturalGasGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As SolarGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As WindGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(gen As HydroGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(bat As Battery) As Log
            Return bat.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(inv As Inverter) As Log
            Return inv.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(ups As UninterruptiblePowerSupply) As Log
            Return ups.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(ls As LoadSection) As Log
            Return ls.VerifyUsability(Nothing)
        End Function
        ''' <summary>
        ''' Looks for outstanding TODOs.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)

        End Function

        ''' <summary>
        ''' Looks for outstanding TODOs.
        ''' </summary>
        ''' <param name="entry">The <see cref="WizardTreeEntry"/> being tested.</param>
        ''' <param name="mg">The <see cref="Microgrid"/> that the <paramref name="entry"/> is tied to.</param>
        ''' <returns><see cref="Log"/> containing outstanding TODOs.</returns>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim result As New Log
            For designOptIndex As Integer = 0 To mg.DesignOptions.Count - 1
                Dim opt As MicrogridDesignOption = mg.DesignOptions(designOptIndex)
                ' Resolves to the MicrogridDesignOption overload of TaskTest, not back to this
                ' method, because the argument is an option rather than a tree entry and
                ' microgrid.
                Dim optLog As Log = TaskTest(opt)
                Dim rowColNav As New C1FlexGridRowColNavigation(designOptIndex, Nothing, 0)
                DataTester.UpdateUserData(optLog, entry,
                                          New Pair(Of String, BasicNavigation)("gridDesOpts", rowColNav))
                result.Merge(optLog)
            Next
            Return result
        End Function
        Public Shared Function TaskTest(opt As MicrogridDesignOption) As Log
            Return opt.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(l As Line) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(t As Transformer) As Log
            Return t.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(t As DieselTank) As Log
            Return t.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(sw As Switch) As Log
            Return sw.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(n As Node) As Log
            Return n.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(bdo As BusDesignOption) As Log
            Return bdo.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(ni As MicrogridDesignOptionNodeInsertion) As Log
            Return ni.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(gen As DieselGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(gen As NaturalGasGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(gen As SolarGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(gen As WindGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(gen As HydroGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(bat As Battery) As Log
            Return bat.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(ups As UninterruptiblePowerSupply) As Log
            Return ups.CheckNotesForToDos(Nothing, True)
        End Function
        Public Shared Function TaskTest(ls As LoadSection) As Log
            Return ls.CheckNotesForToDos(Nothing, True)
        End Function
        ''' <summary>
        ''' The microgrid must not be Nothing, because both tests read mg.DesignOptions as their
        ''' first step.
        ''' </summary>
        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub
    End Class

End Class
