' Edits the system of systems' technology options in one grid, and the suboptions of the single
' selected option in a second grid. A change of option selection rebinds the suboption grid and
' updates which buttons are enabled. Adds, removals and sorts go to the model collections, and
' their events attach or detach listeners, flag checks and push undo packs onto the form's undo
' stack. The suboption editor, probability editor and bridge-buy wizard each run on their own undo
' stack, which is merged into the form's stack only on OK. A shared progress counter tracks bulk
' adds and key-driven deletes, and the add handlers read it to decide whether to move the grid
' cursor.
Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI
Imports Common.Identified
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs

''' <summary>
''' A form used to add, remove and edit shared technology options (those that may be applied to any 
''' infrastructure system) your <see cref="SystemOfSystems"/>.
''' </summary>
Public Class frmEditSOSTechnologyOptions
    Inherits TMOSOSForm
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Declared to satisfy the INotifyPropertyChanged interface that the class implements.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shared by every instance of the form; DisplayCancellationReasons shows it when the model
    ''' cancels removal of an option, suboption or variant.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(
         Common.GUI.Util.GraphicalMessageManager.Style.OK,
         New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' Shared counterpart for additions that the model cancels, for options, suboptions and
    ''' variants alike.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(
         Common.GUI.Util.GraphicalMessageManager.Style.OK,
         New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Yes/No warning manager; its footer text is set once by the shared constructor.
    ''' </summary>
    Protected Shared ReadOnly MMUndoesAllSuboptChanges As New LogMessageManager(
         Common.GUI.Util.GraphicalMessageManager.Style.YES_NO,
         New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "Undo Operation Warning")

    ''' <summary>
    ''' Empty list bound to the suboption grid when no single option is selected, and to the grid on
    ''' close. RebindGrid also receives it as its fallback source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_SRC As New UIDObservableKeyedBindingList(Of SOSTechnologySuboption)
    ''' <summary>
    ''' Empty option list bound to the option grid on close, and passed to RebindGrid as the option
    ''' grid's fallback source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TECH_OPT_SRC As New UIDObservableKeyedBindingList(Of SOSTechnologyOption)

    ''' <summary>
    ''' Tooltip text keyed by column name for the suboption grid, built once in the shared
    ''' constructor and reached through _propDescs.
    ''' </summary>
    Private Shared ReadOnly SUBOPT_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly OPTION_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Gray cell style created in OnLoad from the option grid's style collection.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its column description table, so the shared mouse-move handler can pick
    ''' the right table from the sender.
    ''' </summary>
    Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Number of options one add creates; it starts at 1 and txt_Validating only ever stores values
    ''' from 1 to 5000.
    ''' </summary>
    Private _numOpt2Add As Int32 = 1
    ''' <summary>
    ''' Number of suboptions one add creates, with the same 1 to 5000 range as the option count.
    ''' </summary>
    Private _numSubOpt2Add As Int32 = 1

    ''' <summary>
    ''' True while Ctrl is held on either grid; a mouse-down in that state starts a copy drag of the
    ''' selected rows.
    ''' </summary>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' Built in BeforeSort while the old ordering still stands, then completed with the new
    ''' comparer and pushed in AfterSort; the suboption field below works the same way.
    ''' </summary>
    Private _toSortUndo As UndoableSort(Of SOSTechnologyOption)
    Private _soSortUndo As UndoableSort(Of SOSTechnologySuboption)

    ''' <summary>
    ''' Total and current count of the running bulk add or key-driven delete. The add handlers move
    ''' the cursor only when IsDone is true, which keeps a batch from moving it once per item.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)


    ''' <summary>
    ''' Runs once per type before any instance exists, so every form shares the same description
    ''' tables.
    ''' </summary>
    Shared Sub New()
        Dim stblr As New Dictionary(Of String, String)(4)
        With stblr
            .Add("StringID", "The name of the technology option.")
            .Add("Notes", "Any user supplied notes associated with the technology option.")
        End With
        OPTION_PROP_DESCRIPTIONS = stblr

        Dim sspr As New Dictionary(Of String, String)(2)
        With sspr
            .Add("StringID", "The name of the technology suboption.")
            .Add("Notes", "Any user supplied notes associated with the technology suboption.")
        End With
        SUBOPT_PROP_DESCRIPTIONS = sspr

        ' The message manager is shared, so its footer is set here once rather than in each form.
        MMUndoesAllSuboptChanges.UserControl.FooterText = "Are you sure you wish to continue?"
    End Sub

    ''' <summary>
    '''   Hides the call to the base class's underlying constructor.
    ''' </summary>
    Protected Sub New()
        ' InitializeComponent runs after the base constructor, so the controls exist before OnLoad
        ' configures and binds them.
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructs an instance of this form based on the supplied parameters.
    ''' </summary>
    ''' <param name="sos">
    '''   The <see cref="SystemOfSystems"/> that this form will interact with.
    ''' </param>
    ''' <param name="parent">The parent form of this form.</param>
    ''' <param name="utils">
    '''   The <see cref="TMOForm.Utilities"/> to be used with this form.
    ''' </param>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        ' The base constructor stores the system, parent and utilities; mySOS, UndoStack and
        ' myChangeSaver, used throughout this form, are inherited members.
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub

#Region "Data-testing"

    ''' <summary>
    ''' Validation rules for this form. TestEntry checks the whole system, and the three shared Test
    ''' overloads also drive the per-row error indicators and the "Show All Messages" menu items.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Collects the option's own string ID check and its has-suboptions check. If the
        ''' suboptions produce any entry, it adds a single summary entry at the most serious
        ''' category found instead of copying each suboption message. Example: two suboption
        ''' warnings and one error give one error-level entry naming the option.
        ''' </summary>
        Public Shared Function Test([tecOpt] As SOSTechnologyOption) As Log
            Dim toR As New Log
            toR.AddEntry([tecOpt].CheckStringID())
            [tecOpt].CheckHasSuboptions(toR)
            ' The suboption pass runs only when there is at least one suboption, so an empty
            ' option gets no summary entry.
            If [tecOpt].Suboptions.Count > 0 Then
                Dim tempLog As Log = [tecOpt].CheckSuboptions(Nothing)
                If Not tempLog.IsEmpty Then
                    toR.AddEntry(tempLog.MostSeriousEntryCategory, "Suboptions of " & [tecOpt].GetTypeAndIDString() & " require attention.", Nothing)
                End If
            End If
            Return toR
        End Function

        ''' <summary>
        ''' A suboption's result is its usability check alone.
        ''' </summary>
        Public Shared Function Test([subOpt] As SOSTechnologySuboption) As Log
            Return [subOpt].VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Whole-system check, used by TestEntry.
        ''' </summary>
        Public Shared Function Test([sos] As SystemOfSystems) As Log
            Return [sos].CheckTechnologyOptions(Nothing)
        End Function

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

    ''' <summary>
    ''' Passed as a delegate to UpdateRowErrors; the delegate's generic type selects this overload
    ''' or the suboption overload below.
    ''' </summary>
    Public Function CheckInputOf([tecOpt] As SOSTechnologyOption) As Log
        Return MySOSDataTester.Test([tecOpt])
    End Function

    ''' <summary>
    ''' Gives the base form the nested tester, so whole-form validation follows the same rules as
    ''' the per-row indicators.
    ''' </summary>
    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Function CheckInputOf(subOpt As SOSTechnologySuboption) As Log
        Return MySOSDataTester.Test([subOpt])
    End Function

    ''' <summary>
    ''' Takes the log from the base update, resizes the fixed columns of both grids, then merges the
    ''' per-row errors of both grids into that log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridTecOpts)
        AutosizeFixedColumns(gridSubopts)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the row errors in both grids in addition to what the base class clears.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridTecOpts, True, False)
        ClearRowErrors(gridSubopts, True, False)
    End Sub
#End Region

    ''' <summary>
    ''' Sets up styles, tooltip tables and grid defaults before binding. The suboption grid shows
    ''' the selected option's suboptions, and gridTecOpts_SelChange rebinds it whenever the option
    ''' selection moves.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The gray style is added only to the option grid's style collection.
        _disabledStyle = gridTecOpts.Styles.Add("Disabled")
        _disabledStyle.BackColor = System.Drawing.Color.LightGray

        _propDescs(gridTecOpts) = OPTION_PROP_DESCRIPTIONS
        _propDescs(gridSubopts) = SUBOPT_PROP_DESCRIPTIONS
        ' Expects a style named "NotesStyle" to already exist in each grid's style collection.
        gridTecOpts.Cols("Notes").Style = gridTecOpts.Styles("NotesStyle")
        gridSubopts.Cols("Notes").Style = gridSubopts.Styles("NotesStyle")

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSubopts, True, True)

        ' gridSubopts also has gridSubopts_CellButtonClick on this event; that handler acts only
        ' on the StringID column and leaves Notes buttons to this shared editor.
        AddHandler gridTecOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridSubopts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        RebindSuboptGrid()
        RebindTecOptsGrid()

        ' The text boxes start with the current add counts.
        txtNumOpt2Add.Text = _numOpt2Add.ToString
        txtNumSubopt2Add.Text = _numSubOpt2Add.ToString

        ' Trims StringID values pasted into either grid.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecOpts, "StringID")
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridSubopts, "StringID")

        ' Sets the initial enabled states from the current selection; the SelChange handlers keep
        ' them current afterwards.
        ManageAddSuboptionButton()
        ManageEditSuboptionProbButton()

        ManageEditSuboptionButton()
        ManageEditSuboptionProbButton()

        ManageDeleteSuboptionsButton()
        ManageDeleteOptionsButton()

        ManageBridgeBuyButton()
    End Sub

    ''' <summary>
    ''' Binding both grids to the shared empty lists detaches them from the model lists and their
    ''' sort-applied handlers before the base close runs.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        RebindGrid(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
        RebindGrid(gridSubopts, EMPTY_SUBOPT_SRC, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            ' Help page opened for this form.
            Return "SOSTechnologyOptionsInput.html"
        End Get
    End Property

    ''' <summary>
    ''' The suboption currently open in the edit dialog. Its listeners stay removed while the dialog
    ''' is open, and the dialog can switch it through SelectionSuboptionChanged.
    ''' </summary>
    Private _editSubopt As SOSTechnologySuboption = Nothing

    ''' <summary>
    ''' Attaches listeners to every option, then to every suboption of every option;
    ''' RemoveSOSListeners mirrors this. Both do nothing beyond the base call when mySOS is Nothing.
    ''' </summary>
    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()
        If mySOS IsNot Nothing Then
            For Each [tecOpt] In mySOS.TechnologyOptions
                AddTecOptListeners([tecOpt])
            Next
            For Each [tecOpt] In mySOS.TechnologyOptions
                For Each subOpt As SOSTechnologySuboption In [tecOpt].Suboptions
                    AddSuboptListeners(subOpt)
                Next
            Next
        End If
    End Sub

    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()
        If mySOS IsNot Nothing Then
            For Each [tecOpt] In mySOS.TechnologyOptions
                RemoveTecOptListeners([tecOpt])
            Next
            For Each [tecOpt] In mySOS.TechnologyOptions
                For Each subOpt As SOSTechnologySuboption In [tecOpt].Suboptions
                    RemoveSuboptListeners(subOpt)
                Next
            Next
        End If
    End Sub

#Region "Technology Option Stuff"

    ''' <summary>
    ''' Binds the option grid to the model list; tecOptList_SortApplied runs whenever a sort is
    ''' applied to that list.
    ''' </summary>
    Private Sub RebindTecOptsGrid()
        RebindGrid(gridTecOpts, mySOS.TechnologyOptions, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' Runs once for each row either grid deletes. grid_KeyDown sets the total to the selected row
    ''' count when Delete is pressed, and each call here advances the counter and the bar. Example:
    ''' three rows selected gives Reset(3, 0), and once the store reports done the counter and bar
    ''' are cleared.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs) _
         Handles gridTecOpts.BeforeDeleteRow, gridSubopts.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' Returns an option only when exactly one row is selected and that row lies below the fixed
    ''' rows. A multi-row selection returns Nothing, which disables the single-option actions.
    ''' </summary>
    Private Function GetSelectedTecOpt() As SOSTechnologyOption
        With gridTecOpts
            If .RowSel < .Rows.Fixed Then Return Nothing
            If SelectedRowCount(gridTecOpts, False) <> 1 Then Return Nothing
            Return GetTecOpt(.RowSel)
        End With
    End Function


    ''' <summary>
    ''' Same rule as GetSelectedTecOpt, applied to the suboption grid.
    ''' </summary>
    Private Function GetSelectedSubopt() As SOSTechnologySuboption
        With gridSubopts
            If .RowSel < .Rows.Fixed Then Return Nothing
            If SelectedRowCount(gridSubopts, False) <> 1 Then Return Nothing
            Return GetSubopt(.RowSel)
        End With
    End Function

    ''' <summary>
    ''' Row numbers include the fixed rows.
    ''' </summary>
    Private Function GetSubopt(ByVal row As Int32) As SOSTechnologySuboption
        Return GetBoundRowItem(Of SOSTechnologySuboption)(gridSubopts, row)
    End Function

    Private Function GetTecOpt(ByVal row As Int32) As SOSTechnologyOption
        Return GetBoundRowItem(Of SOSTechnologyOption)(gridTecOpts, row)
    End Function

    ''' <summary>
    ''' A button in the name column opens the full suboption editor for that row.
    ''' </summary>
    Private Sub gridSubopts_CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSubopts.CellButtonClick
        If e.Col = gridSubopts.Cols("StringID").Index Then
            EditSuboption(GetSubopt(e.Row))
        End If
    End Sub

    ''' <summary>
    ''' Only a left double-click on the name column opens the editor; FinishEditing ends any in-grid
    ''' edit before the modal dialog appears.
    ''' </summary>
    Private Sub gridSubopts_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSubopts.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            Dim hti = gridSubopts.HitTest(e.X, e.Y)
            If hti.Column = gridSubopts.Cols("StringID").Index Then
                gridSubopts.FinishEditing()
                EditSuboption(GetSubopt(hti.Row))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the edit dialog moving to another suboption. Listeners return to the old suboption
    ''' and are removed from the new one, which becomes _editSubopt. Both grid cursors then follow
    ''' it: the row is its index plus the fixed rows, so index 2 with one fixed row gives row 3. If
    ''' it cannot be found, the row is set to -1 and the method stops.
    ''' </summary>
    Private Sub subOptFrm_SelectedSuboptionChanged(ByVal sender As Object, ByVal args As ModifiedValueEventArgs(Of SOSTechnologySuboption))
        AddSuboptListeners(args.OldValue)
        Dim newO = args.NewValue
        ' The local named subOpt holds the new suboption's parent option.
        Dim subOpt = newO.SOSOption
        RemoveSuboptListeners(args.NewValue)
        _editSubopt = args.NewValue
        ' Reference equality finds this exact instance rather than an equal clone.
        Dim tecOptInd = mySOS.TechnologyOptions.IndexOf(subOpt, Common.Util.ReferenceEqualityComparer(Of SOSTechnologyOption).INSTANCE)
        If tecOptInd = -1 Then
            gridTecOpts.Row = -1
            Return
        End If
        gridTecOpts.Row = tecOptInd + gridTecOpts.Rows.Fixed

        ' The index comes from the parent's own suboption list, which is the list the suboption
        ' grid shows for that option.
        Dim ind = subOpt.SOSSuboptions.IndexOf(newO)
        If ind = -1 Then
            gridSubopts.Row = -1
            Return
        End If
        gridSubopts.Row = ind + gridSubopts.Rows.Fixed
    End Sub

    ''' <summary>
    ''' Opens the modal editor on the live suboption with a fresh undo stack. Its change detector
    ''' compares a resolved full clone with the live object. Listeners are removed while the dialog
    ''' runs, so its edits push nothing onto this form's stack. On OK, redos are dropped and the
    ''' stack is merged; on Cancel it is discarded. Checks are flagged either way.
    ''' </summary>
    Private Sub EditSuboption(ByVal subOpt As SOSTechnologySuboption)
        If subOpt IsNot Nothing Then
            Dim toEd As SOSTechnologySuboption = subOpt.Clone(True) 'clone the entire object-we'd ideally clone the level of the current selected subopt, but
            toEd.ResolveAllReferences() 'as long as the functional area versions are up to date (and the GUID's are the same), tying them isn't necessary
            RemoveSuboptListeners(subOpt)
            _editSubopt = subOpt

            Dim cd As New TMOForm.SimpleEqualityChangeDetector(Of SOSTechnologySuboption)(toEd, subOpt, AddressOf OnResetChangeDetector(Of SOSTechnologySuboption))
            Dim res As DialogResult
            Dim stck = New UndoStack

            Using form As New frmEditSOSTechnologySuboption(subOpt, New TMOForm.Utilities(stck, cd, myChangeSaver))
                AddHandler form.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged
                res = form.ShowDialog
                RemoveHandler form.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged
            End Using

            ' _editSubopt may differ from subOpt if the dialog navigated to another suboption, so
            ' listeners are restored on the one it last held.
            AddSuboptListeners(_editSubopt)
            _editSubopt = Nothing

            If res = DialogResult.OK Then
                stck.ClearRedos()
                UndoStack.Merge(stck)
            End If

            NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' Reset callback for a change detector. It replaces the baseline with a fresh resolved clone
    ''' of the current state, so later comparisons count only changes made after the reset.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As IEntity)(ByVal cd As TMOForm.SimpleEqualityChangeDetector(Of EntityT))
        cd.Original = CType(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' After ValidateLog prepares errLog, merges the per-row results of both grids into it and
    ''' returns it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of SOSTechnologyOption)(gridTecOpts, AddressOf CheckInputOf, True, False))
        errLog.Merge(UpdateRowErrors(Of SOSTechnologySuboption)(gridSubopts, AddressOf CheckInputOf, True, False))
        Return errLog
    End Function

    ''' <summary>
    ''' Shows the grid's own error reasons, such as rejected cell edits, with the inherited
    ''' canceled-change message manager.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As GridErrorEventArgs) _
         Handles gridTecOpts.GridError, gridSubopts.GridError
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Attaches listeners to the new option and to any suboptions it already has, which dropped
    ''' clones can carry. The cursor moves to the new row's name column, at index plus fixed rows,
    ''' only when no batch add is running. Each successful add pushes its own undo pack.
    ''' </summary>
    Private Sub mySOS_AddedTechnologyOption(ByVal who As SystemOfSystems,
                                            ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) _
         Handles mySOS.AddedTechnologyOption
        AddTecOptListeners(args.Item)
        For Each subOpt As SOSTechnologySuboption In args.Item.Suboptions
            AddSuboptListeners(subOpt)
        Next
        If _opProg.IsDone Then
            gridTecOpts.Row = gridTecOpts.Rows.Fixed + args.Index
            gridTecOpts.Col = gridTecOpts.Cols("StringID").Index
        End If
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the model refused to add the option.
    ''' </summary>
    Private Sub mySOS_AddTechnologyOptionCanceled(ByVal who As SystemOfSystems, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologyOption)) _
         Handles mySOS.AddTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' Mirrors the add handler: detaches listeners from the option and its suboptions, then records
    ''' the removal for undo.
    ''' </summary>
    Private Sub mySOS_RemovedTechnologyOption(ByVal who As SystemOfSystems,
                                              ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) _
         Handles mySOS.RemovedTechnologyOption
        RemoveTecOptListeners(args.Item)
        For Each subOpt As SOSTechnologySuboption In args.Item.Suboptions
            RemoveSuboptListeners(subOpt)
        Next
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' The option stays in the list, so rebinding and rechecking the rows bring the grid back in
    ''' line with the model.
    ''' </summary>
    Private Sub mySOS_RemoveTechnologyOptionCanceled(ByVal who As SystemOfSystems, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologyOption)) _
         Handles mySOS.RemoveTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True) 'deletion confirmation should already be performed
        RebindTecOptsGrid()
        UpdateRowErrors(Of SOSTechnologyOption)(gridTecOpts, AddressOf CheckInputOf, True, False)
    End Sub

#End Region

#Region "Suboption stuff"

    ''' <summary>
    ''' Shows the single selected option's suboption list, or the empty list when no single option
    ''' is selected.
    ''' </summary>
    Private Sub RebindSuboptGrid()
        Dim selOpt = GetSelectedTecOpt()
        Dim subOpts As IList(Of SOSTechnologySuboption) = EMPTY_SUBOPT_SRC
        If selOpt IsNot Nothing Then
            subOpts = selOpt.SOSSuboptions
        End If
        RebindGrid(gridSubopts, subOpts, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' Every change of option selection rebinds the suboptions, updates the enabled states and asks
    ''' for an error check.
    ''' </summary>
    Private Sub gridTecOpts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridTecOpts.SelChange
        RebindSuboptGrid()
        ManageAddSuboptionButton()
        ManageAddSuboptionField()
        ManageEditSuboptionProbButton()
        ManageDeleteOptionsButton()
        NeedsErrorCheck = True
    End Sub

    Private Sub gridSubopts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridSubopts.SelChange
        ManageEditSuboptionButton()
        ManageDeleteSuboptionsButton()
        ManageBridgeBuyButton()
    End Sub

    ''' <summary>
    ''' Adding suboptions needs exactly one selected option; the count field below follows the same
    ''' rule.
    ''' </summary>
    Private Function ManageAddSuboptionButton() As Boolean
        btnAddSubopt.Enabled = GetSelectedTecOpt() IsNot Nothing
        Return btnAddSubopt.Enabled
    End Function

    Private Function ManageAddSuboptionField() As Boolean
        txtNumSubopt2Add.Enabled = GetSelectedTecOpt() IsNot Nothing
        Return txtNumSubopt2Add.Enabled
    End Function

    ''' <summary>
    ''' Editing probabilities needs a single selected option that has at least one suboption.
    ''' </summary>
    Private Function ManageEditSuboptionProbButton() As Boolean
        Dim selTecOpt As SOSTechnologyOption = GetSelectedTecOpt()
        btnEditSuboptProbs.Enabled = (selTecOpt IsNot Nothing) AndAlso (selTecOpt.Suboptions.Count > 0)
        Return btnEditSuboptProbs.Enabled
    End Function

    ''' <summary>
    ''' Deleting works on any non-zero number of selected rows, unlike the single-selection actions.
    ''' </summary>
    Private Function ManageDeleteOptionsButton() As Boolean
        btnDelTecOpts.Enabled = SelectedRowCount(gridTecOpts, False) > 0
        Return btnDelTecOpts.Enabled
    End Function

    ''' <summary>
    ''' Enabled only when exactly one suboption row is selected, that suboption is not itself a
    ''' variant, the system has a cost constraint, and the suboption affects it. The caption reads
    ''' "Manage" when the suboption already has variants, and "Create" otherwise or when none is
    ''' selected.
    ''' </summary>
    Private Function ManageBridgeBuyButton() As Boolean
        Dim selCount = SelectedRowCount(gridSubopts, False)
        Dim selSubopt = GetSelectedSubopt()
        Dim costCon = mySOS.CostConstraint
        btnBridgeBuy.Enabled = selCount = 1 AndAlso (selSubopt IsNot Nothing) AndAlso Not TypeOf selSubopt Is SOSTechnologySuboptionVariant AndAlso costCon IsNot Nothing AndAlso selSubopt.EffectsConstraint(costCon)
        btnBridgeBuy.Text = If(selSubopt Is Nothing OrElse selSubopt.Variants.Count = 0, "Create Bridge-Buy Variants", "Manage Bridge-Buy Variants")
        Return btnBridgeBuy.Enabled
    End Function

    Private Function ManageDeleteSuboptionsButton() As Boolean
        btnDelSubOpts.Enabled = SelectedRowCount(gridSubopts, False) > 0
        Return btnDelSubOpts.Enabled
    End Function

    Private Function ManageEditSuboptionButton() As Boolean
        btnEditSubopt.Enabled = GetSelectedSubopt() IsNot Nothing
        Return btnEditSubopt.Enabled
    End Function

    ''' <summary>
    ''' Mirrors the option add handler for a suboption; probability editing may become available now
    ''' that the option has a suboption.
    ''' </summary>
    Private Sub tecOpt_AddedSuboption(ByVal who As SOSTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))
        AddSuboptListeners(args.Item)
        ManageEditSuboptionProbButton()
        If _opProg.IsDone Then
            gridSubopts.Row = gridSubopts.Rows.Fixed + args.Index
            gridSubopts.Col = gridSubopts.Cols("StringID").Index
        End If
        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub tecOpt_AddSuboptCanceled(ByVal who As SOSTechnologyOption, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologySuboption))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' Detaches listeners, records the removal for undo and rechecks the probability button, which
    ''' turns off when the option has no suboptions left.
    ''' </summary>
    Private Sub tecOpt_RemovedSuboption(ByVal who As SOSTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))
        RemoveSuboptListeners(args.Item)
        ManageEditSuboptionProbButton()
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Rebinds only if the affected option is the one whose suboptions are shown; the lambda
    ''' selects the suboption overload of Test.
    ''' </summary>
    Private Sub tecOpt_RemoveTechnologySuboptionCanceled(ByVal who As SOSTechnologyOption, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologySuboption))
        DisplayCancellationReasons(args, MMRemoveFailed, True) 'deletion confirmation should already be performed
        If who Is GetSelectedTecOpt() Then
            RebindSuboptGrid()
            UpdateRowErrors(Of SOSTechnologySuboption)(gridSubopts, Function(e) MySOSDataTester.Test(e), True, False)
        End If
    End Sub

    ''' <summary>
    ''' Variants receive the same listeners as ordinary suboptions, and each added variant pushes
    ''' its own undo pack.
    ''' </summary>
    Private Sub subOpt_AddedSuboptionVariant(who As SOSTechnologySuboption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant))
        AddSuboptListeners(args.Item)
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub subOpt_AddSuboptVariantCanceled(who As SOSTechnologySuboption, args As ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' Mirrors the variant add handler.
    ''' </summary>
    Private Sub subOpt_RemovedSuboptionVariant(who As SOSTechnologySuboption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant))
        RemoveSuboptListeners(args.Item)
        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub subOpt_RemoveSuboptionVariantCanceled(who As SOSTechnologySuboption, args As ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
    End Sub

#End Region

#Region "Drag Opts to Add Opts/Subopt"

    ''' <summary>
    ''' Casts the option grid's data source to a binding list; CType throws if the source is not
    ''' one.
    ''' </summary>
    Private Function GetTecOptGridDataSource() As System.ComponentModel.IBindingList
        Return CType(gridTecOpts.DataSource, System.ComponentModel.IBindingList)
    End Function

    ''' <summary>
    ''' Bulk add. Disables the form, sizes the counter and the bar to the requested count, and
    ''' suspends grid redraw. Each new name is generated from the previous one, so successive names
    ''' differ from each other and from existing options. The model's add event then pushes undo;
    ''' because the batch is still running, it does not move the cursor for each item.
    ''' </summary>
    Private Sub btnAddTecOpt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddTecOpt.Click, cmsItemAddOpt.Click
        Dim tecOpts As IKeyedCollectionWithUndo(Of Guid, SOSTechnologyOption) = mySOS.TechnologyOptions
        Dim tempStringID As String = "Option"
        SetEnabled(False)
        _opProg.Reset(_numOpt2Add, 0)
        ResetGeneralProgressBar(_numOpt2Add, 0, 0, True, 0, "Adding")
        gridTecOpts.BeginUpdate()
        For ind As Int32 = 1 To _numOpt2Add
            _opProg.Current += 1
            ' tempStringID is fed back as the base for the next name.
            tempStringID = Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyOption)(tempStringID, 1, tecOpts, False, False)
            tecOpts.Add(New SOSTechnologyOption(mySOS, tempStringID))
            sspbProgress.Value = ind
        Next
        gridTecOpts.EndUpdate()
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)
        gridTecOpts.Focus()
    End Sub

    Private Function GetSuboptsGridDataSource() As System.ComponentModel.IBindingList
        Return CType(gridSubopts.DataSource, System.ComponentModel.IBindingList)
    End Function

    ''' <summary>
    ''' The button should only be enabled with a single option selected; otherwise this throws
    ''' ApplicationError. The loop then mirrors the option bulk add.
    ''' </summary>
    Private Sub btnAddSubopt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddSubopt.Click, cmsItemAddSubopt.Click
        Dim selTo As SOSTechnologyOption = GetSelectedTecOpt()
        If selTo Is Nothing Then Throw New ApplicationError("The """ & btnAddSubopt.Text & """ button was pressed at a time when there is no (single) tech option selected in the options grid.")
        Dim subOpts As IKeyedCollectionWithUndo(Of Guid, SOSTechnologySuboption) = selTo.SOSSuboptions
        Dim tempStringID As String = "Suboption"
        SetEnabled(False)
        _opProg.Reset(_numSubOpt2Add, 0)
        ResetGeneralProgressBar(_numSubOpt2Add, 0, 0, True, 0, "Adding")
        gridSubopts.BeginUpdate()
        For i = 1 To _numSubOpt2Add
            _opProg.Current += 1
            tempStringID = Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologySuboption)(tempStringID, 1, subOpts, False, False)
            subOpts.Add(New SOSTechnologySuboption(selTo, tempStringID))
            sspbProgress.Value = i
        Next
        gridSubopts.EndUpdate()
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)
        gridSubopts.Focus()
    End Sub

    ''' <summary>
    ''' With Copy, the option is cloned into this system, its references are resolved and it gets a
    ''' unique name before it is added. With any other effect, the given instance itself is added.
    ''' Drags started by this form's MouseDown allow only Copy.
    ''' </summary>
    Private Sub DropTechnologyOption(ByVal dropped As SOSTechnologyOption, ByVal effect As DragDropEffects)
        If effect = DragDropEffects.Copy Then
            dropped = dropped.Clone(mySOS, False)
            dropped.ResolveAllReferences()
            dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyOption)(dropped.StringID, 1, mySOS.TechnologyOptions, True, False)
        End If
        mySOS.TechnologyOptions.Add(dropped)
    End Sub

    ''' <summary>
    ''' Same as DropTechnologyOption, but the clone is re-parented to the selected option and its
    ''' name is checked against that option's suboptions. It throws when no single option is
    ''' selected.
    ''' </summary>
    Private Sub DropTechnologySuboption(ByVal dropped As SOSTechnologySuboption, ByVal effect As DragDropEffects)
        Dim selTo = GetSelectedTecOpt()
        If selTo Is Nothing Then Throw New ApplicationError(
            "An attempt to drop technology suboption """ & dropped.StringID & """ on the grid was made while no single option is selected.")
        If effect = DragDropEffects.Copy Then
            dropped = dropped.Clone(selTo, False)
            dropped.ResolveAllReferences()
            dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of TechnologySuboption)(dropped.StringID, 1, selTo.Suboptions, True, False)
        End If
        selTo.SOSSuboptions.Add(dropped)
    End Sub

    ''' <summary>
    ''' Drag data holds either one item or a LinkedList of items; these four helpers unpack each
    ''' form.
    ''' </summary>
    Private Sub DropSingleSubopt(ByVal e As DragEventArgs)
        Dim type As Type = GetType(SOSTechnologySuboption)
        DropTechnologySuboption(CType(e.Data.GetData(type), SOSTechnologySuboption), e.AllowedEffect)
    End Sub

    Private Sub DropMultipleSubopts(ByVal e As DragEventArgs)
        Dim type As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologySuboption))
        Dim subOpts As Common.Collections.LinkedList(Of SOSTechnologySuboption) = CType(e.Data.GetData(type), Common.Collections.LinkedList(Of SOSTechnologySuboption))
        For Each subopt As SOSTechnologySuboption In subOpts
            DropTechnologySuboption(subopt, e.AllowedEffect)
        Next
    End Sub

    Private Sub DropSingleTecOpt(ByVal e As DragEventArgs)
        Dim type As Type = GetType(SOSTechnologyOption)
        DropTechnologyOption(CType(e.Data.GetData(type), SOSTechnologyOption), e.AllowedEffect)
    End Sub

    Private Sub DropMultipleTecOpts(ByVal e As DragEventArgs)
        Dim dragged As Common.Collections.LinkedList(Of SOSTechnologyOption) =
          CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))),
                Common.Collections.LinkedList(Of SOSTechnologyOption))
        For Each tecOpt In dragged
            DropTechnologyOption(tecOpt, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Drag mode is entered while Ctrl is down and left on Ctrl release or after a drop; the hand
    ''' cursor shows it.
    ''' </summary>
    Private Sub EnterDragMode(ByVal forGrid As C1FlexGrid)
        _inDragMode = True
        forGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(ByVal forGrid As C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Checks for the single-item type before the list type, and always leaves drag mode
    ''' afterwards.
    ''' </summary>
    Private Sub gridSubopts_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridSubopts.DragDrop
        Dim singleT = GetType(SOSTechnologySuboption)
        Dim multiT = GetType(Common.Collections.LinkedList(Of SOSTechnologySuboption))
        If e.Data.GetDataPresent(singleT) Then
            DropSingleSubopt(e)
        ElseIf e.Data.GetDataPresent(multiT) Then
            DropMultipleSubopts(e)
        End If
        ExitDragMode(gridSubopts)
    End Sub

    Private Sub gridTecOpts_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecOpts.DragDrop
        Dim singleT = GetType(SOSTechnologyOption)
        Dim multiT = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        If e.Data.GetDataPresent(singleT) Then
            DropSingleTecOpt(e)
        ElseIf e.Data.GetDataPresent(multiT) Then
            DropMultipleTecOpts(e)
        End If
        ExitDragMode(gridTecOpts)
    End Sub

    ''' <summary>
    ''' Accepts only an option or a list of options, always as a copy.
    ''' </summary>
    Private Sub gridTecOpts_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecOpts.DragOver
        Dim singleT = GetType(SOSTechnologyOption)
        Dim multiT = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        If e.Data.GetDataPresent(multiT) OrElse e.Data.GetDataPresent(singleT) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Also refuses drops when no single option is selected, matching the precondition of
    ''' DropTechnologySuboption.
    ''' </summary>
    Private Sub gridSubopts_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridSubopts.DragOver
        Dim singleT = GetType(SOSTechnologySuboption)
        Dim multiT = GetType(Common.Collections.LinkedList(Of SOSTechnologySuboption))
        If (GetSelectedTecOpt() Is Nothing) Then
            e.Effect = DragDropEffects.None
        ElseIf e.Data.GetDataPresent(multiT) OrElse e.Data.GetDataPresent(singleT) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode. Delete primes the counter with the number of selected rows, which
    ''' BeforeDeleteRow then advances once per deleted row.
    ''' </summary>
    Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridSubopts.KeyDown, gridTecOpts.KeyDown
        Dim grid = CType(sender, C1FlexGrid)
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(grid)
        End If
        If e.KeyCode = Keys.Delete Then
            Dim selCt = SelectedRowCount(grid, True)
            _opProg.Reset(selCt, 0)
            ResetGeneralProgressBar(selCt, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub grid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridSubopts.KeyUp, gridTecOpts.KeyUp
        Dim grid = CType(sender, C1FlexGrid)
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(grid)
        End If
    End Sub

    ''' <summary>
    ''' In drag mode, a press starts a copy drag of all selected bound suboptions.
    ''' </summary>
    Private Sub gridSubopts_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSubopts.MouseDown
        If _inDragMode Then
            gridSubopts.DoDragDrop(GetSelectedBoundRowItems(Of SOSTechnologySuboption)(gridSubopts, True), DragDropEffects.Copy)
        End If
    End Sub

    Private Sub gridTecOpts_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridTecOpts.MouseDown
        If _inDragMode Then
            gridTecOpts.DoDragDrop(GetSelectedBoundRowItems(Of SOSTechnologyOption)(gridTecOpts, True), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Shows the column description for the grid under the mouse, using the table _propDescs holds
    ''' for that grid.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSubopts.MouseMove, gridTecOpts.MouseMove
        Dim grid = CType(sender, C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Runs only when the source is sortable. Records the current order with a description naming
    ''' the column and direction.
    ''' </summary>
    Private Sub gridTecOpts_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecOpts.BeforeSort
        Dim srcPossSortable = TryCast(gridTecOpts.DataSource, ISortable(Of SOSTechnologyOption))
        If srcPossSortable IsNot Nothing Then
            _toSortUndo = New UndoableSort(Of SOSTechnologyOption)(srcPossSortable, "Sort technology option list by """ & gridTecOpts.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' Stores the comparer the sort left on the list and pushes the undo record that BeforeSort
    ''' created for this sort.
    ''' </summary>
    Private Sub gridTecOpts_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecOpts.AfterSort
        Dim srcPossSortable = TryCast(gridTecOpts.DataSource, ISortable(Of SOSTechnologyOption))
        If srcPossSortable IsNot Nothing Then
            _toSortUndo.NewComparer = srcPossSortable.Comparer
            UndoStack.Push(_toSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the suboptions, because reordering can put a different option at the selected row.
    ''' </summary>
    Private Sub tecOptList_SortApplied(ByVal who As ISortable(Of SOSTechnologyOption), ByVal args As EventArgs)
        RebindSuboptGrid()
        NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Records an undo only when an option is selected; the local named gSelSubopt holds that
    ''' option, whose name goes into the description.
    ''' </summary>
    Private Sub gridSubopts_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSubopts.BeforeSort
        Dim srcPossSortable = TryCast(gridSubopts.DataSource, ISortable(Of SOSTechnologySuboption))
        If srcPossSortable IsNot Nothing Then
            Dim gSelSubopt As SOSTechnologyOption = GetSelectedTecOpt()
            If gSelSubopt IsNot Nothing Then
                _soSortUndo = New UndoableSort(Of SOSTechnologySuboption)(srcPossSortable, "Sort suboptions of """ & gSelSubopt.StringID & """ by """ & gridSubopts.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same sortable and selected-option condition as BeforeSort before completing and
    ''' pushing the record.
    ''' </summary>
    Private Sub gridSubOpts_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSubopts.AfterSort
        Dim srcPossSortable = TryCast(gridSubopts.DataSource, ISortable(Of SOSTechnologySuboption))
        If (srcPossSortable IsNot Nothing) AndAlso (GetSelectedTecOpt() IsNot Nothing) Then
            _soSortUndo.NewComparer = srcPossSortable.Comparer
            UndoStack.Push(_soSortUndo)
        End If
    End Sub

    Private Sub subOptList_SortApplied(ByVal who As ISortable(Of SOSTechnologySuboption), ByVal args As EventArgs)
        NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Enter validates the text with a throwaway CancelEventArgs and adds only if it passes;
    ''' Handled stops the key being processed further. Escape restores the last accepted count.
    ''' </summary>
    Private Sub txtNumOpt2Add_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumOpt2Add.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim tempArg As New System.ComponentModel.CancelEventArgs()
            txtNumOpt2Add_Validating(sender, tempArg)
            If Not tempArg.Cancel Then
                btnAddTecOpt_Click(sender, e)
            End If
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNumOpt2Add.Text = _numOpt2Add.ToString()
        End If
    End Sub

    Private Sub txtNumOpt2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
         Handles txtNumOpt2Add.Validating
        txt_Validating(CType(sender, TextBox), e, _numOpt2Add)
    End Sub

    ''' <summary>
    ''' Same Enter and Escape handling as the option count box, driving the suboption add.
    ''' </summary>
    Private Sub txtNumSubopt2Add_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumSubopt2Add.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim tempArg As New System.ComponentModel.CancelEventArgs()
            txtNumSubopt2Add_Validating(sender, tempArg)
            If Not tempArg.Cancel Then
                btnAddSubopt_Click(sender, e)
            End If
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNumSubopt2Add.Text = _numSubOpt2Add.ToString()
        End If
    End Sub

    Private Sub txtNumSubopt2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
         Handles txtNumSubopt2Add.Validating
        txt_Validating(CType(sender, TextBox), e, _numSubOpt2Add)
    End Sub

    ''' <summary>
    ''' Opens the editor for the single selected suboption; with no single selection, EditSuboption
    ''' receives Nothing and does nothing.
    ''' </summary>
    Private Sub btnEditSubopt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditSubopt.Click, cmsItemEditSubopt.Click
        EditSuboption(GetSelectedSubopt())
    End Sub

    ''' <summary>
    ''' Opens the probability editor on the live option with its own undo stack, merged only on OK.
    ''' The option's ChangedStringID listener is detached for the duration of the dialog and
    ''' reattached afterwards.
    ''' </summary>
    Private Sub btnEditSuboptProbs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditSuboptProbs.Click
        Dim selTecOpts = GetSelectedTecOpt()

        If selTecOpts IsNot Nothing Then
            ' The resolved clone toEd is created here but not passed to the dialog.
            Dim toEd = DirectCast(selTecOpts.Clone(True), TechnologyOption)
            toEd.ResolveAllReferences()

            Dim stck = New UndoStack

            RemoveHandler selTecOpts.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of IStringIdentified)
            Dim res As DialogResult
            Using frmEdit As New frmEditSuboptionProbabilities(selTecOpts,
                                                               New ListBaseView(Of SOSTechnologyOption, TechnologyOption)(mySOS.TechnologyOptions),
                                                               New TMOForm.Utilities(stck, MyChangeDetector, myChangeSaver))
                res = frmEdit.ShowDialog
            End Using
            AddHandler selTecOpts.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of IStringIdentified)

            If res = DialogResult.OK Then
                stck.ClearRedos()
                UndoStack.Merge(stck)
            End If

            NeedsChecks(False, True, True, True) = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Accepts only integers from 1 to 5000 inclusive and writes them through the ByRef field;
    ''' otherwise the field keeps its value and the reasons are shown. Examples: "0" parses but is
    ''' below 1, "abc" fails to parse, "5000" is accepted and "5001" is rejected.
    ''' </summary>
    Private Sub txt_Validating(ByVal sender As TextBox, ByVal e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Int32)
        Dim tempInt As Int32 = 0
        Dim parseRes As Boolean = Int32.TryParse(sender.Text, tempInt)
        e.Cancel = (Not parseRes) OrElse tempInt < 1 OrElse tempInt > 5000
        If Not e.Cancel Then
            toUpdate = tempInt
        Else
            DisplayAddCountFieldErrorReasons(tempInt, parseRes, 5000, MMPropChangeCanceled)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected option rows from the model list; the resulting model events push the
    ''' undo packs.
    ''' </summary>
    Private Sub cmsItemDelOpt_Click(ByVal sender As Object, ByVal e As EventArgs) _
         Handles cmsItemDelOpt.Click, btnDelTecOpts.Click
        DeleteSelectedItems(gridTecOpts, mySOS.TechnologyOptions, False)
    End Sub


    ''' <summary>
    ''' Sets menu states each time the menu opens. Captions gain a plural and a count when the
    ''' selection is not exactly one row: three rows give "Delete Options (3)", and zero rows give a
    ''' disabled "Delete Options (0)".
    ''' </summary>
    Private Sub cmsOpts_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsOpts.Opening
        Dim selLen As Int32 = SelectedRowCount(gridTecOpts, False)
        cmsItemDelOpt.Enabled = selLen > 0
        cmsItemCopyOpt.Enabled = selLen > 0

        cmsItemOptCopyWithHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)
        cmsItemOptCopyWithoutHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)

        cmsItemDelOpt.Text = "Delete Option"
        If selLen <> 1 Then cmsItemDelOpt.Text &= "s (" & selLen & ")"
        cmsItemCopyOpt.Text = "Copy Option"
        If selLen <> 1 Then cmsItemCopyOpt.Text &= "s (" & selLen & ")"

        gridTecOpts.Focus()

        cmsItemAddOpt.Text = "Add Option"
        If _numOpt2Add <> 1 Then cmsItemAddOpt.Text &= "s (" & _numOpt2Add & ")"

        ' "Show All Messages" is enabled only for a single option whose test yields at least one
        ' entry, and its caption names that option.
        Dim selTo As SOSTechnologyOption = GetSelectedTecOpt()
        With cmsItemOptShowAllMsgs
            .Enabled = (selTo IsNot Nothing) AndAlso Not MySOSDataTester.Test(selTo).IsEmpty
            .Text = "Show All"
            If selTo IsNot Nothing Then .Text &= " """ & selTo.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Deletes only from the shown option's list, and does nothing when no single option is
    ''' selected.
    ''' </summary>
    Private Sub cmsItemDelSubopt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemDelSubopt.Click, btnDelSubOpts.Click
        Dim selTo As SOSTechnologyOption = GetSelectedTecOpt()
        If selTo IsNot Nothing Then DeleteSelectedItems(gridSubopts, selTo.SOSSuboptions, False)
    End Sub

    ''' <summary>
    ''' Same pattern as the option menu. Editing needs exactly one row and adding needs a selected
    ''' option. The bridge-buy item uses the same rule and caption as ManageBridgeBuyButton.
    ''' </summary>
    Private Sub cmsSubopts_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsSubopts.Opening
        Dim selLen = SelectedRowCount(gridSubopts, False)
        cmsItemDelSubopt.Enabled = selLen > 0
        cmsItemEditSubopt.Enabled = selLen = 1
        cmsItemCopySubopt.Enabled = selLen > 0

        cmsItemSuboptCopyWithHead.Enabled = gridSubopts.Rows.Count > gridSubopts.Rows.Fixed
        cmsItemSuboptCopyWithoutHead.Enabled = gridSubopts.Rows.Count > gridSubopts.Rows.Fixed

        cmsItemDelSubopt.Text = "Delete Suboption"
        If selLen <> 1 Then cmsItemDelSubopt.Text &= "s (" & selLen & ")"
        cmsItemCopySubopt.Text = "Copy Suboption"
        If selLen <> 1 Then cmsItemCopySubopt.Text &= "s (" & selLen & ")"

        gridSubopts.Focus()

        cmsItemAddSubopt.Text = "Add Suboption"
        If _numSubOpt2Add <> 1 Then cmsItemAddSubopt.Text &= "s (" & _numSubOpt2Add & ")"
        cmsItemAddSubopt.Enabled = GetSelectedTecOpt() IsNot Nothing

        Dim selSubopt = GetSelectedSubopt()
        Dim costCon = mySOS.CostConstraint
        cmsItemCreateBridgeBuys.Enabled = selLen = 1 AndAlso (selSubopt IsNot Nothing) AndAlso Not TypeOf selSubopt Is SOSTechnologySuboptionVariant AndAlso costCon IsNot Nothing AndAlso selSubopt.EffectsConstraint(costCon)
        cmsItemCreateBridgeBuys.Text = If(selSubopt Is Nothing OrElse selSubopt.Variants.Count = 0, "Create Bridge-Buy Variants", "Manage Bridge-Buy Variants")

        With cmsItemSuboptShowAllMsgs
            .Enabled = (selSubopt IsNot Nothing) AndAlso Not MySOSDataTester.Test(selSubopt).IsEmpty
            .Text = "Show All"
            If selSubopt IsNot Nothing Then .Text &= " """ & selSubopt.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Runs the bridge-buy wizard on a manager built from the live suboption and the cost
    ''' constraint, with its own undo stack and change detector as in EditSuboption. On OK, the
    ''' option's suboption list is reconciled with manager.AllBridgeSuboptions, and every insert and
    ''' removal goes into one sequential undo pack.
    ''' </summary>
    Private Sub cmsItemCreateBridgeBuys_Click(sender As Object, e As EventArgs) Handles btnBridgeBuy.Click, cmsItemCreateBridgeBuys.Click
        Dim subOpt = GetSelectedSubopt()
        If subOpt IsNot Nothing Then
            Dim toEd As SOSTechnologySuboption = subOpt.Clone(True)
            toEd.ResolveAllReferences()
            RemoveSuboptListeners(subOpt)
            Dim stck = New UndoStack
            Dim cd As New TMOForm.SimpleEqualityChangeDetector(Of SOSTechnologySuboption)(toEd, subOpt, AddressOf OnResetChangeDetector(Of SOSTechnologySuboption))
            Dim manager As New BridgeSuboptionManager(subOpt, mySOS.CostConstraint)
            Dim res As DialogResult
            Using frm As New frmBridgeBuyWizard(manager, New TMOForm.Utilities(stck, cd, myChangeSaver))
                res = frm.ShowDialog()
            End Using
            AddSuboptListeners(subOpt)
            If res = DialogResult.OK Then
                stck.ClearRedos()
                UndoStack.Merge(stck)

                'get the information for reconciliation
                Dim bscOption = subOpt.SOSOption
                ' New variants are placed directly after their suboption, in the manager's order.
                Dim insInd = bscOption.SOSSuboptions.IndexOf(subOpt)
                Dim newVars = manager.AllBridgeSuboptions
                Dim varList = bscOption.SOSSuboptions
                Dim undoP As New UndoPack("Install bridge buy suboption variants for " & subOpt.GetTypeAndIDString, ICompoundUndoable.BehaviorType.Sequential)

                'insert any new variant
                For Each [variant] As SOSTechnologySuboptionVariant In newVars
                    ' The index advances for every listed variant, including ones already present,
                    ' so positions follow the manager's order. Example: suboption at index 4 with
                    ' variants A (new), B (present) and C (new) puts A at 5 and C at 7.
                    insInd += 1
                    If Not varList.ContainsKey([variant].GUID) Then
                        varList.Insert(insInd, [variant], undoP)
                    End If
                Next

                ' Any variant the suboption still has that the manager no longer lists is removed
                ' by GUID. The GUIDs are gathered first and removed in a second loop.
                Dim remList As New List(Of Guid)(subOpt.Variants.Count)
                'find variants that only exist in the entity and e.g., the user wishes to delete
                For Each [variant] As TechnologySuboption In subOpt.Variants
                    If Not newVars.ContainsKey([variant].GUID) Then
                        remList.Add([variant].GUID)
                    End If
                Next

                'remove variants that are only in the entity
                For Each variantGuid In remList
                    varList.Remove(variantGuid, undoP)
                Next
            End If
            NeedsChecks(False, True, True, False) = True
        End If
    End Sub

    ''' <summary>
    ''' Duplicates the selected suboptions by passing each one to the same routine a drop uses.
    ''' </summary>
    Private Sub cmsItemCopySubopt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopySubopt.Click
        DuplicateItems(Of SOSTechnologySuboption)(gridSubopts, AddressOf DropTechnologySuboption)
    End Sub

    ''' <summary>
    ''' Duplicates the selected options by passing each one to DropTechnologyOption.
    ''' </summary>
    Private Sub cmsItemCopyOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyOpt.Click
        DuplicateItems(Of SOSTechnologyOption)(gridTecOpts, AddressOf DropTechnologyOption)
    End Sub

    ''' <summary>
    ''' The "with header" item passes copy mode 3 and the "without header" item passes mode 0; the
    ''' suboption items below do the same.
    ''' </summary>
    Private Sub cmsItemOptCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemOptCopyWithHead.Click
        CopyGridData(gridTecOpts, CType(3, C1.Win.C1FlexGrid.ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemOptCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemOptCopyWithoutHead.Click
        CopyGridData(gridTecOpts, CType(0, C1.Win.C1FlexGrid.ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemSuboptCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemSuboptCopyWithHead.Click
        CopyGridData(gridSubopts, CType(3, C1.Win.C1FlexGrid.ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemSuboptCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemSuboptCopyWithoutHead.Click
        CopyGridData(gridSubopts, CType(0, C1.Win.C1FlexGrid.ClipboardCopyModeEnum))
    End Sub

    ''' <summary>
    ''' Shows every message from the option's test in the shared message manager, with a header
    ''' naming the option.
    ''' </summary>
    Private Sub cmsItemOptShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemOptShowAllMsgs.Click
        Dim selCostOpt As SOSTechnologyOption = GetSelectedTecOpt()
        If selCostOpt IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & selCostOpt.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(selCostOpt))
        End If
    End Sub

    ''' <summary>
    ''' Same as the option version, for the single selected suboption.
    ''' </summary>
    Private Sub cmsItemSuboptShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemSuboptShowAllMsgs.Click
        Dim selSubopt As SOSTechnologySuboption = GetSelectedSubopt()
        If selSubopt IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & selSubopt.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(selSubopt))
        End If
    End Sub

    ''' <summary>
    ''' For the listed change types, marks the selected option's baseline suboption row by adding
    ''' "*" to its caption. The EndsWith check keeps repeated events from adding a second mark, and
    ''' the bound check skips rows the grid does not have.
    ''' </summary>
    Private Sub gridSubopts_GridChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridChangedEventArgs) Handles gridSubopts.GridChanged
        ManageRowIndices(sender, e)

        If e.GridChangedType = CType(14, GridChangedTypeEnum) OrElse e.GridChangedType = CType(15, GridChangedTypeEnum) OrElse e.GridChangedType = CType(1, GridChangedTypeEnum) OrElse e.GridChangedType = CType(2, GridChangedTypeEnum) Then
            Dim selTecOpt = GetSelectedTecOpt()
            If selTecOpt IsNot Nothing Then
                Dim bs = selTecOpt.BaselineSuboption
                If bs IsNot Nothing Then
                    ' The row is the baseline's index in Suboptions plus the fixed rows; a
                    ' baseline at index 0 with one fixed row marks row 1.
                    Dim ind = CType(selTecOpt.Suboptions, Common.Collections.IReadOnlyList(Of TechnologySuboption)).IndexOf(bs) + gridSubopts.Rows.Fixed
                    With gridSubopts.Rows
                        If ind < .Count AndAlso Not .Item(ind).Caption.EndsWith("*") Then
                            .Item(ind).Caption &= "*"
                        End If
                    End With
                End If
            End If
        End If
    End Sub

End Class
