' Edits the driver's list of propane generator specifications in a FlexGrid that is bound to
' Driver.INSTANCE.PropaneGeneratorSpecifications. Most columns are plain properties. Performance
' values, start probabilities, start failure MTTR and failure modes instead use shared drop-down
' editors: BeforeEdit loads the editor with the row's spec, and each drop-down's closed handler
' rereads the cell text through GetUnboundValue. Driver add and remove events hook or unhook
' per-spec handlers and push the change's UndoPack. Delete, copy-down and performance resets
' record their changes into UndoPacks. OnLoad binds the grid and attaches handlers, and
' OnFormClosed undoes both, so the two must stay paired.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports Common.Entities.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid

''' <summary>
''' Grid editor form for propane generator specifications. Both constructors build the base form
''' first and only then create the designer controls.
''' </summary>
Public Class frmPropaneGenSpecs
    Inherits MDTForm


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Creates a new <see cref="frmPropaneGenSpecs"/>.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="frmPropaneGenSpecs"/>.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="utils"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        InitializeComponent()

    End Sub

#End Region

#Region " Common Logging Messages "

    ''' <summary>
    ''' These message managers are Shared, so every instance of this form uses the same dialog
    ''' state, including the last recorded response.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                                      New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                                   New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' When WillShow is false the dialog is skipped and the earlier LastResponse still decides, so
    ''' one remembered answer applies to every later capacity change.
    ''' </summary>
    Protected Shared ReadOnly MMChangePerfPropsOnCapChng As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK_CANCEL, _
                                                                                  New Size(500, 125), Nothing, "", "", -1, True, False, "Capacity Changed")

    ''' <summary>
    ''' Follows the same pattern as the capacity prompt. If WillShow is false, the reset proceeds
    ''' only when the last recorded response was Yes.
    ''' </summary>
    Protected Shared ReadOnly MMResetAllPerfProps As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK_CANCEL, _
                                                                           New Size(500, 125), Nothing, "", "", -1, True, False, "Performance Property Reset")

#End Region

#Region " Constants "

    ''' <summary>
    ''' One empty list shared by all instances. While the form is open it is the fallback source,
    ''' and on close it replaces the driver's list so the grid no longer shows the driver's specs.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DGSPEC_SRC As New UIDObservableKeyedBindingList(Of PropaneGeneratorSpec)()
    ''' <summary>
    ''' Mapping of <see cref="PropaneGenerator"/> property (column) names to descriptions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly DGSPEC_PROP_DESC As IDictionary(Of String, String)
#End Region

#Region " Properties "

    ''' <summary>
    ''' Declared WithEvents, so the Handles myDriver.* handlers below fire only while this field is
    ''' set. OnFormClosed sets it to Nothing, which detaches them.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Handed to BeforeGridSort and AfterGridSort around each column sort of the grid.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of PropaneGeneratorSpec)

    ''' <summary>
    ''' One editor instance serves every row. BeforeEdit (through SpecGridBeforeEdit) points it at
    ''' the row being edited, and OnFormClosed closes it.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    ''' <summary>
    ''' Shared performance-value editor. BeforeEdit assigns it the row's spec, and OnLoad sets its
    ''' units and idle-rate tooltip once.
    ''' </summary>
    Private ReadOnly _pvEditor As New ucEditGenPerfVals()

    ''' <summary>
    ''' Shared distribution editor for the start failure MTTR column. Its parameters are in hours.
    ''' </summary>
    Private WithEvents ucDistEdit As New ucEditDistribution()
    ''' <summary>
    ''' Shared start-probability editor. BeforeEdit hands it the row's spec directly.
    ''' </summary>
    Private WithEvents ucStartProbsEdit As New ucEditStartProbs()

    ''' <summary>
    ''' Created only in OnLoad, so the Close call in OnFormClosed relies on the form having loaded.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region " Static Constructors "

    ''' <summary>
    ''' Create the set of <see cref="PropaneGeneratorSpec"/> property descriptions.
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' Keys are grid column names. The finished dictionary is passed to HandleAllToolTip when
        ' the mouse hovers with no button pressed, so a key must match a column name for its text
        ' to appear.
        Dim lDGSpecProp_Desc As Dictionary(Of String, String) = New Dictionary(Of String, String)
        With lDGSpecProp_Desc
            .Add("Capacity", "The maximum amount of power the propane generator can supply (kW).")
            .Add("PerfVals", "The fuel use and efficiency characteristics of this generator.")
            ' The unit says seconds because GetUnboundValue shows StartupTime multiplied by 3600,
            ' while the spec stores hours.
            .Add("StartupTimeCol", FossilGeneratorSpec.StartupTimeDescription & " (sec)")
            .Add("RecoverableHeatRate", FossilGeneratorSpec.RecoverableHeatRateDescription)
            .Add("StartProbabilitiesCol", "The probability of successful startup for this generator on the first and subsequent attempts.")
            .Add("StartFailureMTTRCol", "The mean time to repair for a generator that fails to start.")
        End With

        ' The field is assigned first so the helper calls below add the generic specification,
        ' voltage and failure-mode descriptions into the same dictionary.
        DGSPEC_PROP_DESC = lDGSpecProp_Desc

        AddSpecificationColumnDescriptions(DGSPEC_PROP_DESC, "propane generator")
        AddVoltageColumnDescriptions(DGSPEC_PROP_DESC, "propane generator", Nothing)
        ' The failure-mode description is registered under the "FailModes" column name, the same
        ' name the grid and testers use.
        AddSpecificationFailureModeColumnDescription(DGSPEC_PROP_DESC, "propane generator", "FailModes")

    End Sub

#End Region

#Region " Tasks "

    ''' <summary>
    ''' Factory used by the wizard tree. Each call returns a fresh tester.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester

        Return New MyDataTester

    End Function

    ''' <summary>
    ''' Groups two kinds of checks. ErrorTest and Test find errors, while the TaskTest overloads
    ''' report outstanding to-do tasks. The Shared versions take the driver explicitly, and the
    ''' overrides pass Driver.INSTANCE.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' Runs TestSpecNoFailModes for each spec in the driver's list. The grid name and the
            ' "FailModes" column tell the helper where results belong.
            Return ErrorTestUnreliables(Of PropaneGeneratorSpec)(entry, drv.PropaneGeneratorSpecifications, "gridSpecs",
                                                                 Function(spec As PropaneGeneratorSpec) TestSpecNoFailModes(spec), Nothing, "FailModes")
        End Function

        Protected Shared Function TestSpecNoFailModes(ByVal spec As PropaneGeneratorSpec) As Log
            ' Starts with the generic specification checks, then each propane-specific check
            ' appends to the same Log. The order of calls sets the order of messages in the
            ' result.
            Dim lLog As Log = ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(lLog)
            spec.CheckHasFailureModes(lLog)
            spec.CheckEfficiencyValues(lLog)
            spec.CheckFuelUseValues(lLog)
            spec.CheckStartFailureMTTR(lLog)
            spec.CheckStartProbabilities(lLog)
            spec.CheckHasStartProbabilities(lLog)
            Return lLog
        End Function

        Public Shared Function Test(ByVal l As PropaneGeneratorSpec) As Log
            ' Per-row check used by UpdateRowErrorIndicators. It calls VerifyUsability rather than
            ' the list of checks in TestSpecNoFailModes.
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' Task counterpart of ErrorTest. It takes no per-spec function, only the grid name and
            ' the failure-mode column.
            Return TaskTestUnreliables(Of PropaneGeneratorSpec)(entry, drv.PropaneGeneratorSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(ByVal l As PropaneGeneratorSpec) As Log
            ' Per-spec task check. It reports notes that still hold to-do items.
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

    End Class
#End Region

    ''' <summary>
    ''' Set when the form is activated and cleared on the next application idle, once the generator
    ''' tool strip has been placed.
    ''' </summary>
    Private _needGenBtn As Boolean = False

#Region " EVENT HANDLERS "

    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Base indicators are collected first, then the per-row errors are merged into the same
        ' log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Set up the grid.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' Binds the grid to the driver's list, with the shared empty list as the fallback. The
        ' sort callback is the same one passed again on close.
        RebindGrid(gridSpecs, myDriver.PropaneGeneratorSpecifications, EMPTY_DGSPEC_SRC, AddressOf list_SortApplied(Of PropaneGeneratorSpec))
        ' Each drop-down control gets its editor form and is then set as the Editor of one named
        ' column, so the grid opens it only in that column.
        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' Fuel use is expressed per kW per hour in gallons for this generator type.
        _pvEditor.FuelUtilizationUnits = "Gallons/kW/Hour"
        cddcPerfVals.DropDownForm = _pvEditor
        gridSpecs.Cols("PerfVals").Editor = cddcPerfVals

        ucDistEdit.ParamUnits = "hrs"
        cddcDistEdit.DropDownForm = ucDistEdit
        gridSpecs.Cols("StartFailureMTTRCol").Editor = cddcDistEdit

        cddcStartProbs.DropDownForm = ucStartProbsEdit
        gridSpecs.Cols("StartProbabilitiesCol").Editor = cddcStartProbs

        ' Attaches per-spec handlers to the specs already in the list. Specs added later are
        ' hooked in myDriver_AddedPropaneGeneratorSpecification.
        AddAllPropaneGeneratorSpecHandlers()

        _pvEditor.ZeroRateFuelUseTooltip = "Idle units Gal/Hr"

        ' Links the "Notes" column to a note editor. The link is released in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        ' The two voltage columns get merged headers and shared cell formatting.
        MergeDownAllHeaderCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
        MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Rebinding to the empty list on both sides detaches the grid from the driver's collection
        ' before any handler teardown.
        RebindGrid(gridSpecs, EMPTY_DGSPEC_SRC, EMPTY_DGSPEC_SRC, AddressOf list_SortApplied(Of PropaneGeneratorSpec))

        ' Must run before myDriver is cleared, because RemoveAllPropaneGeneratorSpecHandlers does
        ' nothing when myDriver is Nothing, which would leave handlers on every spec.
        RemoveAllPropaneGeneratorSpecHandlers()
        ' Clearing the WithEvents field unhooks all Handles myDriver.* handlers of this form.
        myDriver = Nothing

        ' Every shared drop-down editor and the notes binder are closed along with the form.
        _fmEditor.Close()
        _pvEditor.Close()
        ucDistEdit.Close()
        ucStartProbsEdit.Close()
        _notesBinder.Close()

    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Clears the row error marks that UpdateRowErrorIndicators set.
        ClearRowErrors(gridSpecs, True, False)

    End Sub

    Protected Sub AddAllPropaneGeneratorSpecHandlers()
        ' The Nothing check matters once the form has closed and myDriver has been cleared.
        If (myDriver IsNot Nothing) Then
            ' Visits every spec in the driver's list and calls AddPropaneGeneratorSpecHandlers on
            ' each.
            Common.Threading.UtilFuncs.ExecuteForEach(Of PropaneGeneratorSpec)(myDriver.PropaneGeneratorSpecifications, AddressOf AddPropaneGeneratorSpecHandlers, 500)
        End If
    End Sub
    Protected Sub RemoveAllPropaneGeneratorSpecHandlers()
        If (myDriver IsNot Nothing) Then
            ' Mirror of the add path. It must visit the same list so every hooked spec is
            ' unhooked.
            Common.Threading.UtilFuncs.ExecuteForEach(Of PropaneGeneratorSpec)(myDriver.PropaneGeneratorSpecifications, AddressOf RemovePropaneGeneratorSpecHandlers, 500)
        End If
    End Sub

    ''' <summary>
    ''' For certain actions, need to finish up the current edit right after an undo or redo, because events can 
    ''' come in after the undo/redo with a major context that should be superceded.
    ''' </summary>
    ''' <param name="e">The event arguments.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        ' Redo needs the same FinishEditing call as undo, for the same reason.
        MyBase.OnAfterRedo(e)

        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)

        MyBase.OnApplicationIdle(e)

        ' The tool strip is moved at idle rather than in the Activated handler itself. The flag
        ' makes the move happen once per activation.
        If (_needGenBtn) Then

            tsGenerator.Visible = True
            ' Moves the generator tool strip to the rightmost position on the parent application
            ' form. Deactivate moves it back.
            PlaceToolStripRightMost(tsGenerator, ParentAppForm())
            _needGenBtn = False

        End If

    End Sub

    Private Sub tsbResetPerf_Click(sender As Object, e As EventArgs) Handles tsbResetPerf.Click

        Dim lLog As Log

        ' The confirmation appears only when the manager will show it. Otherwise the previous
        ' LastResponse decides whether the reset runs.
        If (MMResetAllPerfProps.WillShow) Then

            lLog = New Log(LogCategories.Warning,
                           "This action will change the performance values of all specifications, " &
                           "including any that have been specialized to default values.  Are you " &
                           "sure you want to continue?")
            MMResetAllPerfProps.Show(lLog)

        End If

        If (MMResetAllPerfProps.LastResponse = GraphicalMessageManager.OperationResult.Yes) Then

            ' Every spec's reset is recorded into this one UndoPack.
            Dim resetPack As New UndoPack("Reset all propane generator performance (fuel use and efficiency) values to defaults for the generator capacity.")

            For Each propgenspec As PropaneGeneratorSpec In myDriver.PropaneGeneratorSpecifications

                ' Applies to every spec in the list, including ones whose values were customized.
                Call propgenspec.ResetPerformanceValuesToDefault(resetPack)

            Next

            ' The database is synchronized once, after all specs have been reset.
            myDriver.SynchronizeSpecificationsDB(Nothing)

        End If

    End Sub

    Private Sub HighlightAllUsedSpecRows()

        ' Collects the specs referenced by propane generators on any bus or bus design option.
        Dim lAllUsedSpecs As IReadOnlyCollection(Of PropaneGeneratorSpec) = FindAllUsedBusItemSpecifications(Of PropaneGeneratorSpec, PropaneGenerator)(Function(b As Bus) b.PropaneGenerators,
                                                                                                                                                       Function(bo As BusDesignOption) bo.PropaneGenerators)

        ' Marks the rows of those used specs through the "Highlight" column.
        HighlightAllItemRows(gridSpecs, lAllUsedSpecs, "Highlight")

    End Sub

    Private Sub spec_ChangedCapacity(ByVal sender As GeneratorSpec, ByVal args As ModifiedValueWithUndoEventArgs(Of Double))

        ' The generic property-change handling runs first, whether or not the prompt follows.
        entity_ChangedProp_ForAll(sender, args)

        ' Inside an undo transaction there is no prompt and no reset, so only direct capacity
        ' edits can offer new defaults.
        If (Not myUndoStack.InTransaction) Then

            Dim lPropaneSpec As PropaneGeneratorSpec = DirectCast(sender, PropaneGeneratorSpec)

            If (MMChangePerfPropsOnCapChng.WillShow) Then

                Dim lLog As New Log(LogCategories.Warning, "Would you like to update to the default performance values for " & sender.GetTypeAndIDString() & " as part of this capacity change?")
                MMChangePerfPropsOnCapChng.Show(lLog)

            End If

            If (MMChangePerfPropsOnCapChng.LastResponse = GraphicalMessageManager.OperationResult.Yes) Then
                ' The reset is recorded into the same UndoPack as the capacity change, so both are
                ' undone together.
                lPropaneSpec.ResetPerformanceValuesToDefault(args.UndoPack)
            End If

        End If

    End Sub

    Private Sub gridSpecs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridSpecs.KeyDown

        Dim lCtrl As Boolean = e.Control
        Dim lSpecs As IKeyedCollectionWithUndo(Of Guid, PropaneGeneratorSpec) = myDriver.PropaneGeneratorSpecifications

        If (lCtrl AndAlso (e.KeyCode = Keys.C)) Then
            ' The True argument selects items by whole selected rows. If none exist, the key is
            ' left unhandled so the grid's own copy runs.
            Dim lSelectedItems As IReadOnlyCollection(Of PropaneGeneratorSpec) = GetSelectedBoundRowItems(Of PropaneGeneratorSpec)(gridSpecs, True)

            If (lSelectedItems.Count > 0) Then
                CopyItemsToClipboard(lSelectedItems, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf (lCtrl AndAlso (e.KeyCode = Keys.V)) Then

            ' Paste is always marked handled, even when the clipboard holds nothing usable.
            PasteItemsFromClipboard(lSpecs, gridSpecs, True, "Propane Generator Specifications", String.Empty, MMPasteErrors)
            e.Handled = True

        ElseIf (e.KeyCode = Keys.Delete) Then

            'must handle failure mode delete in spec delete event

            Dim lDeletedDGSpecs As IReadOnlyCollection(Of PropaneGeneratorSpec) = GetSelectedBoundRowItems(Of PropaneGeneratorSpec)(gridSpecs, True)

            ' The selected items are captured before this call removes whole selected rows,
            ' because afterward those rows no longer exist. Failure-mode cleanup happens in the
            ' spec delete event.
            DeleteSelectedItems(gridSpecs, lSpecs, EachWordUpper(GetTypeName(Of PropaneGeneratorSpec)("Name")), String.Empty, Nothing, True)

            ' If nothing was deleted, the Delete key clears the selected cells of the remaining
            ' rows instead.
            If (lDeletedDGSpecs.Count > 0) Then
                e.Handled = True
            Else

                ' Looked up by name each time, so the check still works after columns are moved.
                Dim lStartProbsColIdx As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
                Dim lFailModesColIdx As Integer = gridSpecs.Cols("FailModes").Index
                Dim lStartMTTRColIdx As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index

                '
                'A selection range includes:
                '
                Dim lSelectionRange As CellRange = gridSpecs.Selection
                ' ContainsCol is true when the column lies anywhere in the selected block, not
                ' only when it is the sole column.
                Dim lSelectedStartProbCol As Boolean = lSelectionRange.ContainsCol(lStartProbsColIdx)
                Dim lSelectedFailModesCol As Boolean = lSelectionRange.ContainsCol(lFailModesColIdx)
                Dim lSelectedStartMTTRCol As Boolean = lSelectionRange.ContainsCol(lStartMTTRColIdx)

                '
                'A single column selected
                '
                Dim lMTTRColOnlySelected As Boolean = (lSelectionRange.c1 = lStartMTTRColIdx) AndAlso (lSelectionRange.c2 = lStartMTTRColIdx)
                ' For example, a selection of just the StartProbabilitiesCol column sets this
                ' flag. A block spanning that column and the MTTR column sets neither
                ' single-column flag.
                Dim lStartProbColOnlySelected As Boolean = (lSelectionRange.c1 = lStartProbsColIdx) AndAlso (lSelectionRange.c2 = lStartProbsColIdx)

                ' The False argument returns the specs of rows touched by the cell selection, not
                ' only fully selected rows.
                Dim lSelectionDisplayed As IReadOnlyCollection(Of PropaneGeneratorSpec) = GetSelectedBoundRowItems(Of PropaneGeneratorSpec)(gridSpecs, False)
                ' Stays Nothing when neither the MTTR nor the start-probability column is
                ' selected. That Nothing is then passed on to OnDeleteFromUnreliableGrid.
                Dim lMainPack As UndoPack = Nothing

                If (lSelectedStartMTTRCol OrElse lSelectedStartProbCol) Then

                    If (lMTTRColOnlySelected) Then

                        ' The pack gets a description only when more than one spec is affected.
                        ' For a single spec it is empty.
                        lMainPack = New UndoPack(If(lSelectionDisplayed.Count > 1, "Clear start failure MTTRs from multiple propane generator specifications.", String.Empty))

                    ElseIf (lStartProbColOnlySelected) Then

                        lMainPack = New UndoPack(If(lSelectionDisplayed.Count > 1, "Clear start probabilities from multiple propane generator specifications.", String.Empty))

                    Else

                        ' For example, selecting the MTTR and start-probability columns across
                        ' three rows creates this pack, and both clearing loops below run over
                        ' those three specs.
                        lMainPack = New UndoPack(If(lSelectionDisplayed.Count > 1, "Clear multiple properties from multiple propane generator specifications.", String.Empty))

                    End If

                End If

                'first clear selected values
                If (lSelectedStartMTTRCol) Then

                    For Each spec As PropaneGeneratorSpec In lSelectionDisplayed
                        ' Clearing goes through the pack so it can be undone.
                        spec.StartFailureMTTR(lMainPack) = Nothing
                    Next

                End If
                If (lSelectedStartProbCol) Then
                    For Each spec As PropaneGeneratorSpec In lSelectionDisplayed
                        ' Empties each spec's start-probability list, recorded in the same pack.
                        spec.StartProbabilities.Clear(lMainPack)
                    Next

                End If

                ' Clears the remaining selected cells, including failure modes. It shares
                ' lMainPack, so all clears in this key press belong to one pack.
                OnDeleteFromUnreliableGrid(gridSpecs, lSpecs, "Propane Generator Specification", String.Empty, lMainPack, "FailModes")

                e.Handled = True

            End If

        End If

    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort

        ' Uses the clicked column's caption to describe the sort.
        BeforeGridSort(Of PropaneGeneratorSpec)(gridSpecs, _specSortUndo, "propane generator specification", gridSpecs.Cols(e.Col).Caption)

    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort

        ' Completes the sort record begun in BeforeGridSort.
        AfterGridSort(Of PropaneGeneratorSpec)(gridSpecs, _specSortUndo)

    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog as Log = Nothing) as Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Per-row errors come from MyDataTester.Test, which calls VerifyUsability, and are merged
        ' into the incoming log.
        Return errLog.Merge(UpdateRowErrors(Of PropaneGeneratorSpec)(gridSpecs, Function(e as PropaneGeneratorSpec) MyDataTester.Test(e), True, False))
        
    End Function

    Private Sub myDriver_AddedPropaneGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec)) Handles myDriver.AddedPropaneGeneratorSpecification
        ' Newly added specs get the same handlers that AddAllPropaneGeneratorSpecHandlers gives
        ' existing ones.
        AddPropaneGeneratorSpecHandlers(args.Item)
        ' Sets the form's default indexed property. Successful add and remove handlers pass True
        ' as the third argument, and the cancel handlers pass False.
        Me(False, True, True, True) = True
        ' The driver's UndoPack for the addition goes onto this form's undo stack, so undo can
        ' revert it.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_AddPropaneGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of PropaneGeneratorSpec)) Handles myDriver.AddPropaneGeneratorSpecificationCanceled
        ' A canceled add only shows its reasons in the "Addition Failed" dialog. Nothing is pushed
        ' to the undo stack.
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    Private Sub myDriver_RemovedPropaneGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec)) Handles myDriver.RemovedPropaneGeneratorSpecification
        ' Unhooks the removed spec so its events no longer reach this form.
        RemovePropaneGeneratorSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_RemovePropaneGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of PropaneGeneratorSpec)) Handles myDriver.RemovePropaneGeneratorSpecificationCanceled
        ' A canceled removal is reported through the "Deletion Failed" dialog.
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Also called directly by the drop-down closed handlers to refresh an editor's displayed text.
    ''' For example, probabilities 0.9 and 0.95 show as "0.9;0.95", and a StartupTime of 0.01 hours
    ''' shows as 36 seconds.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue

        ' The failure-mode helper handles its own column first. The other columns are filled only
        ' when it returns False.
        If (Not GetUnboundFailureModeCellValue(Of PropaneGeneratorSpec)(gridSpecs, e)) Then

            Dim lColPerfVals As Integer = gridSpecs.Cols("PerfVals").Index
            Dim lColStartFailureMTTR As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim lColStartProbs As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
            Dim lColStartuptime As Integer = gridSpecs.Cols("StartupTimeCol").Index

            ' Rows with no bound spec get no value.
            Dim lDGSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, e.Row)

            If (lDGSpec IsNot Nothing) Then

                If (lColPerfVals = e.Col) Then
                    ' Performance values are not summarized in the cell. Only this placeholder
                    ' text is shown.
                    e.Value = "Edit to See Values"
                ElseIf (lColStartFailureMTTR = e.Col) Then
                    ' The distribution object itself is supplied, and its display is left to the
                    ' grid.
                    e.Value = lDGSpec.StartFailureMTTR
                ElseIf (lColStartProbs = e.Col) Then
                    e.Value = String.Join(";", lDGSpec.StartProbabilities)
                ElseIf (lColStartuptime = e.Col) Then
                    'Convert from hrs back to seconds.  This adjustment is one of the only display 
                    ' adjustments that does not go through a GridValueAdapter.
                    e.Value = lDGSpec.StartupTime * 3600
                End If

            End If
        End If
    End Sub

    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue

        ' Only the startup time column is written back here. Other unbound columns change through
        ' their drop-down editors.
        If (gridSpecs.Cols("StartupTimeCol").Index = e.Col) Then

            Dim lDGSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, e.Row)
            'Convert from seconds to hrs.  This adjustment is one of the only display adjustments
            ' that does not go through a GridValueAdapter.
            If (lDGSpec IsNot Nothing) Then
                ' For example, an entry of 36 seconds is stored as 0.01 hours.
                lDGSpec.StartupTime = CDbl(e.Value) / 3600
            End If

        End If
    End Sub

    Private Sub gridSpecs_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit

        ' SpecGridBeforeEdit handles the failure-mode column with _fmEditor. The remaining editors
        ' are loaded only when it returns False.
        If (Not SpecGridBeforeEdit(Of PropaneGeneratorSpec)(gridSpecs, e, _fmEditor)) Then

            Dim lColPerfVals As Integer = gridSpecs.Cols("PerfVals").Index
            Dim lColStartFailureMTTR As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim lColStartProbs As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
            Dim lDGSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, e.Row)

            If (lDGSpec Is Nothing) Then
                ' A row without a bound spec is still allowed to enter edit mode.
                e.Cancel = False
            ElseIf (lColPerfVals = e.Col) Then
                ' Loads the shared editor with this row's spec just before its drop-down opens.
                _pvEditor.FossilGeneratorSpecification = lDGSpec
            ElseIf (lColStartFailureMTTR = e.Col) Then
                ' The editor starts from the spec's current MTTR distribution.
                ucDistEdit.Distribution = lDGSpec.StartFailureMTTR
            ElseIf (lColStartProbs = e.Col) Then
                ucStartProbsEdit.FossilGeneratorSpec = lDGSpec
            End If

        End If
    End Sub

    Private Sub cddcStartProbs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcStartProbs.DropDownClosed

        Dim lRow As Integer = gridSpecs.Row
        Dim lCol As Integer = gridSpecs.Col
        Dim lDGSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, lRow)

        Dim uve As New UnboundValueEventArgs(lRow, lCol, Nothing)
        ' Rereads the cell through GetUnboundValue so the drop-down shows the spec's current
        ' probabilities as a ";" separated string.
        gridSpecs_GetUnboundValue(gridSpecs, uve)
        cddcStartProbs.Value = uve.Value

    End Sub

    Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed

        Dim lRow As Integer = gridSpecs.Row
        Dim lCol As Integer = gridSpecs.Col
        Dim lDGSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, lRow)
        ' The editor's pending input is stored before its Distribution is read. Otherwise the last
        ' typed value could be missed.
        ucDistEdit.StoreInput()

        ' The distribution is written back only when the current cell is the MTTR column and the
        ' row has a spec.
        If (lCol = gridSpecs.Cols("StartFailureMTTRCol").Index AndAlso lDGSpec IsNot Nothing) Then
            lDGSpec.StartFailureMTTR = ucDistEdit.Distribution
        End If
        ' The indexed property is set whether or not a value was written.
        Me(False, True, True, True) = True

        Dim uve As New UnboundValueEventArgs(lRow, lCol, Nothing)
        ' Refreshes the drop-down's text from the spec after the write.
        gridSpecs_GetUnboundValue(gridSpecs, uve)
        cddcDistEdit.Value = uve.Value
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' Focus moves into the failure-mode editor as soon as it opens.
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim lRow As Integer = gridSpecs.Row
        Dim lCol As Integer = gridSpecs.Col

        ' The refresh is done only when the current cell is still the failure-mode column.
        If (lCol = gridSpecs.Cols("FailModes").Index) Then
            Dim uve As New UnboundValueEventArgs(lRow, lCol, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, uve)
            cddcFailModes.Value = uve.Value
        End If
    End Sub

    Private Sub cddcPerfVals_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPerfVals.DropDownClosed
        Dim lRow As Integer = gridSpecs.Row
        Dim lCol As Integer = gridSpecs.Col

        ' The refresh returns the placeholder text, because performance values are not summarized
        ' in the cell.
        If (lCol = gridSpecs.Cols("PerfVals").Index) Then
            Dim uve As New UnboundValueEventArgs(lRow, lCol, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, uve)
            cddcPerfVals.Value = uve.Value
        End If
    End Sub

    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove

        If e.Button = MouseButtons.None Then
            ' Hovering with no button pressed shows column descriptions from DGSPEC_PROP_DESC.
            HandleAllToolTip(gridSpecs, DGSPEC_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)

        ElseIf (e.Button = MouseButtons.Left) Then

            'get generic spec info
            If gridSpecs.HitTest(e.X, e.Y).Column = 0 Then

                ' A left-button drag that starts in column 0 drags the current row's spec.
                Dim lPropGenSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, gridSpecs.Row)
                If (lPropGenSpec IsNot Nothing) Then

                    'Set up drag / drop
                    Dim propgenRep As New PropaneGeneratorDropRep(lPropGenSpec.StringID, lPropGenSpec)

                    ' Data is offered under the "DropNode" format, so a drop target must read that
                    ' format. Both Copy and Link effects are allowed.
                    Me.gridSpecs.DoDragDrop(New DataObject("DropNode", propgenRep), DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer,
                                    ByVal valGet As Func(Of PropaneGeneratorSpec, ValT), ByVal specSet As Action(Of PropaneGeneratorSpec, ValT))

        ' Passes the current row's spec, the driver's list, the selection, the column index and
        ' the start index to the shared copy-down helper, with this property's getter and setter.
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.PropaneGeneratorSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)

    End Sub

    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click

        ' The copy source is the grid's current row, not every selected row.
        Dim dgSpec As PropaneGeneratorSpec = GetBoundRowItem(Of PropaneGeneratorSpec)(gridSpecs, gridSpecs.Row)

        If (dgSpec IsNot Nothing) Then

            'get members to copy from Row selected
            Dim lSelectedRange As C1.Win.C1FlexGrid.CellRange = gridSpecs.Selection
            Dim lColNameplate As Integer = gridSpecs.Cols("Capacity").Index

            ' Despite its name, this holds the StartupTimeCol index and is paired with StartupTime
            ' below.
            Dim lColPerfVals As Integer = gridSpecs.Cols("StartupTimeCol").Index

            Dim lColStartFailureMTTR As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim lColRecovHeatRate As Integer = gridSpecs.Cols("RecoverableHeatRate").Index
            Dim lColOperationalCost As Integer = gridSpecs.Cols("OperationalCost").Index
            Dim lColcost As Integer = gridSpecs.Cols("Cost").Index
            Dim lColWeight As Integer = gridSpecs.Cols("Weight").Index
            Dim lColVolume As Integer = gridSpecs.Cols("Volume").Index
            Dim lColNotes As Integer = gridSpecs.Cols("Notes").Index

            Dim lColRealVoltage As Integer = gridSpecs.Cols("RealVoltage").Index
            Dim lColReactiveVoltage As Integer = gridSpecs.Cols("ReactiveVoltage").Index

            Dim lColPVCapFits As Integer = gridSpecs.Cols("PerfVals").Index
            Dim lColFailModes As Integer = gridSpecs.Cols("FailModes").Index
            Dim lColStartProbs As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index


            Dim lDGSpecs As IKeyedCollectionWithUndo(Of Guid, PropaneGeneratorSpec) = Driver.INSTANCE.PropaneGeneratorSpecifications

            ' The position is taken in the driver's list. With 5 specs and the source at index 1,
            ' the explicit loops below update indices 2 to 4.
            Dim li As Integer = lDGSpecs.IndexOf(dgSpec)

            ' Sequential compound pack. Every copied property from this click is pushed once at
            ' the end.
            Dim cdPack As New UndoPack("Copy all selected items from " & dgSpec.GetTypeAndIDString & " down to all propane generator specifications below.", ICompoundUndoable.BehaviorType.Sequential)

                    DoCopyDown(lColNameplate, li, Function(spec) spec.Capacity, Sub(spec, val) spec.Capacity(cdPack) = val)
                    DoCopyDown(lColPerfVals, li, Function(spec) spec.StartupTime, Sub(spec, val) spec.StartupTime(cdPack) = val)
                    DoCopyDown(lColRecovHeatRate, li, Function(spec) spec.RecoverableHeatRate, Sub(spec, val) spec.RecoverableHeatRate(cdPack) = val)
                    DoCopyDown(lColStartFailureMTTR, li, Function(spec) spec.StartFailureMTTR, Sub(spec, val) spec.StartFailureMTTR(cdPack) = val)

                    ' Start probabilities are copied only when the selected column span includes
                    ' their column, meaning c1 is at or before it and c2 is at or after it.
                    If (lSelectedRange.c1 <= lColStartProbs AndAlso lSelectedRange.c2 >= lColStartProbs) Then
                        'start all selected ranges at next spec
                        For specIdx As Integer = li + 1 To lDGSpecs.Count - 1
                            ' Each later spec takes the source's start probabilities, recorded in
                            ' the same pack.
                            lDGSpecs(specIdx).TakeStartProbabilities(dgSpec, cdPack)
                        Next
                    End If

                    ' Performance values follow the same span test and copy to every later spec.
                    If (lSelectedRange.c1 <= lColPVCapFits AndAlso lSelectedRange.c2 >= lColPVCapFits) Then
                        For specIdx As Integer = li + 1 To lDGSpecs.Count - 1
                            lDGSpecs(specIdx).TakeAllPerformanceValues(dgSpec, cdPack)
                        Next
                    End If

                    'set Volatile memory colums that don't require a new value created
                    DoCopyDown(lColOperationalCost, li, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(cdPack) = val)
                    ' Simple values are copied through the same helper, each with its own getter
                    ' and setter.
                    DoCopyDown(lColcost, li, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(cdPack) = val)
                    DoCopyDown(lColWeight, li, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(cdPack) = val)
                    DoCopyDown(lColVolume, li, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(cdPack) = val)
                    DoCopyDown(lColNotes, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(cdPack) = val)
                    DoCopyDown(lColRealVoltage, li, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(cdPack) = val)
                    DoCopyDown(lColReactiveVoltage, li, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(cdPack) = val)

                    If (lSelectedRange.c1 <= lColFailModes AndAlso lSelectedRange.c2 >= lColFailModes) Then
                        ' Failure modes are copied down only when their column is in the selected
                        ' span.
                        CopyFailureModesDown(lDGSpecs, li, True, cdPack)

                    End If
                    ' Pushed once, so a single undo reverts the whole copy-down.
                    UndoStack.Push(cdPack)
        End If
    End Sub

    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click

        With New frmGenerateSpecs(Of PropaneGeneratorSpecGenerator, ucGeneratorSpecGenerator)

            ' Specs are generated only when the dialog returns OK.
            If (.ShowDialog() = DialogResult.OK) Then

                .SpecificationGenerator.Generate()

            End If
            ' The dialog is disposed after both outcomes.
            .Dispose()
        End With

    End Sub

    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        ' Only raises the flag. The tool strip is placed on the next application idle.
        _needGenBtn = True

    End Sub

    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate

        ' Hides the tool strip and returns it to this form's top panel, reversing the placement
        ' done at idle.
        tsGenerator.Visible = False
        tsGenerator.Parent = Me.tspTop

    End Sub

    Private Sub cmsSpecs_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening

        'analyze the selected items
        Dim lProceed As Boolean = CheckShouldCopyDown(Me, gridSpecs)

        ' Copy-down also requires the selection to extend right of the StringID column.
        If (lProceed) Then
            lProceed = (gridSpecs.Selection.c2 > gridSpecs.Cols("StringID").Index)
        End If

        ' The reset item needs at least one row returned by SelectedRows.
        Dim lProceed2 As Boolean = (SelectedRows(gridSpecs, False).Count > 0)

        ' The menu is canceled only when neither copy-down nor reset applies. For example, a
        ' selection of only StringID cells with no selected rows opens no menu.
        e.Cancel = (Not lProceed AndAlso Not lProceed2)

        If (Not e.Cancel) Then

            ' All items start visible and are then hidden per case, so the separator remains only
            ' when both groups apply.
            cmsItemCopyDown.Visible = True
            tsMenuSepCopyReset.Visible = True
            tsMenuItemResetPerf.Visible = True

            If (Not lProceed) Then
                'hide the copy down items
                cmsItemCopyDown.Visible = False
                ' The separator is hidden with copy-down because it would sit alone above the
                ' reset item.
                tsMenuSepCopyReset.Visible = False
            End If

            If (Not (lProceed2)) Then
                'hide the reset perf items
                tsMenuSepCopyReset.Visible = False
                ' The reset item is hidden when no rows are selected, leaving only copy-down.
                tsMenuItemResetPerf.Visible = False
            End If

        End If
    End Sub

#End Region

End Class
