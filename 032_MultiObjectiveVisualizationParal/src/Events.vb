' Event argument types that identify a line by its integer index, one plain and one that a handler
' can cancel. Both can only be constructed inside this assembly.
Option Strict On
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class LineEventArgs : Inherits System.EventArgs

    Public ReadOnly Property Line() As Integer
        Get
            Return _Line
        End Get
    End Property
    Private _Line As Integer

    Friend Sub New(ByVal index As Integer)
        _Line = index
    End Sub

End Class

''' <summary>
''' Carries the inherited Cancel flag, which a handler sets to veto the action on this line.
''' </summary>
Public Class LineCancelEventArgs : Inherits System.ComponentModel.CancelEventArgs

    Public ReadOnly Property Line() As Integer
        Get
            Return _Line
        End Get
    End Property
    Private _Line As Integer

    Friend Sub New(ByVal index As Integer)
        _Line = index
    End Sub

End Class
