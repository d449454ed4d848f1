Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Time
Imports Common.Undoing
Imports Common.Wizard.GUI

Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid

Partial Public Class frmEditModelComponents
    Inherits TMOModelForm

    ''' <summary>
    ''' Represents a model data tester for the component form.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester
        Public Sub New(m As Model)
            MyBase.New(m)
        End Sub

        ''' <summary>
        ''' Entry and manager are not used; the test always runs against the tester's model.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(Model)
        End Function


        ''' <summary>
        ''' This overload builds a fresh log for each call, so repeated checks of one component
        ''' never accumulate entries. It is also the shape passed to UpdateRowErrors for per-row
        ''' testing.
        ''' </summary>
        Public Shared Function Test(comp As ModelComponent) As Log
            Return Test(comp, New Log)
        End Function

        ''' <summary>
        ''' These checks need only the component itself, not the wider model.
        ''' </summary>
        Public Shared Function Test(comp As ModelComponent, errLog As Log) As Log
            ' Validate the input, make sure we have some sort
            ' of log to work with.
            ValidateLog(errLog)

            ' Test the notes, string id, failure rate and downtime,
            ' which we can check for the component without the broader
            ' model itself.
            errLog.AddEntry(comp.CheckNotes)
            errLog.AddEntry(comp.CheckStringID)
            comp.CheckFailureRate(errLog)
            comp.CheckDowntime(errLog)
            comp.CheckDowntimeUnits(errLog)

            Return errLog
        End Function


        Public Shared Function Test(m As Model, Optional errLog As Log = Nothing) As Log
            ' Validate the log
            ValidateLog(errLog)


            ' Return the error log    
            Return errLog
        End Function
    End Class

#Region "Private Constant Data"
#End Region

#Region "Private Shared Data"
    ''' <summary>
    ''' Represents the set of <see cref="ModelComponent">Component</see> property names
    ''' and descriptions for what they mean.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String)
#End Region

#Region "Private shared read only data"
    ''' <summary>
    ''' Represents the empty binding source we use when setting up
    ''' and tearing down grids.
    ''' </summary>
    Private Shared ReadOnly EMPTY_COMP_SRC As UIDObservableKeyedBindingList(Of ModelComponent) = New UIDObservableKeyedBindingList(Of ModelComponent)
#End Region

#Region "Private Data"
    ''' <summary>
    ''' The number of components we want to add.
    ''' </summary>
    Private _num2Add As Integer = 1

    ''' <summary>
    ''' A flag that keeps track of whether or not we are in drag mode
    ''' because the use held the control key down.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Keeps track of a component sort and the undo for it.
    ''' </summary>
    Private _sortUndo As UndoableSort(Of ModelComponent)

    ''' <summary>
    ''' Keeps track of our operation progress when dealing with removals and
    ''' additions.
    ''' </summary>
    Private ReadOnly _opProg As CountProgressStore = New CountProgressStore(0, 0)

    ''' <summary>
    ''' Flag that tracks whether or not the user canceled the current
    ''' progress operation.
    ''' </summary>
    Private _userCanceled As Boolean = False

#End Region

#Region "Form protected shared data"
    ''' <summary>
    ''' The message manager we use to display that a removal of a component from the model's
    ''' list of components failed.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' The message manager we use to display that an addition of a component to the model's
    ''' list of components failed.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
#End Region

#Region "Private Sub-Classes"

    ''' <summary>
    ''' Represents a component comparer that can sort all components based on the
    ''' quantity of each item.
    ''' </summary>
    Private Class QuantityComparer
        Implements IDirectionAwareComparer(Of ModelComponent)
        ' Constructs a new quantity comparer
        ' with the option of specifying a direction.
        Public Sub New(sortDir As SortFlags)
            _sortDir = sortDir
        End Sub

        ' Compares two components.
        Public Function Compare(x As ModelComponent, y As ModelComponent) As Integer Implements IComparer(Of ModelComponent).Compare
            Return 0
        End Function

#Region "Private Data"

        ' Get the direction.
        Public ReadOnly Property Direction As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ModelComponent).Direction
            Get
                ' The check is for equality, so any value other than exactly SortFlags.Descending,
                ' including Descending combined with other flags, reports Ascending.
                If _sortDir = SortFlags.Descending Then
                    Return ComponentModel.ListSortDirection.Descending
                Else
                    Return ComponentModel.ListSortDirection.Ascending
                End If
            End Get
        End Property

        ' Represents the sort direction
        Protected _sortDir As SortFlags
#End Region
    End Class

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes the shared property descriptions.
    ''' </summary>
    Shared Sub New()
        ' Keys are bound property names and values are tooltip texts; the grid's MouseMove handler
        ' passes this table to HandleAllToolTip.
        PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(5) From {
            {"StringID", "The name of the component."},
            {"Quantity", "The number of instances of this component contained by the model."},
            {"FailureRateRateOnly", "The unaltered initial failure rate of the component in the supplied ""Failure Rate Units""."},
            {"FailureRateUnits", "The units in which the ""Failure Rate"" of the component is being specified."},
            {"DowntimeInPrimaryUnits", "The time required to fix the component when it fails in the supplied ""Downtime Units""."},
            {"DowntimeUnits", "The units in which the ""Downtime"" of the component is being specified."},
            {"Notes", "Any user supplied notes associated with the component."}
        }
    End Sub

    ''' <summary>
    ''' Initializes the form for the designer.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes the form for use with a particular <see cref="Model"/>
    ''' </summary>
    Public Sub New(model As Model, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Overrides"
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

#Region "Model"
    ''' <summary>
    ''' Gets or sets the <see cref="TMO.Model">model</see> for the form.
    ''' </summary>
    ''' <value>The <see cref="TMO.Model">model</see> to use.</value>
    ''' <returns>The <see cref="TMO.Model">model</see> that is currently behind the form.</returns>
    Public Overrides Property Model As Model
        Set(value As Model)
            ' Clear out our component list, note that we don't dispose it here
            ' because we aren't actually replacing anything, and the component
            ' list isn't disposed when the model is.
            RebindGrid(gridComps, EMPTY_COMP_SRC, EMPTY_COMP_SRC, AddressOf compList_SortApplied)

            ' Call the base set and then rebind the grid presuming the changed the model
            ' introduced new data.
            MyBase.Model = value
            ' The grid is rebound only after the base has stored the new model, so it binds to
            ' that model's data. The grid was pointed at the empty list first so it never shows
            ' the old model's list during the switch.
            RebindCompGrid()
        End Set
        Get
            Return MyBase.Model
        End Get
    End Property
#End Region

#Region "Test model"

    ''' <summary>
    ''' This is shared so a tester for this form can be created without a form instance.
    ''' </summary>
    Public Shared Function CreateModelDataTester(m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function
#End Region

#Region "Loading Code"

    ''' <summary>
    ''' Represents the initialization that is needed for the form
    ''' as it loads up.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Call the base
        MyBase.OnLoad(e)

        ' Setup the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridComps, True, True)
        AddHandler gridComps.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        ' Manually bind up the downtime units
        Dim ddtUnits As IReadOnlyList(Of TimeAccumulation.Units) = Component.ALLOWED_DOWNTIME_UNITS
        Dim allowDowntimes As String = String.Empty
        ' The combo list is built from ALLOWED_DOWNTIME_UNITS, one entry per unit, each followed
        ' by "|". The dropdown therefore offers only the allowed units.
        For Each unit In ddtUnits
            allowDowntimes = allowDowntimes & unit.ToString & "|"
        Next
        gridComps.Cols("DowntimeUnits").ComboList = allowDowntimes
        ' Failure rate units are shown through an enum data map keyed on "Name" rather than a
        ' plain combo list.
        gridComps.Cols("FailureRateUnits").DataMap = GetEnumDataMap(Of FailureRate.UnitsEnum)("Name")
        gridComps.Cols("Notes").Style = gridComps.Styles("NotesStyle")

        ' Rebind the grid 
        RebindCompGrid()
        RegisterGridForTrimOnPaste(gridComps)

        ' Fill our entry text box
        txtNum2Add.Text = _num2Add.ToString

        ' Update our begin delete button state.
        ManageDeleteCompsButton()
    End Sub

    ''' <summary>
    ''' Represents the set of tasks that is needed to be done after
    ''' the form has closed.
    ''' </summary>
    ''' <param name="e">The <see cref="FormClosedEventArgs"/> for the closing.</param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        ' Clear the component list bindings.
        RebindGrid(gridComps, EMPTY_COMP_SRC, EMPTY_COMP_SRC, AddressOf compList_SortApplied)

        ' Call the base.
        MyBase.OnFormClosed(e)
    End Sub
#End Region

#Region "Error Indicator Management"
    ''' <summary>
    ''' Updates all error indicators on the form and all sub-forms.
    ''' </summary>
    ''' <param name="errLog">The <see cref="Log"/> to uds.
    ''' If this is <see langword="Nothing"/> a new one will be created.</param>
    ''' <returns>The <see cref="Log"/> that represents
    ''' the result of all error checks.</returns>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Call the base.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)


        ' Test for model data errors
        errLog = UpdateRowErrorIndicators(errLog)

        ' Call the base resize on the grid so that they fit the size of
        ' the sub-tabs
        AutosizeFixedColumns(gridComps)

        ' Return the error log.
        Return errLog
    End Function

    ''' <summary>
    ''' Clears all error indicators on the form.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        ' Call the base.
        MyBase.ClearErrorIndicators()

        ' Clear data grid errors.
        ClearRowErrors(gridComps, True, False)
    End Sub
#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelComponentsInput.html"
        End Get
    End Property

#End Region

#Region "Model Listeners"

    Protected Overrides Sub AddModelListeners()
        ' MAKE SURE THIS IS THE FIRST LINE
        MyBase.AddModelListeners()

        ' Hool up our known listeners
        Dim m As Model = myModel
        If m Is Nothing Then Return
    End Sub

    Protected Overrides Sub RemoveModelListeners()
        ' A SHARED HANDLER CAN NEVER BE REMOVED
        ' ALWAYS DO THEM FIRST!
        MyBase.RemoveModelListeners()

        ' Unhook our known listeners
        Dim m As Model = myModel
        If m Is Nothing Then Return
    End Sub


#End Region

#End Region

#Region "Private methods"
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

    Private Function GetCompGridDataSource() As IList(Of ModelComponent)
        ' The DataSource conversion assumes the grid is bound directly to a component list. The
        ' sort handlers use TryCast on the result and stop when it is not sortable.
        Return gridComps.DataSource
    End Function

    Private Sub RebindCompGrid()
    End Sub

    ''' <summary>
    ''' This returns Nothing unless exactly one row is selected. The effects and messages handlers
    ''' rely on that to ignore multiple selections.
    ''' </summary>
    Private Function GetSelectedComponent() As ModelComponent
        ' Make sure we have only one selected
        If SelectedRowCount(gridComps, False) <> 1 Then Return Nothing

        ' Get the selected component
        Return GetComp(gridComps.Row)
    End Function

    ''' <summary>
    ''' Tracks when rows are going to be dragged...not really
    ''' sure what it is I'm tracking.
    ''' </summary>
    Private Sub gridComps_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridComps.BeforeDragRow
        ' Nothing to do

    End Sub

    ''' <summary>
    ''' Should we want this, handles when a row in the component grid is selected
    ''' </summary>
    Private Sub gridComps_SelChange(sender As Object, e As EventArgs) Handles gridComps.SelChange
        ' Handles the button state on a selection change
        ManageDeleteCompsButton()
    End Sub

    ''' <summary>
    ''' Manages the button that lets the user delete the selected components
    ''' </summary>
    Private Function ManageDeleteCompsButton() As Boolean
        ' The delete button is enabled when at least one row is selected; it is refreshed on load
        ' and on every selection change.
        btnDelComps.Enabled = SelectedRowCount(gridComps, False) > 0
        Return btnDelComps.Enabled
    End Function

    Private Sub comp_ChangePropCanceled(Of T, VT)(who As T, args As ModifyValueCanceledEventArgs(Of VT))
        DisplayCancellationReasons(args, True)
    End Sub

#Region "Component addition and removal... may should wrap up and encapsulate this"

    Private Sub btnAddNew_Click(sender As Object, e As EventArgs) Handles btnAddNew.Click, cmsItemAddComp.Click
        ' Get the current list of components from the grid
        Dim lst As IList(Of ModelComponent) = GetCompGridDataSource()

        ' Base name for the new components
        Const defaultCompName = "Component"
        ' Each new name is generated from the previous one against lst. By then lst already holds
        ' the components added earlier in this loop, so every name in the batch is checked against
        ' them.
        Dim compName = defaultCompName

        ' Add to progress handling
        SetEnabled(False)
        ' The store and the status bar are both sized to _num2Add. Inside the loop the bar value
        ' runs from 1 to _num2Add, which stays within that range.
        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

        ' Start bulk updating
        gridComps.BeginUpdate()

        ' Add as needed
        For i As Integer = 1 To _num2Add
            ' Update the progress bar
            _opProg.Current += 1

            ' Get the copy cause i is uneditable
            compName = GenerateTempName(compName, 1, lst, False, False)


            'this for new workflow
            lst.Add(New ModelComponent(Me.myModel, compName))

            ' i ranges from 1 to _num2Add, which matches the maximum the progress bar was reset
            ' to.
            sspbProgress.Value = i
        Next

        ' End bulk updating
        gridComps.EndUpdate()

        ' Reset progress handling
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        ' This re-enables the form that was disabled at the start of the add.
        SetEnabled(True)

        ' SetFocus to the grid
        gridComps.Focus()
    End Sub


    Private Sub gridComps_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridComps.GetUnboundValue
        ' Nothing to do right now...
    End Sub

    Private Sub gridComps_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridComps.SetUnboundValue
        ' Nothing to do right now
    End Sub


    Private Sub AddComponentListeners(comp As ModelComponent)
        ' If we have no component we can't add them
        If comp Is Nothing Then Return

        ' Add string and notes changing handlers.
        AddAllValueChangeEvents(comp, "StringID", "Notes", "FailureRate", "Downtime")

    End Sub

    Private Sub RemoveComponentListeners(comp As ModelComponent)
        ' If we have no component we can't remove them
        If comp Is Nothing Then Return

        ' Remove string and notes changing handlers.
        RemoveAllValueChangeEvents(comp, "StringID", "Notes", "FailureRate", "Downtime")

    End Sub

    Private Sub gridComps_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridComps.BeforeDeleteRow
        ' update the current progress
        _opProg.Current += 1
        sspbProgress.Value += 1

        ' Reset the progress store and progress if we need to
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub
#End Region

    Private Function GetComp(row As Integer) As ModelComponent
        Return GetBoundRowItem(Of ModelComponent)(gridComps, row)
    End Function

    Private Sub DropComponent(dropped As ModelComponent, effect As DragDropEffects)

    End Sub

    Private Sub DropSingleComp(e As DragEventArgs)
        ' Get the type of the thing being dropped
        Dim compType As Type = GetType(ModelComponent)

        ' Get the component off the drop event args and then drop it
        DropComponent(e.Data.GetData(compType), e.AllowedEffect)

    End Sub

    Private Sub DropMultipleComps(e As DragEventArgs)

        ' Get the components out and drop each of them
        Dim comps As LinkedList(Of ModelComponent) = e.Data.GetData(GetType(LinkedList(Of ModelComponent)))
        ' Multiple components arrive as one LinkedList and are dropped one at a time through the
        ' single-component path.
        For Each comp As ModelComponent In comps
            DropComponent(comp, e.AllowedEffect)
        Next
    End Sub


    Private Sub gridComps_DragDrop(sender As Object, e As DragEventArgs) Handles gridComps.DragDrop

        ' Grab the types
        Dim partitionListType As Type = GetType(LinkedList(Of ModelComponent))
        Dim partitionType As Type = GetType(ModelComponent)

        ' Check to see what type is being dropped and then act on it
        If e.Data.GetDataPresent(partitionType) Then
            ' Handle a component being dropped
            DropSingleComp(e)
        ElseIf e.Data.GetDataPresent(partitionListType) Then
            ' Handle a component list being dropped
            DropMultipleComps(e)
        End If

        ' Get back out of drag mode
        ExitDragMode()
    End Sub

    ''' <summary>
    ''' Only a single ModelComponent or a LinkedList of them is accepted; any other data gets no
    ''' drop effect.
    ''' </summary>
    Private Sub gridComps_DragOver(sender As Object, e As DragEventArgs) Handles gridComps.DragOver
        ' Get the appropriate types
        Dim ptLstType As Type = GetType(LinkedList(Of ModelComponent))
        Dim ptType As Type = GetType(ModelComponent)

        ' Check if they are coming from us
        If e.Data.GetDataPresent(ptLstType) OrElse e.Data.GetDataPresent(ptType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridComps_GridError(sender As Object, e As GridErrorEventArgs) Handles gridComps.GridError
        ' Grid edit errors are shown through the shared property-change-canceled message manager.
        DisplayGridErrorReasons(gridComps, e, frmBase.MMPropChangeCanceled)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Make sure we have a log
        ValidateLog(errLog)
        Dim retLog = errLog

        ' Test for the per row errors
        Return retLog.Merge({UpdateRowErrors(Of ModelComponent)(gridComps, AddressOf MyModelDataTester.Test, True, False)})
    End Function


    Private Sub EnterDragMode()
        _inDragMode = True
        gridComps.Cursor = Cursors.Hand
    End Sub


    Private Sub ExitDragMode()
        _inDragMode = False
        gridComps.Cursor = Cursors.Default
    End Sub

    Private Sub gridComps_KeyDown(sender As Object, e As KeyEventArgs) Handles gridComps.KeyDown
        ' Holding Ctrl enters drag mode. It ends on KeyUp or after a drop, and MouseDown starts a
        ' drag only while it is active.
        If e.KeyCode = Keys.ControlKey Then EnterDragMode()
        If e.KeyCode = Keys.Delete Then
            ' The delete progress is sized before the grid removes the rows. BeforeDeleteRow then
            ' advances it once per row, so deleting 3 rows gives Reset(3, 0) followed by three
            ' increments.
            Dim numSelected = SelectedRowCount(gridComps, True)
            _opProg.Reset(numSelected, 0)
            ResetGeneralProgressBar(numSelected, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridComps_KeyUp(sender As Object, e As KeyEventArgs) Handles gridComps.KeyUp
        If e.KeyCode = Keys.ControlKey Then ExitDragMode()
    End Sub

    Private Sub gridComps_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridComps.MouseDown

        ' If we are in drag mode, begin
        If _inDragMode Then
            ' The drag payload is the selected bound components, and only Copy is allowed.
            ' DragOver accepts the same two data types with the same effect.
            gridComps.DoDragDrop(GetSelectedBoundRowItems(Of ModelComponent)(gridComps, True), DragDropEffects.Copy)
        End If
    End Sub

    Private Sub gridComps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridComps.MouseMove
        ' Handle the tooltips
        HandleAllToolTip(gridComps, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)

    End Sub

    Private Sub gridComps_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridComps.BeforeSort
        ' Get the data source as a ISortable(of ModelComponent)
        Dim l As ISortable(Of ModelComponent) = TryCast(GetCompGridDataSource(), ISortable(Of ModelComponent))
        ' When the source is not sortable, no undo is created and the grid sorts without one.
        If l Is Nothing Then Return

        ' Initialize the undo
        _sortUndo = New UndoableSort(Of ModelComponent)(l, "Sort components list by """ + gridComps.Cols(e.Col).Caption + """ (" + e.Order.ToString + ")")

        ' Determine if we are sorting by quantity.  We have to have a special comparer for that
        ' cause C1FlexGrid doesn't have a way of sorting objects as strings (and get the string representation
        ' from some function).  As such, we will handle sorting by quantity with a special comparer
        ' that knows how to handle strings.  All other binary properties with no special sort function
        ' will be handled by typical sorting without issue.
        Dim qtyCol = gridComps.Cols("Quantity").Index

        ' Check if we need to sort on quantity and then sort
        If e.Col = qtyCol Then
            ' Quantity has its own comparer because the grid cannot sort these values through a
            ' string representation.
            l.Sort(New QuantityComparer(e.Order), SortType.Default)
            ' Marking the event handled stops the grid's own sort on this column.
            e.Handled = True
            ' AfterSort is called directly so that this handled path also records the new comparer
            ' and pushes the sort undo.
            gridComps_AfterSort(sender, e)
        End If
    End Sub

    Private Sub gridComps_AfterSort(sender As Object, e As SortColEventArgs) Handles gridComps.AfterSort
        ' Get the data source as a ISortable(of ModelComponent)
        Dim l As ISortable(Of ModelComponent) = TryCast(GetCompGridDataSource(), ISortable(Of ModelComponent))
        If l Is Nothing Then Return

        ' Set the new comparer and push the sort undo
        _sortUndo.NewComparer = l.Comparer
        ' _sortUndo is created in BeforeSort. Both handlers return early for the same non-sortable
        ' source, so this runs only after BeforeSort has built the undo.
        UndoStack.Push(_sortUndo)
    End Sub

    Private Sub compList_SortApplied(who As ISortable(Of ModelComponent), args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Shared Function SingularUnitString(ofUnits As TimeAccumulation.Units) As String
        Dim s As String = ofUnits.ToString
        ' This drops the final character of the unit name, so a name such as "Days" becomes "Day".
        ' An empty name would make the Substring length -1 and throw.
        Return s.Substring(0, s.Length - 1)
    End Function

    Private Sub cmsItemVisDTEffects_Click(sender As Object, e As EventArgs) Handles cmsItemVisDTEffects.Click
        ' Get the selected component
        Dim myComp As ModelComponent = GetSelectedComponent()
        If myComp Is Nothing Then Exit Sub

        Dim frm As frmVisModelTechOptCompDTEffects
        ' Each effects window gets its own new undo stack but shares this form's change detector
        ' and saver, so undo in the chart window does not touch this form's stack.
        frm = New frmVisModelTechOptCompDTEffects(myComp, Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), MyChangeDetector, myChangeSaver))
        frm.Show()
    End Sub

    Private Sub cmsItemVisFREffects_Click(sender As Object, e As EventArgs) Handles cmsItemVisFREffects.Click
        ' Get the selected component
        Dim myComp As ModelComponent = GetSelectedComponent()
        If myComp Is Nothing Then Exit Sub

        Dim frm As frmVisModelTechOptCompFREffects
        ' Like the downtime window, this gets a separate undo stack with the shared change
        ' detector and saver.
        frm = New frmVisModelTechOptCompFREffects(myComp, Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), MyChangeDetector, myChangeSaver))
        frm.Show()
    End Sub

    Private Sub cmsItemDelComp_Click(sender As Object, e As EventArgs) Handles cmsItemDelComp.Click, btnDelComps.Click
    End Sub

    Private Sub cmsComps_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsComps.Opening

        ' Update enabled states of the menu items.
        Dim selCount As Integer = SelectedRowCount(gridComps, False)
        ' The effects charts need exactly one component, while delete and both component copies
        ' accept any non-empty selection.
        cmsItemVisEffects.Enabled = selCount = 1
        cmsItemDelComp.Enabled = selCount > 0
        cmsItemCopyComp.Enabled = selCount > 0
        cmsItemCopyClip.Enabled = selCount > 0

        ' Copying grid data needs at least one data row beyond the fixed header rows.
        cmsItemCompCopyWithHead.Enabled = gridComps.Rows.Count > gridComps.Rows.Fixed
        cmsItemCompCopyWithoutHead.Enabled = gridComps.Rows.Count > gridComps.Rows.Fixed

        ' Check for items copied to Clipboard and enabled the paste option
        Dim clipCount As Integer = ClipboardCount(Of ModelComponent)("Archive", True)
        cmsItemPasteClip.Enabled = clipCount > 0

        ' Update the delete text
        cmsItemDelComp.Text = "Delete Component"
        ' Plural text shows the count. 3 selected rows give "Delete Components (3)", and 0 gives
        ' "Delete Components (0)" with the item disabled.
        If selCount <> 1 Then cmsItemDelComp.Text &= "s (" & selCount & ")"

        ' Update the copy comps text
        cmsItemCopyComp.Text = "Copy Component"
        If selCount <> 1 Then cmsItemCopyComp.Text &= "s (" & selCount & ")"
        cmsItemCopyClip.Text = "Copy Component"
        If selCount <> 1 Then cmsItemCopyClip.Text &= "s (" & selCount & ")"
        cmsItemCopyClip.Text &= " to Clipboard"

        ' Update the Paste text
        cmsItemPasteClip.Text = "Paste Component"
        If clipCount <> 1 Then cmsItemPasteClip.Text &= "s (" & clipCount & ")"
        cmsItemPasteClip.Text &= " from Clipboard"

        ' Make sure the focus returns to the grid
        gridComps.Focus()

        ' Update the add
        cmsItemAddComp.Text = "Add Component"
        ' The add text mirrors the current _num2Add, so a count of 10 shows "Add Components (10)".
        If _num2Add <> 1 Then cmsItemAddComp.Text &= "s (" & _num2Add & ")"

        ' Update the show all messages 
        Dim currComp As ModelComponent = GetSelectedComponent()
        With cmsItemShowAllMsgs
            ' This is enabled only when one component is selected and its own validation log has
            ' at least one entry.
            .Enabled = currComp IsNot Nothing AndAlso Not MyModelDataTester.Test(currComp).IsEmpty
            .Text = "Show All"
            If currComp IsNot Nothing Then .Text &= " """ & currComp.StringID & """"
            .Text &= " Messages"
        End With

    End Sub


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        ' Enter and Escape arrive as the characters for Keys.Enter and Keys.Escape, which is what
        ' KeyPress compares against.
        If e.KeyChar = Chr(Keys.Enter) Then
            Dim canceler As New ComponentModel.CancelEventArgs
            ' Enter does not move focus off the text box, so Validating would not fire here; it is
            ' run by hand so that _num2Add is updated before the add runs.
            txtNum2Add_Validating(sender, canceler)
            ' The add runs only when the typed count passed validation; otherwise the error
            ' reasons have already been shown and nothing is added.
            If Not canceler.Cancel Then btnAddNew_Click(sender, e)
            ' This handled event is is needed cause otherwise the
            ' enter character that is implicitly pressed when "Add"
            ' is clicked is detected by the text box (cause it has the focus)
            ' and reset because you "hit enter while typing a confirmed entry".
            e.Handled = True
        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            ' Just reset the text
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub

    Private Sub txtNum2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        ' Grab the number using an int
        Dim newNum As Integer = 0
        ' The accepted range is 1 to 5000. Text that is not an integer, zero, negatives and
        ' anything above 5000 all cancel the validation.
        Dim didWork As Boolean = Integer.TryParse(txtNum2Add.Text, newNum)

        ' Do the check... to a point
        e.Cancel = Not didWork OrElse newNum < 1 OrElse newNum > 5000

        ' Assign if we have no cancel
        If Not e.Cancel Then
            ' _num2Add changes only on a valid entry, so a rejected entry leaves the previous
            ' count in place, and Escape restores the text from it.
            _num2Add = newNum
            Exit Sub
        End If

        ' Never go anywhere until you have a way to go
        DisplayAddCountFieldErrorReasons(newNum, didWork, 5000, frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub cmsItemCopyComp_Click(sender As Object, e As EventArgs) Handles cmsItemCopyComp.Click
        ' Duplicates are delivered through DropComponent, the same routine used for drag and drop.
        DuplicateItems(Of ModelComponent)(gridComps, AddressOf DropComponent)
    End Sub

    Private Sub cmsItemCompCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCompCopyWithHead.Click
        CopyGridData(gridComps, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCompCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCompCopyWithoutHead.Click
        CopyGridData(gridComps, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemShowAllMsgs.Click
        ' Get the currently selected component and flag it in the model tester
        ' so that we can see all the messages about it.
        Dim currComp As ModelComponent = GetSelectedComponent()
        If currComp IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & currComp.GetTypeAndIDString
            MMShowAllMessages.Show(MyModelDataTester.Test(currComp))
        End If
    End Sub

    ''' <summary>
    ''' The clipboard format name "Archive" must match the one counted when the context menu opens,
    ''' or paste stays disabled.
    ''' </summary>
    Private Sub cmsItemUserDefCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemCopyClip.Click
        ' Copy the data
        CopyItemsToClipboard(GetSelectedBoundRowItems(Of ModelComponent)(gridComps, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemPasteClip.Click
    End Sub
#End Region

#Region "Shared Methods"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

#End Region

#Region "TMOChangeTracker"
#End Region

#Region "IPersistable"
#End Region
End Class
