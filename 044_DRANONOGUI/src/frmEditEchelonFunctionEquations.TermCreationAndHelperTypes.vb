Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports C1.Win.C1Command
Imports Common.Collections
Imports Common.Databinding
Imports Common.Wizard.GUI
Imports C1.Win.C1SuperTooltip
Imports C1Common.FlexGrid

Partial Public Class frmEditEchelonFunctionEquations
    Inherits TMOEchelonForm
#Region "Fields"

    #Region "Static"

    #Region "Log Message Managers"

    ''' <summary>
    ''' These are shared by every instance of the form.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    #End Region

    #Region "PropertyDescriptors"

    ''' <summary>
    ''' The indexer returns Nothing when no property has this name, so a renamed property would
    ''' leave these descriptors as Nothing rather than fail here.
    ''' </summary>
    Private Shared ReadOnly MODEL_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(ModelFunction))("Model")
    Private Shared ReadOnly ECHELON_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EchelonFunction))("Echelon")

    #End Region

    #Region "Empty Data Sources"

    ''' <summary>
    ''' These empty lists are shared by every instance of the form, so anything added to one appears
    ''' wherever it is used.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_FUNC_SRC As New UIDObservableKeyedBindingList(Of ModelFunction)
    Private Shared ReadOnly EMPTY_ECH_FUNC_SRC As New UIDObservableKeyedBindingList(Of EchelonFunction)
    Private Shared ReadOnly EMPTY_MOFN_SRC As New UIDObservableKeyedBindingList(Of MofNCutset)
    Private Shared ReadOnly EMPTY_PARALLEL_SRC As New UIDObservableKeyedBindingList(Of ParallelCutset)
    Private Shared ReadOnly EMPTY_SIMPLE_SRC As New UIDObservableKeyedBindingList(Of SimpleCutset)

    #End Region

    #Region "Property Descriptions"

    #End Region

    #End Region

    ''' <summary>
    ''' Maps each grid to the property descriptions for its columns.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(3)

    ''' <summary>
    ''' Holds the number of model functions the user has selected to create a number of new sub echelon functions
    ''' </summary>
    Private _num2Add As Integer = 1

    ''' <summary>
    ''' True if the mouse button is down and the user may be dragging the mouse with the button pressed
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Provides the count progress to be displayed for large operations.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' This runs once, before the first use of the class, and fills the shared description tables.
    ''' </summary>
    Shared Sub New()
        MODFUNC_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(23) From {
            {"StringID", "The name of the model function."},
            {"Notes", "Any user supplied notes associated with the model function."}
        }

        MODFUNC_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(2) From {
            {"StringID", "The list of model functions from which to choose those that contribute to the overall failure rate of the echelon function."},
            {"Quantity", "The number of this model function contributing to the term / the total number available in the echelon."}
        }

        ' Keys are property names of the simple cutset. The capacity argument equals the number of
        ' entries.
        SIMPLE_CS_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(4) From {
            {"StringID", "The name of the simple cutset."},
            {"Term", "The current equation term represented by this simple cutset."},
            {"TermCount", "The number of instances of the equation term represented by this simple cutset."},
            {"Notes", "Any user supplied notes associated with the simple cutset."}
        }

        PAR_CS_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(3) From {
            {"StringID", "The name of the parallel cutset."},
            {"TotalTermCount", "The total number of instances of all equation terms represented by this parallel cutset."},
            {"Notes", "Any user supplied notes associated with the parallel cutset."}
        }

        MOFN_CS_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(4) From {
            {"StringID", "The name of the M of N cutset."},
            {"M", "The value of M in this M of N cutset."},
            {"N", "The value of N in this M of N cutset."},
            {"Notes", "Any user supplied notes associated with the M of N cutset."}
        }
    End Sub

    ''' <summary>Loads the terms currently selected into the appropriate list within the specified cutset</summary>
    ''' <typeparam name="CutsetT">Specifies the kind of cutset to load with selected terms</typeparam>
    ''' <param name="into">The cutset into which the selected terms will be loaded.  If <see langword="Nothing" />,
    ''' the operation will fail and <see langword="Nothing" /> will be returned.</param>
    ''' <returns>The cutset specified by <paramref name="into" /> if it is not <see langword="Nothing" />
    ''' with the selected terms loaded as terms; <code>Nothing</code> otherwise.</returns>
    Private Function LoadSelectedTerms(Of CutsetT As CompoundCutset)(into As CutsetT) As CutsetT
        Dim selectedSubEchFuncs As Common.Collections.IReadOnlyCollection(Of Row) = C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSubEchFuncs, False)
        Dim selectedModFuncs As Common.Collections.IReadOnlyCollection(Of Row) = C1Common.FlexGrid.UtilFuncs.SelectedRows(gridModFuncs, False)

        ' Selected sub-echelon functions are added before selected model functions, so they come
        ' first in the cutset's term order.
        For Each r As Row In selectedSubEchFuncs
            into.Terms.Add(GetSubechFunc(r.Index))
        Next

        For Each r As Row In selectedModFuncs
            Dim mf As ModelFunction = GetModFunc(r.Index)
            into.Terms.Add(mf)
            ' Each model function's count is set to the quantity of its model owned by this
            ' echelon. Sub-echelon functions added above get no count set here.
            into.TermCount(mf) = myEchelon.OwnedModelQuantity(mf.Model)
        Next

        Return into
    End Function

    Private Sub CreateParFromSelected(echFunc As EchelonFunction, into As IKeyedCollection(Of Guid, ParallelCutset))

    End Sub

    Private Sub btnCreateCurrParFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrParFromSel.Click
    End Sub

    Private Sub btnCreatePotParFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotParFromSel.Click
    End Sub

    Private Sub CreateMofNFromSelected(echFunc As EchelonFunction, into As IKeyedCollection(Of Guid, MofNCutset))

    End Sub

    Private Sub btnCreateCurrMofNFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrMofNFromSel.Click
    End Sub

    Private Sub btnCreatePotMofNFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotMofNFromSel.Click
    End Sub

    ''' <summary>Handles KeyPress event on the number to add text box to add new functions via the specified number.</summary>
    ''' <param name="sender">The control triggering the event.</param>
    ''' <param name="e">Data for the KeyPress event.</param>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Validating fires only when focus leaves the box, so Enter runs the check directly
            ' and adds functions only when the text passes.
            Dim ce As New CancelEventArgs
            txtNum2Add_Validating(sender, ce)
            If Not ce.Cancel Then btnAddNewEchFunc_Click(sender, e)
            ' Marking the key handled stops the Enter character from reaching the text box.
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            ' Escape restores the last value that passed validation, discarding the typed text.
            Me.txtNum2Add.Text = _num2Add.ToString()
        End If
    End Sub

    ''' <summary>Handles changes in the content of the Count of Functions to Add text box for adding a number of new
    ''' model functions.</summary>
    ''' <param name="sender">The control triggering the event.</param>
    ''' <param name="e">Data for the Validating event.</param>
    Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating
        Dim newVal As Integer = 0
        Dim myValidity As Boolean = Integer.TryParse(txtNum2Add.Text, newVal)

        ' The accepted range is 1 to 5000 inclusive. TryParse leaves newVal at 0 on text that is
        ' not an integer, so "abc", "0" and "5001" all cancel, while "12" stores 12. On cancel,
        ' _num2Add keeps its last accepted value.
        e.Cancel = Not myValidity OrElse newVal < 1 OrElse newVal > 5000

        If Not e.Cancel Then
            _num2Add = newVal
        Else
            ' The 5000 passed here is the upper bound reported to the user and must stay equal to
            ' the limit checked above.
            DisplayAddCountFieldErrorReasons(newVal, myValidity, 5000, MMPropChangeCanceled)
        End If
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub tpPotSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotSimple.VisibleChanged
        If tpPotSimple.Visible Then
            ' The manager is replaced whenever a tab becomes visible, so _csModBehav always works
            ' on the grid of the shown tab. The grids are rebuilt first, then the checks, then the
            ' cell styles that depend on them.
            _csModBehav = New SimpleCutsetManager(Me, gridPotSimpleTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

    Private Sub tpPotParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotParallel.VisibleChanged
        If tpPotParallel.Visible Then
            ' Parallel and M of N tabs share the compound manager because both keep a keyed list
            ' of terms with per-term counts.
            _csModBehav = New CompoundCutsetManager(Me, gridPotParTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

    Private Sub tpPotMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotMofN.VisibleChanged
        If tpPotMofN.Visible Then
            _csModBehav = New CompoundCutsetManager(Me, gridPotMofNTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

    Private Sub tpCurrSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrSimple.VisibleChanged
        If tpCurrSimple.Visible Then
            _csModBehav = New SimpleCutsetManager(Me, gridCurrSimpleTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

    Private Sub tpCurrParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrParallel.VisibleChanged
        If tpCurrParallel.Visible Then
            _csModBehav = New CompoundCutsetManager(Me, gridCurrParTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

    Private Sub tpCurrMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrMofN.VisibleChanged
        If tpCurrMofN.Visible Then
            _csModBehav = New CompoundCutsetManager(Me, gridCurrMofNTerms)
            _csModBehav.UpdateSubEchFuncChecks()
            _csModBehav.UpdateModFuncChecks()
            _csModBehav.UpdateModFuncCellStyles()
        End If
    End Sub

#End Region

#Region "Classes"

    Private Class MyEchelonDataTester
        Inherits EchelonDataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Common.Logging.Log
            Return Test(Echelon)
        End Function

        Public Shared Function Test(echFunc As EchelonFunction) As Common.Logging.Log
            Return Test(echFunc, New Common.Logging.Log())
        End Function

        Public Shared Function Test(echFunc As EchelonFunction, errLog As Common.Logging.Log) As Common.Logging.Log
            ValidateLog(errLog)

            ' The echelon function check covers only its string ID.
            errLog.AddEntry(echFunc.CheckStringID())

            Return errLog
        End Function

        ''' <summary>
        ''' The cutset checks always return a new, empty log.
        ''' </summary>
        Public Shared Function Test(cs As SimpleCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(cs As MofNCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(cs As ParallelCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(e As Echelon, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Return errLog
        End Function

        Public Sub New(ech As Echelon)
            MyBase.New(ech)
        End Sub
    End Class

    ''' <summary>Compares two model functions based on the model quantity of the respective model within the given cutset</summary>
    ''' <remarks>This class is needed because the model quantity is not a property of the model function; rather it is a
    ''' part of the cutset in question.</remarks>
    Private Class QuantityComparer
        Implements IDirectionAwareComparer(Of ModelFunction)

        ''' <summary>
        ''' Counts are read from this cutset, not from the model functions, so the same function can
        ''' sort differently per cutset.
        ''' </summary>
        Protected _cs As Cutset
        Protected _sortDir As SortFlags

        Public ReadOnly Property Direction As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ModelFunction).Direction
            Get
                ' Any SortFlags value other than Descending reports Ascending, matching how
                ' Compare orders.
                Return If(_sortDir = SortFlags.Descending, ComponentModel.ListSortDirection.Descending, ComponentModel.ListSortDirection.Ascending)
            End Get
        End Property

        Public Function Compare(x As ModelFunction, y As ModelFunction) As Integer Implements System.Collections.Generic.IComparer(Of ModelFunction).Compare
            Dim xq As Integer = 0
            Dim yq As Integer = 0

            If _cs IsNot Nothing Then xq = _cs.TermCount(x)
            If _cs IsNot Nothing Then yq = _cs.TermCount(y)

            ' The sign of CompareTo is flipped for descending order. For example, with counts 3
            ' and 5 this gives -1 ascending and 1 descending. With no cutset, every count is 0, so
            ' all functions compare equal and keep no particular order.
            Return If(_sortDir = SortFlags.Descending, -1, 1) *
                   xq.CompareTo(yq)
        End Function

        ''' <summary>Initializes a comparer for two model functions based on their assigned quantity in the given cutset</summary>
        ''' <param name="cs">The cutset within which two model functions' quantities are compared.</param>
        ''' <param name="sortDir">The direction in which the sort is to occur.
        ''' <list type="table">
        ''' <listheader><term>Value</term><description>Meaning</description></listheader>
        ''' <item><term>SortFlags.Descending</term><description>Descending.</description></item>
        ''' <item><term>Anything else</term><description>Ascending.</description></item>
        ''' </list>
        ''' </param>
        Public Sub New(cs As Cutset, sortDir As SortFlags)
            _cs = cs
            _sortDir = sortDir
        End Sub

    End Class

    ''' <summary>
    ''' Per-tab behavior for checking and unchecking terms. Each instance is bound to one form and
    ''' one cutset grid and acts on that grid's selected cutset.
    ''' </summary>
    Private MustInherit Class CutsetManager
        Private _frm As frmEditEchelonFunctionEquations
        Private _cutsetGrid As C1FlexGrid
        ''' <summary>
        ''' qty is the count given to a term when it is newly placed in the cutset. It defaults to
        ''' 1.
        ''' </summary>
        Public MustOverride Sub OnChecked(term As IEquationTerm, Optional qty As Integer = 1)
        Public MustOverride Sub OnUnchecked(term As IEquationTerm)
        Public MustOverride Sub UpdateSubEchFuncChecks()
        Public MustOverride Sub UpdateModFuncChecks()
        Public MustOverride Sub UpdateModFuncCellStyles()

        Protected ReadOnly Property Form As frmEditEchelonFunctionEquations
            Get
                Return _frm
            End Get
        End Property

        Protected ReadOnly Property CutsetGrid As C1FlexGrid
            Get
                Return _cutsetGrid
            End Get
        End Property

        Protected Sub New(ownerForm As frmEditEchelonFunctionEquations, grid As C1FlexGrid)
            _frm = ownerForm
            _cutsetGrid = grid
        End Sub

    End Class

    Private Class SimpleCutsetManager
        Inherits CutsetManager

        Public Overrides Sub OnChecked(term As IEquationTerm, Optional qty As Integer = 1)
            Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(CutsetGrid)
            If cs IsNot Nothing Then
                ' The term is replaced only when it differs, so checking the current term again
                ' keeps its existing count.
                If cs.Term IsNot term Then
                    cs.Term = term
                    ' The count is written only if the assignment actually kept the new term.
                    If cs.Term Is term Then cs.TermCount = qty
                End If

                ' A simple cutset holds one term, so checking a term unchecks the previous one and
                ' both grids' checks are refreshed.
                Form.UpdateModFuncChecks(cs)
                Form.UpdateSubEchFuncChecks(cs)
            End If
        End Sub

        Public Overrides Sub OnUnchecked(term As IEquationTerm)
            Dim cs As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(CutsetGrid)
            ' Unchecking a term that is not the cutset's current term leaves the cutset unchanged.
            If cs IsNot Nothing AndAlso term Is cs.Term Then cs.Term = Nothing
        End Sub

        Public Overrides Sub UpdateSubEchFuncChecks()
            Form.ManageSubEchFuncGrid()
            Form.UpdateSubEchFuncChecks(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        Public Overrides Sub UpdateModFuncChecks()
            Form.ManageModFuncGrid()
            Form.UpdateModFuncChecks(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        Public Overrides Sub UpdateModFuncCellStyles()
            Form.UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of SimpleCutset)(CutsetGrid))
        End Sub

        Public Sub New(ownerForm As frmEditEchelonFunctionEquations, grid As C1FlexGrid)
            MyBase.New(ownerForm, grid)
        End Sub

    End Class

    Private Class CompoundCutsetManager
        Inherits CutsetManager

        Public Overrides Sub OnChecked(term As IEquationTerm, Optional qty As Integer = 1)
            Dim cs As CompoundCutset = GetSelectedCutset(Of CompoundCutset)(CutsetGrid)
            If cs IsNot Nothing Then
                ' A term already in the cutset keeps its existing count. Only a newly added term
                ' gets qty.
                If Not cs.Terms.ContainsKey(term.GUID) Then
                    cs.Terms.Add(term)
                    ' The count is set only if Add actually stored the term under its GUID.
                    If cs.Terms.ContainsKey(term.GUID) Then cs.TermCount(term) = qty
                End If

                ' Only the selected cutset row is redrawn, so its term counts show the change.
                CutsetGrid.Rows(CutsetGrid.Row).Invalidate()
            End If
        End Sub

        Public Overrides Sub OnUnchecked(term As IEquationTerm)
            Dim cs As CompoundCutset = GetSelectedCutset(Of CompoundCutset)(CutsetGrid)
            If cs IsNot Nothing Then
                If cs.Terms.ContainsKey(term.GUID) Then cs.Terms.Remove(term)
                CutsetGrid.Rows(CutsetGrid.Row).Invalidate()
            End If
        End Sub

        Public Overrides Sub UpdateSubEchFuncChecks()
            Form.ManageSubEchFuncGrid()
            Form.UpdateSubEchFuncChecks(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        Public Overrides Sub UpdateModFuncChecks()
            Form.ManageModFuncGrid()
            Form.UpdateModFuncChecks(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        Public Overrides Sub UpdateModFuncCellStyles()
            Form.UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of CompoundCutset)(CutsetGrid))
        End Sub

        Public Sub New(ownerForm As frmEditEchelonFunctionEquations, grid As C1FlexGrid)
            MyBase.New(ownerForm, grid)
        End Sub

    End Class

#End Region

    ''' <summary>Initializes the form to display no valid echelon and with no parent form.</summary>
    ''' <remarks>This constructor is protected because there is no reason for other classes to ever
    ''' create an instance of this kind of form without a given echelon.</remarks>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Initializes the form to display the specified echelon with the specified parent form and utility set.</summary>
    ''' <param name="ech">Specifies the echelon to display on this form.</param>
    ''' <param name="parent">Specifies the parent form for edits and consequently any child forms spawned by an instance
    ''' of this form.</param>
    ''' <param name="utils">Specifies the utilities to be shared with this form and its descendants.  If <see langword="Nothing" />
    ''' this form will create its own set of utilities.</param>
    Public Sub New(ech As Echelon, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(ech, parent, utils)

        InitializeComponent()
    End Sub

End Class

#Region "UserMapping"

Partial Public Class frmEditEchelonFunctionEquations
End Class

#End Region
