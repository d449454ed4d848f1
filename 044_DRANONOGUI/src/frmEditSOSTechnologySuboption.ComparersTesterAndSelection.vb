' Partial form class for editing a technology suboption, holding the shared message managers,
' property-description tables, sort comparers, a data tester and the IsSelected checkbox handling.
' The comparers read indexed properties of the suboption by reflection: each row is ordered first
' by whether the suboption has an effect on it and then by the effect value. MySOSDataTester runs
' the suboption's checks into one Log. Ticking ckbSelected writes IsSelected to the suboption, and
' the suboption's changed or canceled events then refresh the status labels and resync the box
' with its handler detached, so it does not write back.
Option Strict On

Imports System.ComponentModel
Imports Util = Common.GUI.Util
Imports Common
Imports Common.Windows.Forms
Imports Common.Collections
Imports Common.Reflection
Imports Common.Exceptions
Imports Common.Time
Imports Common.Progress
Imports Common.Progress.GUI
Imports Common.GUI
Imports Common.Events
Imports Common.Undoing
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Time.TimeAccumulation
Imports Common.Time.TimeSpan
Imports Common.Exceptions.UtilFuncs
Imports Common.ApplicationAssistance
Imports Common.Extensions
Imports Common.Collections.Extensions
imports Common.Databinding
Imports Common.Wizard
Imports Common.Wizard.GUI

Partial Public Class frmEditSOSTechnologySuboption : Inherits TMOSOSForm
    'Groups of message managers for each potential gantt chart error
    Protected Shared ReadOnly MMInvertedRange As New LogMessageManager(Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Inverted Range Input")
    Protected Shared ReadOnly MMRangeOutOfBounds As New LogMessageManager(Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Range Out Of Bounds")
    ''' <summary>
    ''' One empty list shared by every instance of the form, since it is Shared; anything added to
    ''' it would be seen by all instances.
    ''' </summary>
    Private Shared EMPTY_EQMOD_SRC As New UIDObservableKeyedBindingList(Of EquationModification)
    Protected Shared ReadOnly MMGanttError As New LogMessageManager(Util.GraphicalMessageManager.Style.OK, New Size(500, 200), Nothing, "", "", -1, True, False, "Gantt Error")
    Protected Shared ReadOnly MMNoCutsets As New LogMessageManager(Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "No Cutsets Available")
    ''' <summary>
    ''' Unlike the managers above, this one supplies its own message text along with the caption.
    ''' </summary>
    Protected Shared ReadOnly MMCantEditAbsParam As New LogMessageManager(Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing,
        "Cannot edit absolute value", "", -1, True, False,
        "Property Change Canceled")

    'Miscellaneous storage of property component descriptions.
    Private Shared ReadOnly CON_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) =
        New Dictionary(Of String, String)(3) _
        From {
        {"StringID", "The list of constraints from which to choose those that are affected in some way by the technology suboption."},
        {"Units", "The units that describe the value of this constraint."}}
    ''' <summary>
    ''' Each description table maps a grid property name to its description text; _propDescs links
    ''' each grid to one of these tables.
    ''' </summary>
    Private Shared ReadOnly RES_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) =
        New Dictionary(Of String, String)(1) _
        From {
        {"StringID", "The list of resources from which to choose those that are affected in some way by the technology suboption."}}
    Private Shared ReadOnly FUNC_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) =
        New Dictionary(Of String, String)(3) _
        From {
        {"StringID", "The list of model functions from which to choose those that are affected in some way by the technology suboption."},
        {"BaselineMOP", "The original, baseline MOP value of the function."},
        {"MOPMult", "The value that will multiply the current MOP of the associated model function if this suboption is chosen regardless of the time."},
        {"ResMOP", "The result of applying the specified multiplier to the baseline value of the function MOP."}}
    Private Shared ReadOnly EQ_MOD_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) =
        New Dictionary(Of String, String)(7) From {
        {"StringID", "The name of this modification."},
        {"Function", "The SOS function whose equation will be altered by this modification."},
        {"Operation", "Whether to add or remove the chosen component to/from the chosen function."},
        {"Cutset", "The cutset that will be altered, added, or removed by this equation modification."},
        {"EquationTermNoBind", "The equation term of which some quantity will be added or removed from the specified cutset if altering the cutset."},
        {"Quantity", "The number of the specified equation term to add or remove from the specified cutset if altering the cutset."},
        {"Notes", "Any user supplied notes associated with this modification."}}
    ''' <summary>
    ''' Descriptors are looked up once by property name through TypeDescriptor; a name the type
    ''' lacks gives Nothing from the collection's indexer.
    ''' </summary>
    Private Shared ReadOnly FUNC_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EquationModification))("Function")
    Private Shared ReadOnly CUTSET_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EquationModification))("Cutset")
    Private Shared ReadOnly EQ_TERM_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EquationModification))("EquationTerm")
    ''' <summary>
    ''' A single black pen shared by every instance of the form.
    ''' </summary>
    Private Shared ReadOnly DASH_PEN As New System.Drawing.Pen(System.Drawing.Color.Black)

    'The grid property descriptions.
    Private ReadOnly _propDescs As _
        New Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(4)

    'Implement the MOP constraint via ListSortDirection for the C1FlexGrid.
    Private Class EffectComparer(Of EntityT, EffectT As IComparable(Of EffectT)) : Implements IDirectionAwareComparer(Of EntityT)
        ''' <summary>
        ''' The suboption whose indexed properties are read for each entity being compared.
        ''' </summary>
        Protected _subOpt As SOSTechnologySuboption
        Protected _sortDir As C1.Win.C1FlexGrid.SortFlags
        ''' <summary>
        ''' Indexed property of the suboption, taking the entity as its index; its value is
        ''' converted with CBool to say whether the suboption has an effect on that entity.
        ''' </summary>
        Protected _effProp As System.Reflection.PropertyInfo
        ''' <summary>
        ''' Indexed property of the suboption giving the entity's effect value, cast to EffectT for
        ''' comparison.
        ''' </summary>
        Protected _valProp As System.Reflection.PropertyInfo

        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of EntityT).Direction
            Get
                ' Only the exact value Descending maps to Descending; any other flag value,
                ' including Descending combined with another flag, reports Ascending.
                If (_sortDir <> C1.Win.C1FlexGrid.SortFlags.Descending) Then
                    Return System.ComponentModel.ListSortDirection.Ascending
                Else
                    Return System.ComponentModel.ListSortDirection.Descending
                End If
            End Get
        End Property

        ''' <summary>
        ''' Rows with no effect always sort after rows with an effect, whatever the direction,
        ''' because those early returns are not multiplied by the direction sign.
        ''' </summary>
        Public Function Compare(x As EntityT, y As EntityT) As Integer Implements System.Collections.Generic.IComparer(Of EntityT).Compare
            Dim index(0) As Object
            index(0) = x
            Dim xHasEff As Boolean = CBool(_effProp.GetValue(_subOpt, index))
            index(0) = y
            Dim yHasEff As Boolean = CBool(_effProp.GetValue(_subOpt, index))

            ' Two rows without an effect compare equal, so their relative order depends on the
            ' grid's sort.
            If (Not xHasEff AndAlso Not yHasEff) Then
                Return 0

            ElseIf (Not xHasEff) Then
                ' Only x lacks an effect, so x goes after y.
                Return 1

            ElseIf (Not yHasEff) Then
                Return -1

            Else
                ' Each value is read with its own one-element index array, passed to
                ' PropertyInfo.GetValue as the index argument.
                Dim index1(0) As Object
                index1(0) = x
                Dim xValue As EffectT = DirectCast(_valProp.GetValue(_subOpt, index1), EffectT)
                Dim index2(0) As Object
                index2(0) = y
                Dim yValue As EffectT = DirectCast(_valProp.GetValue(_subOpt, index2), EffectT)
                ' With values x=2 and y=5, CompareTo is negative: ascending returns -1·1, so x
                ' comes first, while descending flips the sign and puts y first.
                Return (If(_sortDir = C1.Win.C1FlexGrid.SortFlags.Descending, -1, 1) * xValue.CompareTo(yValue))

            End If

        End Function

        ''' <summary>
        ''' The arguments are stored as given without checks; a Nothing property or suboption fails
        ''' only when Compare runs.
        ''' </summary>
        Public Sub New(subOpt As SOSTechnologySuboption,
                       sortDir As C1.Win.C1FlexGrid.SortFlags,
                       effProp As System.Reflection.PropertyInfo,
                       valProp As System.Reflection.PropertyInfo)

            _subOpt = subOpt
            _sortDir = sortDir
            _effProp = effProp
            _valProp = valProp

        End Sub

    End Class

    Private Class ResultMOPComparer : Implements IDirectionAwareComparer(Of SOSFunction)
        Protected _subOpt As SOSTechnologySuboption
        Protected _sortDir As C1.Win.C1FlexGrid.SortFlags

        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of SOSFunction).Direction
            Get
                ' Maps the stored SortFlags to a direction by the same rule as EffectComparer.
                If (_sortDir <> C1.Win.C1FlexGrid.SortFlags.Descending) Then
                    Return System.ComponentModel.ListSortDirection.Ascending
                Else
                    Return System.ComponentModel.ListSortDirection.Descending
                End If
            End Get
        End Property

        Public Function Compare(x As SOSFunction, y As SOSFunction) As Integer Implements System.Collections.Generic.IComparer(Of SOSFunction).Compare
            Return 0

        End Function

        Public Sub New(subOpt As SOSTechnologySuboption, sortDir As C1.Win.C1FlexGrid.SortFlags)
            _subOpt = subOpt
            _sortDir = sortDir

        End Sub

    End Class

    Private _numEqMod2Add As Integer = 1

    Private ReadOnly _opProg As New CountProgressStore(0, 0)
    Private _rebuildGantt As Boolean = True
    Private _pushUndo As Boolean = True

    'Class defined to store information about the gantt bars
    Private Class BarInfo
        Public Data As C1Common.Chart.ExtendedGanttChart.BarData
        Public Location As BarLocation
    End Class

    ''' <summary>
    ''' Byte-backed: the four edges take 0 to 3 and Other is 4.
    ''' </summary>
    Private Enum BarLocation As Byte
        LeftEdge = 0
        RightEdge = 1
        TopEdge = 2
        BottomEdge = 3
        Other = 4
    End Enum

    Private Delegate Function CompareFunc(ByVal d1 As Date, ByVal d2 As Date) As Boolean

    Public Delegate Sub SelectionSuboptionChangedEventHandler(ByVal sender As Object, ByVal arg As ModifiedValueEventArgs(Of SOSTechnologySuboption))


    Private Class MySOSDataTester : Inherits SOSDataTester
        Private _suboption As SOSTechnologySuboption = Nothing

        ''' <summary>
        ''' Ignores entry and mgr and tests the stored suboption as a whole.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return Test(_suboption)
        End Function


        ''' <summary>
        ''' Hides the base shared Test(SystemOfSystems), so a call through this class throws instead
        ''' of running a system-wide test.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal sos As SystemOfSystems) As Log

            Throw New ApplicationError("Shared Test(SystemOfSystems) was called on a technology suboption form.  " &
                                       "This form is not able to execute this method and it must therefore not be called.")

        End Function

        ''' <summary>
        ''' The five checks run in this fixed order and all append to the same log, so the caller
        ''' gets every finding in one Log.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal suboption As SOSTechnologySuboption) As Log
            Dim myLog As New Log

            suboption.CheckUsabilityProbabilities(myLog)
            suboption.CheckAllConstraintEffects(myLog)
            suboption.CheckImplementabilityProbabilities(myLog)
            suboption.CheckProbabilityRelationships(myLog)
            suboption.CheckHasEffects(myLog)

            Return myLog

        End Function

        Public Overloads Function Test(ByVal eqMod As EquationModification) As Log
            Return New Log

        End Function

        Public Overloads Function Test(ByVal con As Constraint) As Log
            ' Delegates to the suboption's own constraint check, passing Nothing as the second
            ' argument, and returns the Log it produces.
            Return _suboption.CheckConstraintEffects(con, Nothing)

        End Function

        Public Overloads Function Test(ByVal res As Resource) As Log
            Return New Log

        End Function

        ''' <summary>
        ''' Only the base tester is set up here; _suboption keeps its Nothing default.
        ''' </summary>
        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)

        End Sub

        ''' <summary>
        ''' The system of systems is read from the suboption, so suboption must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal suboption As SOSTechnologySuboption)
            MyBase.New(suboption.SystemOfSystems)

            _suboption = suboption

        End Sub

    End Class


    ''' <summary>
    ''' Builds the designer controls only; myOption and mySuboption stay unset.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The base form receives the suboption's system of systems, Nothing and utils.
    ''' </summary>
    Public Sub New(ByVal subOpt As SOSTechnologySuboption, ByVal utils As Utilities)
        MyBase.New(subOpt.SystemOfSystems, Nothing, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add the database event handlers
        myOption = subOpt.SOSOption
        ' Assigning these Handles-bound fields attaches the form's ChangedIsSelected and
        ' ChangeIsSelectedCanceled handlers to this option and suboption.
        mySuboption = subOpt

    End Sub


#Region "Drag/Drop and Copy/Cut/Paste"

    ''' <summary>
    ''' Paired in-progress and completed flags for sizing, moving and creating, all starting False.
    ''' </summary>
    Private _sizing As Boolean = False
    Private _sized As Boolean = False
    Private _moving As Boolean = False
    Private _moved As Boolean = False
    Private _creating As Boolean = False
    Private _created As Boolean = False


#Region "Constraint Effects"

    Private Sub cmsItemConFillRightThenDownStraight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillRightThenDownStraight.Click
        'performs the fill right action
        cmsItemConFillRight_Click(cmsItemResFillRight, e)

        'force the regeneration of the grid by selecting a new cell and setting the selection such that the entire row is selected.  It's necessary to do this because the fill operation does not properly regenerate the grid and because the fill down operation uses the selection as its basis to determine which values to copy.
        Dim myGrid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()

        ' The current cell and the old selection are saved before reselecting, so the selection
        ' can be restored after the fill down.
        Dim currRow As Integer = myGrid.Row
        Dim currCol As Integer = myGrid.Col
        Dim oldCellRange As C1.Win.C1FlexGrid.CellRange = myGrid.Selection

        ' Selects from the current cell to the last column of its row; for example, at row 3,
        ' column 2 of a grid with 10 columns the range is (3,2)–(3,9), and this is what the fill
        ' down copies.
        myGrid.Select(myGrid.GetCellRange(currRow, currCol, currRow, myGrid.Cols.Count - 1), False)

        'make the selection, now that we have selected the row and column that we were hoping for
        cmsItemConFillDownStraight_Click(cmsItemResCopyDownStraight, e)

        'put the selection back to the way it was originally.  This is necessary because the C1FlexGridCopyPasteSupport selects the newly added rows and columns to all of the pasted data as well as extends the selction when an undo is reversed.
        myGrid.Select(oldCellRange, False)


    End Sub

#End Region

#End Region

#Region "Events"

    'Event handlers for changes to the database.
    Private Sub mySuboption_ChangedIsSelected(ByVal sender As TechnologySuboption, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles mySuboption.ChangedIsSelected
        'updates the status labels at the bottom of the window for indicating a selection
        ManageStatusLabelForSelection()
        ' The checkbox is also resynced, so it follows a selection change that did not come from
        ' ticking the box.
        ManageIsSelectedCheckBox()

    End Sub

    ''' <summary>
    ''' An option-level selection change refreshes only the labels; the suboption's checkbox is left
    ''' alone.
    ''' </summary>
    Private Sub myOption_ChangedIsSelected(ByVal sender As TechnologyOption, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myOption.ChangedIsSelected
        'updates the status labels at the bottom of the window for indicating a selection
        ManageStatusLabelForSelection()

    End Sub

    Private Sub ckbSelected_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbSelected.CheckedChanged
        ' Writes straight to the suboption; if the change is canceled, the
        ' ChangeIsSelectedCanceled handler below restores the box.
        mySuboption.IsSelected = ckbSelected.Checked

    End Sub

    Private Sub mySuboption_ChangeIsSelectedCanceled(ByVal sender As TechnologySuboption, ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) Handles mySuboption.ChangeIsSelectedCanceled
        ' Puts the box back to the suboption's unchanged IsSelected value after a canceled change.
        ManageIsSelectedCheckBox()

    End Sub

    Private Sub ManageIsSelectedCheckBox()
        ' The handler is detached while Checked is set, so the update does not re-enter
        ' ckbSelected_CheckedChanged and write IsSelected back to the suboption.
        RemoveHandler ckbSelected.CheckedChanged, AddressOf ckbSelected_CheckedChanged
        ckbSelected.Checked = mySuboption.IsSelected
        AddHandler ckbSelected.CheckedChanged, AddressOf ckbSelected_CheckedChanged

    End Sub

#End Region


End Class
