Namespace Progress

	''' <summary>
	''' Something whose progress can be watched: a current value that moves between Min and Max,
	''' with events raised when any of the three changes.
	''' </summary>
	Public Interface IProgressMonitorable
		''' <summary>Raised when the current progress (or the message that goes with it) changes.</summary>
		Event ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
		''' <summary>Raised when <see cref="Min"/> changes.</summary>
		Event MinChanged(ByVal sender As Object, ByVal e As EventArgs)
		''' <summary>Raised when <see cref="Max"/> changes.</summary>
		Event MaxChanged(ByVal sender As Object, ByVal e As EventArgs)

		''' <summary>Gets the value progress starts from.</summary>
		ReadOnly Property Min As Double
		''' <summary>Gets the value progress reaches when the work is complete.</summary>
		ReadOnly Property Max As Double
		''' <summary>Gets the current progress, between <see cref="Min"/> and <see cref="Max"/>.</summary>
		ReadOnly Property Progress As Double
		''' <summary>Gets whether <see cref="Max"/> is a known end, so that Progress = Max means done.</summary>
		ReadOnly Property HasKnownDuration As Boolean
	End Interface

	''' <summary>
	''' Carries the progress value at the time of the change and an optional state object, usually
	''' a message telling what is being done.
	''' </summary>
	Public Class ProgressChangedEventArgs
		Inherits EventArgs

		Public ReadOnly Property CurrentProgress As Double
		Public ReadOnly Property UserState As Object

		Public Sub New(ByVal currentProgress As Double, Optional ByVal userState As Object = Nothing)
			Me.CurrentProgress = currentProgress
			Me.UserState = userState
		End Sub
	End Class

End Namespace
