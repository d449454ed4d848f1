' Declares the contract for testing a wizard tree entry and returning a Log.
Option Strict On
Option Explicit On

Imports Common.Logging
Imports Common.Wizard.GUI

Public Interface IEntryTaskTester

    Function TestEntry(ByVal entry As WizardTreeEntry) As Log

End Interface
