' Hosts the ucParamStudy control for one parameter study configuration and turns the
' configuration's add and remove events into undo history and failure dialogs. The constructor
' that takes a ParameterStudyConfig gives the control this form's undo stack, the entity and the
' configuration, and also stores the configuration on the Driver singleton. OnLoad trims the
' toolbar and subscribes to the events. OnFormClosing unsubscribes only when the close goes ahead,
' and OnFormClosed disposes the control. A successful change pushes the event's undo pack onto the
' shared UndoStack; undo, redo and stack changes then make the control finish editing or repaint
' its grid. While the form is open, an Application.Idle handler closes it whenever the solver is
' running.
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Events
Imports Common.Undoing
Imports Common.Logging
Imports Common.Logging.GUI

Public Class frmParameterStudy
    Inherits MDTMicrogridForm
#Region "Attributes"
    ''' <summary>
    ''' Holds the process-wide Driver singleton; WithEvents lets Handles clauses bind to its events.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE
    ''' <summary>
    ''' Shared by every instance of this form: an OK-style dialog, 500 by 125, titled "Deletion
    ''' Failed", used when a remove is canceled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Same dialog setup as MMRemoveFailed but titled "Addition Failed", used when an add is
    ''' canceled.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Signature for a routine that shows a Log through a LogMessageManager with header, error,
    ''' warning and message texts and returns a Boolean.
    ''' </summary>
    Protected Delegate Function DisplayLog(errs As Log, dlg As LogMessageManager, headerText As String, errTxt As String, warnTxt As String, msgTxt As String) As Boolean
#End Region

#Region "Methods"
    ''' <summary>
    ''' The base OnLoad runs first so the toolbar it builds exists before it is shown and trimmed
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ShowToolBar = True
        ' Mono's ToolStripPanel sizes itself to its rows (tsSolver's row under tsMain's) while the form
        ' gave it the height of the visible strips, cutting off the Run button: the rows' height stays.
        tspTop.AutoSize = False
        ' This form offers no file saving, help or undo toolbar group, so those items and their
        ' separators are hidden.
        tsbFileSave.Visible = False
        tsbHelp.Visible = False
        tssFileItems.Visible = False
        tssUndoItems.Visible = False
        ' Centers once at load because OnResize may not have run with the final panel width yet.
        CenterCancelButtons()
        ' Subscribing at load depends on the constructor having already set
        ' ucParamStudy.ParameterStudyConfig; forms built with the other constructors subscribe
        ' only to Application.Idle.
        AddHandlers()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' Keeps Cancel centered whenever the panel is resized along with the form.
        CenterCancelButtons()
    End Sub

    ''' <summary>
    ''' Centers btnCancel horizontally in panDismissBtns and skips the work if the button does not
    ''' exist yet.
    ''' </summary>
    Protected Sub CenterCancelButtons()
        If btnCancel IsNot Nothing Then

            Dim center As Integer = CInt(panDismissBtns.Width / 2)
            ' Left minus Right is the negative width, so this is minus half the button width. With
            ' a 300-pixel panel and an 80-pixel button: center 150, halfBtnWidth -40, Left becomes
            ' 110, which leaves 110 pixels on each side. CInt rounds halves to even, so an odd
            ' width can shift the button by one pixel.
            Dim halfBtnWidth As Integer = CInt((btnCancel.Left - btnCancel.Right) / 2)
            btnCancel.Left = center + halfBtnWidth

        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' The control is disposed explicitly once the form has finished closing, after the base
        ' class's closed handling.
        Me.ucParamStudy.Dispose()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' The base call raises FormClosing first, so any subscriber can set Cancel before the
        ' check below.
        MyBase.OnFormClosing(e)

        ' If the close is canceled the form stays open and still needs its handlers, so they are
        ' removed only when it really closes. This also detaches the static Application.Idle
        ' handler, so application_Idle no longer fires for a form that has closed.
        If Not e.Cancel Then RemoveHandlers()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Runs after the base has applied the redo, so the control works on the restored data.
        ucParamStudy.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Runs after the base has applied the undo, for the same reason as OnAfterRedo.
        ucParamStudy.FinishEditing()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Setting DialogResult ends a modal dialog; Close also covers the case where the form was
        ' shown modelessly.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        ' Any change to the undo stack, such as a push, undo or redo, makes the grid repaint with
        ' the current values.
        ucParamStudy.InvalidateGrid()
    End Sub
#End Region

#Region "Event Handling"
#Region "Event Handler Logging"
    ''' <summary>
    ''' Each subscription here must be matched exactly in RemoveHandlers, with the same event and
    ''' the same generic instantiation; otherwise the configuration keeps a reference to this form
    ''' and its handlers keep running after close.
    ''' </summary>
    Private Sub AddHandlers()
        ' Subscribed before the configuration check, so every form of this type polls the solver
        ' state at idle time.
        AddHandler Application.Idle, AddressOf application_Idle
        ' Add the parameter study specific events
        If ucParamStudy IsNot Nothing AndAlso ucParamStudy.ParameterStudyConfig IsNot Nothing Then
            ' Each of the thirteen spec types gets four events: added, add canceled, removed and
            ' remove canceled. Each event goes to one of four generic handlers with the matching
            ' type argument.
            With ucParamStudy.ParameterStudyConfig
                ' Add the spec specific events
                AddHandler .AddedLineSpec, AddressOf paramStudy_AddedSpec(Of LineSpec)
                AddHandler .AddLineSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of LineSpec)
                AddHandler .RemovedLineSpec, AddressOf paramStudy_RemovedSpec(Of LineSpec)
                AddHandler .RemoveLineSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of LineSpec)
                AddHandler .AddedDieselGeneratorSpec, AddressOf paramStudy_AddedSpec(Of DieselGeneratorSpec)
                AddHandler .AddDieselGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of DieselGeneratorSpec)
                AddHandler .RemovedDieselGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of DieselGeneratorSpec)
                AddHandler .RemoveDieselGenSpeceratorCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of DieselGeneratorSpec)
                AddHandler .AddedPropaneGeneratorSpec, AddressOf paramStudy_AddedSpec(Of PropaneGeneratorSpec)
                AddHandler .AddPropaneGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of PropaneGeneratorSpec)
                AddHandler .RemovedPropaneGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of PropaneGeneratorSpec)
                AddHandler .RemovePropaneGenSpeceratorCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of PropaneGeneratorSpec)
                AddHandler .AddedSwitchSpec, AddressOf paramStudy_AddedSpec(Of SwitchSpec)
                AddHandler .AddSwitchSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of SwitchSpec)
                AddHandler .RemovedSwitchSpec, AddressOf paramStudy_RemovedSpec(Of SwitchSpec)
                AddHandler .RemoveSwitchSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of SwitchSpec)
                AddHandler .AddedNaturalGasGeneratorSpec, AddressOf paramStudy_AddedSpec(Of NaturalGasGeneratorSpec)
                AddHandler .AddNaturalGasGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of NaturalGasGeneratorSpec)
                AddHandler .RemovedNaturalGasGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of NaturalGasGeneratorSpec)
                AddHandler .RemoveNaturalGasGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of NaturalGasGeneratorSpec)
                AddHandler .AddedWindGeneratorSpec, AddressOf paramStudy_AddedSpec(Of WindGeneratorSpec)
                AddHandler .AddWindGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of WindGeneratorSpec)
                AddHandler .RemovedWindGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of WindGeneratorSpec)
                AddHandler .RemoveWindGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of WindGeneratorSpec)
                AddHandler .AddedSolarGeneratorSpec, AddressOf paramStudy_AddedSpec(Of SolarGeneratorSpec)
                AddHandler .AddSolarGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of SolarGeneratorSpec)
                AddHandler .RemovedSolarGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of SolarGeneratorSpec)
                AddHandler .RemoveSolarGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of SolarGeneratorSpec)
                AddHandler .AddedUPSSpec, AddressOf paramStudy_AddedSpec(Of UPSSpec)
                AddHandler .AddUPSSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of UPSSpec)
                AddHandler .RemovedUPSSpec, AddressOf paramStudy_RemovedSpec(Of UPSSpec)
                AddHandler .RemoveUPSSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of UPSSpec)
                AddHandler .AddedInverterSpec, AddressOf paramStudy_AddedSpec(Of InverterSpec)
                AddHandler .AddInverterSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of InverterSpec)
                AddHandler .RemovedInverterSpec, AddressOf paramStudy_RemovedSpec(Of InverterSpec)
                AddHandler .RemoveInverterSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of InverterSpec)
                AddHandler .AddedTransformerSpec, AddressOf paramStudy_AddedSpec(Of TransformerSpec)
                AddHandler .AddTransformerSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of TransformerSpec)
                AddHandler .RemovedTransformerSpec, AddressOf paramStudy_RemovedSpec(Of TransformerSpec)
                AddHandler .RemoveTransformerSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of TransformerSpec)
                AddHandler .AddedDieselTankSpec, AddressOf paramStudy_AddedSpec(Of DieselTankSpec)
                AddHandler .AddDieselTankSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of DieselTankSpec)
                AddHandler .RemovedDieselTankSpec, AddressOf paramStudy_RemovedSpec(Of DieselTankSpec)
                AddHandler .RemoveDieselTankSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of DieselTankSpec)
                AddHandler .AddedPropaneTankSpec, AddressOf paramStudy_AddedSpec(Of PropaneTankSpec)
                AddHandler .AddPropaneTankSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of PropaneTankSpec)
                AddHandler .RemovedPropaneTankSpec, AddressOf paramStudy_RemovedSpec(Of PropaneTankSpec)
                AddHandler .RemovePropaneTankSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of PropaneTankSpec)
                AddHandler .AddedBatterySpec, AddressOf paramStudy_AddedSpec(Of BatterySpec)
                AddHandler .AddBatterySpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of BatterySpec)
                AddHandler .RemovedBatterySpec, AddressOf paramStudy_RemovedSpec(Of BatterySpec)
                AddHandler .RemoveBatterySpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of BatterySpec)
                ' Add realized design option events
                AddHandler .AddedDesignOptionRealization, AddressOf paramStudy_AddedRealization
                AddHandler .AddDesignOptionRealizationCanceled, AddressOf paramStudy_AddRealizationCanceled
                AddHandler .RemovedDesignOptionRealization, AddressOf paramStudy_RemovedRealization
                AddHandler .RemoveDesignOptionRealizationCanceled, AddressOf paramStudy_RemoveRealizationCanceled
                ' The selections are read at subscription time. RemoveHandlers reads them again,
                ' so it detaches whatever selections the control holds at close.
                For Each selection In ucParamStudy.VariableSelections
                    ' Add all events for printing what changes are made in each
                    ' time step
                    UtilFuncs.AddAllAffiliatedValueEvents(selection, Me)
                Next
                For Each selection In ucParamStudy.ComplexVariableSelections
                    ' Add all events for printing what changes are made in each
                    ' time step
                    UtilFuncs.AddAllAffiliatedValueEvents(selection, Me)
                Next
                ' Wires the Run button to the shared solver runner; RemoveHandlers undoes this
                ' with RemoveRunHandler.
                Utilities.SolverRunner.AddRunHandler(tsbRun)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddHandlers under the same null check; it runs from OnFormClosing only when the
    ''' close is not canceled.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler Application.Idle, AddressOf application_Idle
        ' Remove the parameter study specific events
        If ucParamStudy IsNot Nothing AndAlso ucParamStudy.ParameterStudyConfig IsNot Nothing Then
            With ucParamStudy.ParameterStudyConfig
                ' Remove the spec specific events
                RemoveHandler .AddedLineSpec, AddressOf paramStudy_AddedSpec(Of LineSpec)
                RemoveHandler .AddLineSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of LineSpec)
                RemoveHandler .RemovedLineSpec, AddressOf paramStudy_RemovedSpec(Of LineSpec)
                RemoveHandler .RemoveLineSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of LineSpec)
                RemoveHandler .AddedDieselGeneratorSpec, AddressOf paramStudy_AddedSpec(Of DieselGeneratorSpec)
                RemoveHandler .AddDieselGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of DieselGeneratorSpec)
                RemoveHandler .RemovedDieselGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of DieselGeneratorSpec)
                RemoveHandler .RemoveDieselGenSpeceratorCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of DieselGeneratorSpec)
                RemoveHandler .AddedPropaneGeneratorSpec, AddressOf paramStudy_AddedSpec(Of PropaneGeneratorSpec)
                RemoveHandler .AddPropaneGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of PropaneGeneratorSpec)
                RemoveHandler .RemovedPropaneGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of PropaneGeneratorSpec)
                RemoveHandler .RemovePropaneGenSpeceratorCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of PropaneGeneratorSpec)
                RemoveHandler .AddedSwitchSpec, AddressOf paramStudy_AddedSpec(Of SwitchSpec)
                RemoveHandler .AddSwitchSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of SwitchSpec)
                RemoveHandler .RemovedSwitchSpec, AddressOf paramStudy_RemovedSpec(Of SwitchSpec)
                RemoveHandler .RemoveSwitchSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of SwitchSpec)
                RemoveHandler .AddedNaturalGasGeneratorSpec, AddressOf paramStudy_AddedSpec(Of NaturalGasGeneratorSpec)
                RemoveHandler .AddNaturalGasGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of NaturalGasGeneratorSpec)
                RemoveHandler .RemovedNaturalGasGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of NaturalGasGeneratorSpec)
                RemoveHandler .RemoveNaturalGasGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of NaturalGasGeneratorSpec)
                RemoveHandler .AddedWindGeneratorSpec, AddressOf paramStudy_AddedSpec(Of WindGeneratorSpec)
                RemoveHandler .AddWindGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of WindGeneratorSpec)
                RemoveHandler .RemovedWindGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of WindGeneratorSpec)
                RemoveHandler .RemoveWindGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of WindGeneratorSpec)
                RemoveHandler .AddedSolarGeneratorSpec, AddressOf paramStudy_AddedSpec(Of SolarGeneratorSpec)
                RemoveHandler .AddSolarGeneratorSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of SolarGeneratorSpec)
                RemoveHandler .RemovedSolarGeneratorSpec, AddressOf paramStudy_RemovedSpec(Of SolarGeneratorSpec)
                RemoveHandler .RemoveSolarGeneratorSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of SolarGeneratorSpec)
                RemoveHandler .AddedUPSSpec, AddressOf paramStudy_AddedSpec(Of UPSSpec)
                RemoveHandler .AddUPSSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of UPSSpec)
                RemoveHandler .RemovedUPSSpec, AddressOf paramStudy_RemovedSpec(Of UPSSpec)
                RemoveHandler .RemoveUPSSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of UPSSpec)
                RemoveHandler .AddedInverterSpec, AddressOf paramStudy_AddedSpec(Of InverterSpec)
                RemoveHandler .AddInverterSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of InverterSpec)
                RemoveHandler .RemovedInverterSpec, AddressOf paramStudy_RemovedSpec(Of InverterSpec)
                RemoveHandler .RemoveInverterSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of InverterSpec)
                RemoveHandler .AddedTransformerSpec, AddressOf paramStudy_AddedSpec(Of TransformerSpec)
                RemoveHandler .AddTransformerSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of TransformerSpec)
                RemoveHandler .RemovedTransformerSpec, AddressOf paramStudy_RemovedSpec(Of TransformerSpec)
                RemoveHandler .RemoveTransformerSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of TransformerSpec)
                RemoveHandler .AddedDieselTankSpec, AddressOf paramStudy_AddedSpec(Of DieselTankSpec)
                RemoveHandler .AddDieselTankSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of DieselTankSpec)
                RemoveHandler .RemovedDieselTankSpec, AddressOf paramStudy_RemovedSpec(Of DieselTankSpec)
                RemoveHandler .RemoveDieselTankSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of DieselTankSpec)
                RemoveHandler .AddedPropaneTankSpec, AddressOf paramStudy_AddedSpec(Of PropaneTankSpec)
                RemoveHandler .AddPropaneTankSpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of PropaneTankSpec)
                RemoveHandler .RemovedPropaneTankSpec, AddressOf paramStudy_RemovedSpec(Of PropaneTankSpec)
                RemoveHandler .RemovePropaneTankSpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of PropaneTankSpec)
                RemoveHandler .AddedBatterySpec, AddressOf paramStudy_AddedSpec(Of BatterySpec)
                RemoveHandler .AddBatterySpecCanceled, AddressOf paramStudy_AddSpecCanceled(Of BatterySpec)
                RemoveHandler .RemovedBatterySpec, AddressOf paramStudy_RemovedSpec(Of BatterySpec)
                RemoveHandler .RemoveBatterySpecCanceled, AddressOf paramStudy_RemoveSpecCanceled(Of BatterySpec)
                ' Remove handlers for realized design option changes
                RemoveHandler .AddedDesignOptionRealization, AddressOf paramStudy_AddedRealization
                RemoveHandler .AddDesignOptionRealizationCanceled, AddressOf paramStudy_AddRealizationCanceled
                RemoveHandler .RemovedDesignOptionRealization, AddressOf paramStudy_RemovedRealization
                RemoveHandler .RemoveDesignOptionRealizationCanceled, AddressOf paramStudy_RemoveRealizationCanceled
                ' If the selection collections changed after load, this detaches the current set,
                ' which may not be the set that AddHandlers attached.
                For Each selection In ucParamStudy.VariableSelections
                    ' Remove all events for printing what changes are made in each
                    ' time step
                    UtilFuncs.RemoveAllAffiliatedValueEvents(selection, Me)
                Next
                For Each selection In ucParamStudy.ComplexVariableSelections
                    ' Remove all events for printing what changes are made in each
                    ' time step
                    UtilFuncs.RemoveAllAffiliatedValueEvents(selection, Me)
                Next
                ' Detaches the Run button from the solver runner so a closed form's button is no
                ' longer hooked to it.
                Utilities.SolverRunner.RemoveRunHandler(tsbRun)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Idle fires each time the message queue empties, so the solver state is checked repeatedly
    ''' while the form is open. Closing goes through OnFormClosing, which removes this handler
    ''' unless the close is canceled.
    ''' </summary>
    Private Sub application_Idle(sender As Object, e As EventArgs)
        ' The DesignMode check keeps the handler from closing the form inside the designer.
        If Not DesignMode AndAlso Utilities.SolverRunner.IsSolverRunning() Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' One generic handler serves the added event of every spec type, because only the type
    ''' argument of the event args differs.
    ''' </summary>
    Private Sub paramStudy_AddedSpec(Of SpecT)(sender As ParameterStudyConfig,
                                           args As ModifiedListWithUndoEventArgs(Of SpecT))

        ' Added and removed handlers pass True in the third position of the base form's default
        ' indexed property; the canceled handlers pass False there.
        Me(False, True, True, True) = True
        ' Records the change on the form's undo stack. In the configuration constructor this is
        ' the same stack the control was given.
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub paramStudy_AddSpecCanceled(Of SpecT)(sender As ParameterStudyConfig,
                                           args As ModifyListCanceledEventArgs(Of SpecT))

        ' Shows why the add was refused, using the shared "Addition Failed" dialog. Nothing
        ' changed, so nothing is pushed onto the undo stack.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Handles a completed removal the same way a completed addition is handled: the flags are set
    ''' and the undo pack is pushed.
    ''' </summary>
    Private Sub paramStudy_RemovedSpec(Of SpecT)(sender As ParameterStudyConfig,
                                           args As ModifiedListWithUndoEventArgs(Of SpecT))

        Me(False, True, True, True) = True
        ' Pushing the pack is what makes the removal undoable; without it undo skips this change.
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub paramStudy_RemoveSpecCanceled(Of SpecT)(sender As ParameterStudyConfig,
                                           args As ModifyListCanceledEventArgs(Of SpecT))

        ' Same handling as a canceled add, but with the "Deletion Failed" dialog.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Design option realizations are not generic over a spec type, so they have their own four
    ''' handlers with IComplexOptionRealization. Their bodies match the spec handlers.
    ''' </summary>
    Private Sub paramStudy_AddedRealization(sender As ParameterStudyConfig,
                                           args As ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))

        Me(False, True, True, True) = True
        ' Makes the realization addition undoable through the same stack as the spec changes.
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub paramStudy_AddRealizationCanceled(sender As ParameterStudyConfig,
                                           args As ModifyListCanceledEventArgs(Of IComplexOptionRealization))

        ' A refused realization addition leaves the data unchanged, so it only reports the reasons
        ' and sets the flags.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
    Private Sub paramStudy_RemovedRealization(sender As ParameterStudyConfig,
                                           args As ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))

        Me(False, True, True, True) = True
        ' Makes the realization removal undoable through the same stack as the spec changes.
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub paramStudy_RemoveRealizationCanceled(sender As ParameterStudyConfig,
                                           args As ModifyListCanceledEventArgs(Of IComplexOptionRealization))

        ' Reports why the realization removal was refused; nothing is pushed onto the undo stack.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub
#End Region
#End Region

#Region "Constructors"
    Public Sub New()
        ' Builds its own SubformUtilities around a new UndoStack, so this form's undo history is
        ' separate from any other form's.
        Me.New(New SubformUtilities(New UndoStack()))
    End Sub

    ''' <summary>
    ''' Neither this constructor nor the next two set a ParameterStudyConfig, so AddHandlers skips
    ''' the configuration events for these forms.
    ''' </summary>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        InitializeComponent()
    End Sub

    Public Sub New(ByVal utils As SubformUtilities)
        MyBase.New(Nothing, utils)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Main constructor: InitializeComponent must run first so that ucParamStudy exists before it
    ''' is configured.
    ''' </summary>
    Public Sub New(ByVal node As Object, ByVal param As ParameterStudyConfig, ByVal utils As SubformUtilities, Optional ByVal studyOnComplexDesignElement As Boolean = False)
        MyBase.New(Nothing, utils)

        InitializeComponent()

        ' Gives the control this form's undo stack, so edits made in the control and the undo
        ' packs pushed by the handlers share one history.
        ucParamStudy.UndoStack = Me.UndoStack
        ucParamStudy.Entity = node
        ' Must be set before OnLoad, because AddHandlers subscribes to this object's events only
        ' if it is not Nothing.
        ucParamStudy.ParameterStudyConfig = param
        ' The check runs after the control has been configured; if it throws, the form is never
        ' constructed.
        If Utilities.SolverRunner Is Nothing Then
            Throw New ApplicationError("The parameter study frame could not get access to the main MDT frame.")
        End If
        ' Stores the configuration on the process-wide Driver singleton, so the last form
        ' constructed this way replaces any configuration stored before it.
        Driver.INSTANCE.ParameterStudyConfiguration = param
    End Sub
#End Region
End Class
