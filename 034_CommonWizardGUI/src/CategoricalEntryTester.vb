' Tests a wizard tree entry by running the manager's test on each of its sub-entries, which are
' found by index range in the manager's entry list. The Behavior setting picks how results are
' reported. DUPLICATE merges every sub-entry's log into one. INDICATE returns at most one summary
' line, which counts the sub-entries with findings and uses the most serious category among them.
' Behavior changes go through SimpleSetWithCallbacks with the four change events.
Imports Common.Collections, Common.Events, Common.Logging, Common.Util
Public Class CategoricalEntryTester : Implements IWizardGridEntryTester

    Public Enum BehaviorEnum As Byte
        DUPLICATE = 0
        [INDICATE] = 1
    End Enum

    Public Event ChangingBehavior As EventHandler(Of CategoricalEntryTester, ModifyingValueEventArgs(Of BehaviorEnum))
    Public Event AfterChangingBehavior As EventHandler(Of CategoricalEntryTester, ModifyingValueEventArgs(Of BehaviorEnum))
    Public Event ChangedBehavior As EventHandler(Of CategoricalEntryTester, ModifiedValueEventArgs(Of BehaviorEnum))
    Public Event ChangeBehaviorCanceled As EventHandler(Of CategoricalEntryTester, ModifyValueCanceledEventArgs(Of BehaviorEnum))

    ''' <summary>
    ''' Defaults to INDICATE, matching the constructor's default.
    ''' </summary>
    Private _behav As BehaviorEnum = BehaviorEnum.INDICATE

    Public Property Behavior As BehaviorEnum
        Get
            Return _behav
        End Get

        Set(value As BehaviorEnum)
            ' Passes the backing fields of the four Behavior events, so handlers attached to them
            ' take part in the change.
            SimpleSetWithCallbacks(Me, _behav, value, ChangingBehaviorEvent, AfterChangingBehaviorEvent,
                                   ChangedBehaviorEvent, ChangeBehaviorCanceledEvent, "Behavior Change", Nothing)
        End Set
    End Property

    Public Overridable Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log Implements IWizardGridEntryTester.TestEntry
        Dim subEntRng As Range(Of Integer) = mgr.GetSubEntryRange(entry)

        ' If either bound is negative, nothing is tested and an empty log is returned, as it also
        ' is when _behav holds a byte outside the enum.
        If subEntRng.Lower > -1 AndAlso subEntRng.Upper > -1 Then
            Select Case _behav
                Case BehaviorEnum.DUPLICATE
                    Return ExecuteDuplicateTest(entry, mgr, subEntRng)
                Case BehaviorEnum.INDICATE
                    Return ExecuteIndicateTest(entry, mgr, subEntRng)
            End Select
        End If
        Return New Log()
    End Function
    Protected Overridable Function ExecuteDuplicateTest(entry As WizardTreeEntry, mgr As WizardTreeManager, subEntRng As Range(Of Integer)) As Log
        Dim result As New Log()
        Dim entRng = mgr.Entries
        ' The bounds are inclusive: a range of 3 to 5 tests entries 3, 4 and 5.
        For i As Integer = subEntRng.Lower To subEntRng.Upper
            result.Merge(mgr.TestEntry(entRng(i)))
        Next
        Return result
    End Function
    Protected Overridable Function ExecuteIndicateTest(entry As WizardTreeEntry, mgr As WizardTreeManager, subEntRng As Range(Of Integer)) As Log
        Dim catg As LogCategories = LogCategories.Task
        Dim count As Integer = 0

        With mgr.Entries()
            For i As Integer = subEntRng.Lower To subEntRng.Upper
                Dim test = mgr.TestEntry(.Item(i))
                ' Keeps the largest category value seen, starting from the lowest (Task), so the summary
                ' carries the most serious level found.
                catg = System.Math.Max(test.MostSeriousEntryCategory, catg)
                ' Counts sub-entries with at least one finding, not the total number of findings.
                If test.Count > 0 Then count += 1
            Next
        End With
        Dim ret As New Log()
        If count > 0 Then
            ' A count of 1 gives the verb "requires", and 2 or more gives "require".
            ret.AddEntry(catg, MakePluralPhrase("entry", count, False, True) & " within this section require" & If(count = 1, "s", "") & " attention", Nothing)
        End If
        Return ret
    End Function

    Public Sub New(Optional behavior As BehaviorEnum = BehaviorEnum.INDICATE)
        _behav = behavior
    End Sub
End Class
