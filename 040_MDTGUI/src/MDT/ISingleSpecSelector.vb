' Contract for a control that selects one Specification from a settable list, with a designated
' null choice and a way to grab focus.
Option Strict On
Option Explicit On
Imports MDT.GUI
Imports Common.Collections

Namespace Global.MDT

    Public Interface ISingleSpecSelector

        Property SelectedSpec As Specification
        Sub GrabFocus()
        Property Specifications As IEnumerable(Of Specification)
        Property NullSpec As Specification

    End Interface

End Namespace
