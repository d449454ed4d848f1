' Lets the user pick the date at which a suboption becomes unsupportable, and shows that
' suboption's use and implementation probabilities for each interval. On load, each timeframe
' interval gets one radio button in flpDates and one column in gridAllProbs, whose unbound cells
' read their values from the suboption. Checking a radio writes its date to the generator. When
' the generator reports a changed date, the suboption's probabilities are rewritten under one undo
' pack and the radios are set to match. Changes to the time provider rebuild both the radios and
' the columns, and a nested tester checks that the generator has a usable date.
Imports C1.C1Excel
Imports C1.Util
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Time
Imports Common.Undoing
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Wizard.GUI
Imports Common.Wizard.Data

Public Class frmGetUnsupportabilityDate
  Inherits TMOBridgeBuyForm

#Region "Functions"
  ''' <summary>
  ''' Shared, so a tester can be made without creating the form; the override below goes through it.
  ''' </summary>
  Public Shared Function CreateBridgeBuyDataTester(manager As BridgeSuboptionManager) As BridgeBuyDataTester
    Return New MyBridgeBuyDataTester(manager)
  End Function

  Public Overrides Function GetBridgeBuyDataTester(manager As BridgeSuboptionManager) As BridgeBuyDataTester
    Return CreateBridgeBuyDataTester(manager)
  End Function

#End Region

#Region "My Form Events"
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    ' Reads mySuboption, so the form must have been built through the three-argument constructor
    ' before it loads.
    labInstructions.Text = "Choose the date at which " & mySuboption.GetTypeAndIDString() & " will become obsolete or unavailable from the choices below.  As a result of your choice, the probabilities in the grid below will be updated as necessary.  All values beyond the chosen obsolescence date will be changed to 0.  These values will only apply to the original suboption.  The suboption variates obtained at the end of this process will have different values."

    'Set up the flex grid.
    Dim newProbs As New UIDObservableKeyedBindingList(Of BasicUniquelyIdentified)
    newProbs.Add(New BasicUniquelyIdentified)
    newProbs.Add(New BasicUniquelyIdentified)
    gridAllProbs.DataSource = newProbs
    With gridAllProbs
      ' Row 0 holds each column's interval date; rows 1 and 2 show the probabilities that
      ' gridAllProbs_GetUnboundValue looks up for that date.
      .Rows(0).DataType = GetType(Date)
      .Rows(0).Format = "d"
      .Rows(0).TextAlign = TextAlignEnum.CenterCenter
      .Rows(1).DataType = GetType(Double)
      .Rows(1).Format = "0.0##"
      .Rows(1).Caption = "Use"
      .Rows(1).TextAlign = TextAlignEnum.RightCenter
      .Rows(2).DataType = GetType(Double)
      .Rows(2).Format = "0.0##"
      .Rows(2).Caption = "Implementation"
      .Rows(2).TextAlign = TextAlignEnum.RightCenter
    End With

    RecreateRadios()
    RebuildProbColumns()
  End Sub
#End Region


#Region "Me. Form Functions"
  Private Sub RecreateRadios()
    ' The controls are copied to an array first because Clear empties the collection being walked.
    Dim oldCtrls(flpDates.Controls.Count - 1) As Control
    flpDates.Controls.CopyTo(oldCtrls, 0)
    flpDates.Controls.Clear()
    For Each oldCtrl As Control In oldCtrls
      Dim oldRb As RadioButton = TryCast(oldCtrl, RadioButton)
      If oldRb IsNot Nothing Then
        ' Detached before Dispose, so no discarded radio keeps a handler that writes to the
        ' generator.
        RemoveHandler oldRb.CheckedChanged, AddressOf rbDate_CheckedChanged
      End If
      oldCtrl.Dispose()
    Next
    For Each tInterval In myTimeProvider.EnumerateTimeframe()
      Dim r As New RadioButton
      r.Text = tInterval.ToShortDateString()
      r.Tag = tInterval
      If tInterval = myGenerator.UnsupportabilityDate Then
        ' Checked is set before AddHandler, so marking the current date does not call
        ' rbDate_CheckedChanged and write the date back to the generator.
        r.Checked = True
      End If
      AddHandler r.CheckedChanged, AddressOf rbDate_CheckedChanged
      flpDates.Controls.Add(r)
    Next
  End Sub

  Private Function GetProbDate(colInd As Integer) As Date
    Return CDate(gridAllProbs(0, colInd))
  End Function

  Private Sub ResetDateRadio()
    Dim chkDate As Date = myGenerator.UnsupportabilityDate
    For Each o In flpDates.Controls
      Dim r As RadioButton = TryCast(o, RadioButton)
      If r IsNot Nothing Then
        Dim tVal As Object = r.Tag
        If TypeOf (tVal) Is Date Then
          Dim d As Date = DirectCast(tVal, Date)
          ' The handler is removed while Checked is set, so matching the radios to the generator's
          ' date does not loop back through rbDate_CheckedChanged; radios whose Tag is not a Date
          ' are skipped.
          RemoveHandler r.CheckedChanged, AddressOf rbDate_CheckedChanged
          r.Checked = (d = chkDate)
          AddHandler r.CheckedChanged, AddressOf rbDate_CheckedChanged
        End If
      End If
    Next
  End Sub

  Private Sub RebuildProbColumns()
    With gridAllProbs
      Try
        .BeginUpdate()
        Dim timeIter As IReadOnlySortedIndexSet(Of Date) = myTimeProvider.EnumerateTimeframe()
        ' One column per interval after the fixed ones: for example, 12 intervals and 1 fixed
        ' column give 13 columns, with dates in columns 1 to 12.
        .Cols.Count = timeIter.Count + .Cols.Fixed
        Dim colInd As Integer = .Cols.Fixed
        For Each tInterval As Date In timeIter
          .Item(0, colInd) = tInterval
          Dim col = .Cols(colInd)
          col.DataType = GetType(Double)
          col.Width = 70
          colInd += 1
        Next
      Finally
        ' In Finally so the grid resumes drawing even if enumerating the timeframe throws.
        .EndUpdate()
      End Try
    End With
  End Sub
#End Region

#Region "Event Handlers"
  Private Sub gridAllProbs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridAllProbs.GetUnboundValue
    If e.Row = 1 Then
      ' The date comes from row 0 of the same column, which RebuildProbColumns writes.
      e.Value = mySuboption.UsabilityProbability(GetProbDate(e.Col))
    End If
    If e.Row = 2 Then
      e.Value = mySuboption.ImplementabilityProbability(GetProbDate(e.Col))
    End If
  End Sub

  Private Sub rbDate_CheckedChanged(sender As Object, args As EventArgs)
    Dim rb As RadioButton = CType(sender, RadioButton)
    ' Only the radio that becomes checked acts; the radio being unchecked in the same click also
    ' raises CheckedChanged and is ignored.
    If rb.Checked Then
      myGenerator.UnsupportabilityDate = DirectCast(rb.Tag, Date)
      Me.NeedsChecks(False, True, True, False) = True
    End If
  End Sub

#Region "My Ev Handlers"
  Private Sub mySuboption_ChangedProbability(sender As TechnologySuboption, args As ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) _
      Handles mySuboption.ChangedImplementabilityProbability, mySuboption.ChangedUsabilityProbability
    gridAllProbs.Invalidate()
    ' Call a simplified Data Changed.  No usages or check prereqs changed.
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  Private Sub myTimeProvider_ChangedNumTimeIntervals(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) _
      Handles myTimeProvider.ChangedNumTimeIntervals
    RecreateRadios()
    RebuildProbColumns()
    ' Call a simplified Data Changed.  No usages or check prereqs changed.
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  Private Sub myTimeProvider_ChangedTimeUnits(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) _
      Handles myTimeProvider.ChangedTimeUnits
    RecreateRadios()
    RebuildProbColumns()
    ' Call a simplified Data Changed.  No usages or check prereqs changed.
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  Private Sub myTimeProvider_ChangedStartDate(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Date)) _
      Handles myTimeProvider.ChangedStartDate
    RecreateRadios()
    RebuildProbColumns()
    ' Call a simplified Data Changed.  No usages or check prereqs changed.
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  Private Sub myGenerator_ChangedUnsupportabilityDate(who As BridgeSuboptionManager, args As ModifiedValueWithUndoEventArgs(Of Date)) _
      Handles myGenerator.ChangedUnsupportabilityDate
    Dim pack As IUndoPack = args.UndoPack
    ' The pack is pushed before the loop, and every probability write below is recorded into it.
    Me.UndoStack.Push(pack)

    Dim timeIter As IReadOnlySortedIndexSet(Of Date) = myTimeProvider.EnumerateTimeframe()
    Dim bSu As TechnologySuboption = Me.mySuboption
    For Each tInterval As Date In timeIter
      ' For example, with intervals Jan, Feb and Mar and a new date in Feb: Jan gets its original
      ' values, with any 0.0 replaced by 1.0, while Feb and Mar are not before the date and get
      ' 0.0 for both probabilities.
      If tInterval < args.NewValue Then
        Dim prob As Double = myGenerator.OriginalImplProbability(tInterval)
        bSu.ImplementabilityProbability(tInterval, pack) = If(prob = 0.0, 1.0, prob)
        ' Usability is taken from the generator's default indexed value for the interval, not from
        ' OriginalImplProbability.
        prob = myGenerator(tInterval)
        bSu.UsabilityProbability(tInterval, pack) = If(prob = 0.0, 1.0, prob)
      Else
        bSu.ImplementabilityProbability(tInterval, pack) = 0.0
        bSu.UsabilityProbability(tInterval, pack) = 0.0
      End If
    Next
    bSu = Nothing

    ' The radios are matched to the new date because the change may not have come from a radio
    ' click.
    ResetDateRadio()

    ' Call a simplified Data Changed.  No usages or check prereqs changed.
    Me.NeedsChecks(False, True, True, False) = True
  End Sub
#End Region
#End Region

#Region "New"
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub
  Public Sub New(ByVal generator As BridgeSuboptionManager, ByVal parent As Form, ByVal utils As Utilities)
    MyBase.New(generator, parent, utils)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub
#End Region

  Private Class MyBridgeBuyDataTester
    Inherits BridgeBuyDataTester

    Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
      ' The entry and mgr arguments are unused; the test runs only on the manager given at
      ' construction.
      Return Test(Me.BridgeSuboptionManager, Nothing)
    End Function

    Public Shared Function Test(mgr As BridgeSuboptionManager, Optional errLog As Log = Nothing) As Log
      ' Returns whatever log CheckHasUsableUnsupportabilityDate gives back for errLog, which is
      ' Nothing when the caller passes none.
      Return mgr.CheckHasUsableUnsupportabilityDate(errLog)
    End Function

    Public Sub New(mgr As BridgeSuboptionManager)
      MyBase.New(mgr)
    End Sub
  End Class

End Class
