' Abstract base for proxy objects that carry a free-form Tag, tell listeners about property
' changes through INotifyPropertyChanged, and offer an overridable usability check that reports
' into a log. Derived classes call RaisePropertyChanged with a property name to fire the event.
' The nested ChangeInfo structure groups a log, a failure count and an events-suspended flag.
Imports System.ComponentModel
Imports Common

Public MustInherit Class ProxyBase
  Inherits Common.Identified.BasicUniquelyIdentified
  Implements INotifyPropertyChanged  'Note: Raise a PropertyChanged event with ProxyBase.RaisePropertyChanged(propName)

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Public Property Tag As Object

  ''' <summary>
  ''' The base check adds no findings of its own and only returns what ValidateLog gives for the
  ''' passed log, so overrides can add their own entries.
  ''' </summary>
  Public Overridable Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  Protected Sub RaisePropertyChanged(propName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
  End Sub

  Public Sub New(ByVal tag As Object)
    Me.Tag = tag
  End Sub

  Protected Structure ChangeInfo
    Public Log As Common.Logging.Log
    Public FailCount As Integer
    Public EventsSuspended As Boolean
    Public Sub Reset()
      Log = Nothing
      FailCount = 0
      EventsSuspended = False
    End Sub
    Public Function Copy() As ChangeInfo
      Return New ChangeInfo With {.Log = Log, .FailCount = FailCount, .EventsSuspended = EventsSuspended}
    End Function
    ''' <summary>
    ''' Returns a snapshot of the current values, then clears this instance, so accumulated state
    ''' can be handed off and collection can start again from zero.
    ''' </summary>
    Public Function CopyReset() As ChangeInfo
      Dim chgInfo = Copy()
      Reset()
      Return chgInfo
    End Function
  End Structure
End Class
