#Region "Imports"

Imports Common
Imports Common.GUI.Util
Imports Common.Events
Imports Common.Logging

Imports Common.Logging.GUI

#End Region 'Imports

''' <summary>Serves as a base class for input controls for distributions of a particular type (and subtypes thereof).</summary>
''' <remarks>This control provides some standard functionality for input controls, such as
''' <list type="bullet">
''' <item>Storing references to the distribution object and the appropriate type of distribution object (implemented in a subclass)</item>
''' <item>An error provider</item>
''' <item>Tooltip(s)</item>
''' <item>Basic error indication mechanism</item>
''' <item>Basic distribution change control</item>
''' <item>Basic input validation and error control, which can be extended/implemented in subclasses</item>
''' <item>An alert box that can be used to notify users of input error reversion or changes</item>
''' <item>Allows users to cancel changes once this control has control focus</item>
''' </list></remarks>
Public Class DistributionInputControl

  ''' <summary>Used by contained input controls to communicate with their container what the current input messages state is,
  ''' which can be queried via <see cref="CheckAllInput"/>.</summary>
  Public Delegate Sub InputMessagesChangedEventHandler(sender As DistributionInputControl, args As SingleValueEventArgs(Of Log))
  ''' <summary>Used by contained input controls to communicate with their container what the current input messages state is,
  ''' which can be queried via <see cref="CheckAllInput"/>.</summary>
  Public Event InputMessagesChanged As InputMessagesChangedEventHandler

  ''' <summary>
  ''' One message manager is shared by every instance of every subclass, so a setting changed on
  ''' it (such as whether it will show) applies to all distribution input controls.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCanceled As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),,,,,,, "Property Change Canceled")

  ''' <summary>Constructs a default instance of this control for function selection.  See <see cref="ExponentialInputControl()"/> for more information.</summary>
  Protected Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer for the standard default constructor (i.e., a control with no initial state or required parameter values).
    Me.InitializeComponent()

    ' The designer constructor has no distribution, so every use of myDist in this class must
    ' allow Nothing, as OnLoad does.
    myDist = Nothing
  End Sub
  ''' <summary>Constructs a control for the given function.</summary>
  ''' <param name="dist">The function object that this control will use to control functino properties.</param>
  Protected Sub New(dist As IDistribution)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    ' Assigning the WithEvents field here attaches myDist_ChangedUnits to this distribution.
    ' Replacing it later moves the handler to the new object.
    myDist = dist
  End Sub

  ''' <summary>The <see cref="IDistribution"/> whose properties this control binds to and should control.</summary>
  Protected WithEvents myDist As IDistribution

  Private Sub myDist_ChangedUnits(sender As IDistribution, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myDist.ChangedUnits
    ' The args are passed on unchanged, so an override can act on the same event object the
    ' distribution raised.
    Me.OnUnitsChanged(args)
  End Sub

  ''' <summary>The distribution whose properties this input control binds to and controls.</summary>
  Public Overridable ReadOnly Property Distribution As IDistribution
    Get
      Return Me.myDist
    End Get
  End Property

#Region "Input"

  ''' <summary>Checks all input to ensure it is valid.  It does NOT change any state or set any control values.  
  ''' This method is NOT responsible (and should not) for toggling any UI elements or attempting to write any
  ''' values back to the data source (e.g., controls bound to the shared BindingSource).</summary>
  ''' <returns>A <see cref="Log"/> object containing the input warning/errors if any are found.  If none are found,
  ''' the <see cref="log.HighestLevel"/> property of the returned log will equal <see cref="Common.Logging.eLogLevels.All"/>.</returns>
  ''' <remarks>
  ''' <em>Subclasses should override this method to implement the appropriate checks, while
  ''' calling this inherited method, which returns an empty log object with <see cref="log.HighestLevel"/> set to <see cref="Common.Logging.eLogLevels.All"/>.</em>
  ''' <para>Most users should call <see cref="UpdateAllErrorIndicators"/> which checks the input and, if there are errors, uses <see cref="SetError"/>
  ''' (and <see cref="ClearErrorIndicators"/> which utilizes an attached error provider) to indicate the problems.</para></remarks>
  Public Overridable Function CheckAllInput() As Log
    Return New Log
  End Function
  ''' <summary>Checks all the input and (re)sets the error provider (presumably indicating any errors if present)</summary>
  ''' <remarks><em>Subclasses should override this message to handle return values like <see cref="eResults.Revert"/> 
  ''' (e.g., with a MsgBox maybe), and can show any warnings as well (ideally as tooltips).</em></remarks>
  Public Overridable Sub UpdateAllErrorIndicators()
    ' CheckAllInput is overridable, so listeners get the subclass's log. The event is raised
    ' even when that log holds no entries, which lets containers clear earlier messages.
    RaiseEvent InputMessagesChanged(Me, New SingleValueEventArgs(Of Log)(Me.CheckAllInput))
  End Sub
  ''' <summary>Ensures that all the values that may be bound to data bindings are written to the binding engine.</summary>
  ''' <remarks>Can be overridden by subclasses with similar functionality.</remarks>
  Public Overridable Sub StoreInput()
    'do nothing
  End Sub

#End Region 'Input

#Region "Setup"

  ''' <summary>Handles additional initialization of the UI (setting the units, for example).</summary>
  ''' <param name="e">The usual</param>
  ''' <remarks>Subclasses should override this method, but be sure to call MyBase.OnLoad first.</remarks>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    ' The base call runs first so Load subscribers run before the labels get their units.
    MyBase.OnLoad(e)

    ' Old units are passed as Nothing, so UpdateLabelUnits treats them as empty and appends the
    ' current units only if the label does not already end with them. For example, "Lambda" with
    ' units "s" becomes "Lambda (s)". This step is skipped when no distribution is attached.
    If myDist IsNot Nothing Then Me.OnUnitsChanged(Nothing, myDist.Units)
  End Sub

  ''' <summary>Passes on the request to change units.  The base class implementation does nothing.</summary>
  ''' <param name="args"></param>
  ''' <remarks>Strongly typed version of <see cref="OnUnitsChanged(String, String)"/>.</remarks>
  Protected Sub OnUnitsChanged(args As ModifiedValueWithUndoEventArgs(Of String))
    ' args is not checked for Nothing, so this overload is only for real change events; OnLoad
    ' calls the string overload directly.
    Me.OnUnitsChanged(args.OldValue, args.NewValue)
  End Sub
  ''' <summary>Handles a change in the units on the attached function.</summary>
  ''' <remarks><em>Subclasses should override this method to update either their internal conversion factors or set/control the
  ''' <see cref="ModifiedValueWithUndoEventArgs(Of String).Cancel">Cancel</see> property of the <see cref="ModifiedValueWithUndoEventArgs(Of String).Cancel">changed units argument</see>
  ''' rather than attempting to change the <see cref="Distribution">attached distribution's</see> units directly through the <see cref="IDistribution"/> interface.</em></remarks>
  Protected Overridable Sub OnUnitsChanged(oldUnits As String, newUnits As String)
    'do nothing base

    'subclasses should override
    ' - ensuring a reversion happens if needed:   units are set to non-empty strings
    ' - ensuring appropriate conversion takes place (either changing the error provider text/update the units in the UI or setting the appropriate converison factors)
  End Sub

  ''' <summary>Discards any required input from the user.</summary>
  Protected Overridable Sub ClearErrorIndicators()
    ' Clears the error text on every control this provider covers, not only one field.
    epMain.Clear()
  End Sub

  ''' <summary>
  ''' Reports a single error to this class' internal control that will disply the error and an icon next to the control.
  ''' </summary>
  ''' <param name="control">The control to display the error next to.</param>
  ''' <param name="msg">The log entry describing the error.  This log entry is always returned from this function for more convenient access by the caller.</param>
  ''' <param name="showTags">If <c>true</c> the tags will be placed in front of the message; otherwise they are stripped.</param>
  ''' <param name="alignment">The alignment of any icons placed on the control.</param>
  ''' <param name="htmlIfyMsg">If <c>true</c> the HTML preamble and ending tags will be placed on the message before it is displayed in the error tooltip.
  ''' Set this to false to allow the use of a custom HTML preamble and ending tags and to preserve new lines.</param>
  Protected Overridable Function SetError(control As Control, msg As LogEntry, Optional showTags As Boolean = False,
                                          Optional alignment As System.Windows.Forms.ErrorIconAlignment = ErrorIconAlignment.MiddleRight, Optional htmlIfyMsg As Boolean = True) As LogEntry
    Me.epMain.IconAlignment(control) = alignment
    ' The text is built from the entry with the table option set to true; showTags decides
    ' whether tags are kept or stripped.
    Me.epMain.ErrorText(control) = HTMLTabularLogData(msg, showTags, htmlIfyMsg, True)
    ' The icon comes from the entry itself, so it matches that entry's own level.
    Me.epMain.Icon(control) = msg.Icon

    ' The same entry is returned so a caller can set and inspect it in one expression.
    Return msg
  End Function
  ''' <summary>
  ''' Reports a set of errors to this class' internal control that will disply the errors and the icon of the log's HIGHEST level next to the control.
  ''' </summary>
  ''' <param name="control">The control to display the error next to.</param>
  ''' <param name="msg">The log containing the input error(s).  The highest error level present will be used.</param>
  ''' <param name="showTags">If <c>true</c> the tags will be placed in front of the message; otherwise they are stripped.</param>
  ''' <param name="alignment">The alignment of any icons placed on the control.</param>
  ''' <param name="showCats">If <c>true</c> then each message will be preceded by its category; otherwise, they are not displayed.</param>
  ''' <param name="htmlIfyMsg">If <c>true</c> the HTML preamble and ending tags will be placed on the message before it is displayed in the error tooltip.
  ''' Set this to false to allow the use of a custom HTML preamble and ending tags and to preserve new lines.</param>
  ''' <param name="maxEntries">The maximum number of errors to display.  If more errors are in the log, the ones added later are ommitted.</param>
  ''' <remarks>Note that a maximum number of messages is placed in the error message display area to prevent any illegible toolip messages.</remarks>
  Protected Overridable Function SetError(control As Control, msg As Log, Optional showTags As Boolean = False, Optional showCats As Boolean = True,
                                          Optional alignment As System.Windows.Forms.ErrorIconAlignment = ErrorIconAlignment.MiddleRight, Optional maxEntries As Integer = 12, Optional htmlIfyMsg As Boolean = True) As Log
    Me.epMain.IconAlignment(control) = alignment
    ' maxEntries caps the rows in the tooltip. With the default of 12, a log of 20 entries shows
    ' its first 12.
    Me.epMain.ErrorText(control) = HTMLTabularLogData(msg, showTags, showCats, maxEntries, htmlIfyMsg)
    ' The log's icon stands for the whole log, not for any single entry.
    Me.epMain.Icon(control) = msg.Icon

    Return msg
  End Function

  ''' <summary>Writes the value of all bindings present on the given controls update to their current value.</summary>
  ''' <param name="forConts">All the controls to update any bindings for.</param>
  Protected Overridable Sub WriteAllBindingValues(ParamArray forConts As Control())
    Dim cont As Control

    ' Controls are written in argument order, so a value that depends on another field sees the
    ' earlier control's value already stored.
    For Each cont In forConts
      For Each bind As Binding In cont.DataBindings
        ' WriteValue pushes the control's current value into the data source. This can raise the
        ' distribution's change or cancel events before the loop ends.
        bind.WriteValue()
      Next
    Next
  End Sub

  ''' <summary>Updates the label text given to include the given units (if there are no units, updates the label given to reflect that).</summary>
  ''' <param name="lab">The label to update with the new units.</param>
  ''' <param name="oldUnits">The units that are being changed from; if <c>string.empty</c>, the new units are appended
  ''' unless the label already ends with them.</param>
  ''' <param name="newUnits">The new units to put into the label (will include appropriate parentheses).</param>
  Protected Shared Sub UpdateLabelUnits(lab As Label, oldUnits As String, newUnits As String)
    ' Nothing and empty units both become an empty string; otherwise the units are wrapped in
    ' parentheses. For example, "min" becomes "(min)".
    Dim oldString As String = If(String.IsNullOrEmpty(oldUnits), String.Empty, "(" & oldUnits & ")"), newString As String = If(String.IsNullOrEmpty(newUnits), String.Empty, "(" & newUnits & ")")

    ' This covers unchanged units and also both sides being empty, so the label is left
    ' untouched.
    If newString = oldString Then Return

    If Not String.IsNullOrEmpty(oldString) AndAlso lab.Text.EndsWith(oldString) Then
      ' Replace swaps every occurrence of the old text in the label, not just the trailing one.
      ' For example, "Lambda (s)" with new units "min" becomes "Lambda (min)".
      lab.Text = lab.Text.Replace(oldString, newString)
    ElseIf Not String.IsNullOrEmpty(newString) AndAlso Not lab.Text.EndsWith(newString) Then
      ' This is reached when the label does not end with the old units, for example after its
      ' text was set directly. The new units are then appended after a space instead of
      ' replaced.
      lab.Text &= " " & newString
    End If
  End Sub

#End Region 'Setup

End Class
