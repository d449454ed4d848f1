Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Common.Logging
Imports Common.GUI.Util
Imports Common.Logging.GUI

Public Class frmBase
  Inherits System.Windows.Forms.Form


#Region " Misc "

  Public Event FormErrorChanged(frm As frmBase, args As Common.Events.SingleValueEventArgs(Of Log))

#End Region


#Region " Tracking Current Settings "


  ''' <summary>
  ''' The default manager used by the tag-based open and save dialogs. Only derived classes can
  ''' replace it.
  ''' </summary>
  Private _formatMgr As New Serialization.FileFormatManager()


  ''' <summary>
  ''' Holds file MRU.
  ''' </summary>
  Private WithEvents myMRUList As ApplicationSettings

  ''' <summary>
  ''' Isolate maximum menu size.
  ''' </summary>
  Private _mruMaxSize As Byte = 4

  ''' <summary>
  ''' Read/Write for the master MRU maximum menu item count.
  ''' </summary>
  Public Property MRUMaxSize() As Byte
    Get
      Return _mruMaxSize
    End Get
    Set(ByVal value As Byte)
      _mruMaxSize = value
      ' Before OnLoad there is no list, so the value is only stored and applied when the list is
      ' created.
      If myMRUList IsNot Nothing Then myMRUList.MaxItem = value
    End Set
  End Property


  ''' <summary>
  ''' The undo stack that is managing this window's changes.
  ''' </summary>
  Protected WithEvents myUndoStack As Undoing.UndoStack


  <Browsable(False)>
  Public ReadOnly Property TopToolStripPanel As ToolStripPanel
    Get
      Return tspTop
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property BottomToolStripPanel As ToolStripPanel
    Get
      Return tspBottom
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property LeftToolStripPanel As ToolStripPanel
    Get
      Return tspLeft
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property RightToolStripPanel As ToolStripPanel
    Get
      Return tspRight
    End Get
  End Property

  ''' <summary>
  ''' Read only in OnLoad, so changing it afterwards does not move the existing list.
  ''' </summary>
  Dim _inclVersionInMRU As Boolean = True

  Public Property IncludeVersionInMRUPath As Boolean
    Get
      Return _inclVersionInMRU
    End Get
    Set(ByVal value As Boolean)
      _inclVersionInMRU = value
    End Set
  End Property


#End Region


#Region " Standard Input Checking "


  ''' <summary>
  ''' Validates all entries of child controls.
  ''' </summary>
  ''' <param name="errLog">
  ''' Container in which to store any errors encountered. If <paramref name="errLog"/> is
  ''' <c>Nothing</c>, then parameter is assigned a new <see cref="Log"/>.
  ''' </param>
  ''' <returns>The object in which all errors encountered are stored. If <paramref name="errLog"/>
  ''' is <c>Nothing</c>, then a new <see cref="Log"/> is returned which was assigned to
  ''' <paramref name="errLog"/>- otherwise, <paramref name="errLog"/> is returned..</returns>
  ''' <remarks>The last log's results can be determined by monitoring <see cref="LastErrorLog"/>.</remarks>
  ''' <seealso cref="LastErrorLog"/>
  Public Overridable Function CheckAllInput(Optional ByVal errLog As Log = Nothing) As Log
    _lastErrors = ValidateLog(errLog)
    Return _lastErrors
  End Function

  ''' <summary>
  ''' Read by OnFormClosing and OnFormClosed, which cascade closing to MDI children only while
  ''' this is True.
  ''' </summary>
  Dim _treatModalAsModelessForClose As Boolean = True
  ''' <summary>
  ''' Gets or sets a value that determines whether or not a modal dialog closes as if it is
  ''' non-modal when closing if possible.
  ''' </summary>
  '''<value><c>True</c> if a modal dialog, or any child dialogs, should close as if they are 
  ''' non-modal when they are closing and they are in an MDI window, otherwise, <c>False</c>.
  ''' </value>
  <Bindable(True),
  Category("Behavior"),
  Description("Whether or not to have a modal dialog behave just like a non-modal one when closing if possible.")>
  Public Property TreatModalAsNonModalWhenClosing As Boolean
    Get
      Return _treatModalAsModelessForClose
    End Get
    Set(value As Boolean)
      _treatModalAsModelessForClose = value
    End Set
  End Property

#End Region


#Region " Class Definitions "


  ''' <summary>
  ''' One strip and its location, as captured when a drag begins.
  ''' </summary>
  Private Class ToolStripLocationData
    Public Strip As ToolStrip
    Public Pos As Point

    Public Sub New(pc As ToolStrip, pp As Point)
      Strip = pc
      Pos = pp
    End Sub
  End Class

  ''' <summary>
  ''' The panel a dragged strip came from, with every strip in it and where each one sat.
  ''' </summary>
  Private Class ToolStripData
    Public prevOwner As ToolStripPanel
    Public data As New Collections.List(Of ToolStripLocationData)(5)

    Public Sub New(po As ToolStripPanel)
      prevOwner = po
    End Sub
  End Class


#End Region


#Region " Private-Use Members, Constants, Statics "


  ''' <summary>
  ''' Form's non-public OnFormClosed(FormClosedEventArgs) is looked up once per type. If it is not
  ''' found, the value is Nothing and the closed cascade in OnFormClosed is skipped. Invoking it
  ''' dispatches to a child's override.
  ''' </summary>
  Private Shared ReadOnly CLOSED_METH As System.Reflection.MethodInfo = GetType(Form
    ).GetMethod("OnFormClosed", System.Reflection.BindingFlags.Instance Or _
      System.Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(FormClosedEventArgs)}, Nothing)

  ''' <summary>
  ''' Same lookup for OnFormClosing(FormClosingEventArgs). A Nothing result disables the closing
  ''' cascade in OnFormClosing.
  ''' </summary>
  Private Shared ReadOnly CLOSING_METH As System.Reflection.MethodInfo = GetType(Form
    ).GetMethod("OnFormClosing", System.Reflection.BindingFlags.Instance Or _
      System.Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(FormClosingEventArgs)}, Nothing)

#Region " Boolean Isolation "

  ''' <summary>
  ''' Each member is an index into _bools. The order here must match the order of the initial
  ''' values below.
  ''' </summary>
  Private Enum BOOLS As Byte
    ShowLogEntryTags
    NeedUndoCheck
    NeedSaveCheck
    NeedErrorCheck
    RealTimeErrorCheck
    ShowMainMenu
    ShowToolBar
    ShowStatusBar
  End Enum

  ''' <summary>
  ''' One value per BOOLS member, in declaration order. ShowLogEntryTags starts False and every
  ''' other flag starts True. A BOOLS member added without a matching value here makes its index
  ''' fall outside the BitArray.
  ''' </summary>
  Private ReadOnly _bools As New System.Collections.BitArray( _
                                New Boolean() {False, _
                                True, _
                                True, _
                                True, _
                                True, _
                                True, _
                                True, _
                                True})

#End Region

  Dim _lastErrors As New Log()
  ''' <summary>
  ''' Keyed by the strip being dragged. It holds one snapshot per strip until that strip is
  ''' restored.
  ''' </summary>
  Dim _tsRestoreMap As New Collections.Dictionary(Of ToolStrip, ToolStripData)(2)

#End Region


#Region " Properties "


  ''' <summary>
  ''' Accesses the <see cref="Serialization.FileFormatManager"/> for implementing class to 
  ''' determine its file format interpretations.
  ''' </summary>
  <Browsable(False)>
  Public Property FileFormatManager As Serialization.FileFormatManager
    Get
      Return _formatMgr
    End Get
    Protected Set(ByVal value As Serialization.FileFormatManager)
      _formatMgr = value
    End Set
  End Property


  ''' <summary>
  ''' Provides access to the form's instance of the UndoStack for use by implementing
  ''' classes.
  ''' </summary>
  ''' <value>A reference to an instance of <see cref="Undoing.UndoStack"/>.</value>
  ''' <remarks>Only one owned instance of <see cref="Undoing.UndoStack"/> can be active at one time.
  ''' For each new instance, not part of the base form, with which to work, <see cref="UndoStack"/>
  ''' must be assigned to the new instance.</remarks>
  <Browsable(False)>
  Public Overridable Property UndoStack As Undoing.UndoStack
    Get

      Return myUndoStack

    End Get
    Protected Set(ByVal value As Undoing.UndoStack)

      Dim newVal = value
      ' Assigning the same stack again is ignored. A new stack rebinds both split buttons, and
      ' the WithEvents field moves the Handles handlers to it.
      If newVal IsNot myUndoStack Then

        myUndoStack = newVal

        tsbSplitUndo.UndoStack = myUndoStack
        tsbSplitRedo.UndoStack = myUndoStack

      End If

    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether or not to check for changes to data that needs to be saved.
  ''' </summary>
  ''' <value><c>True</c> if to check, otherwise <c>False</c>.</value>
  <Browsable(False)>
  Public Overridable Property NeedsSaveCheck As Boolean
    Get

      Return _bools(BOOLS.NeedSaveCheck)

    End Get
    Set(ByVal value As Boolean)

      _bools(BOOLS.NeedSaveCheck) = value

    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether or not to check for errors.
  ''' </summary>
  ''' <value>See value.</value>
  ''' <remarks>Setting <see cref="NeedsErrorCheck"/> to <c>True</c> immediately clears 
  ''' <see cref="LastErrorLog"/>.</remarks>
  <Browsable(False)>
  Public Overridable Property NeedsErrorCheck As Boolean
    Get

      Return _bools(BOOLS.NeedErrorCheck)

    End Get
    Set(ByVal value As Boolean)

      _bools(BOOLS.NeedErrorCheck) = value
      ' Clearing the log makes LastErrorLog read Nothing until the next OnCheckErrors.
      If value Then _lastErrors = Nothing

    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether or not to check for changes to the undo state.
  ''' </summary>
  ''' <value>See value.</value>
  <Browsable(False)>
  Public Overridable Property NeedsUndoCheck As Boolean
    Get

      Return _bools(BOOLS.NeedUndoCheck)

    End Get
    Set(ByVal value As Boolean)

      _bools(BOOLS.NeedUndoCheck) = value

    End Set
  End Property


  ''' <summary>
  ''' Provides access to the record of last input errors.
  ''' </summary>
  ''' <value>
  ''' <see cref="Log"/> that represents the state of the 
  ''' input data during the last call to <see cref="CheckAllInput"/>.
  ''' <br>A value of <c>Nothing</c> if <see cref="NeedsErrorCheck"/> was set to
  ''' <c>True</c> and errors have not been checked since.</br>
  ''' </value>
  ''' <remarks>Setting the value directly is not recommended in implementing classes.</remarks>
  <Browsable(False)>
  Public Property LastErrorLog As Log
    Get

      Return _lastErrors

    End Get
    Protected Set(ByVal value As Log)
      _lastErrors = value
    End Set
  End Property


  <Bindable(False)>
  Public ReadOnly Property MainToolBar As ToolStrip
    Get
      Return tsMain
    End Get
  End Property


  ''' <summary>
  ''' Gets or sets whether the <see cref="MainToolBar"/> is 
  ''' visible.
  ''' </summary>
  ''' <value>See value.</value>
  ''' <seealso cref="ShowStatusBar"/>
  ''' <seealso cref="ShowMainMenu"/>
  ''' <seealso cref="frmBase.MainToolBar"/>
  <Bindable(True),
  Category("Appearance")>
  Public Property ShowToolBar() As Boolean
    Get
      Return _bools(BOOLS.ShowToolBar)
    End Get
    Set(ByVal value As Boolean)
      _bools(BOOLS.ShowToolBar) = value

      tsMain.Visible = value
    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether the status bar is visible.
  ''' </summary>
  ''' <value>See value.</value>
  ''' <seealso cref="ShowToolBar"/>
  ''' <seealso cref="ShowMainMenu"/>
  <Bindable(True),
  Category("Appearance")>
  Public Property ShowStatusBar() As Boolean
    Get
      Return _bools(BOOLS.ShowStatusBar)
    End Get
    Set(ByVal value As Boolean)
      _bools(BOOLS.ShowStatusBar) = value

      ssMain.Visible = value
    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether the <em>main</em> menu is visible.
  ''' </summary>
  ''' <value>See value.</value>
  ''' <seealso cref="ShowToolBar"/>
  ''' <seealso cref="ShowStatusBar"/>
  <Bindable(True),
  Category("Appearance")>
  Public Property ShowMainMenu() As Boolean
    Get
      Return _bools(BOOLS.ShowMainMenu)
    End Get
    Set(ByVal value As Boolean)
      _bools(BOOLS.ShowMainMenu) = value

      msMain.Visible = value
    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether log entry tags should show their log entry's category.
  ''' </summary>
  ''' <value>See value.</value>
  <Bindable(True),
   Category("Behavior")>
  Public Property ShowLogEntryTags As Boolean
    Get
      Return _bools(BOOLS.ShowLogEntryTags)
    End Get
    Set(value As Boolean)
      ' Only stores the value, which later SetError overloads read. Indicators already shown are
      ' not redrawn.
      If value <> ShowLogEntryTags Then

        _bools(BOOLS.ShowLogEntryTags) = value

      End If
    End Set
  End Property


  ''' <summary>
  ''' Gets or sets whether to do real-time error check and alerts.
  ''' </summary>
  ''' <remarks>Setting to <c>False</c> has the side effect of clearing any error indicators.</remarks>
  <Bindable(True),
   Category("Behavior")>
  Public Property RealTimeErrorCheck As Boolean
    Get
      Return _bools(BOOLS.RealTimeErrorCheck)
    End Get
    Set(value As Boolean)
      ' The change hook runs only on an actual change of value.
      If value <> RealTimeErrorCheck Then

        _bools(BOOLS.RealTimeErrorCheck) = value

        OnRealTimeErrorCheckChanged()

      End If
    End Set
  End Property

#End Region


#Region " Methods "

#Region " Move Between Forms "

  Public Sub AllowMoveBetweenForms(ofTS As ToolStrip)

    ' Strips whose first form is not this form are rejected with an ApplicationError.
    If FindFirstForm(ofTS) IsNot Me Then _
        Throw New Common.Exceptions.ApplicationError( _
          "An attempt was made to register a tool strip for allowance " & _
          "of move between forms that does not belong to this form.")

    RemoveHandler ofTS.BeginDrag, AddressOf toolStrip_BeginDrag
    RemoveHandler ofTS.EndDrag, AddressOf toolStrip_EndDrag

  End Sub

  Public Sub DisallowMoveBetweenForms(ofTS As ToolStrip)

    If FindFirstForm(ofTS) IsNot Me Then _
        Throw New Common.Exceptions.ApplicationError( _
          "An attempt was made to unregister a tool strip for allowance " & _
          "of move between forms that does not belong to this form.")

    AddHandler ofTS.BeginDrag, AddressOf toolStrip_BeginDrag
    AddHandler ofTS.EndDrag, AddressOf toolStrip_EndDrag

  End Sub

#End Region


  ''' <summary>
  ''' Initializes the form.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)

    If DesignMode Then

      tspLeft.Width = 25
      tspRight.Width = 25
      tspBottom.Height = 25

    Else

      ' Settings path built from the product's company and name, for example
      ' "\<company>\<product>\<version>". Including the version gives each version its own
      ' recent-file list.
      Dim path = "\" & CompanyName & "\" & ProductName
      If _inclVersionInMRU Then path &= "\" & ProductVersion

      ' The MRU list exists only after a runtime load and is Nothing before OnLoad and after
      ' close. It is created with the current MRUMaxSize.
      myMRUList = New ApplicationSettings(path, Me, itemFileRecent, _mruMaxSize)

      epMain.Tooltip = toolTip

      Dim cats = LogEntry.Categories
      For ictr = cats.Count - 1 To 0 Step -1

        toolTip.Images.Add(cats(ictr).ToString(), _
                           CType(LogEntry.IconImage(cats(ictr), 16, 16), Image))

      Next

      ManageMRUListSeparator()

      ' The designer sets both split buttons' UndoStack to Nothing, and the constructor assigns
      ' the myUndoStack field directly, which skips the property setter. This is where the
      ' buttons are first bound to the stack.
      tsbSplitUndo.UndoStack = myUndoStack
      tsbSplitRedo.UndoStack = myUndoStack

      ' Requests save, error and undo refreshes so the first idle pass brings every item in line
      ' with the initial state.
      NeedsChecks(True, True, True) = True

      AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle

    End If

    ' Called last, so Load handlers already see the MRU list, the tooltip images and the undo
    ' bindings.
    MyBase.OnLoad(e)

  End Sub


  ''' <summary>
  ''' A cascading call to undocked children's closed events.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  ''' <remarks>This avoids double closing of any docked children.</remarks>
  Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)

    ' This is worked out once and reused after the base call. That way the dispose step below
    ' runs only when the closed cascade also ran. It needs a modal MDI container with at least
    ' one child, and CLOSED_METH must have been found.
    Dim closingAllChildren = _treatModalAsModelessForClose AndAlso _
        Modal AndAlso IsMdiContainer AndAlso MdiChildren.Length > 0 AndAlso _
        CLOSED_METH IsNot Nothing

    If closingAllChildren Then

      'Following ensures any still-docked MDI sub windows do not get closed twice when
      'the main window closes.
      Dim paraList As Object() = New Object() {e}
      For Each child In MdiChildren

        ' Passes the parent's args, so each child's own OnFormClosed override and its FormClosed
        ' handlers run with the parent's CloseReason.
        CLOSED_METH.Invoke(child, paraList)

      Next

    End If

    ' Application.Idle is a shared event. Unhooking here stops idle passes on a closed form and
    ' drops the application's reference to it.
    RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    ' An idle pass already under way (another form's handler pumping messages closed this one)
    ' still reaches this form once; with no checks queued it does nothing.
    NeedsChecks(True, True, True) = False

    MyBase.OnFormClosed(e)

    ' Setting the WithEvents fields to Nothing detaches every Handles handler for the MRU list
    ' and the undo stack.
    myMRUList = Nothing
    myUndoStack = Nothing

    If closingAllChildren Then

      'Dispose any children, since form closing does not....
      Dim mdiChildList = MdiChildren
      For Each child In mdiChildList

        child.Dispose()

      Next

      ' A form shown with ShowDialog is not disposed when it closes, so the cascade disposes the
      ' children and then this form itself.
      MyBase.Dispose()

    End If

  End Sub


  ''' <summary>
  ''' A cascading call to undocked children's closing event.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  ''' <remarks>This avoids double display of user-level validation concerning
  ''' unsaved changes for any docked children.</remarks>
  Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)

    If _treatModalAsModelessForClose AndAlso Modal AndAlso IsMdiContainer AndAlso _
        MdiChildren.Length > 0 AndAlso CLOSING_METH IsNot Nothing Then

      Dim paraList As Object() = New Object() {e}
      For Each child In MdiChildren

        ' Every child gets the same FormClosingEventArgs instance. A child that sets Cancel =
        ' True leaves it set when MyBase.OnFormClosing runs for this form.
        CLOSING_METH.Invoke(child, paraList)

      Next

    End If

    MyBase.OnFormClosing(e)

  End Sub


  ''' <summary>
  ''' Ensures changes are not processed after disposed by clearing all pending checks.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  Protected Overridable Sub OnDisposed(ByVal e As EventArgs)

    ' Called from the Disposed handler. Clearing every flag means a later idle pass does no
    ' work.
    NeedsChecks(True, True, True) = False

  End Sub

#Region " Real-time Error Check "

  ''' <summary>
  ''' Called when <see cref="RealTimeErrorCheck"/> changes value.
  ''' </summary>
  ''' <remarks>Calls <see cref="ClearErrorIndicators"/> and sets
  ''' <see cref="NeedsErrorCheck"/> to <c>True</c> if 
  ''' <see cref="RealTimeErrorCheck"/>.</remarks>
  Protected Overridable Sub OnRealTimeErrorCheckChanged()

    ' Turning it on queues a full check for the next idle pass. Turning it off removes every
    ' indicator at once.
    If RealTimeErrorCheck Then

      NeedsErrorCheck = True

    Else

      ClearErrorIndicators()

    End If

  End Sub

  ''' <summary>
  ''' Clears any error indicators.
  ''' </summary>
  Protected Overridable Sub ClearErrorIndicators()

    epMain.Clear()

  End Sub

#End Region


  ''' <summary>
  ''' Called when the form errors change.
  ''' </summary>
  ''' <param name="args">Args holding current 
  ''' error log.</param>
  Protected Overridable Sub OnFormErrorChanged(args As Events.SingleValueEventArgs(Of Log))

    RaiseEvent FormErrorChanged(Me, args)

  End Sub

  Protected ReadOnly Property MRUList As ApplicationSettings
    Get
      Return myMRUList
    End Get
  End Property

#End Region


#Region " General Error / Verification Managers (for a single control type)"

  ''' <summary>
  ''' The arguments pick which flags are written. The defaults cover error and save but not undo,
  ''' so NeedsChecks() = True leaves the undo buttons alone. Writing True to the error flag also
  ''' clears LastErrorLog.
  ''' </summary>
  Protected WriteOnly Property NeedsChecks(Optional ByVal undo As Boolean = False, _
                                 Optional ByVal [error] As Boolean = True, _
                                 Optional ByVal save As Boolean = True) As Boolean
    Set(ByVal value As Boolean)

      If undo Then NeedsUndoCheck = value
      If [error] Then NeedsErrorCheck = value
      If save Then NeedsSaveCheck = value

    End Set
  End Property


  ''' <summary>
  ''' Sets button caption and tip to indicate appropriate undo or redo.
  ''' </summary>
  ''' <remarks>Handles the idle processing events of the undo stack.</remarks>
  Protected Overridable Sub ManageUndoButtons()

    ' myUndoStack must not be Nothing here. For an entry described as "Typing", the tooltip
    ' reads "Undo: Typing".
    Dim nextForUndo = myUndoStack.NextForUndo()
    If nextForUndo IsNot Nothing Then

      toolTip.SetToolTip(tsbSplitUndo, _
                              "Undo: " & nextForUndo.Description)
      toolTip.SetToolTip(itemEditUndo, _
                              "Undo: " & nextForUndo.Description)

    Else

      toolTip.SetToolTip(tsbSplitUndo, "Undo")
      toolTip.SetToolTip(itemEditUndo, "Undo")

    End If
    tsbSplitUndo.Enabled = nextForUndo IsNot Nothing
    itemEditUndo.Enabled = nextForUndo IsNot Nothing

    'Set Redo button to show redo description.
    Dim nextForRedo = myUndoStack.NextForRedo()
    If nextForRedo IsNot Nothing Then

      toolTip.SetToolTip(tsbSplitRedo, _
                              "Redo: " & nextForRedo.Description)
      toolTip.SetToolTip(itemEditRedo, _
                              "Redo: " & nextForRedo.Description)

    Else

      toolTip.SetToolTip(tsbSplitRedo, "Redo")
      toolTip.SetToolTip(itemEditRedo, "Redo")

    End If
    tsbSplitRedo.Enabled = nextForRedo IsNot Nothing
    itemEditRedo.Enabled = nextForRedo IsNot Nothing

  End Sub

  Protected Overridable Function SetError(ByVal control As Control,
                                          ByVal msg As LogEntry, ByVal showTags As Boolean,
                                          Optional ByVal showCats As Boolean = True,
                                          Optional ByVal alignment As _
                                            System.Windows.Forms.ErrorIconAlignment = _
                                            ErrorIconAlignment.MiddleRight, _
                                          Optional ByVal htmlIfyMsg As Boolean = True) As LogEntry

    Return UtilFuncs.SetError(control, msg, epMain, showTags, showCats, alignment, htmlIfyMsg)

  End Function

  Protected Overridable Function SetError(ByVal control As Control,
                                          ByVal msg As Log, ByVal showTags As Boolean,
                                          Optional ByVal showCats As Boolean = True,
                                          Optional ByVal alignment As _
                                            System.Windows.Forms.ErrorIconAlignment = _
                                            ErrorIconAlignment.MiddleRight,
                                          Optional ByVal maxEntries As Integer = 12,
                                          Optional ByVal htmlIfyMsg As Boolean = True) As Log

    Return UtilFuncs.SetError(control, msg, epMain, showTags, showCats, alignment,
                                  maxEntries, htmlIfyMsg)

  End Function

  Protected Overridable Function SetError(ByVal control As Control,
                                          ByVal msg As LogEntry,
                                          Optional ByVal alignment As _
                                            System.Windows.Forms.ErrorIconAlignment = _
                                            ErrorIconAlignment.MiddleRight) As LogEntry

    ' Uses the form-wide ShowLogEntryTags setting and always shows categories.
    Return SetError(control, msg, ShowLogEntryTags, True, alignment)

  End Function

  Protected Overridable Function SetError(ByVal control As Control,
                                   ByVal msg As Log,
                                   Optional ByVal alignment As _
                                     System.Windows.Forms.ErrorIconAlignment = _
                                     ErrorIconAlignment.MiddleRight,
                                   Optional ByVal maxEntries As Integer = 12) As Log

      ' Same defaults, with at most maxEntries entries passed on, 12 unless given.
      Return SetError(control, msg, ShowLogEntryTags, True, alignment, maxEntries)

  End Function

#End Region


#Region " Protected Menu Default Event Handlers "


  Protected Overridable Sub OnViewToolBar(ByVal e As EventArgs)

    ' CheckOnClick has already toggled Checked when Click fires, so this reads the new state.
    ShowToolBar = itemViewToolBar.Checked

  End Sub

  Protected Overridable Sub OnViewStatusBar(ByVal e As EventArgs)

    ShowStatusBar = itemViewStatusBar.Checked

  End Sub

  Protected Overridable Sub OnFileNew(ByVal e As EventArgs)


  End Sub

  Protected Overridable Sub OnFileOpen(ByVal e As EventArgs)


  End Sub


  Protected Overridable Sub OnFileClose(ByVal e As EventArgs)

    ' Runs focus cycling so the focused editor's pending value is validated first. Overrides
    ' should call this base before reading data.
    CycleFocus()

  End Sub

  Protected Overridable Sub OnCut(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnCopy(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnPaste(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnFileSave(ByVal e As EventArgs)

    ' Focus is cycled before saving so the value still being edited is validated and included.
    CycleFocus()

  End Sub

  Protected Overridable Sub OnFileSaveAs(ByVal e As EventArgs)

    CycleFocus()

  End Sub

  Protected Overridable Sub OnFilePrint(ByVal e As EventArgs)

    CycleFocus()

  End Sub

  Protected Overridable Sub OnFilePrintPreview(ByVal e As EventArgs)

    CycleFocus()

  End Sub

  Protected Overridable Sub OnFilePrintSetup(ByVal e As EventArgs)

    CycleFocus()

  End Sub

  Protected Overridable Sub OnFileExit(ByVal e As System.ComponentModel.CancelEventArgs)
    ' Lets an override set Cancel before calling the base to stop the exit. The menu handler
    ' always passes fresh, uncancelled args.
    If e.Cancel Then

      Exit Sub

    End If

    Close()

  End Sub


  Protected Overridable Sub OnToolsOptions(ByVal e As EventArgs)

  End Sub


  Protected Overridable Sub OnWindowsCascade(ByVal e As EventArgs)

    LayoutMdi(MdiLayout.Cascade)


  End Sub

  Protected Overridable Sub OnWindowsTileVertical(ByVal e As EventArgs)

    LayoutMdi(MdiLayout.TileVertical)

  End Sub

  Protected Overridable Sub OnWindowsTileHorizontal(ByVal e As EventArgs)

    LayoutMdi(MdiLayout.TileHorizontal)

  End Sub

  Protected Overridable Sub OnWindowsArrangeIcons(ByVal e As EventArgs)

    LayoutMdi(MdiLayout.ArrangeIcons)

  End Sub

  Protected Overridable Sub OnWindowsCloseAll(ByVal e As EventArgs)

    CloseAllChildWindows()

  End Sub

  Protected Overridable Sub OnEditUndo(ByVal e As EventArgs)

    ' Targets the same entry that ManageUndoButtons names in the tooltip.
    myUndoStack.TryUndoUntil(UndoStack.NextForUndo())

  End Sub

  Protected Overridable Sub OnEditRedo(ByVal e As EventArgs)

    myUndoStack.TryRedoUntil(UndoStack.NextForRedo())

  End Sub


  Protected Overridable Sub OnHelpContents(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnHelpIndex(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnHelpSearch(ByVal e As EventArgs)

  End Sub

  Protected Overridable Sub OnHelpAbout(ByVal e As EventArgs)

  End Sub

#End Region


#Region " Protected Key-handler Overrides "


  ''' <summary>
  ''' Processes the hot-key sequences CTRL + Z for undo, CTRL + Y for redo and CTRL + S
  ''' to save, marking each as <see cref="KeyEventArgs.Handled"/>.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

    ' KeyPreview is set, so these keys reach the form before the focused control. Handled keeps
    ' them from being processed further.
    If e.Control Then

      If e.KeyCode = Keys.Z Then

        myUndoStack.TryUndoUntil(UndoStack.NextForUndo())

        e.Handled = True

      ElseIf e.KeyCode = Keys.Y Then

        myUndoStack.TryRedoUntil(UndoStack.NextForRedo())

        e.Handled = True

      ElseIf e.KeyCode = Keys.S Then

        ' The KeyEventArgs is passed on as the save command's EventArgs.
        OnFileSave(e)

        e.Handled = True

      End If

    End If

    MyBase.OnKeyDown(e)

  End Sub

#End Region


#Region " Protected UndoStack Event Handlers "


  ''' <summary>
  ''' A stack change only refreshes the undo buttons. Undo and redo themselves also request error
  ''' and save checks.
  ''' </summary>
  Protected Overridable Sub OnUndoStackChanged(ByVal e As EventArgs)

    NeedsUndoCheck = True

  End Sub


  Protected Overridable Sub OnAfterUndo(ByVal e As Undoing.UndoableEventArgs)

    NeedsChecks(True, True, True) = True

  End Sub

  Protected Overridable Sub OnAfterRedo(ByVal e As Undoing.UndoableEventArgs)

    NeedsChecks(True, True, True) = True

  End Sub

  Protected Overridable Sub OnBeforeUndo(ByVal e As Undoing.UndoableEventArgs)

  End Sub

  Protected Overridable Sub OnBeforeRedo(ByVal e As Undoing.UndoableEventArgs)

  End Sub

#End Region


#Region " Protected Checks "


  Protected Overridable Sub OnMRUMenuItemClick(ByVal fPath As String)

  End Sub

  Protected Overridable Sub OnApplicationIdle(ByVal e As EventArgs)

    ' Each flag is cleared after its handler returns. A handler that requests the same check
    ' again loses that request to the reset.
    If NeedsSaveCheck AndAlso Not IsDisposed Then

      OnManageSaveItems()
      NeedsSaveCheck = False

    End If

    If NeedsErrorCheck Then

      ' The error flag is cleared even when real-time checking is off, so no check is left
      ' queued for later. LastErrorLog then stays Nothing after NeedsErrorCheck was set.
      If RealTimeErrorCheck Then OnCheckErrors()
      NeedsErrorCheck = False

    End If

    If NeedsUndoCheck Then

      OnManageUndoButtons()
      NeedsUndoCheck = False

    End If

  End Sub


  Protected Overridable Sub OnManageSaveItems()
  End Sub


  Protected Overridable Sub OnCheckErrors()

    ' A fresh Log every pass keeps earlier errors from piling up in LastErrorLog.
    _lastErrors = CheckAllInput(New Log())

  End Sub


  Protected Overridable Sub OnManageUndoButtons()

    ManageUndoButtons()

  End Sub


  Protected Overridable Sub CloseAllChildWindows(Optional ByVal makeVisFirst As Boolean = True)

    ' MdiChildren is a copy, so children leaving during Close do not disturb the loop. By
    ' default each hidden child is made visible before it is closed.
    For Each sfChild In MdiChildren

      If makeVisFirst Then

        sfChild.Visible = True

      End If

      sfChild.Close()

    Next

  End Sub

  Protected Overridable Function ManageMRUListSeparator() As Boolean
    If myMRUList IsNot Nothing Then

      ' The separator is shown only when the list has entries. Before the list exists, the
      ' current visibility is returned unchanged.
      tssAboveRecent.Visible = myMRUList.CurrentCount > 0

    End If
    Return tssAboveRecent.Visible
  End Function

#End Region


#Region " File I/O Dialogs "

#Region " Choose Open "

  Protected Overridable Function ChooseFileToOpen(Optional ByVal initDir As String = "",
                                                  Optional ByVal currExt As String = "",
                                                  Optional ByVal multiSelect As _
                                                    Boolean = False) _
                                              As Util.Pair(Of String(),
                                                            Serialization.FileFormatGroup)

    Return ChooseFileToOpen(Serialization.FileFormatManager.DEFAULT_TAG, initDir,
                                        currExt, multiSelect)

  End Function

  Protected Overridable Function ChooseFileToOpen(ByVal fileTypeTag As Object,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal currExt As String = "",
                                                  Optional ByVal multiSelect As _
                                                    Boolean = False) _
                                              As Util.Pair(Of String(),
                                                            Serialization.FileFormatGroup)

    Return ChooseFileToOpen(_formatMgr, fileTypeTag, initDir, currExt, multiSelect)

  End Function

  Protected Overridable Function ChooseFileToOpen(ByVal fmt As Serialization.FileFormat,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal currExt As String = "",
                                                  Optional ByVal multiSelect As Boolean = False) _
                                              As String()

    ' Returns only the selected names and drops the group.
    Return ChooseFileToOpen(New Serialization.FileFormatGroup(fmt), initDir, currExt, multiSelect).First

  End Function


  Protected Overridable Function ChooseFileToOpen(ByVal ffg As Serialization.FileFormatGroup,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal currExt As String = "",
                                                  Optional ByVal multiSelect As Boolean = False) _
                                              As Util.Pair(Of String(), Serialization.FileFormatGroup)

    Dim map = ffg.CreateFilterMap()

    ' The filter index is ignored here. The group passed in is always returned, even when the
    ' dialog was cancelled and the name array is empty.
    Return New Util.Pair(Of String(), Serialization.FileFormatGroup _
                                       )(ChooseFileToOpenF(map.Filter, initDir,
                                            currExt, multiSelect).First,
                                        ffg)

  End Function

  Protected Overridable Function ChooseFileToOpen(ByVal ffm As Serialization.FileFormatManager,
                                                  ByVal fileTypeTag As Object,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal currExt As String = "",
                                                  Optional ByVal multiSelect As Boolean = False) _
                                              As Util.Pair(Of String(),
                                                            Serialization.FileFormatGroup)

    Dim map = ffm.CreateFilterMap(fileTypeTag)
    Dim res = ChooseFileToOpenF(map.Filter, initDir, currExt, multiSelect)

    ' FilterIndex is 1-based, and -1 marks a cancelled dialog, which gives a Nothing group. For
    ' example, picking the second filter gives FilterIndex 2, which maps to
    ' FormatGroups(fileTypeTag)(1). This relies on the filter entries being in the same order as
    ' FormatGroups(fileTypeTag).
    If res.Second = -1 Then

      Return New Util.Pair(Of String(), Serialization.FileFormatGroup _
                                         )(res.First, Nothing)

    Else

      Return New Util.Pair(Of String(), Serialization.FileFormatGroup _
                                         )(res.First,
                                          ffm.FormatGroups(fileTypeTag)(res.Second - 1))

    End If

  End Function

#End Region

  Protected Overridable Function ChooseFileToOpenF(ByVal filter As String,
                                                   Optional ByVal initDir As String = "",
                                                   Optional ByVal currExt As String = "",
                                                   Optional ByVal multiSelect As Boolean = False) _
                                             As Util.Pair(Of String(), Integer)


    Using dlgFile As New OpenFileDialog With {.Multiselect = multiSelect,
                               .Filter = filter,
                               .FilterIndex = FindIndex(currExt, filter) + 1}
    If Not String.IsNullOrEmpty(initDir) Then dlgFile.InitialDirectory = initDir

    ' A cancelled dialog returns an empty name array and -1 rather than Nothing.
    If dlgFile.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then _
                 Return New Util.Pair(Of String(), Integer)(New String() {}, -1)

    Return New Util.Pair(Of String(), Integer)(dlgFile.FileNames, dlgFile.FilterIndex)
    End Using


  End Function

  Private Function FindIndex(ByVal ext As String, ByVal filter As String) As Integer

    ext = Serialization.UtilFuncs.PrepareExtension(ext)
    If String.IsNullOrEmpty(ext) Then Return -1

    ' Matches a filter entry whose label ends in parentheses that repeat its pattern text
    ' exactly. For "Text (*.txt)|*.txt|All (*.*)|*.*" the matches are "*.txt" at position 0 and
    ' "*.*" at position 1. Entries whose label does not repeat the pattern are not counted, so
    ' later positions no longer line up with the dialog's filter order.
    Dim m = System.Text.RegularExpressions.Regex.Match(filter,
                                                       "\((.*?)\)\|\1")

    Dim ctr = 0
    While m.Success

      Dim fText = m.Groups(1).Captures(0).Value

      For Each element In fText.Split(";"c)

        ' Compares from the first "." of each pattern, so "*.txt" becomes ".txt". The comparison
        ' with the prepared extension is an exact, case-sensitive string match.
        If element.IndexOf("."c) >= 0 AndAlso element.Substring(element.IndexOf("."c)) = ext Then

          Return ctr

        End If

      Next

      m = m.NextMatch()
      ctr += 1

    End While

    Return -1

  End Function

#Region " Choose Save "

  Protected Overridable Function ChooseFileToSave(Optional ByVal initDir As String = "",
                                                  Optional ByVal initName As String = "",
                                                  Optional ByVal addExt As Boolean = True) _
                                              As Util.Pair(Of String,
                                                            Serialization.FileFormatGroup)

    Return ChooseFileToSave(Serialization.FileFormatManager.DEFAULT_TAG, initDir,
                              initName, addExt)

  End Function

  Protected Overridable Function ChooseFileToSave(ByVal fileTypeTag As Object,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal initName As String = "",
                                                  Optional ByVal addExt As Boolean = True) _
                                              As Util.Pair(Of String,
                                                            Serialization.FileFormatGroup)

    Return ChooseFileToSave(_formatMgr, fileTypeTag, initDir, initName, addExt)

  End Function

  Protected Overridable Function ChooseFileToSave(ByVal fmt As Serialization.FileFormat,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal initName As String = "",
                                                  Optional ByVal addExt As Boolean = True) _
                                              As Util.Pair(Of String,
                                                            Serialization.FileFormatGroup)

    Return ChooseFileToSave(New Serialization.FileFormatGroup(fmt), initDir, initName, addExt)

  End Function

  Protected Overridable Function ChooseFileToSave(ByVal ffg As Serialization.FileFormatGroup,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal initName As String = "",
                                                  Optional ByVal addExt As Boolean = True) _
                                              As Util.Pair(Of String,
                                                            Serialization.FileFormatGroup)

    Dim map = ffg.CreateFilterMap()

    Return New Util.Pair(Of String, Serialization.FileFormatGroup _
                                       )(ChooseFileToSaveF(map.Filter, initDir,
                                            initName, addExt).First,
                                        ffg)

  End Function

  Protected Overridable Function ChooseFileToSave(ByVal ffm As Serialization.FileFormatManager,
                                                  ByVal fileTypeTag As Object,
                                                  Optional ByVal initDir As String = "",
                                                  Optional ByVal initName As String = "",
                                                  Optional ByVal addExt As Boolean = True) _
                                              As Util.Pair(Of String,
                                                            Serialization.FileFormatGroup)

    Dim map = ffm.CreateFilterMap(fileTypeTag)
    Dim res = ChooseFileToSaveF(map.Filter, initDir, initName, addExt)

    ' Same mapping as for opening. -1 means cancelled, and otherwise FilterIndex - 1 indexes
    ' FormatGroups(fileTypeTag).
    If res.Second = -1 Then

      Return New Util.Pair(Of String, Serialization.FileFormatGroup _
                                       )(res.First, Nothing)

    Else

      Return New Util.Pair(Of String, Serialization.FileFormatGroup _
                                       )(res.First,
                                         ffm.FormatGroups(fileTypeTag)(res.Second - 1))

    End If

  End Function

#End Region

  Protected Overridable Function ChooseFileToSaveF(ByVal filter As String,
                                              Optional ByVal initDir As String = "",
                                              Optional ByVal initName As String = "",
                                              Optional ByVal addExt As Boolean = True) _
                                            As Util.Pair(Of String, Integer)

    Using dlgFile As New SaveFileDialog()
    If Not String.IsNullOrEmpty(initName) Then

      ' A directory in initName takes priority over initDir. For example, "C:\Docs\a.txt" opens
      ' in "C:\Docs". The default extension is also taken from initName, so an empty initName
      ' leaves it empty.
      Dim tmp = System.IO.Path.GetDirectoryName(initName)
      If Not String.IsNullOrEmpty(tmp) Then initDir = tmp
      dlgFile.FileName = initName

    End If

    If Not String.IsNullOrEmpty(initDir) Then dlgFile.InitialDirectory = initDir
    dlgFile.Filter = filter
    dlgFile.DefaultExt = System.IO.Path.GetExtension(initName)
    dlgFile.AddExtension = addExt

    ' A cancelled dialog returns String.Empty and -1.
    If dlgFile.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then _
        Return New Util.Pair(Of String, Integer)(String.Empty, -1)

    Return New Util.Pair(Of String, Integer)(dlgFile.FileName, dlgFile.FilterIndex)
    End Using

  End Function

#End Region


#Region " Entity Event Handling Methods "


  ''' <summary>
  ''' Provides for default property change tracking through <see cref="UndoPack(Of T)"/>.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property to track.</typeparam>
  ''' <param name="who">See argument.</param>
  ''' <param name="args"><inheritdoc /></param>
  Protected Overridable Sub entity_ChangedProp_ForUndo(Of T)(ByVal who As T,
                                                     ByVal args As Common.Events.UndoPackEventArgs)


    ' Changes are not recorded while no stack is set, which includes after the form has closed.
    If myUndoStack IsNot Nothing Then

      myUndoStack.Push(args.UndoPack)

    End If

  End Sub

  ''' <summary>
  ''' Provides for default errors checks on property change tracking through overall change event.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that changed.</typeparam>
  ''' <param name="who">The sender.</param>
  ''' <param name="args"><inheritdoc /></param>
  Protected Overridable Sub entity_ChangedProp_ForErrors(Of T)(ByVal who As T,
                                                        ByVal args As EventArgs)

    NeedsErrorCheck = True

  End Sub

  ''' <summary>
  ''' Provides for default save checks on property change tracking through overall change event.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that changed.</typeparam>
  ''' <param name="who">The sender.</param>
  ''' <param name="args"><inheritdoc /></param>
  Protected Overridable Sub entity_ChangedProp_ForSave(Of T)(ByVal who As T,
                                                        ByVal args As EventArgs)

    NeedsSaveCheck = True

  End Sub

  ''' <summary>
  ''' Provides for default error and save checks on property change tracking through 
  ''' <see cref="UndoPack(Of T)"/> change event.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that changed.</typeparam>
  ''' <param name="who">See argument.</param>
  ''' <param name="args"><inheritdoc /></param>
  ''' <remarks>Only calls <see cref="entity_ChangedProp_ForErrors(Of T)"/> and
  ''' <see cref="entity_ChangedProp_ForSave(Of T)"/>.</remarks>
  Protected Overridable Sub entity_ChangedProp_ForAll(Of T)(ByVal who As T,
                                                     ByVal args As EventArgs)

    entity_ChangedProp_ForErrors(who, args)
    entity_ChangedProp_ForSave(who, args)

  End Sub

  ''' <summary>
  ''' Provides for default error, undo and save checks on property change tracking through 
  ''' <see cref="UndoPack(Of T)"/> change event.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that changed.</typeparam>
  ''' <param name="who">See argument.</param>
  ''' <param name="args"><inheritdoc /></param>
  ''' <remarks>Calls <see cref="entity_ChangedProp_ForErrors(Of T)"/>,
  ''' <see cref="entity_ChangedProp_ForUndo(Of T)"/>, and
  ''' <see cref="entity_ChangedProp_ForSave(Of T)"/>.</remarks>
  Protected Overridable Sub entity_ChangedProp_ForAll(Of T)(ByVal who As T,
                                                     ByVal args As Common.Events.UndoPackEventArgs)

    entity_ChangedProp_ForErrors(who, args)
    entity_ChangedProp_ForUndo(who, args)
    entity_ChangedProp_ForSave(who, args)

  End Sub

  ''' <summary>
  ''' Sets the base provided value for default display when a change is canceled.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that is attempting to change.</typeparam>
  ''' <param name="who">See argument.</param>
  ''' <param name="args"><inheritdoc /></param>
  Protected Overridable Sub entity_ChangePropCanceled(Of T)(ByVal who As T,
                                                           ByVal args As Common.Events.ReasonedCancelEventArgs)

    DisplayCancellationReasons(args)

  End Sub

  ''' <summary>
  ''' Sets the base provided value for default display of change verification.
  ''' </summary>
  ''' <typeparam name="T">The entity type that has the property that has changed.</typeparam>
  ''' <param name="who">See argument.</param>
  ''' <param name="args"><inheritdoc /></param>
  Protected Overridable Sub entity_AfterChangingProp(Of T)(ByVal who As T,
                                                           ByVal args As Common.Events.ReasonedCancelEventArgs)

    DisplayChangeVerification(args)

  End Sub

#Region " Reasoned Change Cancelation and Verification "

  ''' <summary>
  ''' Both managers are shared by every frmBase instance, so state set on them, such as
  ''' HeaderText, carries across forms. HeaderText is reset before every show for that reason.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCanceled As New LogMessageManager( _
                                         GraphicalMessageManager.Style.OK,
                                         New Size(500, 125), Nothing, "", "",
                                        -1, True, False, "Property Change Canceled")

  Protected Shared ReadOnly MMPropChangeCheck As New LogMessageManager( _
                                         GraphicalMessageManager.Style.OK_CANCEL,
                                         New Size(500, 125), Nothing, "",
                                        "Would you like to continue with the change?",
                                        -1, True, False, "Property Change Verification Needed")

  Protected Overridable Sub DisplayCancellationReasons(ByVal reason As Common.Events.ReasonedCancelEventArgs,
                                             Optional ByVal checkReasonAlreadyShown As _
                                               Boolean = True)
    DisplayCancellationReasons(reason, MMPropChangeCanceled, checkReasonAlreadyShown)
  End Sub

  Protected Overridable Sub DisplayCancellationReasons(ByVal reason As Common.Events.ReasonedCancelEventArgs,
                                             mgr As LogMessageManager,
                                             Optional ByVal checkReasonAlreadyShown As _
                                               Boolean = True)

    ' Shows only if the manager will show, and, when checkReasonAlreadyShown is set, only if
    ' these args have not been displayed yet. Only a display sets BeenDisplayed, so several
    ' handlers sharing one args object show it at most once.
    If mgr.WillShow AndAlso (Not checkReasonAlreadyShown OrElse (checkReasonAlreadyShown AndAlso _
                                Not reason.BeenDisplayed)) Then

      mgr.HeaderText = reason.CreateReasonHeader()

      mgr.Show(reason.Log)

      reason.BeenDisplayed = True

    End If

  End Sub


  Protected Overridable Function DisplayChangeVerification(ByVal reason As Common.Events.ReasonedCancelEventArgs) _
                                             As Boolean
    Return DisplayChangeVerification(reason, MMPropChangeCheck)
  End Function

  Protected Overridable Function DisplayChangeVerification(ByVal reason As Common.Events.ReasonedCancelEventArgs,
                                             mgr As LogMessageManager) _
                                             As Boolean

    ' Read before Show, so the branch below reflects whether the prompt was going to appear at
    ' all.
    Dim alreadyCanceled = reason.Cancel
    Dim willShow = mgr.WillShow

    ' A change that is already cancelled, or that has nothing to report, is never prompted and
    ' returns False.
    If reason.Cancel OrElse reason.Log.IsEmpty Then

      Return False

    End If

    mgr.Show(reason.Log)

    If mgr.LastResponse = GraphicalMessageManager.OperationResult.Cancel Then

      ' The user answered the prompt just now, so the log is replaced by a single information
      ' entry. Otherwise the Cancel response came from an earlier answer that was not shown
      ' again.
      If willShow Then

        reason.Log.Clear()

        reason.CancelWithReason("User canceled.", LogCategories.Information)

      Else

        reason.CancelWithReason("Canceled based on prior user response.", LogCategories.Information)

      End If

    End If

    ' The early return means alreadyCanceled is always False here, so this returns whether the
    ' prompt cancelled the change.
    Return reason.Cancel AndAlso reason.Cancel <> alreadyCanceled

  End Function

#End Region

#End Region


#Region " Control Methods "

  ''' <summary>
  ''' Cycles the input focus by setting focus to the passed <see cref="Control"/>, and then back to the 
  ''' <see cref="Control"/> that had the input focus.
  ''' </summary>
  ''' <param name="cycleCont">The <see cref="Control"/> to receive focus. Provide a value of 
  ''' <c>Nothing</c> to use the form itself.</param>
  ''' <returns><c>True</c> if the cycle was successful and <c>False</c> if not.</returns>
  ''' <remarks>Cycling the focus is useful for processing focus leave events, such as validation,
  ''' of the focused control. However, persistence of the focus is not guaranteed.</remarks>
  Protected Function CycleFocus(Optional ByVal cycleCont As Control = Nothing) As Boolean

    ' Moving focus away and back raises Leave and Validating on the focused control, so a
    ' pending edit is committed before the calling command runs.
    If cycleCont Is Nothing Then cycleCont = Me

    Dim currGot = Common.Windows.API.GetFocusControl()

    ' With no focused control there is nothing to validate, so focus is left untouched and False
    ' is returned.
    If currGot Is Nothing Then Return False

    ' If cycleCont cannot take focus, the original control keeps it and False is returned.
    If Not cycleCont.Focus() Then Return False

    currGot.Focus()

    Return True

  End Function

  ''' <summary>
  ''' Forces the background image to be laid out again.
  ''' </summary>
  Protected Overridable Sub CycleMainImage()

    If BackgroundImage IsNot Nothing Then

      Dim layout = BackgroundImageLayout
      ' Switching the layout away and back forces the image to be laid out for the current size.
      BackgroundImageLayout = ImageLayout.Center
      BackgroundImageLayout = layout

    End If

  End Sub

  ''' <summary>
  ''' Refreshes the background image layout on resize.
  ''' </summary>
  ''' <param name="e"><inheritdoc /></param>
  Protected Overrides Sub OnResize(ByVal e As EventArgs)

    ' The base runs first so the new size is in place before the image is laid out again.
    MyBase.OnResize(e)
    CycleMainImage()

  End Sub

#End Region


#Region " Menu and Toolbar Item Handlers "


  Private Sub itemViewToolbar_Click(ByVal sender As System.Object,
                                    ByVal e As System.EventArgs) _
      Handles itemViewToolBar.Click

    OnViewToolBar(e)

  End Sub

  Private Sub itemViewStatusBar_Click(ByVal sender As System.Object,
                                      ByVal e As System.EventArgs) _
      Handles itemViewStatusBar.Click

    OnViewStatusBar(e)

  End Sub


  Private Sub itemFileNew_Click(ByVal sender As Object,
                                ByVal e As EventArgs) Handles itemFileNew.Click, tsbFileNew.Click

    OnFileNew(e)

  End Sub

  Private Sub itemFileExit_Click(ByVal sender As Object,
                                 ByVal e As EventArgs) Handles itemFileExit.Click

    OnFileExit(New System.ComponentModel.CancelEventArgs())

  End Sub


  Private Sub itemWindowsCascade_Click(ByVal sender As System.Object,
                                       ByVal e As System.EventArgs) _
      Handles itemWindowsCascade.Click

    OnWindowsCascade(e)

  End Sub

  Private Sub itemWindowsTileVert_Click(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) _
      Handles itemWindowsTileVert.Click

    OnWindowsTileVertical(e)

  End Sub

  Private Sub itemWindowsTileHoriz_Click(ByVal sender As System.Object,
                                         ByVal e As System.EventArgs) _
      Handles itemWindowsTileHoriz.Click

    OnWindowsTileHorizontal(e)

  End Sub

  Private Sub itemWindowsArrangeIcons_Click(ByVal sender As System.Object,
                                            ByVal e As System.EventArgs) _
      Handles itemWindowsArrangeIcons.Click

    OnWindowsArrangeIcons(e)

  End Sub

  Private Sub itemWindowsCloseAll_Click(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) _
      Handles itemWindowsCloseAll.Click

    OnWindowsCloseAll(e)

  End Sub


  Private Sub itemFileOpen_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFileOpen.Click, tsbFileOpen.Click

    OnFileOpen(e)

  End Sub

  Private Sub itemFileClose_Click(sender As Object, e As EventArgs) Handles itemFileClose.Click

    OnFileClose(e)

  End Sub

  Private Sub itemFileSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFileSave.Click, tsbFileSave.Click

    OnFileSave(e)

  End Sub

  Private Sub itemFileSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFileSaveAs.Click

    OnFileSaveAs(e)

  End Sub

  Private Sub itemFilePrint_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFilePrint.Click, tsbFilePrint.Click

    OnFilePrint(e)

  End Sub

  Private Sub itemFilePrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFilePrintPreview.Click

    OnFilePrintPreview(e)

  End Sub

  Private Sub itemFilePrintSetup_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemFilePrintSetup.Click

    OnFilePrintSetup(e)

  End Sub


  Private Sub myUndoStack_BeforeUndo(ByVal sender As Undoing.UndoStack,
                                     ByVal args As Undoing.UndoableEventArgs) _
    Handles myUndoStack.BeforeUndo

    OnBeforeUndo(args)

  End Sub

  Private Sub myUndoStack_BeforeRedo(ByVal sender As Undoing.UndoStack,
                                     ByVal args As Undoing.UndoableEventArgs) _
    Handles myUndoStack.BeforeRedo

    OnBeforeRedo(args)

  End Sub

  Private Sub myUndoStack_AfterUndo(ByVal sender As Undoing.UndoStack,
                                    ByVal args As Undoing.UndoableEventArgs) _
    Handles myUndoStack.AfterUndo

    OnAfterUndo(args)

  End Sub

  Private Sub myUndoStack_AfterRedo(ByVal sender As Undoing.UndoStack,
                                    ByVal args As Undoing.UndoableEventArgs) _
    Handles myUndoStack.AfterRedo

    OnAfterRedo(args)

  End Sub


  Private Sub myUndoStack_Changed(ByVal who As Undoing.UndoStack,
                                  ByVal e As EventArgs) _
    Handles myUndoStack.Changed

    OnUndoStackChanged(e)

  End Sub

  Private Sub application_Idle(ByVal sender As Object, ByVal e As EventArgs)

    OnApplicationIdle(e)

  End Sub

  Private Sub myMRUList_MRUClick(ByVal sFilePath As String) _
    Handles myMRUList.MRUClick

    OnMRUMenuItemClick(sFilePath)

  End Sub

  Private Sub itemToolsOptions_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles itemToolsOptions.Click

    OnToolsOptions(e)

  End Sub

  Private Sub toolStrip_BeginDrag(ByVal sender As Object,
                                  ByVal e As EventArgs) _
      Handles tsMain.BeginDrag

    Dim strip = CType(sender, ToolStrip)

    Dim prevparent = TryCast(strip.Parent, ToolStripPanel)

    If prevparent Is Nothing Then Return

    Dim rData = New ToolStripData(prevparent)

    ' Takes a snapshot of every strip in the panel and its location, keyed by the strip being
    ' dragged, so EndDrag can rebuild the panel. Every control in the panel must be a ToolStrip,
    ' or the CType throws.
    For Each otTSData In prevparent.Controls

      Dim otTS = CType(otTSData, ToolStrip)

      rData.data.Add(New ToolStripLocationData(otTS, otTS.Location))

    Next

    _tsRestoreMap(strip) = rData

  End Sub

  Private Sub toolStrip_EndDrag(ByVal sender As Object,
                                ByVal e As EventArgs) _
      Handles tsMain.EndDrag

    Dim strip = CType(sender, ToolStrip)

    Dim f = FindFirstForm(strip)

    ' If the strip is still on this form, nothing is restored. Its snapshot stays in
    ' _tsRestoreMap until the next BeginDrag for the same strip replaces it.
    If f Is Me Then

      strip.Tag = Nothing
      Return

    End If

    Dim data As ToolStripData = Nothing
    _tsRestoreMap.TryGetValue(strip, data)

    If data IsNot Nothing Then

      Dim prevparent = data.prevOwner

      ' When the strip was dropped on another form, the original panel is emptied and every
      ' strip in the snapshot is re-joined at its saved spot. The dragged strip is in the
      ' snapshot too, so this pulls it back to where it started.
      prevparent.Controls.Clear()

      For Each item In data.data

        prevparent.Join(item.Strip, item.Pos)

      Next

      _tsRestoreMap.Remove(strip)

    End If


  End Sub

  ''' <summary>
  ''' Walks up the parents to the nearest Form, and returns Nothing when there is none.
  ''' </summary>
  Private Function FindFirstForm(ByVal ofCont As Control) As Form

    If ofCont Is Nothing Then Return Nothing
    Dim rForm = TryCast(ofCont, Form)
    If rForm IsNot Nothing Then Return rForm

    Return FindFirstForm(ofCont.Parent)

  End Function

  ''' <summary>
  ''' A strip sitting directly in a ToolStripPanel takes the panel's ParentForm. Otherwise the
  ''' walk continues up its parents.
  ''' </summary>
  Private Function FindFirstForm(ByVal ofTS As ToolStrip) As Form

    If ofTS Is Nothing Then Return Nothing

    Dim pForm = ofTS.Parent
    Dim tsp = TryCast(pForm, ToolStripPanel)

    If tsp IsNot Nothing Then Return tsp.ParentForm

    Return FindFirstForm(pForm)

  End Function

  Private Sub tsMain_VisibleChanged(ByVal sender As Object,
                                    ByVal e As EventArgs) _
      Handles tsMain.VisibleChanged


    ' Keeps the menu check in line when visibility changes elsewhere. Visible reports effective
    ' visibility, so it also reads False while the form is hidden.
    itemViewToolBar.Checked = tsMain.Visible

  End Sub

  Private Sub ssMain_VisibleChanged(ByVal sender As Object,
                                    ByVal e As EventArgs) _
      Handles ssMain.VisibleChanged

    ' Same sync for the status bar item, with the same effect while the form is hidden.
    itemViewStatusBar.Checked = ssMain.Visible

  End Sub


  Private Sub tsbEditCut_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs) _
      Handles tsbEditCut.Click

    OnCut(e)

  End Sub

  Private Sub tsbEditPaste_Click(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) _
      Handles tsbEditPaste.Click

    OnPaste(e)

  End Sub

  Private Sub tsbEditCopy_Click(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) _
      Handles tsbEditCopy.Click

    OnCopy(e)

  End Sub

  Private Sub itemHelpContents_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) _
      Handles itemHelpContents.Click

    OnHelpContents(e)

  End Sub

  Private Sub itemHelpIndex_Click(ByVal sender As System.Object,
                                  ByVal e As System.EventArgs) _
      Handles itemHelpIndex.Click

    OnHelpIndex(e)

  End Sub

  Private Sub itemHelpSearch_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) _
      Handles itemHelpSearch.Click

    OnHelpSearch(e)

  End Sub

  Private Sub itemHelpAbout_Click(ByVal sender As System.Object,
                                  ByVal e As System.EventArgs) _
      Handles itemHelpAbout.Click

    OnHelpAbout(e)

  End Sub


  Private Sub itemEditUndo_Click(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) _
      Handles itemEditUndo.Click

    OnEditUndo(e)

  End Sub

  Private Sub itemEditRedo_Click(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) _
      Handles itemEditRedo.Click

    OnEditRedo(e)

  End Sub


  Private Sub frmBase_Disposed(ByVal sender As Object,
                               ByVal e As System.EventArgs) _
                                                      Handles Me.Disposed


    OnDisposed(e)

  End Sub


#End Region


#Region " Construction and Destruction "


  Public Sub New()
    ' Each form made this way owns its own new UndoStack.
    MyClass.New(New Undoing.UndoStack())
  End Sub


  Public Sub New(uStack As Undoing.UndoStack)

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Assigns the field directly, so the buttons are bound later in OnLoad, not here.
    myUndoStack = uStack

  End Sub


#End Region


End Class
