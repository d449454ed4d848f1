' Holds helper types, shared lookup data and context-menu and drag handlers for the form that
' edits system of systems function equations. Each CutsetManager subclass turns a check or uncheck
' of a function in the function grids into a change on whichever cutset is selected in its own
' cutset grid, then calls back into the form to refresh checks, styles or the edited row.
' MySOSDataTester supplies the logs shown by the "show all messages" menu items, and
' QuantityComparer orders model functions by how many times a cutset counts them. The M of N grids
' start a drag only while Ctrl is held and accept a single MofNCutset or a LinkedList(Of
' MofNCutset), while the copy items hand a grid and a clipboard mode to CopyGridData.
Imports System.ComponentModel
Imports C1.Win
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI

Partial Public Class frmEditSOSFunctionEquations
    Inherits TMOSOSForm

#Region " Fields "

    ''' <summary>
    ''' The message manager that manages the messages produced when a user tries to delete an 
    ''' item from the system of systems.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.YES_NO,
                                                                      New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' The message manager that manages the messages produced when a user tries to add an 
    ''' item to the system of systems.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.YES_NO,
                                                                   New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' The property descriptor for the model property of displayed model related functions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly MODEL_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(ModelFunction)).Item("Model")
    ''' <summary>
    ''' The property descriptor for the echelon property of displayed subechelon related functions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly ECHELON_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EchelonFunction)).Item("Echelon")
    ''' <summary>
    ''' Empty system of systems function sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_SOS_FUNC_SRC As New UIDObservableKeyedBindingList(Of SOSFunction)
    ''' <summary>
    ''' Empty owned model function sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_MOD_FUNC_SRC As New UIDObservableKeyedBindingList(Of ModelFunction)
    ''' <summary>
    ''' Empty subechelon function sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_ECH_FUNC_SRC As New UIDObservableKeyedBindingList(Of EchelonFunction)
    ''' <summary>
    ''' Empty M of N term sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_MOFN_SRC As New UIDObservableKeyedBindingList(Of MofNCutset)
    ''' <summary>
    ''' Empty parallel term sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_PARALLEL_SRC As New UIDObservableKeyedBindingList(Of ParallelCutset)
    ''' <summary>
    ''' Empty simple term sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_SIMPLE_SRC As New UIDObservableKeyedBindingList(Of SimpleCutset)

    ''' <summary>
    ''' The descriptions for the system of systems function grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly SOSFUNC_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(3) From {
        {"StringID", "The name of the system of systems function."},
        {"Notes", "Any user supplied notes associated with the model function."}}
    ''' <summary>
    ''' The descriptions for the model function grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly MODFUNC_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(3) From {
        {"StringID", "The name of the model function."},
        {"Model", "The model to which the function belongs."},
        {"Quantity", "The number of instances of this model owned by the system of systems."}}
    ''' <summary>
    ''' The descriptions for the subechelon function grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly SUBECH_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(2) From {
        {"StringID", "The name of the subechelon."},
        {"Echelon", "The subechelon to which the function belongs."}}
    ''' <summary>
    ''' The descriptions for the simple cutset grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly SIMPLE_CS_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(5) From {
        {"StringID", "The name of the simple term."},
        {"Term", "The name of the model function represented by this simple term."},
        {"TermOwner", "The subechlon or owned model to which the function represented by this term belongs."},
        {"TermCount", "The number of instances of the model to which the function belongs and thus the number of replications of this term appearing in the equation."},
        {"Notes", "Any user supplied notes associated with the simple term."}}
    ''' <summary>
    ''' The descriptions for the parallel cutset grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly PAR_CS_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(3) From {
        {"StringID", "The name of the parallel term."},
        {"TotalTermCount", "The total number of functions comprising this parallel term taking into account model multiplicities."},
        {"Notes", "Any user supplied notes associated with the simple term."}}
    ''' <summary>
    ''' The descriptions for the M of N cutset grid columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly MOFN_CS_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(5) From {
        {"StringID", "The name of the M of N term."},
        {"M", "The number of functions that are required for this term to be satisfied."},
        {"N", "The total number of functions comprising this M of N term taking into account model multiplicities."},
        {"Notes", "Any user supplied notes associated with the simple term."}}
    ''' <summary>
    ''' Maps property column names to their GUI names/descriptions for each grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Flag to indicate whether or not the form is in drag mode.
    ''' </summary>
    ''' <remarks></remarks>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' The number of functions to add to the system of systems when the user double clicks on one of the grids.
    ''' </summary>
    ''' <remarks></remarks>
    Private _num2Add As Int32 = 1

    ''' <summary>
    ''' Progress store reset by the Delete key handlers of both M of N grids, with the number of
    ''' selected rows as its first argument.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The protected default constructor, shell for deserialization
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Creates a new instance of this form
    ''' </summary>
    ''' <param name="sos">The system of systems being edited.</param>
    ''' <param name="parent">The parent form.</param>
    ''' <param name="utils">The TMOFormUtilities of the parent form.</param>
    ''' <remarks></remarks>
    Public Sub New(sos As SystemOfSystems, parent As Form, utils As TMOForm.Utilities)
        ' MyBase.New must be the first statement of a VB constructor, so the base form receives
        ' the system of systems, parent and utilities before the designer controls are created.
        MyBase.New(sos, parent, utils)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Validation source for the "show all messages" menu items: each cutset and function kind has
    ''' its own shared Test overload, so callers can build a log without an instance.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        ''' <summary>
        ''' Tests the whole system of systems held by the base tester, whatever the wizard entry or
        ''' manager passed in.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Returns a new Log to which nothing is added here, so the whole system of systems reports
        ''' no messages from this tester.
        ''' </summary>
        Public Shared Function Test(sos As SystemOfSystems) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Of all the overloads this is the one that adds an entry, and the entry comes from the
        ''' function's own name check.
        ''' </summary>
        Public Shared Function Test(f As SOSFunction) As Log
            Dim output As New Log()
            ' Whatever CheckStringID returns is recorded as one log entry, so a name problem shows
            ' up in the message window for the selected function.
            output.AddEntry(f.CheckStringID())
            Return output
        End Function

        ''' <summary>
        ''' Returns a new Log with nothing added; the ModelFunction, MofNCutset, ParallelCutset and
        ''' SimpleCutset overloads below all do the same.
        ''' </summary>
        Public Shared Function Test(f As ModelFunction) As Log
            Return New Log()
        End Function

        Public Shared Function Test(mnc As MofNCutset) As Log
            Return New Log()
        End Function

        Public Shared Function Test(pc As ParallelCutset) As Log
            Return New Log()
        End Function

        Public Shared Function Test(sc As SimpleCutset) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Hands the system of systems to the base tester, which TestEntry reads back through
        ''' Me.SystemOfSystems.
        ''' </summary>
        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
    End Class

#End Region

#Region "Comparers"
    ''' <summary>
    ''' Orders model functions by the number of times a given cutset counts them rather than by a
    ''' stored property, so a grid column can sort on a value that depends on the selected cutset.
    ''' </summary>
    Private Class QuantityComparer
        Implements IDirectionAwareComparer(Of ModelFunction)

#Region "Fields"

        ''' <summary>
        ''' The cutset whose term counts drive the ordering; when it is Nothing every function
        ''' counts as 0 and all compare equal.
        ''' </summary>
        Protected _cs As Cutset
        ''' <summary>
        ''' Grid sort flags kept exactly as passed; only an exact Descending value reverses the
        ''' order.
        ''' </summary>
        Protected _sortDir As C1FlexGrid.SortFlags

#End Region

#Region "Implementation"

        ''' <summary>
        ''' Reports Descending only when the stored flags equal Descending exactly; any other value,
        ''' including a combination of flags, reports Ascending.
        ''' </summary>
        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ModelFunction).Direction
            Get
                If _sortDir <> C1.Win.C1FlexGrid.SortFlags.Descending Then
                    Return System.ComponentModel.ListSortDirection.Ascending
                Else
                    Return System.ComponentModel.ListSortDirection.Descending
                End If
            End Get
        End Property

        ''' <summary>
        ''' Compares term counts in the stored cutset and flips the sign for descending sorts, e.g.
        ''' counts 2 and 5 give a negative result ascending and a positive one descending.
        ''' </summary>
        Public Function Compare(x As ModelFunction, y As ModelFunction) As Integer Implements System.Collections.Generic.IComparer(Of ModelFunction).Compare
            Dim xTermCount As Int32 = 0
            Dim yTermCount As Int32 = 0
            ' Both counts stay 0 without a cutset, so the comparer then leaves the order to the
            ' sort's handling of equal items.
            If _cs IsNot Nothing Then xTermCount = _cs.TermCount(x)
            If _cs IsNot Nothing Then yTermCount = _cs.TermCount(y)
            ' The multiplier is -1 only for an exact Descending flag; with counts 5 and 5 the
            ' result is 0 in either direction.
            Return (If(_sortDir = C1FlexGrid.SortFlags.Descending, -1, 1) * xTermCount.CompareTo(yTermCount))
        End Function

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Captures the cutset and sort flags once; a later change of the selected cutset needs a
        ''' new comparer.
        ''' </summary>
        Public Sub New(cs As Cutset, sortDir As C1.Win.C1FlexGrid.SortFlags)
            _cs = cs
            _sortDir = sortDir
        End Sub

#End Region

    End Class
#End Region

#Region "CutsetManagers"
    ''' <summary>
    ''' Base for the objects that route function-grid check changes to the cutset selected in one
    ''' cutset grid; subclasses decide whether a cutset holds one term or many.
    ''' </summary>
    Private MustInherit Class CutsetManager

        ''' <summary>
        ''' The owning form, used to call its grid refresh methods.
        ''' </summary>
        Private _frm As frmEditSOSFunctionEquations

        ''' <summary>
        ''' The grid whose selected row supplies the cutset that check changes act on.
        ''' </summary>
        Private _cutsetGrid As C1FlexGrid.C1FlexGrid

        ''' <summary>
        ''' Applies a newly checked function or subechelon to the selected cutset, with qty as its
        ''' count when the cutset accepts it.
        ''' </summary>
        Public MustOverride Sub OnChecked(term As IEquationTerm, Optional qty As Int32 = 1)

        ''' <summary>
        ''' Removes a term from the selected cutset when the user clears its check.
        ''' </summary>
        Public MustOverride Sub OnUnchecked(term As IEquationTerm)

        ''' <summary>
        ''' Refreshes the subechelon function grid to match the selected cutset.
        ''' </summary>
        Public MustOverride Sub UpdateSubEchFuncChecks()

        ''' <summary>
        ''' Refreshes the model function grid checks to match the selected cutset.
        ''' </summary>
        Public MustOverride Sub UpdateModFuncChecks()

        ''' <summary>
        ''' Refreshes model function cell styles for the selected cutset.
        ''' </summary>
        Public MustOverride Sub UpdateModFuncCellStyles()

        Protected ReadOnly Property Form As frmEditSOSFunctionEquations
            Get
                Return _frm
            End Get
        End Property

        Protected ReadOnly Property CutsetGrid As C1FlexGrid.C1FlexGrid
            Get
                Return _cutsetGrid
            End Get
        End Property

        ''' <summary>
        ''' Protected so only the subclasses can build a manager, each tied to one form and one
        ''' cutset grid for its lifetime.
        ''' </summary>
        Protected Sub New(form As frmEditSOSFunctionEquations, cutsetGrid As C1FlexGrid.C1FlexGrid)
            _frm = form
            _cutsetGrid = cutsetGrid
        End Sub
    End Class

    ''' <summary>
    ''' Manages cutsets holding a single term, so checking a function replaces the previous term
    ''' instead of adding another.
    ''' </summary>
    Private Class SimpleCutsetManager
        Inherits CutsetManager

        ''' <summary>
        ''' A function that is already the cutset's term keeps its existing count, because qty is
        ''' applied only when the term changes.
        ''' </summary>
        Public Overrides Sub OnChecked(term As IEquationTerm, Optional qty As Integer = 1)
            ' A Nothing result means no usable selection, and the whole call then does nothing.
            Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(CutsetGrid)

            If cs IsNot Nothing Then
                'first update the term to the one that was checked.
                If cs.Term IsNot term Then
                    ' Replaces any previous term, so checking a second function moves the cutset
                    ' to it.
                    cs.Term = term
                    ' The count is written only if Term reads back as the checked term, so a
                    ' setter that refuses the term leaves TermCount untouched.
                    If cs.Term Is term Then cs.TermCount = qty
                End If
                'now update the functions grid.
                Form.UpdateModFuncChecks(cs)
                ' Both function grids are refreshed because the old term may sit in either grid
                ' and its check must be cleared.
                Form.UpdateSubEchFuncChecks(cs)
            End If
        End Sub

        ''' <summary>
        ''' Clears the term only when the unchecked item is the cutset's current term; it does not
        ''' refresh the function grids.
        ''' </summary>
        Public Overrides Sub OnUnchecked(term As IEquationTerm)
            Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(CutsetGrid)

            ' Unchecking some other function, or having no selection, leaves the cutset unchanged.
            If cs IsNot Nothing AndAlso term Is cs.Term Then
                cs.Term = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Grid management runs first, then the checks are updated for the selected simple cutset,
        ''' which may be Nothing.
        ''' </summary>
        Public Overrides Sub UpdateSubEchFuncChecks()
            Form.ManageSubEchFuncGrid()
            Form.UpdateSubEchFuncChecks(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        ''' <summary>
        ''' Same order as the subechelon refresh: manage the model function grid, then apply the
        ''' selected cutset's checks.
        ''' </summary>
        Public Overrides Sub UpdateModFuncChecks()
            Form.ManageModFuncGrid()
            Form.UpdateModFuncChecks(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        ''' <summary>
        ''' Passes the selected simple cutset, or Nothing, to the form's style update.
        ''' </summary>
        Public Overrides Sub UpdateModFuncCellStyles()
            Form.UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        Public Sub New(form As frmEditSOSFunctionEquations, cutsetGrid As C1FlexGrid.C1FlexGrid)
            MyBase.New(form, cutsetGrid)
        End Sub
    End Class

    ''' <summary>
    ''' Manages cutsets holding many terms keyed by GUID, so checking adds a term and unchecking
    ''' removes one.
    ''' </summary>
    Private Class CompoundCutsetManager
        Inherits CutsetManager

        ''' <summary>
        ''' A term already in the cutset keeps its existing count, because qty is only set when the
        ''' term is first added.
        ''' </summary>
        Public Overrides Sub OnChecked(term As IEquationTerm, Optional qty As Integer = 1)
            Dim cs As CompoundCutset = GetSelectedCutset(Of CompoundCutset)(CutsetGrid)

            ' Without a selected cutset the check change is ignored.
            If cs IsNot Nothing Then
                'first update the term to the one that was checked.
                If Not cs.Terms.ContainsKey(term.GUID) Then
                    ' Membership is tested by GUID before adding, so checking the same function
                    ' twice never adds it twice.
                    cs.Terms.Add(term)
                    ' The count is set only if the add actually produced an entry under this GUID.
                    If cs.Terms.ContainsKey(term.GUID) Then
                        ' For example, checking a model function with qty 3 makes it count three
                        ' times in this compound term.
                        cs.TermCount(term) = qty
                    End If
                End If
                'now update the functions grid.
                CutsetGrid.Rows(CutsetGrid.Row).Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Removes the term by GUID if present and redraws the edited row either way.
        ''' </summary>
        Public Overrides Sub OnUnchecked(term As IEquationTerm)
            Dim cs As CompoundCutset = GetSelectedCutset(Of CompoundCutset)(CutsetGrid)

            If cs IsNot Nothing Then
                ' Checking first means unchecking a term the cutset does not hold is a no-op.
                If cs.Terms.ContainsKey(term.GUID) Then
                    cs.Terms.Remove(term)
                End If
                ' Invalidating the current row makes columns derived from the term set, such as
                ' totals, redraw with the new membership.
                CutsetGrid.Rows(CutsetGrid.Row).Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Manage the subechelon grid, then apply the checks of the selected compound cutset, which
        ''' may be Nothing.
        ''' </summary>
        Public Overrides Sub UpdateSubEchFuncChecks()
            Form.ManageSubEchFuncGrid()
            Form.UpdateSubEchFuncChecks(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        Public Overrides Sub UpdateModFuncChecks()
            Form.ManageModFuncGrid()
            Form.UpdateModFuncChecks(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        ''' <summary>
        ''' Passes the selected compound cutset, or Nothing, to the form's style update.
        ''' </summary>
        Public Overrides Sub UpdateModFuncCellStyles()
            Form.UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        Public Sub New(form As frmEditSOSFunctionEquations, grid As C1FlexGrid.C1FlexGrid)
            MyBase.New(form, grid)
        End Sub
    End Class
#End Region

#Region "DragAndDrop"
    ''' <summary>
    ''' Drops each M of N term from a dragged list into the current grid one at a time, passing the
    ''' drag's allowed effect rather than the effect chosen in DragOver.
    ''' </summary>
    Private Sub DropMultipleCurrMofN(e As System.Windows.Forms.DragEventArgs)
        ' The cast assumes DragDrop already confirmed that the data holds a LinkedList(Of
        ' MofNCutset).
        For Each item As MofNCutset In CType(e.Data.GetData(GetType(LinkedList(Of MofNCutset))), LinkedList(Of MofNCutset))
            DropCurrMofNTerm(item, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' A single MofNCutset is checked before a list, so data offering both formats is handled as a
    ''' single drop.
    ''' </summary>
    Private Sub gridCurrMofNTerms_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridCurrMofNTerms.DragDrop
        ' Data in any other format is ignored, matching DragOver's None effect.
        If e.Data.GetDataPresent(GetType(MofNCutset)) Then
            DropSingleCurrMofN(e)
        ElseIf e.Data.GetDataPresent(GetType(LinkedList(Of MofNCutset))) Then
            DropMultipleCurrMofN(e)
        End If
    End Sub

    ''' <summary>
    ''' Shows a copy cursor only for a single M of N term or a list of them, so other data cannot be
    ''' dropped here.
    ''' </summary>
    Private Sub gridCurrMofNTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridCurrMofNTerms.DragOver
        If e.Data.GetDataPresent(GetType(LinkedList(Of MofNCutset))) OrElse _
            e.Data.GetDataPresent(GetType(MofNCutset)) Then
            ' Copy is the only effect offered, matching the effect used when a drag starts from
            ' either M of N grid.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl and Delete are checked independently, so each key has its own branch.
    ''' </summary>
    Private Sub gridCurrMofNTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrMofNTerms.KeyDown
        ' Holding Ctrl calls EnterDragMode for this grid; releasing it in KeyUp calls
        ' ExitDragMode.
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(Me.gridCurrMofNTerms)
        End If
        ' Delete sizes progress tracking to the selection, e.g. 4 selected rows set a total of 4
        ' with progress at 0.
        If e.KeyCode = Keys.Delete Then
            ' The row count is taken before anything changes, so it reflects the selection at the
            ' moment Delete is pressed.
            Dim selCount As Int32 = SelectedRowCount(Me.gridCurrMofNTerms, True)
            ' The shared progress store and the general progress bar are both reset to the same
            ' selection count.
            _opProg.Reset(selCount, 0)

            ' Labels the general progress bar "Deleting" with the selected row count.
            ResetGeneralProgressBar(selCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Releasing Ctrl undoes the drag mode entered in KeyDown.
    ''' </summary>
    Private Sub gridCurrMofNTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrMofNTerms.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(Me.gridCurrMofNTerms)
        End If
    End Sub

    ''' <summary>
    ''' A drag starts only while _inDragMode is True; otherwise mouse clicks keep their normal grid
    ''' behaviour.
    ''' </summary>
    Private Sub gridCurrMofNTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridCurrMofNTerms.MouseDown
        If _inDragMode Then
            ' Packages the selected bound M of N items as the drag data; DragOver and DragDrop
            ' recognise only a single MofNCutset or a LinkedList(Of MofNCutset).
            gridCurrMofNTerms.DoDragDrop(GetSelectedBoundRowItems(Of MofNCutset)(gridCurrMofNTerms, True), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Per-item target for both the single and list drop paths into the potential M of N grid.
    ''' </summary>
    Private Sub DropPotMofNTerm(dropped As MofNCutset, effect As DragDropEffects)
    End Sub

    ''' <summary>
    ''' Extracts the single dragged MofNCutset and forwards it with the allowed effect.
    ''' </summary>
    Private Sub DropSinglePotMofN(e As DragEventArgs)
        ' The type is held once so the lookup uses the same format that DragDrop tested for.
        Dim tp As Type = GetType(MofNCutset)
        DropPotMofNTerm(CType(e.Data.GetData(tp), MofNCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Forwards every term of a dragged list to the per-item handler in list order.
    ''' </summary>
    Private Sub DropMultiplePotMofN(e As System.Windows.Forms.DragEventArgs)
        For Each item As MofNCutset In CType(e.Data.GetData(GetType(LinkedList(Of MofNCutset))), LinkedList(Of MofNCutset))
            DropPotMofNTerm(item, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Same precedence as the current grid: a single MofNCutset is preferred over a list.
    ''' </summary>
    Private Sub gridPotMofNTerms_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridPotMofNTerms.DragDrop
        If e.Data.GetDataPresent(GetType(MofNCutset)) Then
            DropSinglePotMofN(e)
        ElseIf e.Data.GetDataPresent(GetType(LinkedList(Of MofNCutset))) Then
            DropMultiplePotMofN(e)
        End If
    End Sub

    ''' <summary>
    ''' Accepts the same two formats as the current M of N grid, so terms can be dragged in either
    ''' direction.
    ''' </summary>
    Private Sub gridPotMofNTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridPotMofNTerms.DragOver
        If e.Data.GetDataPresent(GetType(LinkedList(Of MofNCutset))) OrElse _
            e.Data.GetDataPresent(GetType(MofNCutset)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the current M of N grid's key handling: Ctrl enters drag mode and Delete sizes
    ''' progress tracking to the selection.
    ''' </summary>
    Private Sub gridPotMofNTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotMofNTerms.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(Me.gridPotMofNTerms)
        End If
        If e.KeyCode = Keys.Delete Then
            Dim selCount As Int32 = SelectedRowCount(Me.gridPotMofNTerms, True)
            _opProg.Reset(selCount, 0)
            ' Bar and store both get the selected count so their totals agree.
            ResetGeneralProgressBar(selCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridPotMofNTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotMofNTerms.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(Me.gridPotMofNTerms)
        End If
    End Sub

    ''' <summary>
    ''' Starts a copy drag of the selected potential M of N terms only while in drag mode.
    ''' </summary>
    Private Sub gridPotMofNTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridPotMofNTerms.MouseDown
        If _inDragMode Then
            gridPotMofNTerms.DoDragDrop(GetSelectedBoundRowItems(Of MofNCutset)(gridPotMofNTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#Region "Copy"
    ''' <summary>
    ''' Each copy menu item pairs one grid with a clipboard mode: DataAndAllHeaders for "with head"
    ''' items and DataOnly for "without head" items.
    ''' </summary>
    Private Sub cmsItemFuncCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemFuncCopyWithHead.Click
        CopyGridData(gridFuncs, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemFuncCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
        CopyGridData(gridFuncs, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemCurrSimpCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpCopyWithHead.Click
        CopyGridData(gridCurrSimpleTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCurrSimpCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpCopyWithoutHead.Click
        CopyGridData(gridCurrSimpleTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemPotSimpCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpCopyWithHead.Click
        CopyGridData(gridPotSimpleTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPotSimpCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpCopyWithoutHead.Click
        CopyGridData(gridPotSimpleTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemCurrParCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParCopyWithHead.Click
        CopyGridData(gridCurrParTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCurrParCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParCopyWithoutHead.Click
        CopyGridData(gridCurrParTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemPotParCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotParCopyWithHead.Click
        CopyGridData(gridPotParTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPotParCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotParCopyWithoutHead.Click
        CopyGridData(gridPotParTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemCurrMofNCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNCopyWithHead.Click
        CopyGridData(gridCurrMofNTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCurrMofNCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNCopyWithoutHead.Click
        CopyGridData(gridCurrMofNTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemPotMofNCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNCopyWithHead.Click
        CopyGridData(gridPotMofNTerms, C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPotMofNCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNCopyWithoutHead.Click
        CopyGridData(gridPotMofNTerms, C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub
#End Region

#Region "Show All Messages"

    ''' <summary>
    ''' Shows the message log for the selected system of systems function, or does nothing when no
    ''' function is selected.
    ''' </summary>
    Private Sub cmsItemFuncShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        ' A Nothing selection skips both the header update and the dialog.
        Dim f As SOSFunction = GetSelectedFunc()
        If f IsNot Nothing Then
            ' The header names the function by its type and ID so the dialog shows which item the
            ' messages belong to.
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & f.GetTypeAndIDString()
            ' Calls the SOSFunction overload, the one overload that adds an entry, from the
            ' function's name check.
            MMShowAllMessages.Show(MySOSDataTester.Test(f))
        End If
    End Sub

    ''' <summary>
    ''' The grid passed to GetSelectedCutset decides which cutset is reported; the overload is
    ''' chosen by the variable's static type, here SimpleCutset.
    ''' </summary>
    Private Sub cmsItemPotSimpleShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpleShowAllMsgs.Click
        Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridPotSimpleTerms)

        If cs IsNot Nothing Then
            ' "potential" in the header separates this grid from the current simple term grid,
            ' which shares the same type and ID format.
            MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub

    ''' <summary>
    ''' Same as the potential handler except for the grid read and the word "current" in the header.
    ''' </summary>
    Private Sub cmsItemCurrSimpleShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpleShowAllMsgs.Click
        Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridCurrSimpleTerms)

        If cs IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of current " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub

    ''' <summary>
    ''' Reports a selected parallel term; the ParallelCutset overload is chosen because cs is typed
    ''' as ParallelCutset.
    ''' </summary>
    Private Sub cmsItemPotParShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotParShowAllMsgs.Click
        Dim cs As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridPotParTerms)

        If cs IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub

    Private Sub cmsItemCurrParShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParShowAllMsgs.Click
        Dim cs As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridCurrParTerms)

        If cs IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of current " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub

    ''' <summary>
    ''' Reports a selected potential M of N term through the MofNCutset overload.
    ''' </summary>
    Private Sub cmsItemPotMofNShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNShowAllMsgs.Click
        Dim cs As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridPotMofNTerms)

        If cs IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub

    ''' <summary>
    ''' Reports a selected current M of N term; the two M of N handlers differ only in grid and
    ''' header word.
    ''' </summary>
    Private Sub cmsItemCurrMofNShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNShowAllMsgs.Click
        Dim cs As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridCurrMofNTerms)

        If cs IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of current " & cs.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(cs))
        End If
    End Sub
#End Region

End Class
