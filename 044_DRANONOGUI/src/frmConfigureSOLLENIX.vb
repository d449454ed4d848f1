Imports System.IO
Imports Common.Logging
Imports Common.Events

''' <summary>
''' This is the configuration form for a SOLLENIXInterface. Most fields are bound through
''' SOLLENIXInterfaceBindingSource. The enumerative-initialization check box and timeout box are unbound
''' and kept in step by hand through the interface's Changed and Canceled events.
''' </summary>
Public Class frmConfigureSOLLENIX
    Inherits frmConfigureSolver

#Region " Windows Form Controls "

    ''' <summary>
    ''' A field corresponding to the type of fitness assessment methods that we
    ''' support for the SOLLENIXInterface.
    ''' </summary>
    Private Shared ReadOnly ASSESSORS As Common.Collections.List(Of FitnessAssessorEntry)
#End Region ' End Windows Form Controls section.

#Region " Properties "

    ''' <summary>
    ''' Gets the SOLLENIXInterface that is being configured by this form.
    ''' </summary>
    Public ReadOnly Property SOLLENIXInterface() As SOLLENIXInterface
        Get
            Return mySOLLENIXInterface
        End Get
    End Property
#End Region ' Properties

#Region " Methods "

#Region " Constructors "

    ''' <summary>
    ''' Shared initializer that initializes our assessors.
    ''' </summary>
    Shared Sub New()
        ' The list is shared by every instance of this form and is returned by FitnessAssessors.
        ASSESSORS = New Common.Collections.List(Of FitnessAssessorEntry)(2)

        ' Summing is the only fitness assessor offered for this solver.
        ASSESSORS.Add(New FitnessAssessorEntry("Summing", GetType(SummingModelFitnessAssessor)))
    End Sub

    ''' <summary>
    ''' The designer version's constructor makes the InitializeComponent() call.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' This form's constructor.
    ''' </summary>
    ''' <param name="jInterface">
    ''' The <see cref="SOLLENIXInterface"/> to be configured by this form.
    ''' </param>
    ''' <param name="parent">The parent form of this configuration form.</param>
    ''' <param name="utils">
    ''' The <see cref="TMOForm.Utilities"/> to be used by the new form.
    ''' </param>
    Public Sub New(ByVal jInterface As SOLLENIXInterface, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        ' The base form receives the interface before the designer controls exist. This form's own
        ' field is set only after InitializeComponent.
        MyBase.New(jInterface, parent, utils)

        ' Call the below to use the Designer
        InitializeComponent()

        ' mySOLLENIXInterface is declared WithEvents, so this assignment is what connects all the
        ' Handles mySOLLENIXInterface.* handlers. Until then the field is Nothing, which is why the
        ' reset and manage helpers check for Nothing.
        Me.mySOLLENIXInterface = jInterface

    End Sub

#End Region ' End Constructor

#Region " Form Control Events "

    ''' <summary>
    ''' Handles loading of this form.
    ''' </summary>
    ''' <param name="e">Arguments for handling the form's load.</param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The base form loads first, so its controls and bindings exist before the handlers below
        ' are attached.
        MyBase.OnLoad(e)

        ' In the designer there is no interface instance, so none of the binding setup runs.
        If Not DesignMode Then
            ' The item lists are filled before the binding source is pointed at the interface, so
            ' each SelectedItem binding finds its bound value already in the list when the first
            ' value is pushed.
            Me.comboConvergence.DataSource = DRANONO.SOLLENIXInterface.AllowedConvergenceTypes
            Me.comboMutation.DataSource = DRANONO.SOLLENIXInterface.AllowedMutationTypes
            Me.comboCrossover.DataSource = DRANONO.SOLLENIXInterface.AllowedCrossoverTypes
            Me.comboLogLevel.DataSource = DRANONO.SOLLENIXInterface.AllowedLoggingLevels
            Me.comboInitMeth.DataSource = DRANONO.SOLLENIXInterface.AllowedInitializerTypes
            ' Before this point the binding source only carries the SOLLENIXInterface type. Assigning
            ' the instance pushes every bound property into its control.
            Me.SOLLENIXInterfaceBindingSource.DataSource = Me.mySOLLENIXInterface

            ' Put our name in the title bar
            Me.Text = "Edit """ & Me.mySOLLENIXInterface.StringID & """ Settings"

            ' The enumerative check box and timeout box are not data-bound, so they are filled
            ' here from the interface. The timeout text is set before its enabled state is
            ' applied.
            Me.ResetStoreDiscardsCheck()
            Me.ResetPrintEachPopCheck()
            Me.ResetEnumInitCheck()
            Me.ResetTimeoutField()
            Me.ManageTimeoutField()

            ' Each DataBindings("Text") lookup needs the designer's Text binding on that control.
            ' A control without one yields no binding, and adding the handler then fails.
            AddHandler Me.txtRandSeed.DataBindings("Text").Parse, AddressOf rSeedBinding_Parse
            AddHandler Me.txtPopSize.DataBindings("Text").Parse, AddressOf popSizeBinding_Parse
            AddHandler Me.txtNumCrossPts.DataBindings("Text").Parse, AddressOf numCrossPtsBinding_Parse
            AddHandler Me.txtMaxGens.DataBindings("Text").Parse, AddressOf maxGensBinding_Parse
            AddHandler Me.txtMaxTime.DataBindings("Text").Parse, AddressOf maxTimeBinding_Parse
            AddHandler Me.txtMaxEvals.DataBindings("Text").Parse, AddressOf maxEvalsBinding_Parse
            AddHandler Me.txtTrackedGens.DataBindings("Text").Parse, AddressOf trackedNumGensBinding_Parse
            AddHandler Me.txtEvalConcur.DataBindings("Text").Parse, AddressOf evalConcurrBinding_Parse
            AddHandler Me.txtCrossRate.DataBindings("Text").Parse, AddressOf crossRateBinding_Parse
            AddHandler Me.txtMutRate.DataBindings("Text").Parse, AddressOf mutRateBinding_Parse
            AddHandler Me.txtPctChng.DataBindings("Text").Parse, AddressOf pctChngBinding_Parse
            AddHandler Me.txtMaxDiscBufSize.DataBindings("Text").Parse, AddressOf maxDiscBufSizeBinding_Parse
            AddHandler Me.txtLocSrchMinGens.DataBindings("Text").Parse, AddressOf locSrchMinGensBinding_Parse
            AddHandler Me.txtLocSrchProb.DataBindings("Text").Parse, AddressOf locSrchProb_Parse

            ' For all of our bound controls, we'd like to revert to our value if
            ' the user presses escape and can accept the value if the control is
            ' validated.
            '
            ' Handle all text boxes
            AddHandler Me.txtAlgName.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            ' Every bound text box gets the same escape-revert and validated-revert pair. A new
            ' bound field needs a line in both lists. txtTimeout is left out because it is unbound
            ' and has its own handlers.
            AddHandler Me.txtRandSeed.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtEvalConcur.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtPopSize.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtHistLen.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtCrossRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtNumCrossPts.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMutRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMaxGens.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMaxEvals.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMaxTime.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtPctChng.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtTrackedGens.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtLogFile.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtInitFile.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMaxDiscBufSize.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtLocSrchMinGens.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtLocSrchProb.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

            AddHandler Me.txtAlgName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtRandSeed.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtEvalConcur.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtPopSize.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtHistLen.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtCrossRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtNumCrossPts.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMutRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMaxGens.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMaxEvals.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMaxTime.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtPctChng.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtTrackedGens.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtLogFile.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtInitFile.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMaxDiscBufSize.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtLocSrchMinGens.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtLocSrchProb.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            '
            ' Handle all Combo Boxes
            AddHandler Me.comboConvergence.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            ' The combo boxes get the matching combo-box pair of revert handlers.
            AddHandler Me.comboCrossover.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboEvaler.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboFtnsAssess.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboLogLevel.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboMutation.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboInitMeth.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
            '
            AddHandler Me.comboConvergence.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboCrossover.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboEvaler.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboFtnsAssess.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboLogLevel.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboMutation.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
            AddHandler Me.comboInitMeth.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert

            ' Emulate a change in the initializer name for the initializer file
            ' combobox.
            Me.ManageInitializerFileField()
            ' Both helpers read InitializerName, so they run once here to match the initial value.
            ' Afterwards ChangedInitializerName keeps them current.
            Me.ManageViewInitFileButton()

            ' Manage the max discard cache size.
            Me.ManageMaxDiscardsCacheSizeField()
        End If
    End Sub

    ''' <summary>
    ''' Handles cleanup when this form is closed.
    ''' </summary>
    ''' <param name="e">Arguments for handling the form's closure.</param>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Clearing the WithEvents field detaches every Handles mySOLLENIXInterface.* handler, so later
        ' changes on the interface no longer reach this closed form. After this the tab update
        ' functions return early.
        Me.mySOLLENIXInterface = Nothing
        ' The binding source goes back to the bare type, so bound controls drop the instance but
        ' keep a valid property schema.
        Me.SOLLENIXInterfaceBindingSource.DataSource = GetType(SOLLENIXInterface)

        Return
    End Sub

#End Region ' End Form Control Events section.

#Region " Class Method Overrides "

    ''' <summary>
    ''' Overridden to return the type of fitness assessment methods that we
    ''' support for the SOLLENIXInterface.
    ''' </summary>
    Protected Overrides ReadOnly Property _
    FitnessAssessors() As Common.Collections.IReadOnlyList(Of FitnessAssessorEntry)
        Get
            ' All forms get the same shared list, exposed only as a read-only view.
            Return ASSESSORS
        End Get
    End Property

    ''' <summary>
    ''' Updates all error indicators on the form.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which to add any errors that occurred during
    ''' the update operation.
    ''' </param>
    ''' <returns>
    ''' The <see cref="Log"/> holding any errors found.
    ''' </returns>
    Protected Overrides Function _
    UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log

        ' First, allow our base form to update all error indicators
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' Next update field errors of this form.
        errLog = Me.UpdateFieldErrorIndicators(errLog)

        Return errLog
    End Function

    Protected Overrides Function _
    UpdateAlgorithmTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        ' After the form has closed, no checks run and the icons keep their last state.
        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update algorithm tab errors.
        allResults.AddEntry(Me.SetError(txtAlgName, _
                                        jInt.CheckAlgorithmName(Nothing)))
        allResults.AddEntry(Me.SetError(txtRandSeed, _
                                        jInt.CheckRandomSeed(Nothing)))
        ' The evaluation-concurrency result is shown on the reset button, not on txtEvalConcur.
        allResults.AddEntry(Me.SetError(btnResetEvalConcur, _
                                        jInt.CheckEvaluationConcurrency(Nothing)))
        allResults.AddEntry(Me.SetError(txtHistLen, _
                                        jInt.CheckHistoryLength(Nothing)))
        allResults.AddEntry(Me.SetError(ckbPrintPop, _
                                        jInt.CheckPrintEachPop(Nothing)))
        allResults.AddEntry(Me.SetError(ckbStoreDiscards, _
                                        jInt.CheckStoreDiscards(Nothing)))
        allResults.AddEntry(Me.SetError(txtMaxDiscBufSize, _
                                        jInt.CheckMaxStoredDiscards(Nothing)))
        allResults.AddEntry(Me.SetError(txtLocSrchProb, _
                                        jInt.CheckLocalSearchProbability(Nothing)))
        allResults.AddEntry(Me.SetError(txtLocSrchMinGens, _
                                        jInt.CheckLocalSearchStartIteration(Nothing)))

        ' All done.
        MyBase.UpdateAlgorithmTabErrorIndicators(allResults)

        ' Unlike the other tabs, this one hands its results to the base implementation instead of
        ' setting the tab image itself. The base return value is not used.
        Return errLog.Merge(allResults)
    End Function

    Protected Overridable Function _
    UpdateInitializationTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update initialization tab errors.
        allResults.AddEntry(Me.SetError(txtPopSize, _
                                        jInt.CheckPopulationSize(Nothing)))
        allResults.AddEntry(Me.SetError(ckbEnumInit, _
                                        jInt.CheckUseEnumerativeInitialization(Nothing)))
        ' The timeout result is shown on the "Minutes" label, not on txtTimeout.
        allResults.AddEntry(Me.SetError(labMinutes, _
                                        jInt.CheckEnumerativeTimeout(Nothing)))
        allResults.AddEntry(Me.SetError(comboInitMeth, _
                                        jInt.CheckInitializerName(Nothing)))
        ' The initialization-file result is shown on the view button, not on txtInitFile.
        allResults.AddEntry(Me.SetError(btnViewInitFile, _
                                        jInt.CheckInitializationFile(Nothing)))

        ' All done.
        Me.tpInitialization.ImageIndex = _
            If([allResults].IsEmpty, -1, [allResults].MostSeriousEntryCategory)
        Return errLog.Merge(allResults)
    End Function

    Protected Overridable Function _
    UpdateSelectionTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' No selection fields exist on this form, so only the log is checked.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    Protected Overridable Function _
    UpdateCrossoverTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update crossover tab errors.
        allResults.AddEntry(Me.SetError(comboCrossover, _
                                        jInt.CheckCrosserName(Nothing)))
        allResults.AddEntry(Me.SetError(txtCrossRate, _
                                        jInt.CheckCrossoverRate(Nothing)))
        allResults.AddEntry(Me.SetError(txtNumCrossPts, _
                                        jInt.CheckNumCrossoverPoints(Nothing)))

        ' All done.
        Me.tpCrossover.ImageIndex = _
            If([allResults].IsEmpty, -1, [allResults].MostSeriousEntryCategory)
        Return errLog.Merge(allResults)
    End Function

    Protected Overridable Function _
    UpdateMutationTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update mutation tab errors.
        allResults.AddEntry(Me.SetError(comboMutation, _
                                        jInt.CheckMutatorName(Nothing)))
        allResults.AddEntry(Me.SetError(txtMutRate, _
                                        jInt.CheckMutationRate(Nothing)))

        ' All done.
        Me.tpMutation.ImageIndex = _
            If([allResults].IsEmpty, -1, [allResults].MostSeriousEntryCategory)
        Return errLog.Merge(allResults)
    End Function

    Protected Overridable Function _
    UpdateConvergenceTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update convergence tab errors.
        allResults.AddEntry(Me.SetError(comboConvergence, _
                                        jInt.CheckConvergerName(Nothing)))
        allResults.AddEntry(Me.SetError(txtMaxGens, _
                                        jInt.CheckMaxGenerations(Nothing)))
        allResults.AddEntry(Me.SetError(txtMaxEvals, _
                                        jInt.CheckMaxEvaluations(Nothing)))
        allResults.AddEntry(Me.SetError(txtMaxTime, _
                                        jInt.CheckMaxTime(Nothing)))
        allResults.AddEntry(Me.SetError(txtPctChng, _
                                        jInt.CheckTrackedPercentChange(Nothing)))
        allResults.AddEntry(Me.SetError(txtTrackedGens, _
                                        jInt.CheckNumTrackedGenerations(Nothing)))

        ' All done.
        Me.tpConvergence.ImageIndex = _
            If([allResults].IsEmpty, -1, [allResults].MostSeriousEntryCategory)
        Return errLog.Merge(allResults)
    End Function

    Protected Overridable Function _
    UpdateLoggingTabErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Get the check results so that we know which fields do and do not have
        ' errors.
        Dim jInt As SOLLENIXInterface = Me.mySOLLENIXInterface

        If jInt Is Nothing Then
            Return errLog
        End If

        Dim allResults As New Log

        ' Update logging errors.
        allResults.AddEntry(Me.SetError(txtLogFile, _
                                        jInt.CheckLogFilename(Nothing)))
        allResults.AddEntry(Me.SetError(comboLogLevel, _
                                        jInt.CheckLoggingLevel(Nothing)))

        ' All done.
        Me.tpLogging.ImageIndex = _
            If([allResults].IsEmpty, -1, [allResults].MostSeriousEntryCategory)
        Return errLog.Merge(allResults)
    End Function

    ''' <summary>
    ''' Updates errors and warnings any non-generic fields on the form.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which to add any errors that occurred during
    ''' the update operation.
    ''' </param>
    ''' <returns>
    ''' The <see cref="Log"/> holding any errors or warnings found.
    ''' </returns>
    Protected Overrides Function _
    UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log

        ' Call our parent's implementation
        errLog = MyBase.UpdateFieldErrorIndicators(errLog)

        ' Update the initialization tab errors.
        Me.UpdateInitializationTabErrorIndicators(errLog)

        ' Update the crossover tab errors.
        Me.UpdateCrossoverTabErrorIndicators(errLog)

        ' Update the mutation tab errors.
        Me.UpdateMutationTabErrorIndicators(errLog)

        ' Update the logging tab errors.
        Me.UpdateLoggingTabErrorIndicators(errLog)

        ' Update the convergence tab errors.
        Me.UpdateConvergenceTabErrorIndicators(errLog)

        ' Update the selection tab errors.
        Me.UpdateSelectionTabErrorIndicators(errLog)

        ' All done.
        Return errLog
    End Function

#End Region ' End Class Method Overrides

#Region " Help Methods "

    ''' <summary>
    ''' Helper that manages the text box for the max discard cache size.
    ''' </summary>
    ''' <remarks>
    ''' The max discard cache size can only be enabled if the store discards
    ''' option has been turned on in the <see cref="SOLLENIXInterface"/> being
    ''' configured.
    ''' </remarks>
    Protected Sub ManageMaxDiscardsCacheSizeField()
        ' This reads the interface without a Nothing check, so it may only be called while the
        ' form is attached to an interface.
        Me.txtMaxDiscBufSize.Enabled = Me.mySOLLENIXInterface.StoreDiscards
    End Sub

    ''' <summary>
    ''' Handles making sure that the view init file button is enabled/disabled
    ''' appropriately.
    ''' </summary>
    Protected Sub ManageViewInitFileButton()
        ' The button is enabled only when the file exists and the initializer is exactly "Warm
        ' Start + Random". File.Exists returns False for an empty or invalid path instead of
        ' throwing.
        Me.btnViewInitFile.Enabled = _
            (IO.File.Exists(Me.mySOLLENIXInterface.InitializationFile) _
             AndAlso Me.mySOLLENIXInterface.InitializerName = "Warm Start + Random")
    End Sub

    ''' <summary>
    ''' Handler for handling affiliated value changed events of the affiliate
    ''' value.
    ''' </summary>
    Protected Overrides Sub AddSolverHandlers()
        MyBase.AddSolverHandlers()

        ' Affiliated-value events are attached only while an interface is present.
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.AddAllAffiliatedValueEvents(Of SOLLENIXInterface)(Me.mySOLLENIXInterface)
        End If

        Return
    End Sub

    ''' <summary>
    ''' Handler for handling affiliated value changed events of the affiliate
    ''' value.
    ''' </summary>
    Protected Overrides Sub RemoveSolverHandlers()
        MyBase.RemoveSolverHandlers()

        ' This mirrors AddSolverHandlers and detaches only what was attached for a present
        ' interface.
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.RemoveAllAffiliatedValueEvents(Of SOLLENIXInterface)(Me.mySOLLENIXInterface)
        End If

        Return
    End Sub

#End Region ' End Help Methods section.

#Region " Overrides "

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            ' This is the help page shown for this form.
            Return "GeneralConfiguration.html"
        End Get
    End Property

    ''' <summary>
    ''' Helper that handles making sure the file field text box is appropriately
    ''' enabled.
    ''' </summary>
    Protected Overridable Sub ManageInitializerFileField()
        ' This literal must match the warm-start entry in AllowedInitializerTypes and the one in
        ' ManageViewInitFileButton. If it differs, the file field stays disabled.
        Me.txtInitFile.Enabled = (Me.mySOLLENIXInterface.InitializerName = "Warm Start + Random")
        Me.btnBrowseInitFile.Enabled = Me.txtInitFile.Enabled
    End Sub

#End Region ' End Overrides section.

#Region " Event Handling "

    ''' <summary>
    ''' Handler for when the print each population check box is checked.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub ckbPrintPop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbPrintPop.CheckedChanged
        ' The check-box handlers write only while an interface is attached, so a Checked change
        ' after close is ignored.
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.mySOLLENIXInterface.PrintEachPop = Me.ckbPrintPop.Checked
        End If
        Return
    End Sub

    ''' <summary>
    ''' Handler for when the store discards check box is checked.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub ckbStoreDiscards_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbStoreDiscards.CheckedChanged
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.mySOLLENIXInterface.StoreDiscards = Me.ckbStoreDiscards.Checked
        End If
        Return
    End Sub

    ''' <summary>
    ''' Handler for when the use enumerative initialization check box is checked.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub ckbEnumInit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbEnumInit.CheckedChanged
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.mySOLLENIXInterface.UseEnumerativeInitialization = Me.ckbEnumInit.Checked
        End If
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the enumerative initialization timeout has
    ''' changed on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedEnumerativeTimeout(ByVal sender As SOLLENIXInterface, _
                                                          ByVal args As _
                                                          ModifiedValueWithUndoEventArgs(Of TimeSpan)) _
    Handles mySOLLENIXInterface.ChangedEnumerativeTimeout
        ' The handler re-shows the stored timeout in minutes, replacing whatever text was typed.
        Me.ResetTimeoutField()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the print each population setting has
    ''' changed on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedPrintEachPop(ByVal sender As SOLLENIXInterface, _
                                                    ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangedPrintEachPop
        Me.ResetPrintEachPopCheck()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the store discards setting has
    ''' changed on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedStoreDiscards(ByVal sender As SOLLENIXInterface, _
                                                     ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangedStoreDiscards
        ' The buffer-size field follows StoreDiscards, so it must be refreshed whenever that value
        ' changes.
        Me.ResetStoreDiscardsCheck()

        ' This also affects the max discards buffer field that needs to be
        ' enabled or disabled.
        Me.ManageMaxDiscardsCacheSizeField()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the use enumerative initialization has changed on
    ''' the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedUseEnumerativeInitialization(ByVal sender As SOLLENIXInterface, _
                                                                             ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangedUseEnumerativeInitialization
        ' The enabled state is set before the text, so the timeout box is cleared exactly when it
        ' becomes disabled.
        Me.ResetEnumInitCheck()
        Me.ManageTimeoutField()
        Me.ResetTimeoutField()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the user decides not to change the enumeraive
    ''' timeout on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangeEnumerativeTimeoutCanceled(ByVal sender As SOLLENIXInterface, _
                                                                         ByVal args As ModifyValueCanceledEventArgs(Of TimeSpan)) _
    Handles mySOLLENIXInterface.ChangeEnumerativeTimeoutCanceled
        ' A cancelled timeout change restores the formatted value the interface still holds.
        Me.ManageTimeoutField()
        Me.ResetTimeoutField()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the user decides not to change the print each
    ''' population setting on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangePrintEachPopCanceled(ByVal sender As SOLLENIXInterface, _
                                                                   ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangePrintEachPopCanceled
        Me.ResetPrintEachPopCheck()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the user decides not to change the store 
    ''' discards setting on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangeStoreDiscardsCanceled(ByVal sender As SOLLENIXInterface, _
                                                                    ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangeStoreDiscardsCanceled, _
            mySOLLENIXInterface.ChangePrintEachPopCanceled
        ' This handler is also bound to ChangePrintEachPopCanceled, so a cancelled
        ' print-each-population change re-syncs both check boxes.
        Me.ResetStoreDiscardsCheck()
        Return
    End Sub

    ''' <summary>
    ''' Handler that fires when the user decides not to change the use 
    ''' enumerative initialization setting on the interface being configured.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub _
    mySOLLENIXInterface_ChangeUseEnumerativeInitializationCanceled(ByVal sender As SOLLENIXInterface, _
                                                               ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) _
    Handles mySOLLENIXInterface.ChangeUseEnumerativeInitializationCanceled
        Me.ResetEnumInitCheck()
        ' The same order as the changed handler applies: enable state first, then the text.
        Me.ManageTimeoutField()
        Me.ResetTimeoutField()
        Return
    End Sub

    ''' <summary>
    ''' Resets the print each population check box to reflect the value found on
    ''' the associated <see cref="SOLLENIXInterface"/>.
    ''' </summary>
    Private Sub ResetPrintEachPopCheck()
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            ' The handler is detached while Checked is set from the interface, so this
            ' programmatic change is not written back as a user edit, which would raise the
            ' Changed event again and call this method in a loop.
            RemoveHandler Me.ckbPrintPop.CheckedChanged, _
                          AddressOf Me.ckbPrintPop_CheckedChanged
            Me.ckbPrintPop.Checked = Me.mySOLLENIXInterface.PrintEachPop
            AddHandler Me.ckbPrintPop.CheckedChanged, _
                       AddressOf Me.ckbPrintPop_CheckedChanged
        End If
        Return
    End Sub

    ''' <summary>
    ''' Resets the store discard check box to reflect the value found on the
    ''' associated <see cref="SOLLENIXInterface"/>.
    ''' </summary>
    Private Sub ResetStoreDiscardsCheck()
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            ' The handler is detached around the assignment for the same reason as in
            ' ResetPrintEachPopCheck.
            RemoveHandler Me.ckbStoreDiscards.CheckedChanged, _
                          AddressOf Me.ckbStoreDiscards_CheckedChanged
            Me.ckbStoreDiscards.Checked = Me.mySOLLENIXInterface.StoreDiscards
            AddHandler Me.ckbStoreDiscards.CheckedChanged, _
                       AddressOf Me.ckbStoreDiscards_CheckedChanged
        End If
    End Sub

    ''' <summary>
    ''' Resets the enumerative initialization setting check box to reflect the
    ''' state found on the associated <see cref="SOLLENIXInterface"/>.
    ''' </summary>
    Private Sub ResetEnumInitCheck()
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            ' The handler is detached around the assignment for the same reason as in
            ' ResetPrintEachPopCheck.
            RemoveHandler Me.ckbEnumInit.CheckedChanged, _
                          AddressOf Me.ckbEnumInit_CheckedChanged
            Me.ckbEnumInit.Checked = Me.mySOLLENIXInterface.UseEnumerativeInitialization
            AddHandler Me.ckbEnumInit.CheckedChanged, _
                       AddressOf Me.ckbEnumInit_CheckedChanged
        End If
        Return
    End Sub

    ''' <summary>
    ''' Resets the enumerative init timeout re-showing the appropriate value.
    ''' </summary>
    Private Sub ResetTimeoutField()
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            ' The box shows empty whenever enumerative initialization is off, matching
            ' ManageTimeoutField disabling it.
            Dim minString As String = String.Empty
            If Me.mySOLLENIXInterface.UseEnumerativeInitialization Then
                ' For example, a 100-second timeout is 1.6667 minutes and shows as "1.667". A
                ' 90-second timeout shows as "1.5", with no trailing zeros. Only the display is
                ' rounded.
                minString = _
                    Me.mySOLLENIXInterface.EnumerativeTimeout.TotalMinutes.ToString("0.###")
            End If
            Me.txtTimeout.Text = minString
        End If
        Return
    End Sub

    ''' <summary>
    ''' Enables or disables the appropriate controls based on whether or not we
    ''' should be allowed to modify the enumerative initialization timeout.
    ''' </summary>
    ''' <returns>
    ''' <see langword="True"/> if the time out field was enabled,
    ''' <see langword="False"/> otherwise.
    ''' </returns>
    Private Function ManageTimeoutField() As Boolean
        ' With no interface attached, the enabled state is left as it is and only reported.
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            Me.txtTimeout.Enabled = Me.mySOLLENIXInterface.UseEnumerativeInitialization
        End If
        Return Me.txtTimeout.Enabled
    End Function

    ''' <summary>
    ''' Handles the validation of the timeout text box.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    ''' <remarks>
    ''' This handles the validation of the value in the text box.
    ''' </remarks>
    Private Sub txtTimeout_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTimeout.Validated
        If Not (Me.mySOLLENIXInterface Is Nothing) Then
            ' This runs only after txtTimeout_Validating accepted the text, because Validated is
            ' not raised when Validating cancels. Both use the current culture, so the two parses
            ' agree. For example, "1.5" becomes a TimeSpan of 90 seconds.
            ' Text equal to the shown, rounded value is left alone so the stored value is kept.
            If Me.txtTimeout.Text <> _
                Me.mySOLLENIXInterface.EnumerativeTimeout.TotalMinutes.ToString("0.###") Then
                Dim min As Double = Double.Parse(Me.txtTimeout.Text)
                Me.mySOLLENIXInterface.EnumerativeTimeout = TimeSpan.FromMinutes(min)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles checking the entered number of minutes as it is being validated.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    ''' <remarks>
    ''' Since we don't have a real TimeSpan control, we do actually do a little
    ''' validation here.
    ''' </remarks>
    Private Sub txtTimeout_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTimeout.Validating
        ' A disabled box (enumerative initialization off) is left empty and holds nothing to check.
        If Not Me.txtTimeout.Enabled Then Return
        Dim input As String = Me.txtTimeout.Text
        Dim min As Double = 0.0
        ' An empty box fails here as well, so the timeout cannot be left blank while the box is
        ' enabled. Any number that parses and fits in a TimeSpan, including a negative one, is
        ' passed on to the interface.
        If Not Double.TryParse(input, min) OrElse Double.IsNaN(min) _
           OrElse min >= TimeSpan.MaxValue.TotalMinutes _
           OrElse min <= TimeSpan.MinValue.TotalMinutes Then
            MMPropChangeCanceled.Show( _
                New Log( _
                    LogCategories.Error, _
                    String.Concat( _
                        "The input """, input, _
                        """ cannot be interpreted as a number of minutes for the timeout.")))
            ' Cancelling keeps focus in the box until a number is typed or Esc restores the shown
            ' value.
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Handles when the user types the escape key while the text box is focused
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    ''' <remarks>
    ''' if we just revert the text, the user can still move on after this.  We
    ''' want to revert the value itself.
    ''' </remarks>
    Private Sub txtTimeout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress
        ' Only the text is restored. Because txtTimeout_Validated skips text that matches the
        ' shown value, the interface keeps the value it already held.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.ResetTimeoutField()
        End If
    End Sub

    ''' <summary>
    ''' Handles when the user edits the random seed entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub rSeedBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        ' Each parse handler passes a field name for messages, the current interface value and the
        ' shared cancel dialog to a common helper. Whole-number fields use the unsigned helper,
        ' rates and times the real helper.
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("random seed", e, Me.mySOLLENIXInterface.RandomSeed, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the population size entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub popSizeBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("population size", e, Me.mySOLLENIXInterface.PopulationSize, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the number of crossover points entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub numCrossPtsBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("number of crossover points", e, Me.mySOLLENIXInterface.NumCrossoverPoints, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the max generations entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub maxGensBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("maximum generations", e, Me.mySOLLENIXInterface.MaxGenerations, Me.MMPropChangeCanceled)
    End Sub

    Private Sub maxTimeBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        ' The maximum time is a real number of seconds, while the enumerative timeout is entered
        ' in minutes.
        Common.Application.GUI.UtilFuncs.realBinding_Parse("maximum time (sec)", e, Me.mySOLLENIXInterface.MaxTime, Me.MMPropChangeCanceled)
    End Sub
    ''' <summary>
    ''' Handles when the user edits the max evaluations entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub maxEvalsBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("maximum evaluations", e, Me.mySOLLENIXInterface.MaxEvaluations, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the tracked number of generations entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub trackedNumGensBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("number of tracked generations", e, Me.mySOLLENIXInterface.NumTrackedGenerations, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the evaluation concurrency entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub evalConcurrBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("evaluation concurrency", e, Me.mySOLLENIXInterface.EvaluationConcurrency, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the crossover rate entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub crossRateBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.realBinding_Parse("crossover rate", e, Me.mySOLLENIXInterface.CrossoverRate, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the mutation rate entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub mutRateBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.realBinding_Parse("mutation rate", e, Me.mySOLLENIXInterface.MutationRate, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the percent change entry field
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub pctChngBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.realBinding_Parse("percent change", e, Me.mySOLLENIXInterface.TrackedPercentChange, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the local search start generation value.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub locSrchMinGensBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        ' This count uses the signed integer helper, unlike the other generation and size counts.
        Common.Application.GUI.UtilFuncs.integerBinding_Parse("local search start generation", e, Me.mySOLLENIXInterface.LocalSearchStartIteration, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the local search probability.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub locSrchProb_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.realBinding_Parse("local search probability", e, Me.mySOLLENIXInterface.LocalSearchProbability, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user edits the max stored discards value.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub maxDiscBufSizeBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("max stored discards", e, Me.mySOLLENIXInterface.MaxStoredDiscards, Me.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Handles when the user clicks the browse button next to the init file
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub btnBrowseInitFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseInitFile.Click
        Using openInitFile As New OpenFileDialog()
            ' This starts as the current initialization file path and becomes that file's folder
            ' when the file exists. When none is set, My Documents is used instead.
            Dim currOpenDir As String = Me.mySOLLENIXInterface.InitializationFile
            If IO.File.Exists(currOpenDir) Then currOpenDir = Path.GetDirectoryName(currOpenDir)

            If String.IsNullOrEmpty(currOpenDir) Then
                currOpenDir = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If

            openInitFile.InitialDirectory = currOpenDir
            ' Data files are listed first, so they are the default filter.
            openInitFile.Filter = _
                "Data Files (*.dat; *.txt)|*.dat;*.txt|All Files (*.*)|*.*"
            ' Cancelling the dialog leaves the interface unchanged.
            If openInitFile.ShowDialog() <> DialogResult.OK Then
                ' Nothing to do here.
                Return
            End If

            ' Set the user selected file name into the solver.
            Me.mySOLLENIXInterface.InitializationFile = openInitFile.FileName
        End Using
    End Sub

    ''' <summary>
    ''' Handles when the user tries to change the initialization algorithm
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedInitializerName(ByVal sender As SOLLENIXInterface, _
                                                                ByVal args As ModifiedValueWithUndoEventArgs(Of String)) _
    Handles mySOLLENIXInterface.ChangedInitializerName
        ' A new initializer can enable or disable both the file field and the view button.
        Me.ManageInitializerFileField()
        Me.ManageViewInitFileButton()
        Return
    End Sub

    ''' <summary>
    ''' Handles when the user tries to view the log file associated with the current SOLLENIX configuration
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub btnViewLogfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogfile.Click
        ' The text box mirrors LogFilename through its binding. The path is handed to the shell as
        ' a file URL to open with its default program.
        System.Diagnostics.Process.Start("file://" & Me.txtLogFile.Text)
    End Sub

    ''' <summary>
    ''' Handles when the user tries to view the initialization file associated 
    ''' with the current SOLLENIX configuration.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub btnViewInitFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewInitFile.Click
        ' The path is opened the same way as the log file. The button is enabled only when that
        ' file exists.
        System.Diagnostics.Process.Start("file://" & Me.txtInitFile.Text)
    End Sub

    ''' <summary>
    ''' Handles when the user tries to change the name of the file from which to 
    ''' get the initialization population for our SOLLENIX interface.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="args">Arguments for handling the event.</param>
    Private Sub mySOLLENIXInterface_ChangedInitializationFile(ByVal sender As SOLLENIXInterface, _
                                                                          ByVal args As ModifiedValueWithUndoEventArgs(Of String)) _
    Handles mySOLLENIXInterface.ChangedInitializationFile
        ' The view button depends on whether the file exists, so it is rechecked whenever the file
        ' name changes.
        Me.ManageViewInitFileButton()
        Return
    End Sub

    ''' <summary>
    ''' Handles when the user clicks on the button to reset the evaluation
    ''' concurrency value.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub btnResetEvalConcur_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetEvalConcur.Click
        ' The new value goes through the interface, so the bound text box and error icon refresh
        ' from its change event.
        Me.mySOLLENIXInterface.EvaluationConcurrency = Common.Util.UtilFuncs.GetNumberOfProcessors()
    End Sub

    ''' <summary>
    ''' Handles when the user changes a selected item in one of the combos
    ''' causing the value to change in the Solver.
    ''' </summary>
    ''' <param name="sender">The service that fired this event.</param>
    ''' <param name="e">Arguments for handling the event.</param>
    Private Sub combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboCrossover.SelectedIndexChanged, comboConvergence.SelectedIndexChanged, comboMutation.SelectedIndexChanged, comboInitMeth.SelectedIndexChanged, comboLogLevel.SelectedIndexChanged
        ' The combo boxes are bound with DataSourceUpdateMode.Never, so a pick reaches the
        ' interface only through this explicit WriteValue. Every combo wired to this handler must
        ' keep a "SelectedItem" binding, or the indexer returns no binding and the call fails.
        Dim thisCombo As ComboBox = TryCast(sender, ComboBox)
        If thisCombo IsNot Nothing Then
            thisCombo.DataBindings("SelectedItem").WriteValue()
        End If
    End Sub

#End Region ' End Event Handling section.

#Region "Data"

    ''' <summary>
    ''' Fields that store the things this form is configuring.
    ''' </summary>
    Protected WithEvents mySOLLENIXInterface As SOLLENIXInterface

#End Region ' End Data section.

#End Region ' End Methods section.

End Class
