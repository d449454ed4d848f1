' Presents the driver's solar generator specifications in a flex grid where they can be edited,
' copied, pasted, deleted, sorted, dragged and copied down. OnLoad binds the grid to the driver's
' list and attaches handlers to each spec. OnFormClosed rebinds the grid to a shared empty list,
' detaches those handlers and only then clears the driver reference. Driver add and remove events
' attach or detach handlers for the affected spec and push the driver's undo pack onto the form's
' undo stack. The nested tester supplies both the row error indicators and the wizard's error and
' to-do checks.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports MDT.GUI.UtilFuncs
Imports DRANONO.GUI.Controls.UtilFuncs
Imports MDT.UtilFuncs
Public Class frmSolarGenSpecs
    Inherits MDTForm

    ''' <summary>
    ''' The message manager for any item removal failure information
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' The message manager for the addition failure information
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared by every instance and bound to the grid when the form closes, so the grid no longer
    ''' holds the driver's live list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SGSPEC_SRC As New UIDObservableKeyedBindingList(Of SolarGeneratorSpec)

    ''' <summary>
    ''' Tooltip text keyed by grid column name, shown by the MouseMove handler; the shared
    ''' constructor adds the remaining columns' entries.
    ''' </summary>
    Private Shared ReadOnly SGSPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)() From {
         {"Capacity", "The maximum amount of power the solar generator can supply (kW)."}
    }

    ''' <summary>
    ''' Runs once, before the first use of the class, so the dictionary is complete before any form
    ''' shows tooltips; "FailModes" must match the grid column name.
    ''' </summary>
    Shared Sub New()
        AddSpecificationColumnDescriptions(SGSPEC_PROP_DESC, "solar generator")
        AddVoltageColumnDescriptions(SGSPEC_PROP_DESC, "solar generator", Nothing)
        AddSpecificationFailureModeColumnDescription(SGSPEC_PROP_DESC, "solar generator", "FailModes")
    End Sub

    ''' <summary>
    ''' The driver for the program
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>
    '''     The list of generator specs before sorting/filtering has been applied.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of SolarGeneratorSpec)

    ''' <summary>
    ''' The failure mode editor control for editing failure modes.
    ''' </summary>
    ''' <remarks>
    ''' The failure mode editor control for editing failure modes.
    ''' </remarks>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    ''' <summary>
    ''' The note tie for the specification grid's notes.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Creates a wizard data tester for configuration data errors.
    ''' </summary>
    ''' <returns>The config data tester.</returns>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        ' The tester reads Driver.INSTANCE rather than the form, so the wizard can check this data
        ' without an open form.
        Return New MyDataTester()
    End Function

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        '' This call is required by the Windows Form Designer.
        InitializeComponent()

        '' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        '' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    '''     Overridden to also check rows.
    ''' </summary>
    ''' <param name="errLog">
    '''     The <see cref="Log" /> to which to add. If <c>Nothing</c>, a new <see cref="Log" /> is allocated. Defaults to
    '''     <c>Nothing</c>.
    ''' </param>
    ''' <returns>
    '''     The same log as was given (but modified), or a new log if <c>Nothing</c> was given.
    ''' </returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The base checks run first, and the row results are then merged into that same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Grid defaults are applied before binding, so they are in place when the rows are
        ' created.
        DefaultInitializeGrid(gridSpecs, True, True)
        '' Intital grid setup
        RebindGrid(gridSpecs, myDriver.SolarGeneratorSpecifications, EMPTY_SGSPEC_SRC, AddressOf list_SortApplied)

        ' The failure-mode column is edited through a drop-down whose form is this form's single
        ' editor instance; the column must exist under the name "FailModes".
        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' Handlers are attached only after binding, one set per spec already in the driver's list.
        AddAllSolarGeneratorSpecHandlers()

        ' bind the notes
        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        ' The two voltage columns get merged headers and shared cell formatting.
        MergeDownAllHeaderCells(gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Returns the generator toolstrip to the top panel before teardown; Deactivate may have
        ' moved it to tspTop.
        tsGenerator.Parent = TopToolStripPanel

        '--- Remove the grid's binding
        RebindGrid(gridSpecs, EMPTY_SGSPEC_SRC, EMPTY_SGSPEC_SRC, AddressOf list_SortApplied)

        ' This must run before myDriver is cleared, because the remove loop does nothing when
        ' myDriver is Nothing and the handlers would stay attached.
        RemoveAllSolarGeneratorSpecHandlers()

        myDriver = Nothing

        _fmEditor.Close()

        _notesBinder.Close()

    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Row error marks in the grid are cleared as well as the base indicators.
        ClearRowErrors(gridSpecs, True, False)
    End Sub

    Protected Sub AddAllSolarGeneratorSpecHandlers()
        ' The guard matters because OnFormClosed sets myDriver to Nothing.
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.SolarGeneratorSpecifications, Sub(b As SolarGeneratorSpec)
                                                                      AddSolarGeneratorSpecHandlers(b)
                                                                  End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' Must stay the mirror of RemoveSolarGeneratorSpecHandlers, so every handler attached here is
    ''' detached on removal or close; Nothing specs are skipped.
    ''' </summary>
    Protected Overridable Sub AddSolarGeneratorSpecHandlers(ByVal spec As SolarGeneratorSpec)
        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)

            AddAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    Protected Sub RemoveAllSolarGeneratorSpecHandlers()
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.SolarGeneratorSpecifications, Sub(b As SolarGeneratorSpec)
                                                                      RemoveSolarGeneratorSpecHandlers(b)
                                                                  End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' Undoes exactly what AddSolarGeneratorSpecHandlers attached; Nothing specs are skipped.
    ''' </summary>
    Protected Overridable Sub RemoveSolarGeneratorSpecHandlers(ByVal spec As SolarGeneratorSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)

            RemoveAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' After the base undo handling, any cell edit still open in the grid is ended.
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Same as after undo: ends any open grid edit once the base redo handling is done.
        gridSpecs.FinishEditing()
    End Sub

    ''' <summary>
    ''' Set by Activated and cleared at idle, so the toolstrip is shown and placed outside the
    ''' activation event.
    ''' </summary>
    Dim _needGenBtn As Boolean = False

    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)
        MyBase.OnApplicationIdle(e)

        If _needGenBtn Then
            tsGenerator.Visible = True
            ' Puts the generator toolstrip at the right-most position in the parent application
            ' form's strips.
            PlaceToolStripRightMost(tsGenerator, ParentAppForm)
            _needGenBtn = False
        End If
    End Sub


    Private Sub HighlightAllUsedSpecRows()

        ' Collects the specs used by solar generators through the two selectors, then marks their
        ' rows through the grid's "Highlight" column.
        Dim allUsedSpecs = FindAllUsedBusItemSpecifications(Of SolarGeneratorSpec, SolarGenerator)(
            Function(b) b.SolarGenerators,
            Function(bo) bo.SolarGenerators)

        HighlightAllItemRows(gridSpecs, allUsedSpecs, "Highlight")
    End Sub

    ''' <summary>
    ''' Ctrl+C copies the selected bound specs and is marked handled only if at least one is
    ''' selected. Ctrl+V pastes into the driver's list. Delete, with or without modifiers, removes
    ''' through the unreliable-grid helper. Handled stops the grid from also acting on the key.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrl As Boolean = e.Control

        Dim solarGenSpecs = myDriver.SolarGeneratorSpecifications

        If ctrl AndAlso e.KeyCode = Keys.C Then
            Dim sel = GetSelectedBoundRowItems(Of SolarGeneratorSpec)(gridSpecs, True)

            If sel.Count > 0 Then
                CopyItemsToClipboard(sel, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(solarGenSpecs, gridSpecs, True, "Solar Generator Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            OnDeleteFromUnreliableGrid(Of SolarGeneratorSpec)(gridSpecs, solarGenSpecs, "Solar Generator Specification", String.Empty, Nothing, "FailModes")
            e.Handled = True
        End If
    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        ' Records the sort into _specSortUndo together with the clicked column's caption;
        ' AfterSort finishes with the same field, so these two handlers work as a pair.
        BeforeGridSort(Of SolarGeneratorSpec)(gridSpecs, _specSortUndo, "solar generator specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(Of SolarGeneratorSpec)(gridSpecs, _specSortUndo)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each bound row is checked with MyDataTester.Test, and the per-row results are merged
        ' into the log that is returned.
        Return errLog.Merge(UpdateRowErrors(Of SolarGeneratorSpec)(gridSpecs, Function(e As SolarGeneratorSpec) MyDataTester.Test(e), True, False))
    End Function

    Private Sub myDriver_AddedSolarGeneratorSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec)) Handles myDriver.AddedSolarGeneratorSpecification
        AddSolarGeneratorSpecHandlers(args.Item)

        ' Sets the form's indexed default property; the add-success and add-canceled paths differ
        ' only in the third argument.
        Me(False, True, True, True) = True

        ' Pushing the driver's undo pack lets the form's undo reverse the addition.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_AddSolarGeneratorSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of SolarGeneratorSpec)) Handles myDriver.AddSolarGeneratorSpecificationCanceled
        ' Shows why the add was canceled using the "Addition Failed" manager; no undo pack is
        ' pushed on this path.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    Private Sub myDriver_RemovedSolarGeneratorSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec)) Handles myDriver.RemovedSolarGeneratorSpecification
        ' Detaches the removed spec's handlers before the undo pack is recorded.
        RemoveSolarGeneratorSpecHandlers(args.Item)

        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_RemoveSolarGeneratorSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of SolarGeneratorSpec)) Handles myDriver.RemoveSolarGeneratorSpecificationCanceled
        ' Shows why the removal was canceled using the "Deletion Failed" manager; the third
        ' argument is False, as for a canceled add.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' The failure-mode column is unbound, so its display value is built by the helper from the
        ' row's spec.
        GetUnboundFailureModeCellValue(Of SolarGeneratorSpec)(gridSpecs, e)
    End Sub

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' The helper receives the grid, the edit event and the failure-mode editor before a cell
        ' edit starts.
        SpecGridBeforeEdit(Of SolarGeneratorSpec)(gridSpecs, e, _fmEditor)
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' Moves keyboard focus into the editor as soon as the drop-down opens.
        _fmEditor.GrabFocus()
    End Sub
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        ' When the drop-down closes over the FailModes column, the unbound value is rebuilt for
        ' the current row and column and written back to the drop-down. Other columns are left as
        ' they are.
        Dim r = gridSpecs.Row, c = gridSpecs.Col

        If c = gridSpecs.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)

            cddcFailModes.Value = args.Value
        End If
    End Sub

    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
        ' With no button held the grid shows column tooltips; dragging with the left button from
        ' column 0 starts a drag of that row's spec instead.
        If e.Button = System.Windows.Forms.MouseButtons.None Then
            C1Common.UtilFuncs.HandleAllToolTip(gridSpecs, SGSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left _
           AndAlso gridSpecs.HitTest(e.X, e.Y).Column = 0 Then

            Dim solarGen = GetBoundRowItem(Of SolarGeneratorSpec)(gridSpecs, gridSpecs.Row)

            If solarGen IsNot Nothing Then
                ' The drag data uses the "DropNode" format and carries a drop object keyed by the
                ' spec's StringID; targets may copy or link it.
                Dim dropRep As New SolarGeneratorDropRep(solarGen.StringID, solarGen)
                gridSpecs.DoDragDrop(New DataObject("DropNode", dropRep), DragDropEffects.Copy Or DragDropEffects.Link)
            End If
        End If
    End Sub

    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of SolarGeneratorSpec, ValT), ByVal specSet As Action(Of SolarGeneratorSpec, ValT))
        ' The source is the spec in the grid's current row and the targets are in the driver's
        ' list; the helper gets the selection, the column index and the source index li.
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of SolarGeneratorSpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.SolarGeneratorSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies each supported column from the current row's spec down the list. Every setter records
    ''' into the one UndoPack dp, which is pushed once at the end, so a single undo reverts the
    ''' whole copy-down.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click

        Dim theSpec = GetBoundRowItem(Of SolarGeneratorSpec)(gridSpecs, gridSpecs.Row)

        If theSpec IsNot Nothing Then
            Dim cr = gridSpecs.Selection

            Dim capIndex = gridSpecs.Cols("Capacity").Index

            Dim opCsIndex = gridSpecs.Cols("OperationalCost").Index
            Dim csIndex = gridSpecs.Cols("Cost").Index
            Dim wgtIndex = gridSpecs.Cols("Weight").Index
            Dim volIndex = gridSpecs.Cols("Volume").Index
            Dim fmIndex = gridSpecs.Cols("FailModes").Index
            Dim ntsIndex = gridSpecs.Cols("Notes").Index

            Dim realIndex = gridSpecs.Cols("RealVoltage").Index
            Dim reactIndex = gridSpecs.Cols("ReactiveVoltage").Index

            Dim specs = Driver.INSTANCE.SolarGeneratorSpecifications
            Dim li = specs.IndexOf(theSpec)

            ' Sequential behavior means the recorded changes are treated as one ordered compound
            ' step.
            Dim dp = New UndoPack("Copy all selected items from " & theSpec.GetTypeAndIDString & _
                " down to all solar generator specifications below.", ICompoundUndoable.BehaviorType.Sequential)

            DoCopyDown(capIndex, li, Function(spec As SolarGeneratorSpec) spec.Capacity, _
                Sub(spec As SolarGeneratorSpec, val As Double)
                    spec.Capacity(dp) = val
                End Sub)

            DoCopyDown(opCsIndex, li, Function(spec As SolarGeneratorSpec) spec.OperationalCost, _
                Sub(spec As SolarGeneratorSpec, val As Decimal)
                    spec.OperationalCost(dp) = val
                End Sub)

            DoCopyDown(csIndex, li, Function(spec As SolarGeneratorSpec) spec.Cost, _
                Sub(spec As SolarGeneratorSpec, val As Decimal)
                    spec.Cost(dp) = val
                End Sub)

            DoCopyDown(wgtIndex, li, Function(spec As SolarGeneratorSpec) spec.Weight, _
                Sub(spec As SolarGeneratorSpec, val As Double)
                    spec.Weight(dp) = val
                End Sub)

            DoCopyDown(volIndex, li, Function(spec As SolarGeneratorSpec) spec.Volume, _
                Sub(spec As SolarGeneratorSpec, val As Double)
                    spec.Volume(dp) = val
                End Sub)

            DoCopyDown(ntsIndex, li, Function(spec As SolarGeneratorSpec) spec.Notes, _
                Sub(spec As SolarGeneratorSpec, val As String)
                    spec.Notes(dp) = val
                End Sub)

            DoCopyDown(realIndex, li, Function(spec As SolarGeneratorSpec) spec.RealVoltage, _
               Sub(spec As SolarGeneratorSpec, val As Double)
                   spec.RealVoltage(dp) = val
               End Sub)

            DoCopyDown(reactIndex, li, Function(spec As SolarGeneratorSpec) spec.ReactiveVoltage, _
               Sub(spec As SolarGeneratorSpec, val As Double)
                   spec.ReactiveVoltage(dp) = val
               End Sub)

            ' Failure modes are copied only if the selection's column span covers that column; for
            ' example, c1 = 2, c2 = 5 and fmIndex = 4 copies them.
            If cr.c1 <= fmIndex AndAlso cr.c2 >= fmIndex Then
                CopyFailureModesDown(Of SolarGeneratorSpec)(specs, li, True, dp)
            End If
            UndoStack.Push(dp)
        End If

    End Sub

    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click

        ' Using disposes the dialog on every path, and Generate runs only when the user confirms
        ' with OK.
        Using genSpecForm As New frmGenerateSpecs(Of SolarGeneratorSpecGenerator, ucGeneratorSpecGenerator)()

        If genSpecForm.ShowDialog() = DialogResult.OK Then

            genSpecForm.SpecificationGenerator.Generate()

        End If
        End Using
    End Sub

    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Only sets the flag; OnApplicationIdle shows and places the toolstrip later.
        _needGenBtn = True
    End Sub

    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Hiding and moving the toolstrip here takes it off the application's strips while another
        ' form is active.
        tsGenerator.Visible = False
        tsGenerator.Parent = tspTop
    End Sub

    Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening
        ' The menu opens only if copy-down is allowed and the selection reaches past the StringID
        ' column; for example, with StringID at index 1, c2 = 1 cancels the menu and c2 = 3 lets
        ' it open.
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two TestEntry overloads serve the wizard: the one with a manager runs error checks and the
    ''' one without runs to-do checks. Both go through Driver.INSTANCE, and the strings "gridSpecs"
    ''' and "FailModes" must match the form's grid and column names.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' TestSpecNoFailModes is passed as the per-spec check, together with the grid and
            ' failure-mode column names.
            Return ErrorTestUnreliables(entry, drv.SolarGeneratorSpecifications, "gridSpecs", Function(spec) TestSpecNoFailModes(spec), Nothing, "FailModes")
        End Function

        Protected Shared Function TestSpecNoFailModes(ByVal spec As SolarGeneratorSpec) As Log
            ' The generic specification checks come first, and the capacity and failure-mode
            ' checks then add to the same log, which is returned.
            Dim result As Log = ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(result)
            spec.CheckHasFailureModes(result)
            Return result
        End Function

        Public Shared Function Test(ByVal l As SolarGeneratorSpec) As Log
            ' Used for the grid's row error indicators through UpdateRowErrorIndicators.
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' The to-do check across the driver's whole list, reported against the same grid and
            ' failure-mode column names as ErrorTest.
            Return DataTester.TaskTestUnreliables(entry, drv.SolarGeneratorSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(ByVal l As SolarGeneratorSpec) As Log
            ' The per-spec to-do check looks only at the spec's notes.
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

    End Class

End Class
