Imports C1Common.FlexGrid.UtilFuncs
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Application.GUI.frmBase
Imports Common.Collections
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Undoing
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Logging.GUI
Imports System.Math
Imports Common.Entities
Imports Common.Wizard
Imports Common.Application.GUI
Imports Common.Databinding

''' <summary>
''' A dialog for modifying model compound options.
''' </summary>
Partial Public Class frmEditModelCompoundOptions
    Inherits TMOModelForm
#Region "constructors / factories"
    ''' <summary>
    ''' Creates a failure log when removing an element from an option.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Creates a failure log when adding an element to an option.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    ''' <summary>
    ''' Creates a failure log when adding a term to an option.
    ''' </summary>
    Protected Shared ReadOnly MMCantAddTerm As LogMessageManager = _
        New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Term Addition Failed")

    ''' <summary>
    ''' Used to indicate when the compound option grid is rebound to and empty data source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_COMP_OPT_SRC As New UIDObservableKeyedBindingList(Of ModelCompoundOption)
    ''' <summary>
    ''' Shared by all instances and bound whenever a grid has nothing to show, so nothing may be
    ''' added to it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_COMP_TERM_SRC As New UIDObservableKeyedBindingList(Of CompoundOptionTerm)

    ''' <summary>
    ''' Column name to tooltip text, passed to HandleAllToolTip for the matching grid.
    ''' </summary>
    Private Shared ReadOnly OPT_PROP_DESCS As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly TERM_PROP_DESCS As IReadOnlyDictionary(Of String, String)

    Private _disabledStyle As CellStyle
    Private _compOptSortUndo As UndoableSort(Of ModelCompoundOption)

    Protected Sub New()
        Me.InitializeComponent()
    End Sub

    Shared Sub New()
        Dim optDict As New Dictionary(Of String, String)(7)
        optDict.Add("StringID", "The name of the dependency.")
        optDict.Add("IsSelected", "Whether or not this dependency is selected for inclusion in the model.")
        optDict.Add("TargetSuboption", "The suboption for which a dependency is being defined.")
        optDict.Add("Applicability", "Modify the time periods for which this dependency must be applied.")
        optDict.Add("Notes", "Any user supplied notes associated with the constraint.")
        OPT_PROP_DESCS = optDict

        Dim termDict As New Dictionary(Of String, String)(2)
        termDict.Add("StringID", "The name of the dependency term.")
        termDict.Add("Notes", "Any user supplied notes associated with the dependency term.")
        TERM_PROP_DESCS = termDict
    End Sub

    ''' <summary>
    ''' Creates the modeless dialog.
    ''' </summary>
    ''' <param name="model">Model to be edited.</param>
    ''' <param name="parent">The parent form.</param>
    ''' <param name="utils">The utilities used by the form.</param>
    Public Sub New(ByVal model As Model, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)
        Me.InitializeComponent()
    End Sub
#End Region

#Region "inner classes"
    ''' <summary>
    ''' Creates the class used to used to fill the individual cells of the dependency term grid.
    ''' </summary>
    Private Class ElementCellEntry

        ''' <summary>
        ''' The element shown in the cell.
        ''' </summary>
        Public Property Item As IIsPresentInSolution

        ''' <summary>
        ''' Whether the element must be present.
        ''' </summary>
        Public Property MustBePresent As Boolean

        ''' <summary>
        ''' Returns a string describing whether or not an element must be present.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' An element not required to be present is shown with a "Not " prefix.
            Return If(Me.MustBePresent, "", "Not ") + Me.Item.ToString()
        End Function

        ''' <summary>
        ''' Creates an entry for an element.
        ''' </summary>
        Public Sub New(ByVal forItem As IIsPresentInSolution, ByVal needed As Boolean)
            Me.Item = forItem
            Me.MustBePresent = needed
        End Sub
    End Class

    ''' <summary>
    ''' Checks the compound options of a model and their terms.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester

        ''' <summary>
        ''' The wizard entry and manager are not used; the whole model is tested.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return Test(Me.Model)
        End Function

        Public Shared Function Test(ByVal dt As CompoundOptionTerm) As Log
            Return Test(dt, New Log())
        End Function

        Public Shared Function Test(ByVal ct As CompoundOptionTerm, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            ' The term must belong to an option; that option's terms are used for the duplicate
            ' check.
            Dim compOpt As CompoundOption = ct.CompoundOption
            errLog.AddEntry(ct.CheckNotes())
            errLog.AddEntry(ct.CheckStringID())
            ct.CheckHasDependents(errLog)
            ct.CheckAllDependentsUsable(errLog)
            compOpt.CheckForDuplicateTerms(ct, errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal res As ModelCompoundOption) As Log
            Return Test(res, New Log())
        End Function

        Public Shared Function TestAllButTerms(ByVal opt As ModelCompoundOption, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(opt.CheckStringID())
            errLog.AddEntry(opt.CheckNotes())
            opt.CheckForDuplicateTerms(errLog)
            opt.CheckHasTerms(errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal opt As ModelCompoundOption, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            TestAllButTerms(opt, errLog)
            ' Term problems go to a separate log; only one entry, with their most serious
            ' category, is added here for the option row. TestFull adds every term entry instead.
            Dim termLog As Log = opt.CheckTerms(Nothing)
            If Not termLog.IsEmpty Then
                errLog.AddEntry(termLog.MostSeriousEntryCategory, "Terms of this dependency require attention.", Nothing)
            End If
            Return errLog
        End Function

        Public Shared Function TestFull(ByVal opt As ModelCompoundOption, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            TestAllButTerms(opt, errLog)
            opt.CheckTerms(errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal m As Model) As Log
            Dim errLog As New Log()
            ' Checks every option with all of its term entries; a model without options gives an
            ' empty log.
            For Each opt As ModelCompoundOption In m.CompoundOptions
                TestFull(opt, errLog)
            Next
            Return errLog
        End Function

        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class
#End Region

    Public Overloads Overrides Property Model As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            ' Both grids are unbound before the base setter swaps the model, so neither grid stays
            ' bound to lists of the old model.
            RebindGrid(Of ModelCompoundOption)(Me.gridCompOpts, EMPTY_COMP_OPT_SRC, EMPTY_COMP_OPT_SRC, AddressOf Me.list_SortApplied_ForChecks(Of ModelCompoundOption))
            RebindGrid(Of CompoundOptionTerm)(Me.gridCompTerms, EMPTY_COMP_TERM_SRC, EMPTY_COMP_TERM_SRC, AddressOf Me.list_SortApplied_ForChecks(Of CompoundOptionTerm))
            MyBase.Model = value
            ' Only the options grid gets the new model's list here; the terms grid keeps the empty
            ' source until an option selection rebinds it.
            RebindGrid(Of ModelCompoundOption)(Me.gridCompOpts, Me.myModel.CompoundOptions, EMPTY_COMP_OPT_SRC, AddressOf Me.list_SortApplied_ForChecks(Of ModelCompoundOption))
        End Set
    End Property

    Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

    Protected Overloads Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'pass in the model-dependent tester
        Me.UpdateCompOptRowErrors(errLog)
        AutosizeFixedColumns(Me.gridCompOpts)
        AutosizeFixedColumns(Me.gridCompTerms)
        Return errLog
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(Me.gridCompOpts, True, False)
        ClearRowErrors(Me.gridCompTerms, True, False)
    End Sub

    ''' <summary>
    ''' Customizes the form when it is loaded.
    ''' </summary>
    ''' <param name="e">The event data.</param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'create a style used to display disabled cells in gray.
        Me._disabledStyle = Me.gridCompOpts.Styles.Add("Disabled")
        Me._disabledStyle.BackColor = Color.LightGray

        'initialize and populate grid of model compound dependecies
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridCompOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridCompTerms, True, True)

        'make the notes columns launch the notes dialog.
        AddHandler gridCompOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridCompTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        CType(Me.gridCompOpts.Cols("Notes"), Column).Style = Me.gridCompOpts.Styles("NotesStyle")
        CType(Me.gridCompTerms.Cols("Notes"), Column).Style = Me.gridCompTerms.Styles("NotesStyle")

        ' Build a list of the stiffness levels.
        Dim colDataSource As String = String.Empty
        For Each value As Object In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            colDataSource += value.ToString() + "|"
        Next value

        Dim categories = LogEntry.Categories

        ' Enables merging on the header row, where every element column carries the same caption.
        CType(Me.gridCompTerms.Rows(0), Row).AllowMerging = True

        RebindGrid(Of ModelCompoundOption)(Me.gridCompOpts, Me.myModel.CompoundOptions, EMPTY_COMP_OPT_SRC, AddressOf Me.list_SortApplied_ForChecks(Of ModelCompoundOption))

        Dim downArrowImage As Bitmap = My.Resources.GoDown
        downArrowImage.MakeTransparent(Color.White)
        Me.gridCompTerms.SetCellImage(0, 0, downArrowImage)
    End Sub

    ''' <summary>
    ''' Removes grid bindings so that undoable actions do not trigger redraws.
    ''' </summary>
    ''' <param name="e">The event data.</param>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' clear grid bindings
        RebindGrid(Of ModelCompoundOption)(Me.gridCompOpts, EMPTY_COMP_OPT_SRC, EMPTY_COMP_OPT_SRC, AddressOf Me.list_SortApplied_ForChecks(Of ModelCompoundOption))
        RebindGrid(Of CompoundOptionTerm)(Me.gridCompTerms, EMPTY_COMP_TERM_SRC, EMPTY_COMP_TERM_SRC, AddressOf Me.list_SortApplied_ForChecks(Of CompoundOptionTerm))
        ' Base close handling runs only after both grids are unbound.
        MyBase.OnFormClosed(e)
    End Sub


#Region "Help Topic"
    ''' <summary>
    ''' Gets the name of the help file for the form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelCompoundOptionInput.html"
        End Get
    End Property
#End Region

#Region "handler management"

    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()
        If Me.myModel IsNot Nothing Then
            For Each compOpt As ModelCompoundOption In Me.myModel.CompoundOptions
                Me.RemoveCompoundOptHandlers(compOpt)
            Next
            Me.RemoveListChangeEvents(Me.myModel, "CompoundOption", False, False, False, True, True, True, False, False, False)
        End If
    End Sub

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()
        If Me.myModel IsNot Nothing Then
            For Each compOpt As ModelCompoundOption In Me.myModel.CompoundOptions
                Me.AddCompoundOptHandlers(compOpt)
            Next
            Me.AddListChangeEvents(Me.myModel, "CompoundOption", False, False, False, True, True, True, False, False, False)
        End If
    End Sub

    Private Function UpdateCompOptRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        ' Option rows use the summary test and term rows the per-term test; both results are
        ' merged into the caller's log.
        Dim optLog As Log = UpdateRowErrors(Of ModelCompoundOption)(Me.gridCompOpts, Function(r As ModelCompoundOption) MyModelDataTester.Test(r), True, False)
        optLog.Merge(UpdateRowErrors(Of CompoundOptionTerm)(Me.gridCompTerms, Function(r As CompoundOptionTerm) MyModelDataTester.Test(r), True, False))
        Return errLog.Merge(optLog)
    End Function

    ''' <summary>
    ''' Hooks up event handlers for a compound option.
    ''' </summary>
    ''' <param name="compOpt">The option to hook up.</param>
    Private Sub AddCompoundOptHandlers(ByVal compOpt As ModelCompoundOption)
        If compOpt Is Nothing Then Return

        Me.AddAllCompoundTermHandlers(compOpt)
        Me.AddAllListChangeEvents(compOpt, "CompoundTerm")
        Me.AddAllValueChangeEvents(compOpt, "StringID", "Notes")

        AddHandler compOpt.AddedCompoundTerm, AddressOf Me.compOpt_AddedCompoundTerm
    End Sub

    ''' <summary>
    ''' Unhooks event handlers for a compound option.
    ''' </summary>
    ''' <param name="compOpt">The option to unhook.</param>
    Private Sub RemoveCompoundOptHandlers(ByVal compOpt As ModelCompoundOption)
        If compOpt Is Nothing Then Return

        Me.RemoveAllOptionTermHandlers(compOpt)
        Me.RemoveAllListChangeEvents(compOpt, "CompoundTerm")
        Me.RemoveAllValueChangeEvents(compOpt, "StringID", "Notes")

        RemoveHandler compOpt.AddedCompoundTerm, AddressOf Me.compOpt_AddedCompoundTerm
    End Sub

    ''' <summary>
    ''' Hooks up event handlers for an option term.
    ''' </summary>
    ''' <param name="dt">The option term to hook up.</param>
    Private Sub AddOptionTermHandlers(ByVal dt As CompoundOptionTerm)
        If dt Is Nothing Then Return

        Me.AddAllValueChangeEvents(dt, "StringID", "Notes")
        Me.AddListChangeEvents(dt, "Dependent", True)

        AddHandler dt.AddedDependent, AddressOf Me.optTerm_AddRemoveDependent
    End Sub

    ''' <summary>
    ''' Hooks up event handlers for all terms of a compound option.
    ''' </summary>
    ''' <param name="compOpt">The compound option whose terms are to be hooked up.</param>
    Private Sub AddAllCompoundTermHandlers(ByVal compOpt As CompoundOption)
        If compOpt Is Nothing Then Return

        For Each dt As CompoundOptionTerm In compOpt.CompoundTerms
            Me.AddOptionTermHandlers(dt)
        Next
    End Sub

    ''' <summary>
    ''' Unhooks event handlers for an option term.
    ''' </summary>
    ''' <param name="dt">The option term to unhook.</param>
    Private Sub RemoveOptionTermHandlers(ByVal dt As CompoundOptionTerm)
        If dt Is Nothing Then Return

        Me.RemoveAllValueChangeEvents(dt, "StringID", "Notes")
        Me.RemoveListChangeEvents(dt, "Dependent")

        RemoveHandler dt.AddedDependent, AddressOf Me.optTerm_AddRemoveDependent
    End Sub

    ''' <summary>
    ''' Unhooks event handlers for all terms of a compound option.
    ''' </summary>
    ''' <param name="compOpt">The compound option whose terms are to be unhooked.</param>
    Private Sub RemoveAllOptionTermHandlers(ByVal compOpt As CompoundOption)
        If compOpt Is Nothing Then Return

        For Each dt As CompoundOptionTerm In compOpt.CompoundTerms
            Me.RemoveOptionTermHandlers(dt)
        Next
    End Sub

#End Region

    Private Sub gridCompOpts_BeforeSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCompOpts.BeforeSort
        Dim sortableGridData As ISortable(Of ModelCompoundOption) = TryCast(Me.gridCompOpts.DataSource, ISortable(Of ModelCompoundOption))

        If sortableGridData IsNot Nothing Then
            ' The undo entry is created before the sort so it can hold the order as it was; its
            ' description uses the column caption and the sort order.
            Me._compOptSortUndo = New UndoableSort(Of ModelCompoundOption)(sortableGridData, "Sort compound Option list by """ + Me.gridCompOpts.Cols(e.Col).Caption + """ (" + e.Order.ToString() + ")")
            ' The grid then sorts, and AfterSort completes the undo entry.
        End If
    End Sub

    Private Sub gridCompOpts_AfterSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCompOpts.AfterSort
        Dim sortableGridData As ISortable(Of ModelCompoundOption) = TryCast(Me.gridCompOpts.DataSource, ISortable(Of ModelCompoundOption))

        If sortableGridData IsNot Nothing Then
            ' Requires _compOptSortUndo to have been set by BeforeSort; the data source's comparer
            ' at this moment is stored as the new one.
            Me._compOptSortUndo.NewComparer = sortableGridData.Comparer
            UndoStack.Push(Me._compOptSortUndo)
        End If
    End Sub

    Private Sub depGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCompOpts.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(sender, OPT_PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#Region "Dependency Term Grid"

#Region "updating"
    Private Sub gridCompTerms_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridCompTerms.CellButtonClick
        Me.EditCompTerms()
    End Sub

    ''' <summary>
    ''' Edits the terms of a compound option.
    ''' </summary>
    Private Sub EditCompTerms()
        Dim currOption As ModelCompoundOption = Me.GetSelectedCompOpt()
        If currOption Is Nothing Then
            Exit Sub
        End If
        Dim currTerm As CompoundOptionTerm = Me.GetSelectedCompTerm()
        If currTerm Is Nothing Then
            Exit Sub
        End If

        Dim suboptionIDs As New List(Of Guid)(1)
        Dim currSOIDs As New List(Of Guid)(currTerm.Dependents.Count)
        For Each dep As IIsPresentInSolution In currTerm.Dependents
            currSOIDs.Add(dep.GUID)
        Next
        ' The chooser gets its own undo stack and null change detection and saving, so choices
        ' made in it are not recorded on this form's stack; the result is applied below.
        Dim undoUtils As New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver())
        Using dlg As New frmChooseSuboptions(Me.mySOS, currOption.Model, currSOIDs, suboptionIDs, SelectionMode.MultiExtended, undoUtils)
            dlg.IncludePresenceColumn = True
            dlg.IncludeCompoundOptions = True
            ' The current absence map goes in, and the edited one is read back after OK.
            dlg.MustBeAbsentList = currTerm.DesiredNotPresentMap

            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim suboptions As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = dlg.SelectedSuboptions
                Dim compOpts As IReadOnlyKeyedCollection(Of Guid, CompoundOption) = dlg.SelectedCompoundOptions
                Dim undoPack As New UndoPack("Edit the contents of " + currTerm.GetTypeAndIDString() + " of " + currOption.GetTypeAndIDString() + ".", ICompoundUndoable.BehaviorType.Sequential)

                ' Clearing and re-adding into one undo pack lets a single undo restore the
                ' previous elements. Suboptions are added before compound options, which sets
                ' their column order.
                currTerm.Dependents.Clear(undoPack)

                For Each so As TechnologySuboption In suboptions
                    currTerm.Dependents.Add(so, undoPack)
                Next
                For Each compOpt As CompoundOption In compOpts
                    currTerm.Dependents.Add(compOpt, undoPack)
                Next

                currTerm.DesiredNotPresentMap = dlg.MustBeAbsentList
                Me.gridCompTerms.AutoSizeCols()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Displays a tooltip over dependency terms.
    ''' </summary>
    ''' <param name="sender">The term grid.</param>
    ''' <param name="e">The mouse event data.</param>
    Private Sub termGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCompTerms.MouseMove
        Dim termGrid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        Dim row As Integer = termGrid.MouseRow
        Dim col As Integer = termGrid.MouseCol

        Dim isColHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(termGrid, col, row)
        Dim isRowHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(termGrid, col, row)

        ' Element columns are inserted without a Name, so an empty name marks them; col > 0 keeps
        ' the row header column out.
        If isColHdr AndAlso String.IsNullOrEmpty(termGrid.Cols(col).Name) AndAlso col > 0 Then
            Dim cmt As String = "The ""Or'ed"" elements of the dependency equation"
            ' Sets the tooltip only when it differs, so moving within the same header does not
            ' reset it.
            If Me.toolTip.GetToolTip(termGrid) <> cmt Then
                Me.toolTip.SetToolTip(termGrid, cmt)
            End If
            Return
        End If

        If isColHdr OrElse isRowHdr Then
            C1Common.UtilFuncs.HandleAllToolTip(sender, TERM_PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
            Return
        End If

        Dim selTerm As CompoundOptionTerm = Me.GetCompTerm(row)
        ' Maps a grid column to an element index, the same way as gridTerms_GetUnboundValue.
        ' Example: with one fixed column, column 2 shows element 0. The leading column and cells
        ' past a term's element count fall outside the range and clear the tooltip.
        Dim idx As Integer = col - termGrid.Cols.Fixed - 1
        If selTerm IsNot Nothing AndAlso idx >= 0 AndAlso idx < selTerm.Dependents.Count Then
            Me.toolTip.SetToolTip(termGrid, GetElementToolTip(selTerm.Dependents(idx)))
        Else
            Me.toolTip.SetToolTip(termGrid, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Only the four listed element types get text; any other type yields an empty tooltip.
    ''' </summary>
    Private Shared Function GetElementToolTip(ByVal dep As IIsPresentInSolution) As String
        If TypeOf dep Is ModelCompoundOption Then
            Dim term As ModelCompoundOption = dep
            Return term.GetTypeAndIDString() + " of """ + term.Model.StringID + """"
        ElseIf TypeOf dep Is SOSCompoundOption Then
            Dim term As SOSCompoundOption = dep
            Return term.GetTypeAndIDString() + " of """ + term.SystemOfSystems.StringID + """"
        ElseIf TypeOf dep Is ModelTechnologySuboption Then
            Dim term As ModelTechnologySuboption = dep
            Return term.GetTypeAndIDString() + " of """ + term.Model.StringID + """"
        ElseIf TypeOf dep Is SOSTechnologySuboption Then
            Dim term As SOSTechnologySuboption = dep
            Return term.GetTypeAndIDString() + " of """ + term.SystemOfSystems.StringID + """"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Flags the need for an error check when a sort is applied to a list.
    ''' </summary>
    ''' <param name="who">The sorted list.</param>
    ''' <param name="args">The event data.</param>
    Private Sub list_SortApplied_ForChecks(Of T)(ByVal who As ISortable(Of T), ByVal args As EventArgs)
        ' the only property changes to the graph that can occur because of a sort are changes to the order in
        ' which objects are listed
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
#End Region

#Region "grid utilities"

    ''' <summary>
    ''' Gets the compound option corresponding to a given spot in a given grid.
    ''' </summary>
    ''' <param name="fromGrid">The grid to retrieve the object from.</param>
    ''' <param name="row">Which row the control is located in.</param>
    ''' <returns>The compound option corresponding to a given spot in a given grid or null if none could be found.</returns>
    ''' <remarks>This assumes that the grid has a non-null data source, and items of type <see cref="ModelCompoundOption"/> are bound to rows.</remarks>
    Private Function GetCompOpt(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal row As Integer) As ModelCompoundOption
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelCompoundOption)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Returns the currently selected <see cref="ModelCompoundOption"/>.
    ''' </summary>
    ''' <returns>The currently selected <see cref="ModelCompoundOption"/> or null if more than one selection is present.</returns>
    Private Function GetSelectedCompOpt() As ModelCompoundOption
        ' Returns Nothing for no selected rows or several. The terms grid then shows the empty
        ' source, and term editing and drops are refused.
        If SelectedRowCount(Me.gridCompOpts, False) <> 1 Then Return Nothing

        Return Me.GetCompOpt(Me.gridCompOpts, Me.gridCompOpts.Row)
    End Function

    ''' <summary>
    ''' Returns the currently selected <see cref="CompoundOptionTerm"/>.
    ''' </summary>
    ''' <returns>The currently selected <see cref="CompoundOptionTerm"/> or null if more than one selection is present.</returns>
    Private Function GetSelectedCompTerm() As CompoundOptionTerm
        If SelectedRowCount(Me.gridCompTerms, False) <> 1 Then Return Nothing

        Return Me.GetCompTerm(Me.gridCompTerms.Row)
    End Function

    ''' <summary>
    ''' Gets the compound option term corresponding to a given row index in <see cref="Me.gridCompTerms"/> or nothing
    ''' if none is present.
    ''' </summary>
    ''' <param name="row">The row of the term.</param>
    ''' <returns>The compound option term corresponding to the given index in <see cref="Me.gridCompTerms"/> or nothing
    ''' if none is present.</returns>
    Private Function GetCompTerm(ByVal row As Integer) As CompoundOptionTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of CompoundOptionTerm)(Me.gridCompTerms, row)
    End Function

    Private Function GetCompOptGridDataSource() As IList(Of ModelCompoundOption)
        Return CType(Me.gridCompOpts.DataSource, IList(Of ModelCompoundOption))
    End Function

    ''' <summary>
    ''' Clears and rebinds the grid <see cref="Me.gridCompTerms"/>.
    ''' </summary>
    Private Sub RebindCompTermsGrid()
        Dim selCompOpt As ModelCompoundOption = Me.GetSelectedCompOpt()
        Dim terms As IList(Of CompoundOptionTerm) = EMPTY_COMP_TERM_SRC
        If selCompOpt IsNot Nothing Then
            terms = selCompOpt.CompoundTerms
        End If

        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of CompoundOptionTerm)(Me.gridCompTerms, terms, EMPTY_COMP_TERM_SRC, AddressOf Me.list_SortApplied_ForChecks(Of CompoundOptionTerm))
    End Sub

    Private Sub RebuildOptTermsGridCols(ByVal opt As CompoundOption, ByVal termGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim termList As IReadOnlyKeyedCollection(Of Guid, CompoundOptionTerm) = Nothing
        If opt IsNot Nothing Then
            termList = opt.CompoundTerms
        End If

        Dim maxElements As Integer = 1 ' this will be the last accepted value and the default is one to account for the add cell
        If termList IsNot Nothing Then
            For Each term As CompoundOptionTerm In termList
                maxElements = Max(maxElements, term.Dependents.Count)
            Next
        End If
        ' Adds the fixed columns plus two more: the column just before the elements and the last
        ' column, which always stays at the end. Example: with one fixed column and a largest term
        ' of 3 elements, the grid needs 1 + 3 + 2 = 6 columns, with the elements in columns 2 to
        ' 4.
        maxElements += termGrid.Cols.Fixed + 2

        ' Leaves the grid alone when the count already fits, so column widths are not reset on
        ' every selection change.
        If maxElements = termGrid.Cols.Count Then Return

        With termGrid.Cols
            If .Count < maxElements Then
                ' add new column
                Dim idx As Integer = .Count - 1
                ' Inserts in front of the last column so it keeps its place at the end; after the
                ' insert, the last column sits at maxElements - 1.
                .InsertRange(idx, maxElements - .Count)

                ' Runs over exactly the inserted columns, from the old last position to
                ' maxElements - 2. They get no Name: the tooltip code finds them by that empty
                ' name, and the double-click code finds them by this caption.
                For i As Integer = idx To maxElements - 2
                    With .Item(i)
                        .Caption = "Elements (or'ed)"
                        .AllowEditing = False
                        .AllowSorting = False
                        .AllowFiltering = AllowFiltering.None
                    End With
                Next
            Else
                ' remove columns
                .RemoveRange(maxElements - 1, .Count - maxElements)
            End If
            ' Sizes only the element columns, from the first column after the fixed and leading
            ' columns to the one before the last.
            termGrid.AutoSizeCols(.Fixed + 1, .Count - 2, 2)
        End With
    End Sub

    Private Sub RebuildCompTermsGridCols()
        Me.RebuildOptTermsGridCols(Me.GetSelectedCompOpt(), Me.gridCompTerms)
    End Sub
#End Region

#Region "event handling"
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridCompTerms.GridError, gridCompOpts.GridError
        Me.DisplayGridErrorReasons(sender, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Displays the description for a CompoundOpt.
    ''' </summary>
    ''' <param name="selOpt">The CompoundOpt whose description is to be displayed.</param>
    Private Sub ShowDescription(ByVal selOpt As CompoundOption)
        Dim browser As New WebBrowser()
        Using dlg As New BasicDialog(Of WebBrowser)(browser, True, True)
            dlg.Size = New Size(800, 400)
            dlg.Text = Common.Entities.UtilFuncs.TypeNameUpper(selOpt, "{0} ""{1}""") + " Description"
            dlg.RejectButton.Visible = False
            dlg.AcceptButton.Text = "Close"
            ' Centers the button on the outer dialog width. Example: an 800 wide dialog and a 75
            ' wide button give 400 - 37.5 = 362.5, which the Integer conversion rounds to even,
            ' 362.
            dlg.AcceptButton.Left = (dlg.Width / 2) - (dlg.AcceptButton.Width / 2)
            dlg.CancelButton = dlg.AcceptButton

            browser.Dock = DockStyle.Fill

            dlg.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Rebinds the terms grid when a compound option row is added.
    ''' </summary>
    Private Sub gridCompOpts_AfterAddRow(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridCompOpts.AfterAddRow
        Me.RebindCompTermsGrid()
    End Sub

    ''' <summary>
    ''' Handles a selection change in <see cref="Me.gridCompOpts"/>.
    ''' </summary>
    ''' <param name="sender">The grid.</param>
    ''' <param name="e">The event data.</param>
    Private Sub gridCompOpts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridCompOpts.SelChange
        Me.SetCurrentOptionSelection()
    End Sub

    Private Sub SetCurrentOptionSelection()
        ' Runs first, before the rebind and the column rebuild below.
        Me.gbCompOptTerms.StringIdentified = Me.GetSelectedCompOpt()
        Me.RebindCompTermsGrid()
        ' Runs after the rebind; columns are sized for the largest term of the selected option.
        Me.RebuildCompTermsGridCols()
        ' Requests an error check so the newly bound term rows get their indicators.
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Provides values for the <see cref="Me.gridCompTerms"/>.
    ''' </summary>
    ''' <param name="sender">The grid.</param>
    ''' <param name="e">The request for values.</param>
    Private Sub gridTerms_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridCompTerms.GetUnboundValue
        Dim senderGrid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        Dim currTerm As CompoundOptionTerm = Me.GetCompTerm(e.Row)
        If currTerm IsNot Nothing Then
            ' Column Cols.Fixed + 1 maps to element 0. Cells beyond a term's element count get no
            ' value, which leaves the trailing add cell blank.
            Dim idx As Integer = e.Col - senderGrid.Cols.Fixed - 1
            If idx >= 0 AndAlso idx < currTerm.Dependents.Count Then
                Dim dep As IIsPresentInSolution = currTerm.Dependents(idx)
                ' A false presence makes the cell text start with "Not ".
                Dim selected As Boolean = currTerm.DesiredPresence(dep)
                e.Value = New ElementCellEntry(dep, selected)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the terms grid and the undo stack when an element is added to a term.
    ''' </summary>
    ''' <param name="who">The term that changed.</param>
    ''' <param name="args">The change data.</param>
    Private Sub optTerm_AddRemoveDependent(ByVal who As CompoundOptionTerm, ByVal args As ModifiedListWithUndoEventArgs(Of IIsPresentInSolution))
        Me.RebuildCompTermsGridCols()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub compOpt_AddedCompoundTerm(ByVal who As CompoundOption, ByVal args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))
        Me.RebuildCompTermsGridCols()
        ' Hooks the new term so changes to its elements rebuild the columns and are pushed on the
        ' undo stack.
        Me.AddOptionTermHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub soDep_RemovedDependencyTerm(ByVal who As SuboptionDependency, ByVal args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))
        Me.RebuildCompTermsGridCols()
        Me.RemoveOptionTermHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub soDep_ChangedTargetSuboption(ByVal who As SuboptionDependency, ByVal args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub myModel_AddedCompoundOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelCompoundOption)) Handles myModel.AddedCompoundOption
        ' Selects the new option's row (list index 0 is grid row 1 with one fixed row) and puts
        ' the cursor in the StringID column.
        Me.gridCompOpts.Row = args.Index + Me.gridCompOpts.Rows.Fixed
        Me.gridCompOpts.Col = CType(Me.gridCompOpts.Cols("StringID"), Column).Index

        ' Options added after load get their handlers here; those present at load are hooked in
        ' AddModelListeners.
        Me.AddCompoundOptHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub myModel_RemovedCompoundOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelCompoundOption)) Handles myModel.RemovedCompoundOption
        ' Unhooks the removed option together with the handlers of all of its terms.
        Me.RemoveCompoundOptHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub
#End Region

#Region "drag and drop"
    Private Sub DropCompOptTerm(ByVal dropped As CompoundOptionTerm, ByVal effect As DragDropEffects)
        Dim selOpt As ModelCompoundOption = Me.GetSelectedCompOpt()
        If selOpt Is Nothing Then
            ' DragOver already sets no effect while no single option is selected.
            Throw New ApplicationError("An attempt to drop " + dropped.GetTypeAndIDString() + " on the grid was made while no single compound option is selected.")
        End If

        ' Only an effect equal to Copy clones the term into the selected option; any other effect
        ' adds the dropped term object itself.
        If effect = DragDropEffects.Copy Then
            dropped = dropped.Clone(selOpt, False)
            dropped.ResolveAllReferences()
            ' After the general resolve, the copy's suboption references are resolved against the
            ' suboptions of every local technology option of this model.
            For Each outerOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                dropped.ResolveTermReferences(Of ModelTechnologySuboption)(outerOpt.ModelSuboptions, Nothing)
            Next
            ' Renames the copy against the selected option's existing terms.
            dropped.StringID = GenerateTempName(Of CompoundOptionTerm)(dropped.StringID, 1, selOpt.CompoundTerms, True, False)
        End If

        selOpt.CompoundTerms.Add(dropped)
    End Sub

    ''' <summary>
    ''' Drops a CompoundOptionTerm on the terms grid.
    ''' </summary>
    Private Sub DropSingleOptTerm(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim objs As Object = e.Data.GetData(GetType(CompoundOptionTerm))
        Me.DropCompOptTerm(objs, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops a LinkedList of CompoundOptionTerms on the terms grid.
    ''' </summary>
    Private Sub DropMultipleOptTerms(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim listType As Type = GetType(LinkedList(Of CompoundOptionTerm))
        Dim deps As LinkedList(Of CompoundOptionTerm) = e.Data.GetData(listType)
        For Each dep As CompoundOptionTerm In deps
            Me.DropCompOptTerm(dep, e.AllowedEffect)
        Next
    End Sub

    Private Sub EnterDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        forGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        forGrid.Cursor = Cursors.Default
    End Sub

    Private Sub gridCompTerms_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridCompTerms.DragDrop
        Dim listType As Type = GetType(LinkedList(Of CompoundOptionTerm))
        Dim depType As Type = GetType(CompoundOptionTerm)

        ' A single term is checked first, so data offering both formats is dropped as one term.
        If e.Data.GetDataPresent(depType) Then
            Me.DropSingleOptTerm(e)
        ElseIf e.Data.GetDataPresent(listType) Then
            Me.DropMultipleOptTerms(e)
        End If

        ' Resets the cursor whether or not anything was dropped.
        Me.ExitDragMode(Me.gridCompTerms)
    End Sub

    Private Sub gridCompOpts_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridCompOpts.DragOver
        Dim listType As Type = GetType(LinkedList(Of ModelCompoundOption))
        Dim depType As Type = GetType(ModelCompoundOption)

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(depType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridCompTerms_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridCompTerms.DragOver
        Dim listType As Type = GetType(LinkedList(Of CompoundOptionTerm))
        Dim depType As Type = GetType(CompoundOptionTerm)

        ' Without exactly one selected option there is no target for a dropped term.
        If Me.GetSelectedCompOpt() Is Nothing Then
            e.Effect = DragDropEffects.None
        ElseIf e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(depType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
#End Region

    Private Sub gridCompTerms_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCompTerms.MouseDoubleClick
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim hti As HitTestInfo = Me.gridCompTerms.HitTest(e.X, e.Y)
            ' Finds element columns by the caption given in RebuildOptTermsGridCols; changing one
            ' caption means changing both.
            If hti.Column >= 0 AndAlso Me.gridCompTerms.Cols(hti.Column).Caption = "Elements (or'ed)" Then
                Me.EditCompTerms()
            End If
        End If
    End Sub

    Private Sub gridCompOpts_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridCompOpts.BeforeDragRow
        ' Cancels the grid's own row move; the option list itself is reordered instead.
        e.Cancel = True

        Dim rowFixed As Integer = Me.gridCompOpts.Rows.Fixed
        Dim index As Integer = e.Row - rowFixed
        Dim newPos As Integer = e.Position - rowFixed
        ' Grid rows count the fixed rows, list indexes don't. Example: with one fixed row,
        ' dragging row 3 to position 1 moves item 2 to index 0.
        myModel.CompoundOptions.Move(index, newPos)
    End Sub

    Private Sub gridCompTerms_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridCompTerms.BeforeDragRow
        ' Cancelled even when no single option is selected, so terms are never reordered by the
        ' grid alone.
        e.Cancel = True

        Dim selOpt As ModelCompoundOption = Me.GetSelectedCompOpt()
        If selOpt IsNot Nothing Then
            Dim rowFixed As Integer = Me.gridCompTerms.Rows.Fixed
            Dim index As Integer = e.Row - rowFixed
            Dim newPos As Integer = e.Position - rowFixed
            selOpt.CompoundTerms.Move(index, newPos)
        End If
    End Sub
#End Region
End Class
