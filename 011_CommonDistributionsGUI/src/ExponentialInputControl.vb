#Region "Imports"

Imports Common
Imports Common.GUI.Util
Imports Common.Events
Imports Common.Logging

Imports Common.Logging.GUI

#End Region 'Imports

''' <summary>Input control for <see cref="Exponential"/> type distributions.</summary>
''' <remarks>For more information on the design of the final control, see <see cref="DistributionInputControl"/></remarks>
Public Class ExponentialInputControl

  ''' <summary>A <see cref="Type"/> indicating which type of <see cref="IDistribution"/> this control takes as input to its constructor and, therefore, handles/edits.</summary>
  Public Shared ReadOnly DIST_TYPE As Type = GetType(Exponential)

  ''' <summary>The distribution that is being edited by this control (casted to a <see cref="Exponential"/>).</summary>
  Protected WithEvents myExpDist As Exponential

#Region "Subclass changes"

  ''' <summary>The current field label for the lambda field.</summary>
  ''' <remarks>If <see cref="ControlMean"/> is <c>true</c>, this control actually binds to <see cref="Exponential.Mean"/>, and <see cref="tooltip"/> reflects that.</remarks>
  Public Property LambdaFieldLabel As String
    Get
      ' Once units have been applied, the text includes the units suffix, for example "Lambda
      ' (s)".
      Return Me.labLambda.Text
    End Get
    Set(value As String)
      ' This replaces the whole text, units included. The next units change finds no old suffix
      ' and appends the new one.
      Me.labLambda.Text = value
    End Set
  End Property

  ''' <summary>The current field label for the location field (shifts the distribution away from zero).</summary>
  Public Property LocationFieldLabel As String
    Get
      Return Me.labLocation.Text
    End Get
    Set(value As String)
      Me.labLocation.Text = value
    End Set
  End Property

  ''' <summary>A reference to the exponential distribution attached/being modified by this input control.</summary>
  Public Shadows ReadOnly Property Distribution As Exponential
    Get
      ' This is the same object as myDist, typed as Exponential. Code holding a base-class
      ' reference still gets the IDistribution property.
      Return Me.myExpDist
    End Get
  End Property
  ''' <summary>When set to <c>true</c>, the control binds to <see cref="Exponential.Mean">mean value</see> instead of <see cref="Exponential.Lambda">"rate parameter"</see>
  ''' and changes <see cref="tooltip"/> to reflect the choice.</summary>
  ''' <remarks>Defaults to <c>false</c>, in which case the control binds to the <see cref="Exponential.Lambda">"rate parameter"</see>.</remarks>
  Public Property ControlMean As Boolean
    Get
      ' The mode is read from the current binding's data member (its PropertyName is the box's
      ' "Text") and has no separate field, so it relies on txtLambda always having a "Text" binding.
      Return Me.txtLambda.DataBindings("Text").BindingMemberInfo.BindingField = "Mean"
    End Get
    Set(value As Boolean)
      Dim cur As Boolean = Me.ControlMean, curLambdaLabel As String = Me.labLambda.Text

      If cur = value Then Return

      ' WinForms refuses a second binding on the same control property, so the old one must be
      ' removed before adding the new one. Mono leaves a removed binding's Validating handler on
      ' the box, and one that was already bound (the box shown) would still write its property,
      ' so the old binding is first told never to write.
      Me.txtLambda.DataBindings("Text").DataSourceUpdateMode = DataSourceUpdateMode.Never
      Me.txtLambda.DataBindings.Clear()
      Dim newProp As String = If(value, "Mean", "Lambda"), newTip As String = If(value,
                                                                                 "The mean is location shifted.  If the location value is non-zero, then the true (unshifted) mean is the value shown minus the location.",
                                                                                 String.Empty)

      ' Formatting is enabled, as on the designer's bindings, so text is converted to and from
      ' Double the same way.
      Me.txtLambda.DataBindings.Add(New Binding("Text", Me.ExponentialBindingSource, newProp, True))

      ' The label is reset to the property name, which drops any custom LambdaFieldLabel, and
      ' the units are then appended again. The tooltip is empty in rate mode.
      Me.labLambda.Text = newProp : UpdateLabelUnits(labLambda, "", myDist.Units) : toolTip.SetToolTip(txtLambda, newTip)
    End Set
  End Property
#End Region 'Subclass changes

#Region "Input"

  ''' <summary>Checks all input to ensure it is valid.  It does NOT change any state or set any control values.
  ''' This method is NOT responsible (and shouldn't) for toggling any UI elements or attempting to write the values back to the data source.</summary>
  ''' <returns>A <see cref="Log"/> object containing the input warning/errors if any are found.  If none are found,
  ''' the <see cref="log.HighestLevel"/> property of the returned log will equal <see cref="Common.Logging.eLogLevels.All"/>.</returns>
  ''' <remarks>This method checks the properties of the attached <see cref="Distribution">function</see>.
  ''' Most users should call <see cref="UpdateAllErrorIndicators"/> which checks the input and, if there are errors, uses <see cref="DistributionInputControl.SetError"/>
  ''' (and <see cref="DistributionInputControl.ClearErrorIndicators"/> which utilizes an attached error provider) to indicate the problems.</remarks>
  Public Overrides Function CheckAllInput() As Log
    ' The base empty log is not used; the distribution's own check is the whole result.
    Return myExpDist.CheckDistribution()
  End Function
  ''' <summary>Checks all the input and (re)sets the error provider (presumably indicating any errors if present)</summary>
  ''' <remarks><em>Subclasses should override this message to handle return values like <see cref="eResults.Revert"/> 
  ''' (e.g., with a MsgBox maybe), and can show any warnings as well (ideally as tooltips).</em></remarks>
  Public Overrides Sub UpdateAllErrorIndicators()
    ' Only the lambda field gets an indicator here. The base call then raises
    ' InputMessagesChanged with the full CheckAllInput log.
    Me.SetError(Me.txtLambda, Me.myExpDist.CheckLambda())

    MyBase.UpdateAllErrorIndicators()
  End Sub
  ''' <summary>Ensures that all the values that may be bound to data bindings are written to the binding engine.</summary>
  ''' <remarks>Can be overridden by subclasses with similar functionality.</remarks>
  Public Overrides Sub StoreInput()
    MyBase.StoreInput()

    ' Both fields are written, lambda first, so the location write sees the stored lambda.
    Me.WriteAllBindingValues(Me.txtLambda, Me.txtLocation)
  End Sub

#End Region 'Input

#Region "Setup"

  ''' <summary>Handles additional initialization of the UI.</summary>
  ''' <param name="e">The usual</param>
  ''' <remarks>Calls <see cref="UpdateAllErrorIndicators"/> to initialize the error indicators for the input choices.</remarks>
  Protected Overrides Sub OnLoad(e As System.EventArgs)
    ' The base call applies the units to both labels before the data source is attached.
    MyBase.OnLoad(e)

    ' At runtime the designer's type placeholder is swapped for the actual instance, and the
    ' bindings then show its values.
    Me.ExponentialBindingSource.DataSource = myExpDist

    ' This runs after binding so the indicators reflect the distribution's current values.
    Me.UpdateAllErrorIndicators()

    AddHandler txtLambda.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
    AddHandler txtLambda.Validated, AddressOf boundTextBox_Validated_Revert

    AddHandler txtLocation.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
    AddHandler txtLocation.Validated, AddressOf boundTextBox_Validated_Revert
  End Sub

  ''' <summary>Updates the lambda/location input fields for the new set of units.</summary>
  ''' <param name="oldUnits"></param>
  ''' <param name="newUnits"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub OnUnitsChanged(oldUnits As String, newUnits As String)
    ' Both fields share the distribution's units.
    UpdateLabelUnits(Me.labLambda, oldUnits, newUnits)
    UpdateLabelUnits(Me.labLocation, oldUnits, newUnits)
  End Sub

#Region "Formatters"

  Private Sub invLambda_Format(sender As Object, args As System.Windows.Forms.ConvertEventArgs)
    ' Shows the reciprocal of the stored value; for example, 0.25 displays as "4". A stored 0
    ' gives Infinity rather than an error, because this is Double division.
    args.Value = (1 / CDbl(args.Value)).ToString
  End Sub
  Private Sub invLambda_Parse(sender As Object, args As System.Windows.Forms.ConvertEventArgs)
    ' Stores the reciprocal of the typed value; for example, "4" stores 0.25. Text that CDbl
    ' cannot convert throws here.
    args.Value = 1 / CDbl(args.Value)
  End Sub

#End Region 'Formatters

#Region "Distribution"

  Private Sub myExpDist_ChangePropCanceled(who As Exponential, args As ModifyValueCanceledEventArgs(Of Double)) Handles myExpDist.ChangeLambdaCanceled
    ' When the shared manager is set not to show, a canceled change is dropped without a
    ' message.
    If Not MMPropChangeCanceled.WillShow Then Return

    MMPropChangeCanceled.Log = args.Log : Me.BeginInvoke(New MethodInvoker(Sub() MMPropChangeCanceled.Show()))
  End Sub

  ''' <summary>
  ''' Only lambda changes refresh the indicators here; location changes do not trigger this
  ''' handler.
  ''' </summary>
  Private Sub myExpDist_ChangedProp(who As Exponential, args As ModifiedValueWithUndoEventArgs(Of Double)) Handles myExpDist.ChangedLambda
    Me.UpdateAllErrorIndicators()
  End Sub

#End Region 'Distribution

#Region "Helpers"
  Private Sub txtBox_LostFocus(sender As Object, e As EventArgs) Handles txtLambda.LostFocus, txtLocation.LostFocus
    ' Commits the typed text when focus leaves the box. A sender that is not a TextBox, or has
    ' no "Text" binding, is ignored.
    TryCast(sender, TextBox)?.DataBindings("Text")?.WriteValue()
  End Sub
#End Region 'Helpers

#End Region 'Setup

  ''' <summary>Creates a control for the given function or a default function (with default options), if none is passed.</summary>
  ''' <param name="initDist">The function object that this control will use to control the exponential function properties or
  ''' a default exponential function, with the exponential function properties being set to the defaults.</param>
  ''' <remarks>You can create the control with no specified function (which creates one with default options internally) or pass
  ''' an existing, unused function object configured as deseired to have this control control its properites.  Note, trying to connect
  ''' an existing, bound function to this control may have unpredictable results.
  ''' <para>After construction, to modify the default function controlled by this control, please use the appropriate property,
  ''' accessible via <see cref="Distribution"/>.  For example, to set the name of the default function use:</para>
  ''' <code>ExponentialInputControl.Distribution.Name = "functionName"</code>
  ''' <para>You can also access the function through the <see cref="DistributionInputControl.myDist"/> field is preferred.</para></remarks>
  Public Sub New(Optional initDist As Exponential = Nothing)
    ' A Nothing argument gets a fresh default Exponential, so myDist is never Nothing in this
    ' class.
    MyBase.New(If(initDist, New Exponential))

    'This call is required by the Windows Form Designer for the standard (i.e., this one) constructor (i.e., a control with no initial state or required parameter values).
    Me.InitializeComponent()

    ' The cast cannot fail because the base received an Exponential. Assigning the WithEvents
    ' field here attaches the lambda change and cancel handlers.
    Me.myExpDist = DirectCast(Me.myDist, Exponential)
  End Sub

End Class
