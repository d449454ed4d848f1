Namespace Progress

	''' <summary>
	''' Relays the progress of a sub-task to its parent, made by
	''' BasicProgressMonitorable.BindSubMonitorable. The parent's progress at binding time is the
	''' start; the sub-task's fraction done (from its Min to its Max) adds that fraction of the
	''' portion to it.
	''' </summary>
	Public Class SubMonitorableBinder
		Private ReadOnly _parent As BasicProgressMonitorable
		Private WithEvents _sub As IProgressMonitorable
		Private ReadOnly _start As Double
		Private ReadOnly _portion As Double
		Private ReadOnly _detachWhenDone As Boolean

		Friend Sub New(ByVal parent As BasicProgressMonitorable, ByVal subMonitorable As IProgressMonitorable,
					   ByVal portion As Double, ByVal detachWhenDone As Boolean)
			_parent = parent
			_start = parent.Progress
			_portion = portion
			_detachWhenDone = detachWhenDone
			_sub = subMonitorable
		End Sub

		''' <summary>Stops relaying; calling it again does nothing.</summary>
		Public Sub Detach()
			_sub = Nothing
		End Sub

		Private Sub _sub_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles _sub.ProgressChanged
			Dim subTask As IProgressMonitorable = _sub
			If subTask Is Nothing Then Return
			Dim span As Double = subTask.Max - subTask.Min
			Dim fraction As Double = 0
			If span > 0 Then fraction = Math.Min(Math.Max((e.CurrentProgress - subTask.Min) / span, 0), 1)
			_parent.ReportSubProgress(_start + fraction * _portion, e.UserState)
			If _detachWhenDone AndAlso fraction >= 1 Then Detach()
		End Sub
	End Class

End Namespace
