Imports System.ComponentModel
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Common.Application.GUI
Imports Common.Application.SMGUI
Imports Common.GUI.Util
Imports Common.GUI.Util.UtilFuncs
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports DRANONO.Solvers
Imports DRANONO.Solvers.Mathematica
''' <summary>
''' A GUI form for specifying the randSeed property as well as the inherited 
''' properties of SolverInterface.
''' </summary>
Public Class frmConfigureStackelEnum

#Region " Fields and Properties "

    ''' <summary> The solver interface you work with on this form. </summary>
    Protected WithEvents myStackEnumInterface As StackelbergEnumerativeSolver

    ''' <summary>
    ''' The solver being configured on this form.
    ''' </summary>
    Public Shadows ReadOnly Property Solver As StackelbergEnumerativeSolver
        Get
            ' This is Shadows, not Overrides, so a reference typed as frmConfigureSolver gets the
            ' base Solver, not this property.
            Return myStackEnumInterface
        End Get
    End Property


#End Region 'Fields and Properties

#Region "Methods"

    ''' <summary> Attach controls of form to data sources. </summary>
    ''' <param name="e">The event data.</param>
    ''' <remarks> You must call the OnLoad method of 
    ''' the base class when overriding this method. </remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        'Always call the base method FIRST.
        MyBase.OnLoad(e)

        'This should only occur once the interface has been 
        'set (i.e., Shown has been called).
        StackelbergEnumerativeSolverBindingSource.DataSource = myStackEnumInterface

        'Parse events that are required to validate entries.
        AddHandler txtRandSeed.DataBindings.Item("Text").Parse, AddressOf rSeedBinding_Parse

        AddHandler txtRandSeed.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtRandSeed.Validated, AddressOf boundTextBox_Validated_Revert

    End Sub

    ''' <summary> 
    ''' Releases all event handlers and cleans up any other loose ends, 
    ''' especially those created by OnLoad. 
    ''' </summary>
    ''' <param name="e">The event data.</param>
    ''' <remarks> You must call the OnFormClosed method of 
    ''' the base class when overriding this method. </remarks>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)

        'Always call the base method FIRST.
        MyBase.OnFormClosed(e)

        'Release handlers attached to certain data sources.
        StackelbergEnumerativeSolverBindingSource.DataSource = GetType(StackelbergEnumerativeSolver)
        ' Cleared after the binding source is pointed back at the type. From here on, Solver
        ' returns Nothing and error indicator updates return early.
        myStackEnumInterface = Nothing

    End Sub

    ''' <summary>
    ''' Updates the error symbols on the algorithm tab and response groups 
    ''' tab.  This function overrides the base version of 
    ''' UpdateAlgorithmTabErrorIndicators.
    ''' </summary>
    ''' <param name="errLog">The Log to which to add errors.</param>
    ''' <remarks>The return and errLog values are non-null and 
    ''' unchanged from the input if and only 
    ''' if no algorithm fields are in error.</remarks>
    Protected Overrides Function UpdateAlgorithmTabErrorIndicators(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        'The following should be checked if someone attempts to finish.
        With myStackEnumInterface
            ' The With expression is evaluated once and does not throw on Nothing; only member
            ' access would. After the form closes this field is Nothing, so errLog comes back
            ' unchanged.
            If myStackEnumInterface Is Nothing Then Return errLog

            ' This form's entries and the base entries are collected apart from errLog, so they
            ' are merged into the caller's log in one step.
            Dim myLog As New Log

            ' CheckRandomSeed's result decides whether the error icon shows beside txtRandSeed,
            ' and the same result goes into the log.
            myLog.AddEntry(SetError(txtRandSeed, _
                                    .CheckRandomSeed(Nothing), _
                                    ErrorIconAlignment.MiddleRight, 12))
            ' The base checks write into myLog too, so the merged result covers the shared solver
            ' settings as well as the seed.
            MyBase.UpdateAlgorithmTabErrorIndicators(myLog)

            Return errLog.Merge(myLog)

        End With

    End Function

    ''' <summary>
    ''' Activates event handlers that notifying viewers and listeners that 
    ''' any value of the interface has changed.
    ''' </summary>
    Protected Overrides Sub AddSolverHandlers()

        'Handlers for when selected items change.
        AddAllValueChangeEvents(myStackEnumInterface, _
                                 "RandomSeed")

        ' RandomSeed handlers are added before the base handlers and removed before them too, so
        ' the two lists stay paired.
        MyBase.AddSolverHandlers()

    End Sub

    ''' <summary>
    ''' Deactivates event handlers notifyings viewers and listeners when 
    ''' <i>any</i> property of the interface has changed.  
    ''' </summary>
    ''' <remarks>This is useful when loading an interface and changing
    ''' values in batch to minimize refreshes.</remarks>
    Protected Overrides Sub RemoveSolverHandlers()

        'Handlers for when selected items change.
        RemoveAllValueChangeEvents(myStackEnumInterface, _
                                   "RandomSeed")

        MyBase.RemoveSolverHandlers()

    End Sub

    ''' <summary>
    ''' Gets the help topic to show when the form help options are selected.
    ''' </summary>
    ''' <value>A string.</value>
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "GeneralConfiguration.html"
        End Get
    End Property

    ''' <summary>
    ''' Default constructor, used by the designer.
    ''' </summary>
    Protected Sub New()

        ' This designer-only path leaves myStackEnumInterface Nothing, so OnLoad binds to Nothing
        ' and the seed check is skipped.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Constructor to use when the solver is already initialized
    ''' according to a pre-specified setting that you do not
    ''' want to change unless the dialog command was properly executed.
    ''' </summary>
    ''' <param name="stackSolver">The Stackelberg solver to configure.</param>
    ''' <param name="parent">The parent of this form.</param>
    ''' <param name="utils">Utilities for this form.  This parameter is an 
    ''' optimization so the GUI values are constantly recomputed,
    ''' but it can be Nothing.</param>
    Public Sub New(ByVal stackSolver As StackelbergEnumerativeSolver, _
                      parent As Form, _
                      ByVal utils As TMOForm.Utilities)

        MyBase.New(stackSolver, parent, utils)
        Me.InitializeComponent()

        myStackEnumInterface = stackSolver

        ' stackSolver must not be Nothing; this line would throw NullReferenceException.
        myEvaluator = myStackEnumInterface.Evaluator


    End Sub

#End Region 'Methods

#Region "Control event handlers"

    ''' <summary>
    ''' Handles the option of trying to parse a new random seed.
    ''' </summary>
    ''' <param name="sender">The sender (textbox).</param>
    ''' <param name="e">Arguments for parsing.</param>
    Private Sub rSeedBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)

        ' The current RandomSeed value is passed along with the text being parsed.
        Common.Application.GUI.UtilFuncs.integerBinding_Parse("random seed", _
                                                               e, _
                                                               myStackEnumInterface.RandomSeed, _
                                                               MMPropChangeCanceled)

    End Sub

#End Region 'Control event handlers

End Class
