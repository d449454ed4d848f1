Namespace Progress

	''' <summary>
	''' Base implementation of <see cref="IProgressMonitorable"/>. Derived classes report with
	''' SetMin, SetMax and SetCurrent; each raises its event when the value (or, for SetCurrent,
	''' the state) changes, or always when force is True.
	''' </summary>
	Public Class BasicProgressMonitorable
		Implements IProgressMonitorable

		Public Event ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Implements IProgressMonitorable.ProgressChanged
		Public Event MinChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IProgressMonitorable.MinChanged
		Public Event MaxChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IProgressMonitorable.MaxChanged

		Private _min As Double
		Private _max As Double
		Private _current As Double
		Private _userState As Object
		Private ReadOnly _hasKnownDuration As Boolean

		Public Overridable ReadOnly Property Min As Double Implements IProgressMonitorable.Min
			Get
				Return _min
			End Get
		End Property

		Public Overridable ReadOnly Property Max As Double Implements IProgressMonitorable.Max
			Get
				Return _max
			End Get
		End Property

		Public Overridable ReadOnly Property Progress As Double Implements IProgressMonitorable.Progress
			Get
				Return _current
			End Get
		End Property

		Public Overridable ReadOnly Property HasKnownDuration As Boolean Implements IProgressMonitorable.HasKnownDuration
			Get
				Return _hasKnownDuration
			End Get
		End Property

		Protected Sub SetMin(ByVal value As Double, Optional ByVal force As Boolean = False)
			If value = _min AndAlso Not force Then Return
			_min = value
			OnMinChanged()
		End Sub

		Protected Sub SetMax(ByVal value As Double, Optional ByVal force As Boolean = False)
			If value = _max AndAlso Not force Then Return
			_max = value
			OnMaxChanged()
		End Sub

		''' <param name="userState">Passed on in the event, usually a message for the user.</param>
		Protected Sub SetCurrent(ByVal value As Double, Optional ByVal userState As Object = Nothing, Optional ByVal force As Boolean = False)
			If value = _current AndAlso Object.Equals(userState, _userState) AndAlso Not force Then Return
			_current = value
			_userState = userState
			OnProgressChanged(userState)
		End Sub

		Protected Overridable Sub OnMinChanged()
			RaiseEvent MinChanged(Me, EventArgs.Empty)
		End Sub

		Protected Overridable Sub OnMaxChanged()
			RaiseEvent MaxChanged(Me, EventArgs.Empty)
		End Sub

		Protected Overridable Sub OnProgressChanged(ByVal userState As Object)
			RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(Progress, userState))
		End Sub

		''' <summary>
		''' Lets a sub-task report into this one: while bound, the sub-task's run from its Min to
		''' its Max moves this progress from its current value forward by <paramref name="portion"/>,
		''' and the sub-task's state is passed on.
		''' </summary>
		''' <param name="detachWhenDone">When True, the binding ends by itself once the sub-task
		''' reaches its Max; otherwise call Detach on the returned binder.</param>
		Protected Function BindSubMonitorable(ByVal subMonitorable As IProgressMonitorable, ByVal portion As Double,
											  Optional ByVal detachWhenDone As Boolean = False) As SubMonitorableBinder
			Return New SubMonitorableBinder(Me, subMonitorable, portion, detachWhenDone)
		End Function

		''' <summary>Called by a <see cref="SubMonitorableBinder"/> with the mapped progress.</summary>
		Friend Sub ReportSubProgress(ByVal value As Double, ByVal userState As Object)
			SetCurrent(value, userState, True)
		End Sub

		Public Sub New(Optional ByVal min As Double = 0, Optional ByVal max As Double = 100, Optional ByVal current As Double = 0,
					   Optional ByVal hasKnownDuration As Boolean = True)
			_min = min
			_max = max
			_current = current
			_hasKnownDuration = hasKnownDuration
		End Sub
	End Class

End Namespace
