' Shows and edits the hydro generators of one bus in gridGens. The bus's HydroGenerators list is
' bound to the grid, text for the computed columns is built on demand, and the specification,
' failure mode, fragility and hydro resource cells open drop-down editors. BeforeEdit points each
' editor at the current row's generator, and closing the editor refreshes the cell. Add, remove
' and move events from the bus push their undo packs and attach or detach per-generator handlers.
' Keyboard copy, paste and delete, plus a copy-down menu, group their edits into undo packs, and a
' nested tester supplies row error marks and wizard checks.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports Common.Wizard.GUI
Imports Common.Events
Imports Common.Threading
Imports MDT
''' <summary>
''' The grid shows the bus's generators only while a bus is set and the form is open. At every other
''' time it is bound to the shared empty list.
''' </summary>
Public Class frmHydroGens
    Inherits MDTBusForm

#Region "Construction"
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Each overload passes its arguments to the matching base constructor before
    ''' InitializeComponent builds the controls. The generators are bound to the grid later, by the
    ''' Bus setter or by OnLoad.
    ''' </summary>
    Public Sub New(ByVal b As Bus)
        MyBase.New(b)
        InitializeComponent()
    End Sub
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub
    Public Sub New(ByVal b As Bus, ByVal parent As Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub
    Public Sub New(ByVal b As Bus, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        InitializeComponent()
    End Sub
#End Region ' Construction

#Region "Class Fields"
    ''' <summary>
    ''' These are shared by all instances. The cancel handlers use the two failure boxes to show why
    ''' an addition or deletion was refused. The dangling-assets box is taller because it lists the
    ''' assets affected by a removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
                                                                       "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
                                                                       "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")
    ''' <summary>
    ''' This empty list is bound in place of real data when there is no bus, while the bus is being
    ''' swapped, and after the form closes. Every RebindGrid call also passes it as the second list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_GEN_SRC As New UIDObservableKeyedBindingList(Of HydroGenerator)
    ''' <summary>
    ''' Maps grid column keys to tooltip text for gridGens_MouseMove. It is built once in the shared
    ''' constructor, which also appends the standard descriptions for the unreliable columns, worded
    ''' for "hydro generator".
    ''' </summary>
    Private Shared ReadOnly GEN_PROP_DESC As Common.Collections.IDictionary(Of String, String)
    Shared Sub New()
        Dim genPropDesc As New Common.Collections.Dictionary(Of String, String)
        genPropDesc.Add("Networked", Generator(Of HydroGeneratorSpec).NetworkedDescription)
        genPropDesc.Add("HydroResource", HydroGenerator.HydroResourceDescription)
        GEN_PROP_DESC = genPropDesc
        AddSpecifiedUnreliableColumnDescriptions(GEN_PROP_DESC, "hydro generator")
    End Sub
#End Region ' Class Fields

#Region "Fields"

    ''' <summary>
    ''' Holds the sort undo between the BeforeSort and AfterSort handlers, so that a column sort can
    ''' be undone as one step.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of HydroGenerator)

    ''' <summary>
    ''' Each drop-down editor is created once per form and reused for every row. BeforeEdit
    ''' retargets it at the row being edited, and OnFormClosed closes it.
    ''' </summary>
    Private ReadOnly _specEditor As New ucHydroGenSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    Private ReadOnly _hydroResourceSelector As New ucHydroResourceSelector


    ''' <summary>
    ''' HashSet to keep track of assets that may be dangling 
    ''' after a removal
    ''' </summary>
    Private _dangleList As Common.Collections.HashSet(Of IEntity)

    ''' <summary>
    ''' Set through InitialSelection before the form loads. OnLoad scrolls to it only after the grid
    ''' is bound, because the row must exist first.
    ''' </summary>
    Private _initSel As HydroGenerator = Nothing

    ''' <summary>
    ''' Created in OnLoad for the Notes column and closed in OnFormClosed.
    ''' </summary>
    Dim _notesBinder As FlexGridNoteEditorTie
#End Region ' Fields

#Region "Properties"
    ''' <summary>
    ''' The setter binds the grid to the empty list before the base swaps the bus. The grid
    ''' therefore never shows the old bus's generators while the base changes handlers. After the
    ''' swap, the grid is rebound to the new bus, or to the empty list if the new bus is Nothing.
    ''' </summary>
    Public Overrides Property Bus() As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            FlexGrid.RebindGrid(Me.gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)

            MyBase.Bus = value

            RebindGeneratorGrid()
        End Set
    End Property
    ''' <summary>
    ''' Lets wizard code test a bus's hydro generators through MyDataTester without opening this
    ''' form.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function
#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' Runs the base checks first, then merges the per-row results into the same log. The returned
    ''' log holds both sets of checks.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(Me.gridGens, True, False)
    End Sub
    Public WriteOnly Property InitialSelection() As HydroGenerator
        Set(ByVal value As HydroGenerator)
            _initSel = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here: the grid is initialized, then bound, then the initial row is selected,
    ''' which needs bound rows. Only after that are the drop-down forms attached to their containers
    ''' and the containers set as column editors. The column keys used here must match the grid's
    ''' column names.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridGens, True, True)

        RebindGeneratorGrid()

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(Me.gridGens, _initSel)
        End If


        Me.cddcSpecs.DropDownForm = _specEditor
        Me.cddcFailModes.DropDownForm = _fmEditor
        Me.cddcFragCurves.DropDownForm = _fcEditor

        Me.cddcHydroResources.DropDownForm = _hydroResourceSelector

        ' The specification and baseline columns share one editor. BeforeEdit sets
        ' SelectBaselineSpec to choose which of the two it edits.
        Me.gridGens.Cols("FailModes").Editor = Me.cddcFailModes
        Me.gridGens.Cols("FragCurves").Editor = Me.cddcFragCurves
        Me.gridGens.Cols("SpecificationsCol").Editor = Me.cddcSpecs
        Me.gridGens.Cols("HydroResource").Editor = Me.cddcHydroResources
        Me.gridGens.Cols("BaselineSpecCol").Editor = Me.cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(Me.gridGens, "Notes")
    End Sub

    ''' <summary>
    ''' Rebinding to the empty list makes the grid release the bus's list and the sort callback
    ''' before the editors and the notes tie are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        FlexGrid.RebindGrid(Me.gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)

        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _hydroResourceSelector.Close()

        _notesBinder.Close()
    End Sub
    ''' <summary>
    ''' Handlers are attached here to the generators already on the bus. Generators added later get
    ''' theirs in myBus_AddedHydroGenerator. RemoveBusHandlers mirrors this for the same list.
    ''' </summary>
    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()

        If myBus IsNot Nothing Then
            ExecuteForEach(Me.myBus.HydroGenerators, _
                Sub(b As HydroGenerator)
                    Me.AddHydroGeneratorHandlers(b)
                End Sub, _
                    500)
        End If
    End Sub

    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()

        If myBus IsNot Nothing Then
            ExecuteForEach(Me.myBus.HydroGenerators, _
                Sub(b As HydroGenerator)
                    Me.RemoveHydroGeneratorHandlers(b)
                End Sub, _
                500)
        End If
    End Sub

    ''' <summary>
    ''' Subscribes the form to a generator's failure mode, fragility, affiliated value and
    ''' "Specification" list events, and ignores Nothing. RemoveHydroGeneratorHandlers must undo
    ''' exactly the same set, or a removed generator would keep calling into the form.
    ''' </summary>
    Protected Overridable Sub AddHydroGeneratorHandlers(ByVal gen As HydroGenerator)
        If gen IsNot Nothing Then
            Me.AddUnreliableHandlers(gen)
            Me.AddFragileHandlers(gen)
            AddAllAffiliatedValueEvents(gen, Me)
            AddAllListChangeEvents(gen, Me, "Specification")
        End If
    End Sub

    Protected Overridable Sub RemoveHydroGeneratorHandlers(ByVal gen As HydroGenerator)
        If gen IsNot Nothing Then
            Me.RemoveUnreliableHandlers(gen)
            Me.RemoveFragileHandlers(gen)
            RemoveAllAffiliatedValueEvents(gen, Me)
            RemoveAllListChangeEvents(gen, Me, "Specification")
        End If
    End Sub

    ''' <summary>
    ''' Ends any open cell edit so the editor does not keep a value from before the redo.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As Common.Undoing.UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        Me.gridGens.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As Common.Undoing.UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        Me.gridGens.FinishEditing()
    End Sub

    ''' <summary>
    ''' Reports the change as a property change of the generator, then hooks the new failure mode so
    ''' that edits made inside it are also tracked. The removal handler below unhooks it the same
    ''' way.
    ''' </summary>
    Private Sub gen_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(Of IUnreliable(Of FailureMode))(sender, args)

        AddFailureModeHandlers(args.Item)
    End Sub

    Private Sub gen_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(Of IUnreliable(Of FailureMode))(sender, args)

        RemoveFailureModeHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' A reorder is reported as a property change of the bus, and a refused move goes to the
    ''' canceled-change path.
    ''' </summary>
    Private Sub myBus_MovedHydroGenerator(ByVal sender As Bus, ByVal args As Common.Databinding.MovedListItemWithUndoEventArgs(Of HydroGenerator)) Handles myBus.MovedHydroGenerator
        Me.entity_ChangedProp_ForAll(Of Bus)(sender, args)
    End Sub

    Private Sub myBus_MoveHydroGeneratorCanceled(ByVal sender As Bus, ByVal args As Common.Databinding.MoveListItemCanceledEventArgs(Of HydroGenerator)) Handles myBus.MoveHydroGeneratorCanceled
        Me.entity_ChangePropCanceled(Of Bus)(sender, args)
    End Sub

    ''' <summary>
    ''' With a bus, its live HydroGenerators list is bound; without one, both lists are the empty
    ''' list. list_SortApplied is passed in every case.
    ''' </summary>
    Private Sub RebindGeneratorGrid()
        If myBus Is Nothing Then
            FlexGrid.RebindGrid(Me.gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        Else
            FlexGrid.RebindGrid(Me.gridGens, myBus.HydroGenerators, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        End If
    End Sub

    Private Sub gridGens_BeforeDragRow(ByVal sender As Object, ByVal e As Global.C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridGens.BeforeDragRow
        ' Cancel the normal dragging behavior -- all drags 
        ' will be handled directly in the dragging of an individual
        ' element
        e.Cancel = True

        ' Grab the ends of the row drag
        Dim fromEnd As Integer = e.Row
        Dim toEnd As Integer = e.Position

        ' Account for the fixed rows
        Dim fixedRowCount As Int32 = Me.gridGens.Rows.Fixed

        ' The bus list has no header rows, so the fixed rows are subtracted. For example, with one
        ' fixed row, dragging grid row 3 to position 1 moves list index 2 to index 0.
        fromEnd -= fixedRowCount
        toEnd -= fixedRowCount

        ' Moving through the bus list raises MovedHydroGenerator, or MoveHydroGeneratorCanceled if
        ' the move is refused, and the grid follows the list.
        myBus.HydroGenerators.Move(fromEnd, toEnd)
    End Sub

    Private Sub gridGens_BeforeSort(ByVal sender As Object, ByVal e As Global.C1.Win.C1FlexGrid.SortColEventArgs) Handles gridGens.BeforeSort
        ' The column caption is passed along so the sort undo can name the column it sorted by.
        BeforeGridSort(Me.gridGens, _genSortUndo, "hydro generator", Me.gridGens.Cols(e.Col).Caption)
    End Sub

    Private Sub gridGens_AfterSort(ByVal sender As Object, ByVal e As Global.C1.Win.C1FlexGrid.SortColEventArgs) Handles gridGens.AfterSort
        AfterGridSort(Me.gridGens, _genSortUndo)
    End Sub

    ''' <summary>
    ''' Each bound row's generator is checked with MyDataTester.Test. UpdateRowErrors marks the
    ''' rows, and its log is merged into errLog and returned.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge(UpdateRowErrors(Me.gridGens, Function(e As HydroGenerator) MyDataTester.Test(e)))
    End Function

    Private Sub myBus_AddedHydroGenerator(ByVal sender As Bus, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles myBus.AddedHydroGenerator
        ' Handlers are hooked before the undo pack is pushed, so the new generator's later edits
        ' are tracked.
        AddHydroGeneratorHandlers(args.Item)

        ' Sets the form's indexed flags. Successful additions and removals pass True in the third
        ' position; the cancel handlers pass False.
        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_AddHydroGeneratorCanceled(ByVal sender As Bus, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of HydroGenerator)) Handles myBus.AddHydroGeneratorCanceled
        ' Only the refusal reasons are shown here. Nothing is pushed, because the list did not
        ' change.
        DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True, False, True) = True
    End Sub

    Private Sub myBus_RemovingHydroGenerator(ByVal sender As Bus, ByVal args As Common.Events.ModifyingListEventArgs(Of HydroGenerator)) Handles myBus.RemovingHydroGenerator
        ' The affected assets are collected before the generator leaves the list, while its paths
        ' can still be built. Inside an undo transaction this step is skipped, so _dangleList
        ' stays Nothing and no prompt is built from it.
        If Not Me.myUndoStack.InTransaction Then
            ' Add the list of all assets potentially affected by the removal of this object
            Dim paths As IList(Of Path) = myMicrogrid.BuildAllPaths(False)
            ' Every path in the microgrid is built, and the assets tied to the generator being
            ' removed are reduced to a unique set.
            _dangleList = GetUniqueAssets(paths, args.Item)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: handlers are detached, flags are set, and the dangling-asset prompt receives
    ''' the removal's own undo pack, so any asset removals it makes are undone together with the
    ''' generator. Only then is the pack pushed.
    ''' </summary>
    Private Sub myBus_RemovedHydroGenerator(ByVal sender As Bus, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles myBus.RemovedHydroGenerator
        RemoveHydroGeneratorHandlers(args.Item)

        Me(False, True, True, True) = True

        'Clean up the list of dangling assets
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        ' A False result from Push sets NeedsErrorCheck instead.
        If Not UndoStack.Push(args.UndoPack) Then
            NeedsErrorCheck = True
        End If

        ' Cleared so a later removal cannot reuse assets gathered for this one.
        _dangleList = Nothing
    End Sub

    Private Sub myBus_RemoveHydroGeneratorCanceled(ByVal sender As Bus, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of HydroGenerator)) Handles myBus.RemoveHydroGeneratorCanceled
        ' Shows the reasons in the deletion-failed box. Nothing is pushed, because the list did
        ' not change.
        DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Ctrl+C copies and Ctrl+V pastes. Delete first tries to remove whole selected rows and stops
    ''' if any were removed. Otherwise it clears the hydro resource of the selected rows, when the
    ''' selection covers that column, and then clears the specification, failure mode and fragility
    ''' cells under the same undo pack.
    ''' </summary>
    Private Sub gridGens_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridGens.KeyDown
        Dim ctrlDown As Boolean = e.Control
        If ctrlDown AndAlso (e.KeyCode = Keys.C) Then
            ' Handle "Control-C" as copy
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlDown AndAlso (e.KeyCode = Keys.V) Then
            ' Handle "Control-V" as paste
            PasteSelectedItemsFromClipboard(e)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Handle "Delete" as erase
            If DeleteSelectedItems(Of Guid, HydroGenerator)(gridGens, myBus.HydroGenerators, GetTypeName(Of HydroGenerator)("Name"), myBus.GetTypeAndIDString) > 0 Then
                e.Handled = True
                Return
            End If

            'Delete the generator's resource, if none is selected, do nothing.	
            Dim resCol As Integer = gridGens.Cols.Item(NameOf(HydroGenerator.HydroResource)).Index
            Dim sel As CellRange = gridGens.Selection
            Dim selContainsResourceCol As Boolean = sel.ContainsCol(resCol)
            ' The selection covers only the resource column when both of its column bounds equal
            ' resCol. This choice only changes the wording of the undo description.
            Dim selContainsOnlyResourceCol As Boolean = (sel.c1 = resCol AndAlso sel.c2 = resCol)
            Dim vals As Common.Collections.IReadOnlyCollection(Of HydroGenerator) = GetSelectedBoundRowItems(Of HydroGenerator)(gridGens, True)
            Dim undo As UndoPack = Nothing

            If selContainsResourceCol AndAlso Not vals Is Nothing Then
                If selContainsOnlyResourceCol Then
                    ' With more than one selected generator the pack gets a description; with
                    ' exactly one, the description is an empty string.
                    undo = New UndoPack(If(vals.Count > 1, "Clear hydro resource from multiple hydro generators.", String.Empty))
                Else
                    undo = New UndoPack(If(vals.Count > 1, "Clear multiple properties from multiple hydro generators.", String.Empty))
                End If
                For Each val As HydroGenerator In vals
                    ' Each clear goes into the same undo pack, so one undo restores every cleared
                    ' resource.
                    val.HydroResource(undo) = Nothing
                Next
                e.Handled = True
            End If

            ' Handled stays True when hydro resources were cleared above. The undo pack from the
            ' resource clearing is passed along, so one undo covers both; it is Nothing when the
            ' resource column is not selected.
            e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of HydroGeneratorSpec, HydroGenerator)(Me.gridGens, myBus.HydroGenerators, GetTypeName(Of HydroGenerator), _
                myBus.GetTypeAndIDString, undo, "SpecificationsCol", "FailModes", "FragCurves") > 0 OrElse e.Handled
        End If
    End Sub

    ''' <summary>
    ''' New items are pasted into the bus list with the type name title-cased for messages. Paste
    ''' errors go to MMPasteErrors, and the bus is passed as the extra argument. The key is marked
    ''' handled whatever the outcome.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Handle "Control-V" as paste
        PasteItemsFromClipboard(Of Guid, HydroGenerator)(myBus.HydroGenerators, gridGens, True, EachWordUpper(GetTypeName(Of HydroGenerator)("Name")), myBus.GetTypeAndIDString, MMPasteErrors, New Object() {myBus})

        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Handle "Control-C" as copy
        Dim selRegs As Common.Collections.IReadOnlyCollection(Of HydroGenerator) = GetSelectedBoundRowItems(Of HydroGenerator)(gridGens, True)
        ' Copies only when at least one bound row is selected, so an empty selection leaves the
        ' key unhandled.
        If selRegs.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(selRegs, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub
    Private Sub gridGens_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridGens.MouseMove
        ' Tooltips come from GEN_PROP_DESC, so a column without an entry there shows no
        ' description from this map.
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridGens, GEN_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Builds the text of the computed columns for a row. A row without a generator, such as the
    ''' new-row line, is left blank. For example, three specifications show "3 Specification
    ''' Options", one shows that specification's StringID, and none leaves the value unset.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridGens.GetUnboundValue
        Dim specsColIndex As Integer = Me.gridGens.Cols.Item("SpecificationsCol").Index
        Dim failModesColIndex As Integer = Me.gridGens.Cols.Item("FailModes").Index
        Dim hrColIndex As Integer = Me.gridGens.Cols.Item("HydroResource").Index
        Dim baselineSpecColIndex As Integer = Me.gridGens.Cols.Item("BaselineSpecCol").Index
        Dim frgilColIndex As Integer = Me.gridGens.Cols.Item("FragCurves").Index

        Dim gen As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(gridGens, e.Row)
        If gen Is Nothing Then
            Return
        End If

        If (e.Col = specsColIndex) Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, HydroGeneratorSpec) = gen.Specifications
            If specs.Count = 1 Then
                '  We have a single specification - show the string ID
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                '  We have multiple specifications - show this
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf (e.Col = failModesColIndex) Then
            ' Generate the failure modes string based on the count of failure modes.
            e.Value = MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
        ElseIf e.Col = hrColIndex Then
            ' With no resource assigned, the value stays unset and the cell is blank.
            If (gen.HydroResource IsNot Nothing) Then
                e.Value = gen.HydroResource.StringID()
            End If
        ElseIf (e.Col = baselineSpecColIndex) Then
            ' The baseline column shows the specification object itself, not a string built here.
            e.Value = gen.BaselineSpecification
        ElseIf e.Col = frgilColIndex Then
            e.Value = MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
        End If
    End Sub

    Private Sub gridGens_BeforeEdit(ByVal sender As Object, ByVal e As Global.C1.Win.C1FlexGrid.RowColEventArgs) Handles gridGens.BeforeEdit
        Dim specsColIndex As Integer = Me.gridGens.Cols.Item("SpecificationsCol").Index
        Dim baselineSpecColIndex As Integer = Me.gridGens.Cols.Item("BaselineSpecCol").Index
        Dim failureModesColIdx As Integer = Me.gridGens.Cols.Item("FailModes").Index
        Dim fragColIdx As Integer = Me.gridGens.Cols.Item("FragCurves").Index

        Dim gen As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(gridGens, e.Row)

        ' If there is no generator for this row, cancel the edit for specification and failure modes
        If gen Is Nothing Then
            ' With no generator (the new-row line), the specification, baseline, failure mode and
            ' fragility editors are blocked; other columns may still be edited.
            e.Cancel = (e.Col = specsColIndex OrElse e.Col = baselineSpecColIndex OrElse e.Col = failureModesColIdx OrElse e.Col = fragColIdx)
            Return
        End If


        ' Otherwise, based on the column, set the appropriate generator on the relevant cell editors
        If (specsColIndex = e.Col) Then
            ' The same editor serves both specification columns, and SelectBaselineSpec tells it
            ' which one it is editing.
            _specEditor.HydroGenerator = gen
            _specEditor.SelectBaselineSpec = False
        ElseIf baselineSpecColIndex = e.Col Then
            _specEditor.HydroGenerator = gen
            _specEditor.SelectBaselineSpec = True
        ElseIf failureModesColIdx = e.Col Then
            ' The failure-mode and fragility editors work directly on the generator, so their
            ' edits go to it while the drop-down is open.
            _fmEditor.Unreliable = gen
        ElseIf fragColIdx = e.Col Then
            _fcEditor.Fragile = gen
        End If
    End Sub

    Private Sub cddcSpecs_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' When the editor closes, the cell text is rebuilt by calling the unbound-value handler with
    ''' fresh args for the current cell. The result is written to the container, so the count shown
    ''' matches the generator's new list.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(ByVal sender As System.Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim cgrRowIndex As Integer = gridGens.Row
        Dim cgrColIndex As Integer = gridGens.Col
        Dim fragCurvesColIndex As Integer = Me.gridGens.Cols.Item("FragCurves").Index

        If cgrColIndex = fragCurvesColIndex Then
            Dim args As New UnboundValueEventArgs(cgrRowIndex, cgrColIndex, Nothing)
            gridGens_GetUnboundValue(gridGens, args)

            Me.cddcFragCurves.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' The refresh covers both columns this editor serves: the specification list and the baseline
    ''' specification.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(ByVal sender As System.Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim cgrRowIndex As Integer = gridGens.Row
        Dim cgrColIndex As Integer = gridGens.Col
        Dim specsColIndex As Integer = Me.gridGens.Cols.Item("SpecificationsCol").Index
        Dim baselineSpecColIndex As Integer = Me.gridGens.Cols.Item("BaselineSpecCol").Index

        If cgrColIndex = specsColIndex OrElse cgrColIndex = baselineSpecColIndex Then
            Dim args As New UnboundValueEventArgs(cgrRowIndex, cgrColIndex, Nothing)
            gridGens_GetUnboundValue(gridGens, args)

            Me.cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(ByVal sender As System.Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim cgrRowIndex As Integer = gridGens.Row
        Dim cgrColIndex As Integer = gridGens.Col
        Dim failModesColIndex As Integer = Me.gridGens.Cols.Item("FailModes").Index

        If cgrColIndex = failModesColIndex Then
            Dim args As New UnboundValueEventArgs(cgrRowIndex, cgrColIndex, Nothing)
            gridGens_GetUnboundValue(gridGens, args)

            Me.cddcFailModes.Value = args.Value
        End If
    End Sub


    ''' <summary>
    ''' The selector is preset to the row's current resource. On a row with no generator it is not
    ''' preset.
    ''' </summary>
    Private Sub cddcHydroResources_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcHydroResources.DropDownOpened
        Dim rowIndex As Integer = gridGens.Row
        Dim gen As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(gridGens, rowIndex)

        _hydroResourceSelector.GrabFocus()
        If gen IsNot Nothing Then
            _hydroResourceSelector.SelectedHydroResource = gen.HydroResource
        End If
    End Sub


    ''' <summary>
    ''' The chosen resource is read before FinishEditing, then set on the generator through the
    ''' setter without an undo-pack argument, unlike the delete and copy-down paths. The row is
    ''' invalidated so the unbound text is redrawn.
    ''' </summary>
    Private Sub cddcHydroResources_DropDownClosed(ByVal sender As Object, ByVal e As DropDownClosedEventArgs) Handles cddcHydroResources.DropDownClosed
        Dim genResourceColIndex As Integer = Me.gridGens.Cols.Item("HydroResource").Index
        Dim cgrRowIndex As Integer = gridGens.Row
        Dim cgrColIndex As Integer = gridGens.Col

        If cgrColIndex = genResourceColIndex Then
            Dim gen As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(gridGens, cgrRowIndex)
            If gen IsNot Nothing Then
                Dim res As HydroResource = _hydroResourceSelector.SelectedHydroResource
                gridGens.FinishEditing(True)
                If cgrColIndex = genResourceColIndex Then
                    gen.HydroResource = res
                End If

                gridGens.Rows(cgrRowIndex).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the current row's generator, the bus list and the grid selection to the shared
    ''' copy-down helper, together with the column index, the source index, and the getter and
    ''' setter for one property.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of HydroGenerator, ValT), _
                                    ByVal specSet As Action(Of HydroGenerator, ValT))
        UtilFuncs.DoCopyDown(Of HydroGenerator, ValT)(GetBoundRowItem(Of HydroGenerator)(Me.gridGens, Me.gridGens.Row), _
                                                      Me.myBus.HydroGenerators, Me.gridGens.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Every copy-down edit goes into one sequential undo pack, which is pushed once at the end, so
    ''' a single undo reverts the whole copy.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyDown.Click

        Dim undo As UndoPack
        Dim hg As HydroGenerator

        hg = GetBoundRowItem(Of HydroGenerator)(Me.gridGens, Me.gridGens.Row)

        If Not hg Is Nothing Then
            Dim sel As C1.Win.C1FlexGrid.CellRange = Me.gridGens.Selection
            Dim specsColIndex As Integer = Me.gridGens.Cols.Item("SpecificationsCol").Index
            Dim baselineSpecColIndex As Integer = Me.gridGens.Cols.Item("BaselineSpecCol").Index
            Dim failModesColIndex As Integer = Me.gridGens.Cols.Item("FailModes").Index
            Dim fragColIndex As Integer = Me.gridGens.Cols.Item("FragCurves").Index
            Dim networkedColIndex As Integer = Me.gridGens.Cols.Item("Networked").Index
            Dim hydroResColIndex As Integer = Me.gridGens.Cols.Item("HydroResource").Index
            Dim retrofitCostColIndex As Integer = Me.gridGens.Cols.Item("RetrofitCost").Index
            Dim notesColIndex As Integer = Me.gridGens.Cols.Item("Notes").Index

            ' The row's position in the bus list marks the source generator. Values are copied to
            ' the generators below it.
            Dim genIndex As Integer = myBus.HydroGenerators.IndexOf(hg)

            undo = New UndoPack("Copy all selected items from " & hg.GetTypeAndIDString & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)
            '  Handle the "special" column either specifications or the baseline specification
            If sel.c1 <= specsColIndex AndAlso sel.c2 >= specsColIndex Then
                CopySpecsDown(Of HydroGeneratorSpec, HydroGenerator)(Me.myBus.HydroGenerators, genIndex, True, undo)
            End If
            If sel.c1 <= baselineSpecColIndex AndAlso sel.c2 >= baselineSpecColIndex Then
                CopyBaselineSpecDown(Of HydroGeneratorSpec, HydroGenerator)(Me.myBus.HydroGenerators, genIndex, undo)
            End If

            If sel.c1 <= failModesColIndex AndAlso sel.c2 >= failModesColIndex Then
                CopyFailureModesDown(Me.myBus.HydroGenerators, genIndex, True, undo)
            End If
            If sel.c1 <= fragColIndex AndAlso sel.c2 >= fragColIndex Then
                CopyFragilityCurvesDown(Me.myBus.HydroGenerators, genIndex, True, undo)
            End If

            '  Handle all the basic properties
            DoCopyDown(retrofitCostColIndex, genIndex, Function(spec As HydroGenerator) (spec.RetrofitCost),
                       Sub(spec As HydroGenerator, val As Decimal) spec.RetrofitCost(undo) = val)

            DoCopyDown(networkedColIndex, genIndex, Function(spec As HydroGenerator) (spec.Networked),
                       Sub(spec As HydroGenerator, val As Boolean) spec.Networked(undo) = val)

            DoCopyDown(hydroResColIndex, genIndex, Function(spec As HydroGenerator) (spec.HydroResource),
                       Sub(spec As HydroGenerator, val As HydroResource) spec.HydroResource(undo) = val)

            DoCopyDown(notesColIndex, genIndex, Function(spec As HydroGenerator) (spec.Notes),
                       Sub(spec As HydroGenerator, val As String) spec.Notes(undo) = val)
            UndoStack.Push(undo)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown approves and the selection reaches past the
    ''' StringID column. For example, with StringID at index 2, a selection ending at column 2
    ''' cancels the menu.
    ''' </summary>
    Private Sub cmsGens_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridGens)

        If Not e.Cancel Then 'So far, false. Otherwise it's already cancelled.
            If (Me.gridGens.Selection).c2 <= Me.gridGens.Cols.Item("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region "Data Testing"

    ''' <summary>
    ''' Runs two kinds of checks over a bus's generators: error tests, which check required parts
    ''' such as failure modes, specifications, a hydro resource and fragility curves, and task
    ''' tests, which look for to-do notes. Test serves the grid's row indicators.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

#Region "Constructor"

        ''' <summary>
        ''' The stored bus is the one both TestEntry overloads check.
        ''' </summary>
        Public Sub New(ByVal b As Bus)
            _b = b
        End Sub

#End Region

#Region "Fields"

        Private ReadOnly _b As Bus

#End Region

#Region "Methods"

        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Logging.Log
            Return ErrorTest(entry, _b)
        End Function

        ''' <summary>
        ''' Runs the shared unreliable-item error test over the bus list. It names gridGens and its
        ''' FailModes column as the error locations and uses TestGenNoFailModes as the per-generator
        ''' check.
        ''' </summary>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal b As Bus) As Log
            Return ErrorTestUnreliables(entry, b.HydroGenerators, _
                                        "gridGens", AddressOf TestGenNoFailModes, _
                                        Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Notes and string ID results are added as entries, while the four Check methods write
        ''' directly into the same log.
        ''' </summary>
        Protected Shared Function TestGenNoFailModes(ByVal gen As HydroGenerator) As Log
            Dim errLog As New Log

            errLog.AddEntry(gen.CheckNotes)
            errLog.AddEntry(gen.CheckStringID)

            gen.CheckHasFailureModes(errLog)
            gen.CheckHasSpecifications(errLog)
            gen.CheckHasHydroResource(errLog)
            gen.CheckHasFragilityCurves(errLog)

            Return errLog
        End Function

        ''' <summary>
        ''' Checks one generator with VerifyUsability, passing Nothing. UpdateRowErrorIndicators
        ''' uses this for each row.
        ''' </summary>
        Public Shared Function Test(ByVal gen As HydroGenerator) As Logging.Log
            Return gen.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function

        ''' <summary>
        ''' The task version of ErrorTest. It names the same grid and FailModes column but passes no
        ''' per-generator check.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal b As Bus) As Log
            Return TaskTestUnreliables(entry, b.HydroGenerators, _
                                        "gridGens", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' For a single generator, the task test only scans its notes for to-do items.
        ''' </summary>
        Public Shared Function TaskTest(ByVal gen As HydroGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function

#End Region

    End Class

#End Region ' Data Testing

End Class
