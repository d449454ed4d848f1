' Lets the user edit the compound options (dependencies) of a system of systems in two linked
' grids. The upper grid is bound to the system's compound option list. The lower grid is bound to
' the terms of the single selected option, with one column per dependent element. Handlers
' attached to each option and term push the undo pack carried by each change event onto the form's
' undo stack and set NeedsErrorCheck. Error indicators come from the nested tester. Before the
' system is swapped or the form closes, both grids are rebound to shared empty lists so they stop
' tracking the old data.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports DRANONO.TechnologySuboption

Public Class frmEditSOSCompoundOptions
    Inherits TMOSOSForm


    Public Overrides Property SystemOfSystems As SystemOfSystems
        Get
            Return MyBase.SystemOfSystems
        End Get
        Set(value As SystemOfSystems)
            ' Both grids are pointed at the empty lists before the base assignment, so neither is
            ' still bound to the old system's lists when it is replaced. Only the options grid is
            ' rebound to the new system; the terms grid stays empty until a selection change calls
            ' RebindCompTermsGrid.
            RebindGrid(gridCompOpts, EMPTY_COMP_OPT_SRC, EMPTY_COMP_OPT_SRC, AddressOf list_SortApplied_ForChecks)
            RebindGrid(gridCompTerms, EMPTY_COMP_TERM_SRC, EMPTY_COMP_TERM_SRC, AddressOf list_SortApplied_ForChecks)
            MyBase.SystemOfSystems = value
            RebindGrid(gridCompOpts, mySOS.CompoundOptions, EMPTY_COMP_OPT_SRC, AddressOf list_SortApplied_ForChecks)
        End Set
    End Property

#Region " Message Management "

    ''' <summary>
    ''' Shared by every instance of the form: an OK-style dialog 500 by 125 in size, told apart from
    ''' the other two only by its trailing text.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(
      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False,
      "Deletion Failed"
    )

    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(
      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False,
      "Addition Failed"
    )

    Protected Shared ReadOnly MMCantAddTerm As New Common.Logging.GUI.LogMessageManager(
      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False,
      "Term Addition Failed"
    )

#End Region

    ''' <summary>
    ''' Placeholder data sources, so a grid is never bound to Nothing; they are also passed to
    ''' RebindGrid as its fallback list. Because they are shared by all instances, nothing in this
    ''' class adds items to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_COMP_OPT_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of SOSCompoundOption)
    Private Shared ReadOnly EMPTY_COMP_TERM_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of CompoundOptionTerm)

#Region " Description "

    ''' <summary>
    ''' Tooltip text keyed by column name and read by HandleAllToolTip in depGrid_MouseMove. The
    ''' keys written as literals rather than NameOf must match the options grid's column names
    ''' exactly.
    ''' </summary>
    Private Shared ReadOnly OPT_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(7) From {
      {NameOf(SOSCompoundOption.StringID), "The name of the dependency."},
      {"IsSelected", "Whether or not this dependency is selected for inclusion in the model."},
      {"TargetSuboption", "The suboption for which a dependency is being defined."},
      {"Applicability", "Modify the time periods for which this dependency must be applied."},
      {NameOf(SOSCompoundOption.Notes), "Any user supplied notes associated with the constraint."}
    }

    ''' <summary>
    ''' Tooltip text for the terms grid, used only while the mouse is over a header cell in
    ''' termGrid_MouseMove.
    ''' </summary>
    Private Shared ReadOnly TERM_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(2) From {
      {NameOf(CompoundOptionTerm.StringID), "The name of the dependency term."},
      {NameOf(CompoundOptionTerm.Notes), "Any user supplied notes associated with the dependency term."}
    }


#End Region

    ''' <summary>
    ''' Created in OnLoad on gridCompOpts only, with a light gray background.
    ''' </summary>
    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Carries the sort snapshot from gridCompOpts_BeforeSort to gridCompOpts_AfterSort, where it
    ''' is completed and pushed.
    ''' </summary>
    Private _compOptSortUndo As UndoableSort(Of SOSCompoundOption)

#Region " Implementation of SOSDataTester subclass "



    ''' <summary>
    ''' Holds the validation rules for compound options and their terms; TestEntry ignores the
    ''' wizard entry and validates the whole system.
    ''' </summary>
    Private Class MySOSDataTester : Inherits SOSDataTester

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return Test(SystemOfSystems)
        End Function

        ''' <summary>
        ''' Checks one term: its notes and StringID, that it has dependents and that they are
        ''' usable, then asks the owning option whether this term duplicates another.
        ''' </summary>
        Overloads Shared Function Test(dt As CompoundOptionTerm) As Log
            Return Test(dt, New Log)
        End Function

        Overloads Shared Function Test(ct As CompoundOptionTerm, errLog As Log) As Log
            ' ValidateLog runs before anything is appended to the caller's log.
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Dim compOpt = ct.CompoundOption
            errLog.AddEntry(ct.CheckNotes())
            errLog.AddEntry(ct.CheckStringID())
            ct.CheckHasDependents(errLog)
            ct.CheckAllDependentsUsable(errLog)
            compOpt.CheckForDuplicateTerms(ct, errLog)
            Return errLog
        End Function

        'test the entire compound option which includes it's terms , this will test all things 
        Overloads Shared Function Test(res As SOSCompoundOption) As Log
            Return Test(res, New Log)
        End Function

        'test the compound option but NOT the terms 
        Public Shared Function TestAllButTerms(opt As SOSCompoundOption, errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(opt.CheckStringID())
            errLog.AddEntry(opt.CheckNotes())
            opt.CheckForDuplicateTerms(errLog)
            opt.CheckHasTerms(errLog)
            Return errLog
        End Function

        'test the compound option itself which includes the options terms should be checked. 

        Overloads Shared Function Test(opt As SOSCompoundOption, errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            TestAllButTerms(opt, errLog)
            Dim terms_issues As Log = opt.CheckTerms()
            ' Every term problem collapses into a single entry at the most serious category found.
            ' For example, one warning and two errors among the terms yield one error-level line
            ' for the option row.
            If Not terms_issues.IsEmpty Then errLog.AddEntry(terms_issues.MostSeriousEntryCategory, "Terms of this dependency require attention.")
            Return errLog
        End Function

        'test the compound option itself which includes any options terms. 
        Overloads Shared Function TestFull(opt As SOSCompoundOption, errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            TestAllButTerms(opt, errLog)
            opt.CheckTerms(errLog)
            Return errLog
        End Function


        ''' <summary>
        ''' Starts a fresh log and applies TestFull to each option; a system with no compound
        ''' options returns an empty log.
        ''' </summary>
        Overloads Shared Function Test(sos As SystemOfSystems) As Log
            Dim ret As New Log()
            For Each res In sos.CompoundOptions
                TestFull(res, ret)
            Next
            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Shared so a tester can be made without a form instance; GetSOSDataTester below forwards to
    ''' it.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(m As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(m)
    End Function

    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

#End Region

    ''' <summary>
    ''' The base indicators are updated first, then the row errors of both grids are added to the
    ''' same log. The fixed columns are resized afterwards to fit their current content.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateCompOptRowErrors(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCompOpts)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCompTerms)
        Return errLog
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Row errors are cleared in both grids after the base clears its own indicators.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCompOpts, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCompTerms, True, False)
    End Sub

    ''' <summary>
    ''' Initialize everything for the form when it is first loaded.
    ''' </summary>
    ''' <param name="e">The EventArgs in which information is provided.</param>
    ''' <remarks>
    ''' Add the necessary event handlers to the controls on the form.</remarks>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        _disabledStyle = gridCompOpts.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray

        GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridCompOpts, True, True)
        GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridCompTerms, True, True)

        ' Both grids send cell button clicks to the shared notes editor. gridCompTerms also has
        ' its own handler, which returns early for the Notes column so the two do not both act on
        ' it.
        AddHandler gridCompOpts.CellButtonClick, AddressOf GUI.UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridCompTerms.CellButtonClick, AddressOf GUI.UtilFuncs.grid_CellButtonClick_EditNotes
        gridCompOpts.Cols("Notes").Style = gridCompOpts.Styles("NotesStyle")
        gridCompTerms.Cols("Notes").Style = gridCompTerms.Styles("NotesStyle")

        Dim levelsStr As String = String.Empty
        For Each level In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            levelsStr &= level.ToString & "|"
        Next

        Dim depCatChoices = LogEntry.Categories
        ' Lets adjacent header cells with the same text merge, such as the repeated "Elements
        ' (or'ed)" captions, as far as the grid's merge mode allows.
        gridCompTerms.Rows(0).AllowMerging = True

        ' Only the options grid is bound here; the terms grid is filled when an option becomes
        ' selected.
        RebindGrid(gridCompOpts, mySOS.CompoundOptions, EMPTY_COMP_OPT_SRC, AddressOf list_SortApplied_ForChecks)

        ' The icon's white background is made transparent before it is placed in the top-left
        ' fixed cell of the terms grid.
        Dim icon As Bitmap = My.Resources.GoDown
        icon.MakeTransparent(Color.White)
        gridCompTerms.SetCellImage(0, 0, icon)


    End Sub


#Region "close actions"

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        'Make sure to stop listening to list events before reseting the object and data source. 
        RebindGrid(gridCompOpts, EMPTY_COMP_OPT_SRC, EMPTY_COMP_OPT_SRC, AddressOf list_SortApplied_ForChecks)
        RebindGrid(gridCompTerms, EMPTY_COMP_TERM_SRC, EMPTY_COMP_TERM_SRC, AddressOf list_SortApplied_ForChecks)
        MyBase.OnFormClosed(e)
    End Sub

#End Region

    ''' <summary>
    ''' Help page opened for this form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "SOSCompoundOptionInput.html"
        End Get
    End Property


#Region " Update process "

    ''' <summary>
    ''' Mirrors AddSOSListeners: first the per-option handlers, then the list events with the same
    ''' flag values, so exactly what was attached is detached.
    ''' </summary>
    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()
        If mySOS IsNot Nothing Then
            For Each resOpt In mySOS.CompoundOptions
                RemoveCompoundOptHandlers(resOpt)
            Next
            RemoveListChangeEvents(mySOS, "CompoundOption", False, False, False, True, True, True, False, False, False)
        End If
    End Sub

    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()
        If mySOS IsNot Nothing Then
            For Each resOpt In mySOS.CompoundOptions
                AddCompoundOptHandlers(resOpt)
            Next
            AddListChangeEvents(mySOS, "CompoundOption", False, False, False, True, True, True, False, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Tests each bound row of both grids with the summarizing Test overloads. The terms grid holds
    ''' only the selected option's terms, so only those terms get row markers. The combined result
    ''' is merged into errLog.
    ''' </summary>
    Private Function UpdateCompOptRowErrors(Optional errLog As Log = Nothing) As Log
        Dim GridLog As Log = UpdateRowErrors(Of SOSCompoundOption)(gridCompOpts, Function(opt) MySOSDataTester.Test(opt), True, False)
        GridLog.Merge(UpdateRowErrors(Of CompoundOptionTerm)(gridCompTerms, Function(term) MySOSDataTester.Test(term), True, False))
        Return errLog.Merge(GridLog)
    End Function

    ''' <summary>
    ''' Attaches handlers to the option's current terms and its term list, watches StringID and
    ''' Notes, and hooks AddedCompoundTerm so terms added later get their own handlers.
    ''' </summary>
    Private Sub AddCompoundOptHandlers(compOpt As SOSCompoundOption)
        If compOpt Is Nothing Then Return
        AddAllCompoundTermHandlers(compOpt)
        AddAllListChangeEvents(compOpt, "CompoundTerm")
        AddAllValueChangeEvents(compOpt, NameOf(SOSCompoundOption.StringID), NameOf(SOSCompoundOption.Notes))
        AddHandler compOpt.AddedCompoundTerm, AddressOf compOpt_AddedCompoundTerm
    End Sub

    ''' <summary>
    ''' Reverses AddCompoundOptHandlers for an option that is leaving the system or the form.
    ''' </summary>
    Private Sub RemoveCompoundOptHandlers(compOpt As SOSCompoundOption)
        If compOpt Is Nothing Then Return
        RemoveAllOptionTermHandlers(compOpt)
        RemoveAllListChangeEvents(compOpt, "CompoundTerm")
        RemoveAllValueChangeEvents(compOpt, NameOf(SOSCompoundOption.StringID), NameOf(SOSCompoundOption.Notes))
        RemoveHandler compOpt.AddedCompoundTerm, AddressOf compOpt_AddedCompoundTerm
    End Sub

    ''' <summary>
    ''' Watches a term's StringID, Notes and dependent list. Adding a dependent routes to
    ''' optTerm_AddRemoveDependent, which may widen the element columns.
    ''' </summary>
    Private Sub AddOptionTermHandlers(dt As CompoundOptionTerm)
        If dt Is Nothing Then Return
        AddAllValueChangeEvents(dt, NameOf(CompoundOptionTerm.StringID), NameOf(CompoundOptionTerm.Notes))
        AddListChangeEvents(dt, "Dependent")
        AddHandler dt.AddedDependent, AddressOf optTerm_AddRemoveDependent
    End Sub

    ''' <summary>
    ''' Takes the base CompoundOption type because only CompoundTerms is needed.
    ''' </summary>
    Private Sub AddAllCompoundTermHandlers(compOpt As CompoundOption)
        If compOpt Is Nothing Then Return
        For Each dt In compOpt.CompoundTerms
            AddOptionTermHandlers(dt)
        Next
    End Sub

    ''' <summary>
    ''' Reverses AddOptionTermHandlers; a Nothing term is ignored.
    ''' </summary>
    Private Sub RemoveOptionTermHandlers(dt As CompoundOptionTerm)
        If dt Is Nothing Then Return
        RemoveAllValueChangeEvents(dt, NameOf(CompoundOptionTerm.StringID), NameOf(CompoundOptionTerm.Notes))
        RemoveListChangeEvents(dt, "Dependent")
        RemoveHandler dt.AddedDependent, AddressOf optTerm_AddRemoveDependent
    End Sub

    Private Sub RemoveAllOptionTermHandlers(compOpt As CompoundOption)
        If compOpt Is Nothing Then Return
        For Each dt In compOpt.CompoundTerms
            RemoveOptionTermHandlers(dt)
        Next
    End Sub

#End Region

#Region " GridC1 Event Handlers "

    ''' <summary>
    ''' Grabs the list before it is sorted so the sort can be undone. The grid then sorts the rows
    ''' itself, and AfterSort finishes and pushes the undo entry.
    ''' </summary>
    Private Sub gridCompOpts_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridCompOpts.BeforeSort
        Dim list As ISortable(Of SOSCompoundOption) = TryCast(gridCompOpts.DataSource, ISortable(Of SOSCompoundOption))
        If list IsNot Nothing Then
            ' The undo text names the clicked column and direction, for example: Sort compound
            ' Option list by "Name" (Ascending).
            _compOptSortUndo = New UndoableSort(Of SOSCompoundOption)(list,
             "Sort compound Option list by """ + gridCompOpts.Cols(e.Col).Caption _
             + """ (" + e.Order.ToString() + ")")
        End If
    End Sub

    ''' <summary>
    ''' Once the grid has sorted, the comparer now in effect is recorded as the new one so the undo
    ''' entry can reapply or revert it. The entry is pushed only when the data source is sortable.
    ''' </summary>
    Private Sub gridCompOpts_AfterSort(sender As Object, e As SortColEventArgs) Handles gridCompOpts.AfterSort
        Dim list As ISortable(Of SOSCompoundOption) = TryCast(gridCompOpts.DataSource, ISortable(Of SOSCompoundOption))
        If list IsNot Nothing Then
            _compOptSortUndo.NewComparer = list.Comparer
            UndoStack.Push(_compOptSortUndo)
        End If
    End Sub


    Private Sub depGrid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridCompOpts.MouseMove
        ' Header tooltips for the options grid come from OPT_PROP_DESCS.
        C1Common.UtilFuncs.HandleAllToolTip(DirectCast(sender, C1FlexGrid), OPT_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub


#End Region

#Region " Dependent Term Editing "

#Region "  Compound Terms "

    ''' <summary>
    ''' Notes buttons are handled by the shared notes editor attached in OnLoad; every other button
    ''' column opens the dependents chooser.
    ''' </summary>
    Private Sub gridCompTerms_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridCompTerms.CellButtonClick
        If gridCompTerms.Cols(e.Col).Name = "Notes" Then Return
        EditCompTerms()
    End Sub

    ''' <summary>
    ''' Does nothing unless exactly one option and exactly one term are selected.
    ''' </summary>
    Private Sub EditCompTerms()
        Dim compOpt = GetSelectedCompOpt()
        If compOpt Is Nothing Then Return
        Dim compTerm = GetSelectedCompTerm()
        If compTerm Is Nothing Then Return

        ' The selected option's GUID and the term's current dependent GUIDs are passed as the
        ' dialog's preselection.
        Dim selSuboptIDs As Common.Collections.List(Of Guid) = New Common.Collections.List(Of Guid)(1) From {compOpt.GUID}
        Dim selDepIDs As New Common.Collections.List(Of Guid)(compTerm.Dependents.Count)
        For Each dep In compTerm.Dependents
            selDepIDs.Add(dep.GUID)
        Next

        ' The dialog gets its own new undo stack and null change detector and saver, so anything
        ' done inside it stays out of this form's undo history.
        Dim utils As New Utilities(New Common.Undoing.UndoStack(), New NullChangeDetector(), New NullChangeSaver())

        Using dlg As New frmChooseSuboptions(mySOS, compOpt.SystemOfSystems, selDepIDs, selSuboptIDs,
                                             Windows.Forms.SelectionMode.MultiExtended, utils)
            dlg.IncludeCompoundOptions = True

            ' On OK the dependents are replaced as a whole: cleared, then technology suboptions
            ' added, then compound options. That order fixes the element column order, and because
            ' the undo pack is sequential every step is reverted in turn. Cancel leaves the term
            ' unchanged.
            If dlg.ShowDialog() = DialogResult.OK Then
                Dim seltechsuboptions = dlg.SelectedSuboptions
                Dim selcompoptions = dlg.SelectedCompoundOptions

                Dim undo As New UndoPack("Edit the contents of " & compTerm.GetTypeAndIDString() & " of " & compOpt.GetTypeAndIDString() & ".", ICompoundUndoable.BehaviorType.Sequential)
                compTerm.Dependents.Clear(undo)
                For Each subOpt In seltechsuboptions
                    compTerm.Dependents.Add(subOpt, undo)
                Next
                For Each selCompOpt In selcompoptions
                    compTerm.Dependents.Add(selCompOpt, undo)
                Next

                ' Columns are resized to fit the new element contents.
                gridCompTerms.AutoSizeCols()
            End If
        End Using
    End Sub

#End Region


#Region "Compound term DragDrop on toString() and Tooltips to show the dependent name"

    ''' <summary>
    ''' Three cases. An unnamed header column past column 0 is an element column, since
    ''' RebuildOptTermsGridCols inserts those without a name. Any other header uses TERM_PROP_DESCS.
    ''' A data cell shows the dependent under the mouse.
    ''' </summary>
    Private Sub termGrid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridCompTerms.MouseMove
        Dim gridC1 = DirectCast(sender, C1FlexGrid)
        Dim row As Integer = gridC1.MouseRow
        Dim col As Integer = gridC1.MouseCol
        Dim isColHead As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(gridC1, col, row)
        Dim isRowHead As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(gridC1, col, row)
        If isColHead AndAlso String.IsNullOrEmpty(gridC1.Cols(col).Name) AndAlso col > 0 Then
            Dim help As String = "The ""Or'ed"" elements of the dependency equation"

            ' The tooltip is set only when the text differs, so it is not reset on every mouse
            ' move.
            If toolTip.GetToolTip(gridC1) <> help Then toolTip.SetToolTip(gridC1, help)
        Else
            If isColHead OrElse isRowHead Then
                C1Common.UtilFuncs.HandleAllToolTip(gridC1, TERM_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
            Else
                Dim term As CompoundOptionTerm = GetCompTerm(row)
                ' Element columns start one column after the fixed ones. With one fixed column,
                ' column 2 gives depIdx 0, the first dependent; column 1 gives -1 and no tooltip.
                Dim depIdx As Integer = col - gridC1.Cols.Fixed - 1
                If (term IsNot Nothing) AndAlso (depIdx >= 0) AndAlso (depIdx < term.Dependents.Count) Then
                    toolTip.SetToolTip(gridC1, GetElementToolTip(term.Dependents(depIdx)))
                Else
                    toolTip.SetToolTip(gridC1, Nothing)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds "type and ID of "owner"", where the owner is the model or the system that holds the
    ''' dependent. Any other type yields an empty string, so no tooltip text.
    ''' </summary>
    Private Function GetElementToolTip(dep As IIsPresentInSolution) As String
        Dim eleStr As String
        If TypeOf dep Is ModelCompoundOption Then
            Dim mOpt = DirectCast(dep, ModelCompoundOption)
            eleStr = mOpt.GetTypeAndIDString() & " of """ & mOpt.Model.StringID & """"
        ElseIf TypeOf dep Is SOSCompoundOption Then
            Dim sOpt = DirectCast(dep, SOSCompoundOption)
            eleStr = sOpt.GetTypeAndIDString() & " of """ & sOpt.SystemOfSystems.StringID & """"
        ElseIf TypeOf dep Is ModelTechnologySuboption Then
            Dim mSubOpt = DirectCast(dep, ModelTechnologySuboption)
            eleStr = mSubOpt.GetTypeAndIDString() & " of """ & mSubOpt.Model.StringID & """"
        ElseIf TypeOf dep Is SOSTechnologySuboption Then
            Dim sSubOpt = DirectCast(dep, SOSTechnologySuboption)
            eleStr = sSubOpt.GetTypeAndIDString() & " of """ & sSubOpt.SystemOfSystems.StringID & """"
        Else
            eleStr = String.Empty
        End If
        Return eleStr
    End Function


#End Region

    ''' <summary>
    ''' Fired when a bound list is re-sorted; row errors are tied to rows, so a recheck is
    ''' requested.
    ''' </summary>
    Private Sub list_SortApplied_ForChecks(Of T)(who As ISortable(Of T), args As EventArgs)
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' The row is a grid row index, counting the fixed header rows.
    ''' </summary>
    Private Overloads Function GetCompOpt(fromGrid As C1FlexGrid, row As Integer) As SOSCompoundOption
        Return fromGrid.GetBoundRowItem(Of SOSCompoundOption)(row)
    End Function

    Private Function GetSelectedCompOpt() As SOSCompoundOption
        ' Returns Nothing when no rows or several rows are selected, which makes every caller a
        ' no-op in the multi-select case.
        If gridCompOpts.SelectedRowCount(False) <> 1 Then Return Nothing
        Return GetCompOpt(gridCompOpts, gridCompOpts.Row)
    End Function

    Private Function GetCompTerm(row As Integer) As CompoundOptionTerm
        Return gridCompTerms.GetBoundRowItem(Of CompoundOptionTerm)(row)
    End Function


    Private Function GetSelectedCompTerm() As CompoundOptionTerm

        If gridCompTerms.SelectedRowCount(False) <> 1 Then Return Nothing
        ' Same single-selection rule as GetSelectedCompOpt, applied to the terms grid.
        Return GetCompTerm(gridCompTerms.Row)
    End Function


    Private Function GetCompOptGridDataSource() As Common.Collections.IList(Of SOSCompoundOption)
        ' DirectCast throws if the grid is bound to a list of another type.
        Return DirectCast(gridCompOpts.DataSource, Common.Collections.IList(Of SOSCompoundOption))
    End Function

    ''' <summary>
    ''' Binds the terms grid to the selected option's terms, or to the empty shared list when no
    ''' single option is selected.
    ''' </summary>
    Private Sub RebindCompTermsGrid()
        Dim selCompOpt = GetSelectedCompOpt()
        Dim terms As Common.Collections.IList(Of CompoundOptionTerm) = EMPTY_COMP_TERM_SRC
        If selCompOpt IsNot Nothing Then terms = selCompOpt.CompoundTerms
        RebindGrid(gridCompTerms, terms, EMPTY_COMP_TERM_SRC, AddressOf list_SortApplied_ForChecks)
    End Sub

    ''' <summary>
    ''' The column layout is: fixed columns, one leading column, one element column per dependent of
    ''' the widest term (at least one), and one trailing column. With one fixed column and terms
    ''' having 2 and 3 dependents, the target is 3 + 1 + 2 = 6 columns.
    ''' </summary>
    Private Sub RebuildOptTermsGridCols(opt As CompoundOption, termGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim terms As IReadOnlyKeyedCollection(Of Guid, CompoundOptionTerm) = Nothing
        If opt IsNot Nothing Then terms = opt.CompoundTerms
        Dim maxDepth As Integer = 1
        If terms IsNot Nothing Then
            For Each ct As CompoundOptionTerm In terms
                maxDepth = Math.Max(maxDepth, ct.Dependents.Count)
            Next
        End If
        maxDepth += termGrid.Cols.Fixed + 2
        ' Returning here also skips the autosize when the width already matches.
        If maxDepth = termGrid.Cols.Count Then Return

        With termGrid.Cols
            ' New element columns are inserted just before the last column, so the trailing column
            ' stays last. From 4 columns to 6, two are inserted at index 3 and the loop captions
            ' indexes 3 and 4, leaving the trailing column at 5.
            If .Count < maxDepth Then
                Dim idxCountColIdx = .Count - 1
                .InsertRange(idxCountColIdx, maxDepth - .Count)
                For i As Integer = idxCountColIdx To maxDepth - 2
                    With .Item(i)
                        .Caption = "Elements (or'ed)"
                        .AllowEditing = False
                        .AllowSorting = False
                        .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.Custom
                    End With
                Next
            Else
                ' Shrinking removes element columns just before the trailing one. From 6 columns
                ' to 4, indexes 3 and 4 are removed.
                .RemoveRange(maxDepth - 1, .Count - maxDepth)
            End If

            ' Only the element columns, from Fixed + 1 to Count - 2, are autosized, with 2 pixels
            ' of extra space.
            termGrid.AutoSizeCols(.Fixed + 1, .Count - 2, 2)
        End With
    End Sub

#End Region

#Region " Multi-grid Processing "

    ''' <summary>
    ''' The order matters: the terms grid is rebound to the new option's terms before its columns
    ''' are rebuilt to fit them, and the error check comes last. Called on selection changes and
    ''' after a row is added.
    ''' </summary>
    Private Sub SetCurrentOptionSelection()
        gbCompOptTerms.StringIdentified = GetSelectedCompOpt()
        RebindCompTermsGrid()
        RebuildCompTermsGridCols()
        NeedsErrorCheck = True
    End Sub

    Private Sub RebuildCompTermsGridCols()
        RebuildOptTermsGridCols(GetSelectedCompOpt(), gridCompTerms)
    End Sub

    Private Sub grid_GridError(sender As Object, e As GridErrorEventArgs) Handles gridCompOpts.GridError, gridCompTerms.GridError
        ' Grid edit errors are reported with the shared property-change-canceled message.
        DisplayGridErrorReasons(DirectCast(sender, C1FlexGrid), e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub


#End Region

#Region " Responses grid "

    ''' <summary>
    ''' Shows an 800 by 400 dialog with a docked browser and a single Close button, which also
    ''' serves as the cancel button so Escape closes it.
    ''' </summary>
    Private Sub ShowDescription(selOpt As CompoundOption)
        Dim wb As New Windows.Forms.WebBrowser()
        Using dlg As New Common.GUI.Util.BasicDialog(Of WebBrowser)(wb, True, True)
            dlg.Size = New Size(800, 400)
            dlg.Text = Common.Entities.UtilFuncs.TypeNameUpper(selOpt, "{0} ""{1}""") & " Description"

            dlg.RejectButton.Visible = False
            dlg.AcceptButton.Text = "Close"
            ' Centers the button: for a width of 800 and a button 75 wide, 400 - 37.5 = 362.5, and
            ' CInt rounds half to even, giving 362.
            dlg.AcceptButton.Left = CInt(dlg.Width / 2 - dlg.AcceptButton.Width / 2)
            dlg.CancelButton = dlg.AcceptButton

            wb.Dock = DockStyle.Fill

            dlg.ShowDialog()

        End Using
    End Sub

    ''' <summary>
    ''' Every selection change in the options grid rebinds and reshapes the terms grid.
    ''' </summary>
    Private Sub gridCompOpts_SelChange(sender As Object, e As System.EventArgs) Handles gridCompOpts.SelChange
        SetCurrentOptionSelection()
    End Sub

    ''' <summary>
    ''' Element columns are unbound and get the dependent object at the same column offset used in
    ''' termGrid_MouseMove. Cells beyond a term's dependent count are left empty.
    ''' </summary>
    Private Sub gridTerms_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridCompTerms.GetUnboundValue
        Dim gridC1 As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        Dim term As CompoundOptionTerm = GetCompTerm(e.Row)
        If term IsNot Nothing Then
            Dim depIdx As Integer = e.Col - gridC1.Cols.Fixed - 1
            If (depIdx >= 0) AndAlso (depIdx < term.Dependents.Count) Then e.Value = term.Dependents(depIdx)
        End If
    End Sub

    ''' <summary>
    ''' A term's dependent count can exceed the current column count, so the columns are rebuilt
    ''' before the event's undo pack is pushed.
    ''' </summary>
    Private Sub optTerm_AddRemoveDependent(who As CompoundOptionTerm, args As ModifiedListWithUndoEventArgs(Of IIsPresentInSolution))
        RebuildCompTermsGridCols()
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' A new term gets its own handlers so its later edits are tracked, as well as a column rebuild
    ''' and an undo entry.
    ''' </summary>
    Private Sub compOpt_AddedCompoundTerm(who As CompoundOption, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))
        RebuildCompTermsGridCols()
        AddOptionTermHandlers(args.Item)
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Detaches the removed term's handlers and records the removal for undo.
    ''' </summary>
    Private Sub soDep_RemovedDependencyTerm(who As SuboptionDependency, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))
        RebuildCompTermsGridCols()
        RemoveOptionTermHandlers(args.Item)
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Records the change of target suboption for undo and requests an error check.
    ''' </summary>
    Private Sub soDep_ChangedTargetSuboption(who As SuboptionDependency, args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub


    ''' <summary>
    ''' Moves the cursor to the new option's StringID cell. The list index is offset by the fixed
    ''' rows, so with one header row index 0 becomes grid row 1. Then it hooks the option and pushes
    ''' the undo pack.
    ''' </summary>
    Private Sub mySOS_AddedCompoundOption(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSCompoundOption)) Handles mySOS.AddedCompoundOption
        gridCompOpts.Row = args.Index + gridCompOpts.Rows.Fixed
        gridCompOpts.Col = gridCompOpts.Cols("StringID").Index
        AddCompoundOptHandlers(args.Item)
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' The removed option's handlers are detached so it no longer reaches this form.
    ''' </summary>
    Private Sub mySOS_RemovedCompoundOption(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSCompoundOption)) Handles mySOS.RemovedCompoundOption
        RemoveCompoundOptHandlers(args.Item)
        UndoStack.Push(DirectCast(args, UndoPackEventArgs).UndoPack)
        NeedsErrorCheck = True
    End Sub


    Private Sub DropCompOptTerm(dropped As CompoundOptionTerm, effect As DragDropEffects)

        Dim compOpt = GetSelectedCompOpt()
        ' Drops are only valid with exactly one option selected; gridCompTerms_DragOver refuses
        ' the drop otherwise.
        If compOpt Is Nothing Then Throw New Common.Exceptions.ApplicationError("An attempt to drop " & dropped.GetTypeAndIDString() & " on the grid was made while no single compound option is selected.")
        ' Only an effect that includes Copy clones; any other effect adds the dropped term object
        ' itself. The clone belongs to compOpt and has its references re-resolved against this
        ' model's technology suboptions.
        If (effect And DragDropEffects.Copy) = DragDropEffects.Copy Then
            dropped = DirectCast(dropped.Clone(compOpt, False), CompoundOptionTerm)
            dropped.ResolveAllReferences()
            For Each y In mySOS.TechnologyOptions
                dropped.ResolveTermReferences(y.SOSSuboptions, Nothing)
            Next

            ' The clone gets a temporary name that does not clash with the option's existing term
            ' names.
            dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of CompoundOptionTerm)(dropped.StringID, 1, compOpt.CompoundTerms, True, False)
        End If

        compOpt.CompoundTerms.Add(dropped)

    End Sub

    Private Sub DropSingleOptTerm(e As DragEventArgs)
        ' It is the source's AllowedEffect, not the Effect chosen in DragOver, that decides in
        ' DropCompOptTerm whether the term is cloned.
        Dim obj = e.Data.GetData(GetType(CompoundOptionTerm))
        DropCompOptTerm(DirectCast(obj, CompoundOptionTerm), e.AllowedEffect)
    End Sub

    Private Sub DropMultipleOptTerms(e As DragEventArgs)
        ' Each term in the dragged list is dropped in list order, with the same AllowedEffect.
        Dim lst As Common.Collections.LinkedList(Of CompoundOptionTerm) = DirectCast(e.Data.GetData(GetType(Common.Collections.LinkedList(Of CompoundOptionTerm))), Common.Collections.LinkedList(Of CompoundOptionTerm))
        For Each opt In lst
            DropCompOptTerm(opt, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Set the cursor.
    ''' </summary>
    Private Sub EnterDragMode(forGrid As C1FlexGrid)
        forGrid.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub

    ''' <summary>
    ''' Reset the cursor.
    ''' </summary>
    Private Sub ExitDragMode(forGrid As C1FlexGrid)
        forGrid.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub gridCompTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridCompTerms.DragDrop
        Dim tListType As Type = GetType(Common.Collections.LinkedList(Of CompoundOptionTerm))
        Dim sType As Type = GetType(CompoundOptionTerm)

        ' A single-term payload is checked first, so only one payload kind is handled per drop;
        ' the cursor is reset either way.
        If e.Data.GetDataPresent(sType) Then
            DropSingleOptTerm(e)
        ElseIf e.Data.GetDataPresent(tListType) Then
            DropMultipleOptTerms(e)
        End If

        ExitDragMode(gridCompTerms)
    End Sub

    Private Sub gridCompOpts_DragOver(sender As Object, e As DragEventArgs) Handles gridCompOpts.DragOver
        Dim tListType As Type = GetType(Common.Collections.LinkedList(Of SOSCompoundOption))
        Dim sType As Type = GetType(SOSCompoundOption)

        ' Accepts either a single compound option or a list of them, and always offers Copy.
        If e.Data.GetDataPresent(tListType) OrElse e.Data.GetDataPresent(sType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridCompTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridCompTerms.DragOver
        Dim tListType As Type = GetType(Common.Collections.LinkedList(Of CompoundOptionTerm))
        Dim sType As Type = GetType(CompoundOptionTerm)

        ' Refuses the drop when no single option is selected, matching the precondition in
        ' DropCompOptTerm.
        If GetSelectedCompOpt() Is Nothing Then
            e.Effect = DragDropEffects.None
        ElseIf e.Data.GetDataPresent(tListType) OrElse e.Data.GetDataPresent(sType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridCompTerms_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridCompTerms.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim info As HitTestInfo = gridCompTerms.HitTest(e.X, e.Y)
            ' HitTest gives -1 outside the columns. The caption is matched against the text set in
            ' RebuildOptTermsGridCols, so the two must stay in sync.
            If info.Column >= 0 AndAlso gridCompTerms.Cols(info.Column).Caption = "Elements (or'ed)" Then
                EditCompTerms()
            End If
        End If
    End Sub

    Private Sub gridCompOpts_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridCompOpts.BeforeDragRow
        ' The grid's own row move is cancelled and the underlying list is moved instead, for the
        ' grid to reflect. With one header row, dragging row 3 to position 1 calls Move(2, 0).
        e.Cancel = True
        Dim hdrSize As Integer = gridCompOpts.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdrSize 'first "fixed" rows are used for hdr
        Dim toIdx As Integer = e.Position - hdrSize 'first "fixed" rows are not valid drop positions
        mySOS.CompoundOptions.Move(fromIdx, toIdx)
    End Sub

    Private Sub gridCompTerms_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridCompTerms.BeforeDragRow
        ' The same list-based move for terms, which needs a single selected option to own the
        ' list.
        e.Cancel = True
        Dim compOpt As SOSCompoundOption = GetSelectedCompOpt()
        If compOpt Is Nothing Then Return
        Dim hdrSize As Integer = gridCompTerms.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdrSize 'first "fixed" rows are used for hdr
        Dim toIdx As Integer = e.Position - hdrSize 'first "fixed" rows are not valid drop positions
        compOpt.CompoundTerms.Move(fromIdx, toIdx)
    End Sub

#End Region


    ''' <summary>
    ''' Builds only the designer components and passes no system to the base form.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Main constructor: the base form takes the system, the parent form and the shared utilities
    ''' before the components are built.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems, parent As Windows.Forms.Form, utils As Utilities)
        MyBase.New(sos, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub


    ''' <summary>
    ''' A row added through the grid refreshes the terms grid for the resulting selection.
    ''' </summary>
    Private Sub gridCompOpts_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridCompOpts.AfterAddRow
        SetCurrentOptionSelection()
    End Sub


End Class
