' Exposes a read-only floating-point location for an object in the MDT namespace.
Option Strict On
Option Explicit On

Imports MDT.GUI
Imports System.Drawing

Namespace Global.MDT

    Public Interface IHasLocation

        ReadOnly Property Location() As PointF

    End Interface

End Namespace
