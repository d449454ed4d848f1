' An immutable holder pairing a wizard tree entry with an untyped path data object; the
' constructor fixes both values and read-only properties expose them.
Imports Common.Wizard.GUI

Public Class NavFormPathData
    Private ReadOnly _wizEnt As WizardTreeEntry
    Private ReadOnly _pData As Object

    Public ReadOnly Property WizardEntry As WizardTreeEntry
        Get
            Return _wizEnt
        End Get
    End Property
    Public ReadOnly Property PathData As Object
        Get
            Return _pData
        End Get
    End Property

    Public Sub New(wizEnt As WizardTreeEntry, pData As Object)
        _wizEnt = wizEnt
        _pData = pData
    End Sub
End Class
