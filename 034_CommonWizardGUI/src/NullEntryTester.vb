' A tester that reports nothing, returning an empty log for every entry.
Imports Common.Logging
Public Class NullEntryTester : Implements IWizardGridEntryTester
    Public Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log Implements IWizardGridEntryTester.TestEntry
        Return New Log()
    End Function
End Class
