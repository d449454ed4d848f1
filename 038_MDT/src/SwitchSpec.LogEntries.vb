' Builds the shared log-entry manager holding SwitchSpec's impedance message prototypes. The
' shared constructor fills it with one prototype per ERRS code before any instance uses it, so
' CheckImpedance can raise them, GetEntryPrototypes can list them and RegisterAllLogEntries can
' add them to a registry.
Imports Common.Logging

Partial Public Class SwitchSpec
  Implements IImpedes

#Region "Log Entry Model"

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SwitchSpec), False)

  Shared Sub New()
    ' {0} is filled with the type-and-ID string that CheckImpedance passes with its first letter
    ' upper-cased.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_IMPEDANCE) = MakePrototype(LogCategories.Error, "{0} has a negative impedance value.", _
                                      "Switch impedance values must be greater than or equal to 0 and should be strictly greater.", _
                      New String() {"The type and name of this switch specification."})

    LOGENTMGR.Prototype(ERRS.ZERO_IMPEDANCE) = MakePrototype(LogCategories.Error, "{0} has an impedance value of zero.", _
                                                             "Switch impedance values should be greater than 0.  They can be equal" & _
                                                                " to zero if you wish to discount this effect on any analysis.  If " & _
                                                                "that is the case, you can ignore this message.", _
                      New String() {"The type and name of this switch specification."})

    LOGENTMGR.AssertEntityType(GetType(SwitchSpec))

  End Sub

#End Region

End Class
