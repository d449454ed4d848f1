Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.Controls.UtilFuncs
Imports C1.Win.C1FlexGrid
Imports Common.Identified
Imports Common.GUI.Util
Imports Common.Identified.GUI
Imports Common.Logging
Imports Common.Collections
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Logging.UtilFuncs
Imports Common.Exceptions
Imports Common.Events
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Entities

''' <summary>
''' Base form for a solver configuration. A derived form must override Evaluators, CreateEvaluator,
''' DisplayEvaluatorForm, FitnessAssessors, CreateFitnessAssessor, DisplayFitnessAssessorForm and
''' ReloadUnusedRFGrid. Each base version throws ApplicationError, and OnLoad calls several of them.
''' </summary>
Public Class frmConfigureSolver
    Inherits TMOForm

#Region "Zeugs that needs to be overridden by child classes (utility Subroutines and Functions, etc.)"
    ''' <summary>
    ''' An object encapsulating information needed for a concrete
    ''' <see cref="Evaluator"/>.  Note that <see cref="Evaluator"/>
    ''' instances should not be created directly, and that instead,
    ''' child classes should override the instance's
    ''' <see cref="CreateEvaluator"/> method as well as the <see
    ''' cref="frmConfigureSolver.Evaluators"/> (observable) list.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Class EvaluatorEntry
        Implements IEquatable(Of EvaluatorEntry)
        Implements IEquatable(Of Type)

        Private _evalName As String
        Private _evalType As Type

        Public Overrides Function ToString() As String
            Return EvaluatorName
        End Function

        Public ReadOnly Property EvaluatorType() As Type
            Get
                Return _evalType
            End Get
        End Property
        Public ReadOnly Property EvaluatorName() As String
            Get
                Return _evalName
            End Get
        End Property

        ''' <summary>
        ''' Only an EvaluatorEntry or a Type can compare equal. Anything else, including Nothing,
        ''' gives False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim evalEnt As EvaluatorEntry = TryCast(obj, EvaluatorEntry)
            Dim evalTyp As Type
            If evalEnt IsNot Nothing Then
                Return Me.Equals(evalEnt)
            Else
                evalTyp = TryCast(obj, Type)
                If evalTyp IsNot Nothing Then
                    Return Me.Equals(evalTyp)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Both name and type must match. VB's &lt;&gt; on strings treats Nothing and "" as equal.
        ''' other must not be Nothing.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As EvaluatorEntry) As Boolean Implements IEquatable(Of EvaluatorEntry).Equals
            If _evalName <> other._evalName Then
                Return False
            End If
            If Not Me.Equals(other._evalType) Then
                Return False
            End If
            Return True
        End Function

        Public Overloads Function Equals(ByVal other As Type) As Boolean Implements IEquatable(Of Type).Equals
            ' Matches by reference on the exact Type, so a subclass of the evaluator type does not
            ' match.
            Return _evalType Is other
        End Function

        Public Sub New(ByVal evalName As String, ByVal evalType As Type)

            _evalName = evalName
            _evalType = evalType

        End Sub

    End Class

    Protected Class FitnessAssessorEntry
        Implements IEquatable(Of FitnessAssessorEntry)
        Implements IEquatable(Of Type)

        Private _ftnsAssName As String
        Private _ftnsAssType As Type

        Public Overrides Function ToString() As String
            Return FitnessAssessorName
        End Function

        Public ReadOnly Property FitnessAssessorType() As Type
            Get
                Return _ftnsAssType
            End Get
        End Property
        Public ReadOnly Property FitnessAssessorName() As String
            Get
                Return _ftnsAssName
            End Get
        End Property

        ''' <summary>
        ''' Same rules as EvaluatorEntry.Equals: only an entry or a Type can match.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim ftnsAssEnt As FitnessAssessorEntry = TryCast(obj, FitnessAssessorEntry)
            Dim ftnsAssTyp As Type
            If ftnsAssEnt IsNot Nothing Then
                Return Me.Equals(ftnsAssEnt)
            Else
                ftnsAssTyp = TryCast(obj, Type)
                If ftnsAssTyp IsNot Nothing Then
                    Return Me.Equals(ftnsAssTyp)
                Else
                    Return False
                End If
            End If
        End Function

        Public Overloads Function Equals(ByVal other As FitnessAssessorEntry) As Boolean Implements IEquatable(Of FitnessAssessorEntry).Equals
            If _ftnsAssName <> other._ftnsAssName Then
                Return False
            End If
            If Not Me.Equals(other._ftnsAssType) Then
                Return False
            End If
            Return True
        End Function

        Public Overloads Function Equals(ByVal other As Type) As Boolean Implements IEquatable(Of Type).Equals
            ' Matches the exact Type only, not its subclasses.
            Return _ftnsAssType Is other
        End Function

        Public Sub New(ByVal ftnsAssName As String, ByVal ftnsAssType As Type)

            _ftnsAssName = ftnsAssName
            _ftnsAssType = ftnsAssType

        End Sub

    End Class


    ''' <summary>
    ''' The concrete listing of <see cref="EvaluatorEntry"/> that
    ''' the user can specify as their <see cref="Evaluator"/>.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property Evaluators() As IReadOnlyList(Of EvaluatorEntry)
        Get
            ' Thrown so that a derived form which forgets this override fails when OnLoad fills
            ' the evaluator combo.
            Throw New ApplicationError("Form type " & Me.GetType.Name _
                                       & " has not overridden the Evaluators property which is " _
                                       & "required by the frmConfigureSolver base class.")
        End Get
    End Property

    ''' <summary>
    ''' Define the Evaluator based on information from a Solver Interface Configuration Form
    ''' </summary>
    ''' <remarks>Access restricted to classes that inherit from this class (frmConfigureSolver).</remarks>
    Protected Overridable Function CreateEvaluator(ByVal evalEntry As EvaluatorEntry) As Evaluator
        Throw New ApplicationError("Form type " & Me.GetType.Name _
                                   & " has not overridden the CreateEvaluator Subroutine which is " _
                                   & "required by the frmConfigureSolver base class.")
    End Function

    ''' <summary>
    ''' A Function that displays a child form, isolating the solver
    ''' configuration process there from parent forms involved in its
    ''' call.
    ''' </summary>
    ''' <param name="evaler"></param>
    ''' <returns></returns>
    ''' <remarks>Access restricted to classes that inherit from this class (frmConfigureSolver).</remarks>
    Protected Overridable Function DisplayEvaluatorForm(ByVal evaler As Evaluator) As DialogResult
        Throw New ApplicationError("Form type " & Me.GetType.Name _
                                   & " has not overridden the DisplayEvaluatorForm Subroutine which is " _
                                   & "required by the frmConfigureSolver base class.")
    End Function

    ''' <summary>
    ''' Manage the combobox for selecting the <see cref="myEvaluator"/>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManageEvaluatorCombo()

        ' The handler is detached so that this programmatic selection does not count as a user
        ' change. _lastSelEvaler is recorded while detached, so the handler later compares against
        ' the loaded selection. myEvaluator must already be set, because its GetType is read here.
        RemoveHandler comboEvaler.SelectedValueChanged, AddressOf comboEvaler_SelectedValueChanged
        ' A Type is assigned, not an entry. EvaluatorEntry.Equals(Object) accepts a Type and
        ' matches it by reference, so only the entry whose EvaluatorType is exactly the runtime
        ' type of myEvaluator compares equal.
        comboEvaler.SelectedItem = myEvaluator.GetType
        _lastSelEvaler = comboEvaler.SelectedItem
        AddHandler comboEvaler.SelectedValueChanged, AddressOf comboEvaler_SelectedValueChanged

    End Sub

    Protected Overridable ReadOnly Property FitnessAssessors() As IReadOnlyList(Of FitnessAssessorEntry)
        Get
            Throw New ApplicationError("Form type " & Me.GetType.Name _
                                       & " has not overridden the FitnessAssessors property which is " _
                                       & "required by the frmConfigureSolver base class.")
        End Get
    End Property
    Protected Overridable Function CreateFitnessAssessor(ByVal ftnsEntry As FitnessAssessorEntry) As FitnessAssessor
        Throw New ApplicationError("Form type " & Me.GetType.Name _
                                   & " has not overridden the CreateFitnessAssessor Subroutine which is " _
                                   & "required by the frmConfigureSolver base class.")
    End Function
    Protected Overridable Function DisplayFitnessAssessorForm(ByVal assessor As FitnessAssessor) As DialogResult
        Throw New ApplicationError("Form type " & Me.GetType.Name _
                                   & " has not overridden the DisplayFitnessAssessorForm Subroutine which is " _
                                   & "required by the frmConfigureSolver base class.")
    End Function

    ''' <summary>
    ''' Manage the combobox for selecting the <see cref="myFitnessAssessor"/>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManageFitnessAssessorCombo()
        ' Same pattern as ManageEvaluatorCombo: detach, select by the runtime type of
        ' myFitnessAssessor, record the selection, then reattach.
        RemoveHandler comboFtnsAssess.SelectedValueChanged, AddressOf comboFtnsAssess_SelectedValueChanged
        comboFtnsAssess.SelectedItem = myFitnessAssessor.GetType
        _lastSelFtnsAss = comboFtnsAssess.SelectedItem
        AddHandler comboFtnsAssess.SelectedValueChanged, AddressOf comboFtnsAssess_SelectedValueChanged
    End Sub
    ''' <summary>
    ''' Repopulates the unused response function list with whatever
    ''' applicable response functions still are in the program's
    ''' configuration that aren't yet used by this configuration.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub ReloadUnusedRFGrid()
        ' Called by RefreshUnusedRFGrid right after the unused list is cleared. An override should
        ' add each applicable function through LoadUnusedRespFunc or LoadUnusedRespFuncs.
        Throw New ApplicationError("Form " & Me.GetType.Name & " has not overridden the " _
                                   & "ReloadUnusedRFGrid method as is required by the " _
                                   & "frmConfigureSolver base class.")
    End Sub
#End Region

#Region "Utility subroutines and functions"
    ''' <summary>
    ''' A list that represents response functions not yet assigned 
    ''' to any particular response group by the Solver Wizard or within a saved data file,
    ''' to be used to bind to the gridUnusedRespFuncs grid.
    ''' </summary>    
    Private _unusedSource As New UIDObservableKeyedBindingList(Of ResponseFunction)(8, SortType.Default)
    ''' <summary>
    ''' An empty collection of <see cref="ResponseFunction"/>s that's suitable
    ''' for binding to (such as when there is <c>Nothing</c> selected in the 
    ''' <see cref="gridRFGroups"/> list).
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_RESP_FUNC_SRC As _
            New UIDObservableKeyedBindingList(Of ResponseFunction)

    ''' <summary>
    ''' The Owner property descriptor is resolved once and shared by every form. It is the key under
    ''' which the string-ID comparer is registered on each list.
    ''' </summary>
    Private Shared ReadOnly OWNER_PROP As System.ComponentModel.PropertyDescriptor = _
            System.ComponentModel.TypeDescriptor.GetProperties(GetType(ResponseFunction))("Owner")

    ''' <summary>
    ''' Clears the unused response function list and has it reloaded.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RefreshUnusedRFGrid()
        ' Reload starts from an empty list. ReloadUnusedRFGrid adds every applicable function, so
        ' without clearing, ones already present would be added again.
        _unusedSource.Clear()
        ReloadUnusedRFGrid()
    End Sub

    Protected Sub LoadUnusedRespFuncs(Of RespFuncT As ResponseFunction)(ByVal rfList As System.Collections.Generic.IEnumerable(Of RespFuncT))
        For Each respFunc As RespFuncT In rfList
            LoadUnusedRespFunc(Of RespFuncT)(respFunc)
        Next
    End Sub

    Protected Sub LoadUnusedRespFunc(Of RespFuncT As ResponseFunction)(ByVal respFunc As RespFuncT)
        _unusedSource.Add(respFunc)
    End Sub

    ''' <summary>
    ''' Manages the utility buttons used to move response functions among the group
    ''' and the pool of unused response functions, enabling or disabling them as
    ''' appropriate.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManageMoveButtons()

        ' Nothing selected means every move button is disabled. The "all" buttons need a non-empty
        ' source list, and the single-move buttons need at least one selected row on their side.
        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()
        Dim unusedNumSel As Integer = SelectedRowCount(gridUnusedRespFuncs, False)
        Dim groupNumSel As Integer = SelectedRowCount(gridGroupFuncs, False)

        btnMoveIntoGroup.Enabled = rfGroup IsNot Nothing AndAlso _
                                   unusedNumSel > 0
        btnMoveAllIntoRFGroup.Enabled = rfGroup IsNot Nothing AndAlso _
                                        _unusedSource.Count > 0
        btnMoveOutOfGroup.Enabled = rfGroup IsNot Nothing AndAlso _
                                    groupNumSel > 0
        btnMoveAllOutOfRFGroup.Enabled = rfGroup IsNot Nothing AndAlso _
                                         rfGroup.ResponseFunctions.Count > 0

    End Sub

    Private Sub gridBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles gbUnusedRespFuncs.MouseMove, gbRespFuncGroups.MouseMove

        Dim gb As Common.CustomControls.ImageGroupBox = TryCast(sender, Common.CustomControls.ImageGroupBox)
        If gb IsNot Nothing Then
            UtilFuncs.HandleAllToolTip(gb, Me.toolTip, e, True, 8)
        End If
    End Sub

    Private Sub gridRFGroups_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles gridRFGroups.MouseMove

        C1Common.UtilFuncs.HandleAllToolTip(DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid), Nothing, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Error handling methods"
    ''' <summary>
    ''' The base indicators are updated first, then the name and the edit buttons, then the tabs
    ''' through UpdateFieldErrorIndicators. myEvaluator and myFitnessAssessor must not be Nothing
    ''' here.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        'Mark empty string ID for the name text boxes
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        errLog.AddEntry(SetError(txtName, myEvaluator.CheckStringID(), ErrorIconAlignment.MiddleRight))

        'Error icons beside the Evaluator and Fitness Assessor edit buttons
        errLog.AddEntry(SetError(btnEditEvaler, myEvaluator.VerifyUsability(Nothing), _
                                 ErrorIconAlignment.MiddleRight, 12))
        errLog.AddEntry(SetError(btnEditFtnsAssess, myFitnessAssessor.VerifyUsability(Nothing), _
                                 ErrorIconAlignment.MiddleRight, 12))

        Return UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        For Each page As TabPage In tcAlgorithmMain.TabPages
            page.ImageIndex = -1
        Next
    End Sub

    Protected Overridable Function UpdateAlgorithmTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Set the tab page's error level appropriately.
        tpAlgorithm.ImageIndex = If(errLog.IsEmpty, -1, CInt(errLog.MostSeriousEntryCategory))

        Return errLog
    End Function

    Protected Overridable Function UpdateResponseGroupsTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log

        ' Associate error messages with particular rows, get the Log
        ' of errors related to all rows.
        Dim usedLog As Log = UpdateRowErrors(Of ResponseFunctionGroup)( _
                gridRFGroups, _
                Function(e As ResponseFunctionGroup) As Log
                    Return TestResponseFunctionGroup(e)
                End Function, True, False)

        ' Create the log to hand back, again indicating whether there
        '  is something wrong with the individual response function
        '  groups.
        gbRespFuncGroups.Tag = usedLog
        ' The log is kept in the box's Tag, and gridBox_MouseMove passes the box to the tooltip
        ' helper. -1 shows no icon.
        gbRespFuncGroups.ImageIndex = If(usedLog.IsEmpty, -1, CInt(usedLog.MostSeriousEntryCategory))

        ' The "unused" response functions are not tested as a list,
        '  so their log starts out empty.
        Dim unusedLog As Log = Nothing
        ValidateLog(unusedLog)
        gbUnusedRespFuncs.Tag = unusedLog
        gbUnusedRespFuncs.ImageIndex = If(unusedLog.IsEmpty, _
                                          -1, _
                                          CInt(unusedLog.MostSeriousEntryCategory))

        ' merge the two logs we've just gotten, then mark up the
        '  tab page with whatever is the highest category of
        '  problems in both logs.
        Dim tabLog As New Log(usedLog)
        ' The tab icon shows the most serious category from either log.
        tabLog.Merge({unusedLog})

        tpResponseGroups.ImageIndex = If(tabLog.IsEmpty, -1, _
                                         CInt(tabLog.MostSeriousEntryCategory))
        Return ValidateLog(errLog).Merge({tabLog})

    End Function

    ''' <summary>
    ''' Called once per group row by UpdateRowErrors. Override to add checks beyond VerifyUsability.
    ''' </summary>
    Protected Overridable Function TestResponseFunctionGroup(ByVal rfGroup As ResponseFunctionGroup) As Log

        ' The boilerplate approach:  the same method that defines whether
        '  the element is usable is the one we defer to to give an
        '  error log...
        Return rfGroup.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' This component exists entirely to allow derived classes to overload this
    ''' to also mark extra tabs (e.g. algorithm parameters) for re-mark-up as an
    ''' error tab or an error-free tab.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The algorithm tab is checked first, then the response groups tab. Derived forms override
        ' this to mark their extra tabs as well.
        errLog = UpdateAlgorithmTabErrorIndicators(errLog)
        UpdateResponseGroupsTabErrorIndicators(errLog)
        Return errLog
    End Function
#End Region

#Region "Adding/removing event handlers"
    Protected Overridable Sub AddSolverHandlers()
        AddAllRFGroupListeners()
    End Sub
    Protected Overridable Sub RemoveSolverHandlers()
        RemoveAllRFGroupListeners()
    End Sub
#End Region

#Region "General Form initialization and type declarations"
    Protected WithEvents myEvaluator As Evaluator
    Protected WithEvents myFitnessAssessor As FitnessAssessor
    ''' <summary>
    ''' The watcher starts with no evaluator. comboEvaler_SelectedValueChanged hands it myEvaluator.
    ''' </summary>
    Private WithEvents myEvalWatcher As New EvaluatorFileWatcher(Nothing)

    Protected Sub New()
        MyBase.New()
        InitializeComponent()
        myEvaluator = Nothing
        myFitnessAssessor = Nothing

        ' The Owner column of the unused list sorts with the string-ID comparer and not the
        ' default one.
        _unusedSource.RegisterComparer(OWNER_PROP, StringIdentifiedComparer(Of IEntity).INSTANCE)

    End Sub

    Public Sub New(ByVal solver As SolverInterface, _
                   ByVal parent As Form, _
                   ByVal utils As Utilities)

        MyBase.New(parent, utils)
        InitializeComponent()
        myEvaluator = solver.Evaluator
        myFitnessAssessor = solver.FitnessAssessor
        mySolver = solver
        SolverInterfaceBindingSource.DataSource = solver
        ResponseFunctionGroupBindingSource.DataSource = solver.ResponseFunctionGroups

        ' Same comparer registration as the protected constructor. Both paths need it before
        ' OnLoad binds the grid.
        _unusedSource.RegisterComparer(OWNER_PROP, StringIdentifiedComparer(Of IEntity).INSTANCE)

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' The code below calls the Overridable members that throw in this base class, so it is
        ' kept out of design mode.
        If Not Me.DesignMode Then
            AddSolverHandlers()
            DefaultInitializeGrid(gridGroupFuncs, True, True)
            DefaultInitializeGrid(gridRFGroups, True, True)
            DefaultInitializeGrid(gridUnusedRespFuncs, True, True)
            DefaultInitializeGrid(gridUnusedRespFuncs, True, True)

            ' Cell buttons in the group grid open the notes editor.
            AddHandler gridRFGroups.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

            ' Escape reverts the bound name, and on validation it reverts, following the bound
            ' text box helpers.
            AddHandler txtName.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler txtName.Validated, AddressOf boundTextBox_Validated_Revert


            AddHandler comboEvaler.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
            AddHandler comboEvaler.Validated, AddressOf boundComboBox_Validated_Revert
            AddHandler comboFtnsAssess.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
            AddHandler comboFtnsAssess.Validated, AddressOf boundComboBox_Validated_Revert

            Dim logCats As IReadOnlyList(Of LogCategories) = LogEntry.Categories
            Dim btmTemp As Integer
            With ilErrors.Images
                ' Images are added from the last category to the first. The tab and group box
                ' ImageIndex values take CInt of a category as the index, so this order must stay
                ' matched to that.
                For ctr As Integer = logCats.Count - 1 To 0 Step -1
                    .Add(logCats(ctr).ToString(), LogEntry.Icon(logCats(ctr)))
                Next
            End With

            '  Initialize and verify the contents of the Evaluator &
            '  Fitness Assessor dropdowns
            comboEvaler.Items.AddRange(Evaluators.ToArray)
            comboFtnsAssess.Items.AddRange(FitnessAssessors.ToArray)
            ManageEvaluatorCombo()
            ManageFitnessAssessorCombo()

            ShowToolBar = True

            'Adjust bottom location of tool bar when using an larger font 
            btmTemp = Me.splitMain.Bottom
            Me.splitMain.Top = Me.tsMain.Bottom - 1
            Me.splitMain.Height = btmTemp - Me.splitMain.Top

            'Hide unused/unnecessary buttons/bands from Tool Strip
            tsbFileOpen.Visible = False
            tsbFileNew.Visible = False
            '  Do not include the Printing.  Not really a
            '   priority to have a printing frame and
            '   font (different from the console font)
            tsbFilePrint.Visible = False
            tsbEditCut.Visible = False
            tsbEditCopy.Visible = False
            tsbEditPaste.Visible = False
            tssEditItems.Visible = False

            ' "Notes" and "NotesStyle" must match the column and style defined in the grid's
            ' ColumnInfo and StyleInfo resources.
            gridRFGroups.Cols("Notes").Style = gridRFGroups.Styles("NotesStyle")

            ' Load the grids' (group-less) entries
            gridUnusedRespFuncs.DataSource = _unusedSource
            RefreshUnusedRFGrid()

            ' The buttons start with the right enabled state even before any selection event.
            ManageMoveButtons()
        End If

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Stop using the owner comparer on the list that is bound
        '  to the group's response function grid.
        Dim ownerBoundSource As ObservableKeyedBindingList(Of Guid, ResponseFunction) = _
                TryCast(gridGroupFuncs.DataSource, ObservableKeyedBindingList(Of Guid, ResponseFunction))
        ' RebindRespFuncsGrid registered the owner comparer on the selected group's own list,
        ' which belongs to the group and not to this form. It is removed here so the list does not
        ' keep it after closing.
        If ownerBoundSource IsNot Nothing Then
            ownerBoundSource.UnregisterComparer(OWNER_PROP)
        End If

        RemoveSolverHandlers()
        ' Clearing the WithEvents field detaches the solver's Handles handlers, so the rollback of a
        ' Cancel and later solver edits no longer reach this closed form.
        mySolver = Nothing
        ' Resetting the DataSource to a type drops the bound SolverInterface instance while
        ' keeping the binding schema for txtName.
        SolverInterfaceBindingSource.DataSource = GetType(SolverInterface)
        myEvaluator = Nothing
        ' The watcher stops following the evaluator so no ExistenceChanged arrives after the form
        ' is closed.
        myEvalWatcher.Evaluator = Nothing
        myFitnessAssessor = Nothing
        MyBase.OnFormClosed(e)

    End Sub

#End Region

#Region "Response Function Group - RF List Management, updating Unused & Group RF grids and adding Handlers"

    Private Sub respFuncList_SortApplied(ByVal who As ISortable(Of ResponseFunction), _
                                         ByVal args As EventArgs)

        Me.NeedsChecks(False, True, True, False) = True

    End Sub

    Private Sub RebindRespFuncsGrid()

        ' This variable first holds the old grid source so its comparer can be unregistered, then
        ' is reused for the new source.
        Dim newSrc As ObservableKeyedBindingList(Of Guid, ResponseFunction)
        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()

        ' Clean up the old source for response functions
        newSrc = TryCast(gridGroupFuncs.DataSource, ObservableKeyedBindingList(Of Guid, ResponseFunction))

        If newSrc IsNot Nothing Then
            newSrc.UnregisterComparer(OWNER_PROP)
        End If

        ' With no group selected, the grid binds to the shared empty list. No comparer is
        ' registered on that list, because all forms share it.
        Dim sourceList As IList(Of ResponseFunction) = _
                EMPTY_RESP_FUNC_SRC

        If rfGroup IsNot Nothing Then
            sourceList = rfGroup.ResponseFunctions
            ' Hook the owner comparer into the new source for response functions
            newSrc = TryCast(sourceList, ObservableKeyedBindingList(Of Guid, ResponseFunction))
            ' A group list may be keyed or a plain observable list. The Owner comparer is
            ' registered on whichever kind it is, and on neither if it is something else.
            If newSrc IsNot Nothing Then
                newSrc.RegisterComparer(OWNER_PROP, StringIdentifiedComparer(Of IEntity).INSTANCE)
            Else
                Dim newList As ObservableBindingList(Of ResponseFunction) = TryCast(sourceList, ObservableBindingList(Of ResponseFunction))
                If newList IsNot Nothing Then
                    newList.RegisterComparer(OWNER_PROP, StringIdentifiedComparer(Of IEntity).INSTANCE)
                End If
            End If
        End If

        RebindGrid(Of ResponseFunction)(gridGroupFuncs, sourceList, EMPTY_RESP_FUNC_SRC, _
                   AddressOf respFuncList_SortApplied)

    End Sub

    Private Sub gridRFGroups_SelChange(ByVal sender As Object, _
                                       ByVal e As EventArgs) _
        Handles gridRFGroups.SelChange

        ' Rebinding comes first because ManageMoveButtons counts the selected rows of
        ' gridGroupFuncs, which must belong to the new group.
        RebindRespFuncsGrid()
        gbGroupRespFuncs.StringIdentified = GetSelectedRFGroup()

        ' A different group is shown, so row and tab errors are checked again.
        NeedsErrorCheck = True

        ManageMoveButtons()

    End Sub
#End Region

#Region "Response Group Related Event Handlers"
    Private Sub AddAllRFGroupListeners()
        If mySolver Is Nothing Then Return
        For Each rfGroup As ResponseFunctionGroup In mySolver.ResponseFunctionGroups
            AddRFGroupListeners(rfGroup)
        Next
    End Sub

    Private Sub RemoveAllRFGroupListeners()
        If mySolver Is Nothing Then Return
        For Each rfGroup As ResponseFunctionGroup In mySolver.ResponseFunctionGroups
            RemoveRFGroupListeners(rfGroup)
        Next
    End Sub


    ''' <summary>
    ''' Happens when a response function was added to one of the response groups
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub rfGroup_AddedResponseFunction(ByVal sender As ResponseFunctionGroup, _
                                              ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction))

        ' The unused list is rebuilt before the buttons are managed, because ManageMoveButtons
        ' reads _unusedSource.Count.
        RefreshUnusedRFGrid()

        Me.NeedsChecks(False, True, True, False) = True
        ' The pack produced by the list change goes onto this form's undo stack, so the move can
        ' be undone from here.
        myUndoStack.Push(args.UndoPack)

        ManageMoveButtons()

    End Sub

    ''' <summary>
    ''' Happens when a response function was removed from one of the response groups
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub rfGroup_RemovedResponseFunction(ByVal sender As ResponseFunctionGroup, _
                                                ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction))

        RefreshUnusedRFGrid()

        Me.NeedsChecks(False, True, True, False) = True
        myUndoStack.Push(args.UndoPack)

        ManageMoveButtons()

    End Sub

    Private Sub btnNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNotes.Click
        'Mostly a place holder for prompts to edit notes
    End Sub
#End Region


#Region "Evaluator and Algorithm-spcecific Event Handlers"
    Private Sub btnEditEvaler_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnEditEvaler.Click

        DisplayEvaluatorForm(myEvaluator)
        ' The form is flagged whatever the dialog returns.
        Me.NeedsChecks(False, True, True, True) = True

    End Sub
    Private Sub btnEditFtnsAssess_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnEditFtnsAssess.Click

        DisplayFitnessAssessorForm(myFitnessAssessor)
        Me.NeedsChecks(False, True, True, True) = True

    End Sub

    Private Sub myEvalWatcher_ExistenceChanged(ByVal who As EvaluatorFileWatcher, ByVal args As System.IO.FileSystemEventArgs) Handles myEvalWatcher.ExistenceChanged
        ' A change in whether the evaluator's file exists is treated as a property change and
        ' triggers the error check.
        entity_ChangedProp_ForErrors(Of EvaluatorFileWatcher)(who, args)
    End Sub

    Private Sub comboEvaler_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboEvaler.SelectedValueChanged
        Dim selectedEntry As EvaluatorEntry = DirectCast(comboEvaler.SelectedItem, EvaluatorEntry)
        ' Entries are compared by reference, so picking the already selected entry again does
        ' nothing.
        If selectedEntry IsNot _lastSelEvaler Then
            _lastSelEvaler = selectedEntry
            myEvalWatcher.Evaluator = myEvaluator
        End If
    End Sub

    Private Sub comboFtnsAssess_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboFtnsAssess.SelectedValueChanged
        Dim selectedEntry As FitnessAssessorEntry = DirectCast(comboFtnsAssess.SelectedItem, FitnessAssessorEntry)
        If selectedEntry IsNot _lastSelFtnsAss Then
            _lastSelFtnsAss = selectedEntry
        End If
    End Sub


    Private _lastSelEvaler As Object
    Private _lastSelFtnsAss As Object

#End Region

#Region "Response Group List Management - Adding and removing Response Groups"

    Private Sub btnAddRFGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRFGroup.Click
        Dim groups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = mySolver.ResponseFunctionGroups
        groups.Add(New ResponseFunctionGroup(GenerateTempName(Of ResponseFunctionGroup)("Response Group", 1, groups, False, False)))
    End Sub

    ''' <summary>
    ''' Returns Nothing when no group row is selected. Every move handler exits on that.
    ''' </summary>
    Private Function GetSelectedRFGroup() As ResponseFunctionGroup
        Return GetSelectedBoundRowItem(Of ResponseFunctionGroup)(gridRFGroups)
    End Function



    Private _gfSortUndo As UndoableSort(Of ResponseFunction)
    Private Sub gridGroupFuncs_BeforeSort(ByVal sender As Object, _
                                            ByVal e As SortColEventArgs) Handles gridGroupFuncs.BeforeSort
        Dim grpFuncs As ISortable(Of ResponseFunction) = TryCast(gridGroupFuncs.DataSource, ISortable(Of ResponseFunction))
        If grpFuncs IsNot Nothing Then
            ' The undo object is built before the sort runs so it holds the list's state from
            ' before the sort.
            _gfSortUndo = New UndoableSort(Of ResponseFunction)(grpFuncs, "Sort response function group functions list by """ _
                                                                & gridGroupFuncs.Cols(e.Col).Caption _
                                                                & """ (" & e.Order.ToString() & ")")
            Dim rfIdx As Integer = gridGroupFuncs.Cols("ResponseFunction").Index
            If e.Col = rfIdx Then
                ' For the ResponseFunction column the grid's own sort is replaced by a sort on
                ' GetTypeAndIDString. The sort is marked handled, and AfterSort is called directly
                ' so the undo entry is still pushed.
                grpFuncs.Sort(New RFTypeAndIDStringComp(e.[Order]), _
                              SortType.Default)
                e.Handled = True
                gridGroupFuncs_AfterSort(sender, e)
            End If
        End If
    End Sub
    Private Sub gridGroupFuncs_AfterSort(ByVal sender As Object, _
                                         ByVal e As SortColEventArgs) Handles gridGroupFuncs.AfterSort
        Dim grpFuncs As ISortable(Of ResponseFunction) = TryCast(gridGroupFuncs.DataSource, ISortable(Of ResponseFunction))
        If grpFuncs IsNot Nothing Then
            ' Relies on _gfSortUndo having been created in BeforeSort for this same list. It
            ' records the comparer that is in place after the sort.
            _gfSortUndo.NewComparer = grpFuncs.Comparer
            UndoStack.Push(_gfSortUndo)
        End If
    End Sub
    Private Sub gridUnusedRespFuncs_BeforeSort(ByVal sender As Object, _
                                               ByVal e As SortColEventArgs) Handles gridUnusedRespFuncs.BeforeSort

        Dim rfIdx As Integer = gridUnusedRespFuncs.Cols("ResponseFunction").Index
        If e.Col = rfIdx Then
            ' Only the ResponseFunction column is sorted here. No undo entry is made for sorting
            ' the unused list.
            _unusedSource.Sort(New RFTypeAndIDStringComp(e.[Order]), SortType.Default)
            e.Handled = True
        End If
    End Sub
    Private Sub gridUnusedRespFuncs_GetUnboundValue(ByVal sender As Object, _
                                                    ByVal e As UnboundValueEventArgs) _
        Handles gridUnusedRespFuncs.GetUnboundValue

        With gridUnusedRespFuncs
            If e.Col = .Cols("ResponseFunction").Index Then
                ' Grid rows include the fixed header rows, so the list index is the row minus
                ' Rows.Fixed. For example, with one fixed row, grid row 3 is list item 2. Rows
                ' outside the list leave e.Value unset.
                Dim idx As Integer = e.Row - .Rows.Fixed
                If idx >= 0 AndAlso idx < _unusedSource.Count Then
                    Dim rf As ResponseFunction = _unusedSource(idx)
                    If rf IsNot Nothing Then
                        e.Value = rf.GetTypeAndIDString()
                    End If
                End If
            End If
        End With
    End Sub
    Private Sub gridGroupFuncs_GetUnboundValue(ByVal sender As Object, _
                                               ByVal e As UnboundValueEventArgs) _
        Handles gridGroupFuncs.GetUnboundValue
        With gridGroupFuncs
            If e.Col = .Cols("ResponseFunction").Index Then
                Dim rfGp As ResponseFunctionGroup = GetSelectedRFGroup()
                If rfGp IsNot Nothing Then
                    Dim rfList As IKeyedCollectionWithUndo(Of Guid, ResponseFunction) = rfGp.ResponseFunctions
                    Dim idx As Integer = e.Row - .Rows.Fixed
                    If idx >= 0 AndAlso idx < rfList.Count Then
                        Dim rf As ResponseFunction = rfList(idx)
                        If rf IsNot Nothing Then
                            e.Value = rf.GetTypeAndIDString()
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub gridGroupFuncs_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridGroupFuncs.SelChange

        ManageMoveButtons()

    End Sub

    Private Sub gridUnusedRespFuncs_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridUnusedRespFuncs.SelChange
        ManageMoveButtons()
    End Sub


    Private Sub btnMoveIntoGroup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveIntoGroup.Click

        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()

        ' Make sure that we even have a group to add them
        '  into.
        If rfGroup Is Nothing Then
            Exit Sub
        End If

        ' Get the selected response functions, start to update the 
        '  grids, and assemble an undo-pack
        Dim rfsToMove As IReadOnlyCollection(Of ResponseFunction) = _
                GetSelectedBoundRowItems(Of ResponseFunction)(gridUnusedRespFuncs, True)
        Dim undoPack As New UndoPack("Move selected (" & rfsToMove.Count _
                                     & ") unused response functions into " _
                                     & rfGroup.GetTypeAndIDString() & ".", _
                                     ICompoundUndoable.BehaviorType.Sequential)
        ' This tag is how the undo stack handlers recognise packs from these buttons and wrap
        ' their undo or redo in BeginUpdate/EndUpdate.
        undoPack.Tag = UNDO_TAG

        ' Painting is suspended on both grids while the functions move, because each one leaves
        ' one list and enters the other. Finally guarantees EndUpdate even if an Add throws;
        ' otherwise both grids would stay frozen.
        gridGroupFuncs.BeginUpdate()
        gridUnusedRespFuncs.BeginUpdate()
        Try

            ' Loop in to each response function, add it.  This
            '  should also automatically move it from the "unused"
            '  list too.
            For Each rf As ResponseFunction In rfsToMove
                ' Passing undoPack makes each add one entry in a pack that is undone item by item.
                rfGroup.ResponseFunctions.Add(rf, undoPack)
            Next

        Finally
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End Try
    End Sub
    Private Sub btnMoveAllIntoRFGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveAllIntoRFGroup.Click

        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()

        ' Make sure that we even have a group to add them
        '  into.
        If rfGroup Is Nothing Then
            Exit Sub
        End If

        ' Copy the unused source, start to update the 
        '  grids, and assemble an undo-pack
        Dim rfsToMove As New List(Of ResponseFunction)(_unusedSource)
        Dim undoPack As New UndoPack("Move all (" & rfsToMove.Count _
                                     & ") unused response functions into " _
                                     & rfGroup.GetTypeAndIDString() & ".", _
                                     ICompoundUndoable.BehaviorType.Sequential)
        undoPack.Tag = UNDO_TAG

        gridGroupFuncs.BeginUpdate()
        gridUnusedRespFuncs.BeginUpdate()
        Try

            ' Loop in to each response function, add it.  This
            '  should also automatically move it from the "unused"
            '  list too.
            For Each rf As ResponseFunction In rfsToMove
                rfGroup.ResponseFunctions.Add(rf, undoPack)
            Next

        Finally
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End Try
    End Sub

    Private Sub btnMoveOutOfGroup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveOutOfGroup.Click

        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()

        ' Make sure that we even have a group to remove them
        '  from.
        If rfGroup Is Nothing Then
            Exit Sub
        End If

        ' Get the selected response functions, start to update the 
        '  grids, and assemble an undo-pack
        Dim rfsToMove As IReadOnlyCollection(Of ResponseFunction) = _
                GetSelectedBoundRowItems(Of ResponseFunction)(gridGroupFuncs, True)
        Dim undoPack As New UndoPack("Remove selected (" & rfsToMove.Count _
                                     & ") used response functions from " _
                                     & rfGroup.GetTypeAndIDString() & ".", _
                                     ICompoundUndoable.BehaviorType.Sequential)
        undoPack.Tag = UNDO_TAG

        gridGroupFuncs.BeginUpdate()
        gridUnusedRespFuncs.BeginUpdate()
        Try

            ' Loop in to each response function, remove it.  This
            '  should also automatically move it to the "unused"
            '  list too.
            For Each rf As ResponseFunction In rfsToMove
                ' Each removal is recorded in undoPack and undone individually.
                rfGroup.ResponseFunctions.Remove(rf, undoPack)
            Next

        Finally
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End Try

    End Sub

    Private Sub btnMoveAllOutOfRFGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveAllOutOfRFGroup.Click

        Dim rfGroup As ResponseFunctionGroup = GetSelectedRFGroup()

        ' Make sure that we even have a group to remove
        '  from.
        If rfGroup Is Nothing Then
            Exit Sub
        End If

        ' Copy the group's response functions, start to update the 
        '  grids, and assemble an undo-pack
        Dim rfsToMove As New List(Of ResponseFunction)(rfGroup.ResponseFunctions)
        Dim undoPack As New UndoPack("Remove all (" & rfsToMove.Count _
                                     & ") used response functions from " _
                                     & rfGroup.GetTypeAndIDString() & ".", _
                                     ICompoundUndoable.BehaviorType.Sequential)
        undoPack.Tag = UNDO_TAG

        gridGroupFuncs.BeginUpdate()
        gridUnusedRespFuncs.BeginUpdate()
        Try

            ' Loop in to each response function, remove it.  This
            '  should also automatically move it to the "unused"
            '  list too.
            For Each rf As ResponseFunction In rfsToMove
                rfGroup.ResponseFunctions.Remove(rf, undoPack)
            Next

        Finally
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End Try
    End Sub

    Private Sub btnRemRFGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemRFGroup.Click
        Dim rfGps As IReadOnlyCollection(Of ResponseFunctionGroup) = GetSelectedBoundRowItems(Of ResponseFunctionGroup)(gridRFGroups, False)
        Dim undoPack As New UndoPack("Remove selected response function groups.", ICompoundUndoable.BehaviorType.Sequential)
        undoPack.Tag = UNDO_TAG

        gridGroupFuncs.BeginUpdate()
        gridUnusedRespFuncs.BeginUpdate()

        Try
            For Each rfGp As ResponseFunctionGroup In rfGps
                mySolver.ResponseFunctionGroups.Remove(rfGp, undoPack)
            Next
        Finally
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End Try

    End Sub

    Private Sub gridRFGroups_BeforeDragRow(ByVal sender As Object, _
                                           ByVal e As DragRowColEventArgs) Handles gridRFGroups.BeforeDragRow
        ' Every row drag is cancelled, so AllowDragging on gridRFGroups never reorders the group
        ' list by itself.
        e.Cancel = True

        Dim gridOffset As Integer = gridRFGroups.Rows.Fixed
        Dim divRow As Integer = e.Row - gridOffset
        Dim divPos As Integer = e.Position - gridOffset
    End Sub

#End Region

#Region "Undo Stack Management"
    ''' <summary>
    ''' A private object is used only for its identity, and the handlers compare tags against it
    ''' with Is. Only packs created in this class carry it.
    ''' </summary>
    Private Shared ReadOnly UNDO_TAG As New Object()
    Private Sub myUndoStack_BeforeUndoRedo(ByVal sender As UndoStack, _
                                           ByVal args As UndoableEventArgs) _
        Handles myUndoStack.BeforeUndo, myUndoStack.BeforeRedo
        ' BeginUpdate here must be balanced by EndUpdate in the After handler. Both test the same
        ' tag, so the pair stays matched as long as the tag is not changed during the undo.
        If args.Undoable.Tag Is UNDO_TAG Then
            gridGroupFuncs.BeginUpdate()
            gridUnusedRespFuncs.BeginUpdate()
        End If
    End Sub
    Private Sub myUndoStack_AfterUndoRedo(ByVal sender As UndoStack, _
                                          ByVal args As UndoableEventArgs) _
        Handles myUndoStack.AfterUndo, myUndoStack.AfterRedo
        If args.Undoable.Tag Is UNDO_TAG Then
            gridGroupFuncs.EndUpdate()
            gridUnusedRespFuncs.EndUpdate()
        End If
    End Sub

#End Region

#Region "Custom Comparer CLass"
    ''' <summary>
    ''' Orders response functions by the same string the ResponseFunction column shows.
    ''' </summary>
    Private Class RFTypeAndIDStringComp
        Implements IDirectionAwareComparer(Of ResponseFunction)

        Protected _sortDir As SortFlags

        Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ResponseFunction).Direction
            Get
                ' Only a value exactly equal to SortFlags.Descending gives descending. Any other
                ' flag value, including Descending combined with others, gives ascending.
                Return If(_sortDir = SortFlags.Descending, _
                          System.ComponentModel.ListSortDirection.Descending, _
                          System.ComponentModel.ListSortDirection.Ascending)
            End Get
        End Property

        Public Overloads Function Compare(ByVal x As ResponseFunction, ByVal y As ResponseFunction) As Integer Implements IComparer(Of ResponseFunction).Compare
            Dim valMult As Integer = If(_sortDir = SortFlags.Descending, _
                                        -1, _
                                        1)
            ' The string comparison is negated for descending. For example, if x sorts before y,
            ' CompareTo gives a negative number, and multiplying by -1 makes it positive, so x
            ' goes after y.
            Return valMult * (x.GetTypeAndIDString().CompareTo(y.GetTypeAndIDString()))
        End Function

        Public Sub New(ByVal sortDir As SortFlags)
            _sortDir = sortDir
        End Sub
    End Class
#End Region

End Class
