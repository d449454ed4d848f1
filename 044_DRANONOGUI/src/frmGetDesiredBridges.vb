' Shows one checkbox for each time interval that follows the generator's unsupportability date, so
' the user can choose which intervals to consider for bridge buying. Checking or unchecking a box
' adds or removes that interval's offset in myGenerator.BuyOptions and flags the form for
' rechecking. Add and remove events from the generator set the matching checkbox state and push
' the event's undo pack onto myUndoStack. Changes to the timeframe or to the unsupportability date
' rebuild the whole checkbox list. Validation comes from CheckHasUsableBuyOptions, and its result
' is shown as an icon on gbChoices with the log kept in the group box's Tag.
Imports Common.Collections
Imports Common.Time
Imports Common.Logging
Imports Common.Events

Public Class frmGetDesiredBridges
    Inherits TMOBridgeBuyForm
    ''' <summary>
    ''' Validation is delegated entirely to the manager's CheckHasUsableBuyOptions.
    ''' </summary>
    Private Class MyBridgeBuyDataTester
        Inherits BridgeBuyDataTester
        ''' <summary>
        ''' Shadows hides the base class's shared Test, so a call through this type reaches the
        ''' manager check, and any errLog passed in is handed on.
        ''' </summary>
        Public Shared Shadows Function Test(mgr As BridgeSuboptionManager, Optional ByVal errLog As Log = Nothing) As Log
            Test = mgr.CheckHasUsableBuyOptions(errLog)
        End Function
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            ' The entry and mgr arguments are ignored; the check runs against the manager held by
            ' the base tester.
            TestEntry = Test(Me.BridgeSuboptionManager, Nothing)
        End Function
        Public Sub New(mgr As BridgeSuboptionManager)
            MyBase.New(mgr)
        End Sub
    End Class
    Public Sub New()
        MyBase.New
        InitializeComponent()
        Return
    End Sub
    Public Sub New(ByVal generator As BridgeSuboptionManager, ByVal parent As Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(generator, parent, utils)
        Me.InitializeComponent()
        Return
    End Sub
    ''' <summary>
    ''' Being Shared, this lets callers get a tester without creating the form, and the override
    ''' below returns the same kind of tester.
    ''' </summary>
    Public Shared Function CreateBridgeBuyDataTester(manager As BridgeSuboptionManager) As BridgeBuyDataTester
        Return New MyBridgeBuyDataTester(manager)
    End Function
    Public Overrides Function GetBridgeBuyDataTester(manager As BridgeSuboptionManager) As BridgeBuyDataTester
        Return CreateBridgeBuyDataTester(manager)
    End Function
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The text includes the unsupportability date in short-date form and the suboption's type
        ' and ID string, so it is built at load time rather than in the designer.
        labInstructions.Text = (("Choose the intervals over which you would like to consider bridge buying.  These intervals are relative to the unsupportability date of " & myGenerator.UnsupportabilityDate.ToShortDateString & ".") & System.Environment.NewLine & System.Environment.NewLine & "Each selection will cause the creation of a variant of <B>" & mySuboption.GetTypeAndIDString & "</B> for which you will be prompted to enter data describing how you would like to distribute the cost of the buy.")
        ReloadBuyOptionChecks()
    End Sub
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' The check runs with a fresh log so that gbChoices reports only this check's messages,
        ' and the result is then merged into the caller's log.
        Dim myFirstTry As Log = myGenerator.CheckHasUsableBuyOptions(Nothing)
        gbChoices.Image = If(myFirstTry.IsEmpty, Nothing, myFirstTry.IconImage)
        gbChoices.Tag = myFirstTry
        errLog.Merge(myFirstTry)
        Return errLog
    End Function
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gbChoices.Image = Nothing
        ' Tag is reset to an empty Log rather than Nothing, so it always holds a Log, as
        ' UpdateAllErrorIndicators also stores.
        gbChoices.Tag = New Log
    End Sub

    Private Sub ReloadBuyOptionChecks()
        ' Disposing a WinForms control removes it from its parent's collection, so this loop ends
        ' once the panel is empty.
        While flpBuys.Controls.Count > 0
            flpBuys.Controls(0).Dispose()
        End While
        flpBuys.Controls.Clear()
        Dim unsupportabilityDate As Date = myGenerator.UnsupportabilityDate
        ' An unset Date equals Nothing (the default value), and in that case the panel is left
        ' empty.
        If unsupportabilityDate = Nothing Then Exit Sub

        Dim itemSize As New SizeF
        Dim buyCheckBox As CheckBox = Nothing
        Dim myDates As IReadOnlySortedIndexSet(Of DateTime) = myTimeProvider.EnumerateTimeframe
        Using g As Drawing.Graphics = Drawing.Graphics.FromHwnd(Me.Handle)
            Dim IndexOf As Integer = myDates.IndexOf(unsupportabilityDate)
            ' Offsets are counted from the unsupportability date: if that date is at index 3 and
            ' Count is 6, interval runs 4 to 6, giving offsets 1 to 3.
            For interval As Integer = IndexOf + 1 To myDates.Count
                Dim myIntervalToBuy As Integer = interval - IndexOf
                buyCheckBox = New CheckBox()
                buyCheckBox.Text = myGenerator.GetBridgeBuyDescription(myIntervalToBuy)
                If myGenerator.BuyOptions.Contains(myIntervalToBuy) Then buyCheckBox.Checked = True
                itemSize = g.MeasureString(buyCheckBox.Text, buyCheckBox.Font)
                ' The measured text width plus 20 pixels leaves room for the check glyph, so the
                ' label is not clipped.
                buyCheckBox.Width = CInt(itemSize.Width + 20)
                ' The offset stored in Tag is what the change handlers read back to find
                ' BuyOptions entries.
                buyCheckBox.Tag = myIntervalToBuy
                AddHandler buyCheckBox.CheckedChanged, AddressOf checkBox_CheckedChanged
                flpBuys.Controls.Add(buyCheckBox)
            Next
        End Using
        Return
    End Sub
    Private Sub checkBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cbSender As CheckBox = CType(sender, CheckBox)
        Dim myInterval As Integer = CInt(cbSender.Tag)
        If cbSender.Checked Then
            ' The Contains guard stops duplicates when Checked is set in code after the generator
            ' has already added the interval.
            If Not myGenerator.BuyOptions.Contains(myInterval) Then myGenerator.BuyOptions.Add(myInterval)
        Else
            myGenerator.BuyOptions.Remove(myInterval)
        End If
        ' Uses the same recheck flags as the timeframe and date handlers.
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    ''' <summary>
    ''' A new start date moves the index of the unsupportability date, so the offsets on the
    ''' existing checkboxes would no longer match.
    ''' </summary>
    Private Sub myTimeProvider_ChangedStartDate(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myTimeProvider.ChangedStartDate
        ReloadBuyOptionChecks()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    Private Sub myTimeProvider_ChangedNumTimeIntervals(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myTimeProvider.ChangedNumTimeIntervals
        ReloadBuyOptionChecks()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    Private Sub myTimeProvider_ChangedTimeUnits(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myTimeProvider.ChangedTimeUnits
        ReloadBuyOptionChecks()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    Private Sub myGenerator_AddedDesiredBridgeBuy(sender As BridgeSuboptionManager, args As ModifiedListWithUndoEventArgs(Of Integer)) Handles myGenerator.AddedDesiredBridgeBuy
        For Each c As CheckBox In flpBuys.Controls.OfType(Of CheckBox)
            If CInt(c.Tag) = args.Item Then
                If c.Checked Then
                    Exit For
                Else
                    ' Setting Checked raises CheckedChanged, and that handler's Contains guard
                    ' makes it do nothing here.
                    c.Checked = True
                    Exit For
                End If
            End If
        Next
        ' The undo pack is pushed even when no checkbox matches the interval.
        Me.myUndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myGenerator_RemovedDesiredBridgeBuy(sender As BridgeSuboptionManager, args As ModifiedListWithUndoEventArgs(Of Integer)) Handles myGenerator.RemovedDesiredBridgeBuy
        For Each c As CheckBox In flpBuys.Controls.OfType(Of CheckBox)
            If CInt(c.Tag) = args.Item Then
                If Not c.Checked Then
                    Exit For
                Else
                    c.Checked = False
                    Exit For
                End If
            End If
        Next
        ' As with additions, the undo pack is recorded even when no checkbox matched.
        Me.myUndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myGenerator_ChangedUnsupportabilityDate(who As BridgeSuboptionManager, args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myGenerator.ChangedUnsupportabilityDate
        ReloadBuyOptionChecks()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    Private Sub btnCheckAll_Click(sender As Object, e As EventArgs) Handles btnCheckAll.Click
        For Each c As CheckBox In flpBuys.Controls.OfType(Of CheckBox)
            ' Each change raises CheckedChanged, so every box goes through checkBox_CheckedChanged
            ' and updates BuyOptions one interval at a time.
            If Not c Is Nothing AndAlso Not c.Checked Then c.Checked = True
        Next
    End Sub
    Private Sub btnUncheckAll_Click(sender As Object, e As EventArgs) Handles btnUncheckAll.Click
        For Each c As CheckBox In flpBuys.Controls.OfType(Of CheckBox)
            If Not c Is Nothing AndAlso c.Checked Then c.Checked = False
        Next
    End Sub
    Private Sub gbChoices_MouseMove(sender As Object, e As MouseEventArgs) Handles gbChoices.MouseMove
        UtilFuncs.HandleAllToolTip(gbChoices, Me.toolTip, e, True, 8)
    End Sub
End Class
