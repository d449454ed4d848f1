Imports System.Reflection

Namespace Progress

	''' <summary>
	''' Keeps properties of a bound object (for example a progress bar's Minimum, Maximum and
	''' Value) in step with an <see cref="IProgressMonitorable"/>. Each property is written through
	''' the invoker, so a derived binder can move the writes onto the thread that owns the object.
	''' A property left as Nothing is not written.
	''' </summary>
	Public Class ProgressBinder
		Inherits System.ComponentModel.Component

		''' <summary>
		''' Runs <paramref name="toInvoke"/> with <paramref name="args"/>. For property writes the
		''' args are the bound object and the new value.
		''' </summary>
		Public Delegate Function Invoker(ByVal toInvoke As System.Delegate, ByVal args() As Object) As Object

		Protected Delegate Sub PropertySetter(ByVal target As Object, ByVal value As Object)

		Private WithEvents _monitorable As IProgressMonitorable
		Private _boundObject As Object
		Private _invoker As Invoker

		Protected Property MinProperty As PropertyInfo
		Protected Property MaxProperty As PropertyInfo
		Protected Property ValueProperty As PropertyInfo
		''' <summary>Receives the state (message) of each progress change.</summary>
		Protected Property UserStateProperty As PropertyInfo
		''' <summary>Receives the monitorable's HasKnownDuration.</summary>
		Protected Property KnownDurationProperty As PropertyInfo

		<System.ComponentModel.Browsable(False)>
		Public Property ProgressMonitorable As IProgressMonitorable
			Get
				Return _monitorable
			End Get
			Set(ByVal value As IProgressMonitorable)
				_monitorable = value
				RefreshAll()
			End Set
		End Property

		<System.ComponentModel.Browsable(False)>
		Public Property BoundObject As Object
			Get
				Return _boundObject
			End Get
			Set(ByVal value As Object)
				_boundObject = value
				RefreshAll()
			End Set
		End Property

		''' <summary>Sets the invoker; Nothing runs writes directly on the calling thread.</summary>
		Protected Sub ResetInvoker(ByVal newInvoker As Invoker)
			If newInvoker Is Nothing Then
				_invoker = AddressOf DirectInvoke
			Else
				_invoker = newInvoker
			End If
		End Sub

		Private Shared Function DirectInvoke(ByVal toInvoke As System.Delegate, ByVal args() As Object) As Object
			Return toInvoke.DynamicInvoke(args)
		End Function

		Private Sub WriteProperty(ByVal prop As PropertyInfo, ByVal value As Object)
			Dim target As Object = _boundObject
			If prop Is Nothing OrElse target Is Nothing Then Return
			_invoker(New PropertySetter(AddressOf prop.SetValue), New Object() {target, value})
		End Sub

		Protected Sub MinRefresh()
			Dim pm As IProgressMonitorable = _monitorable
			If pm IsNot Nothing Then WriteProperty(MinProperty, pm.Min)
		End Sub

		Protected Sub MaxRefresh()
			Dim pm As IProgressMonitorable = _monitorable
			If pm IsNot Nothing Then WriteProperty(MaxProperty, pm.Max)
		End Sub

		''' <summary>Writes the progress, kept within Min and Max.</summary>
		Protected Sub ValueRefresh()
			Dim pm As IProgressMonitorable = _monitorable
			If pm Is Nothing Then Return
			Dim v As Double = pm.Progress
			If pm.Max >= pm.Min Then v = Math.Min(Math.Max(v, pm.Min), pm.Max)
			WriteProperty(ValueProperty, v)
		End Sub

		Private Sub RefreshAll()
			Dim pm As IProgressMonitorable = _monitorable
			If pm Is Nothing Then Return
			MinRefresh()
			MaxRefresh()
			WriteProperty(KnownDurationProperty, pm.HasKnownDuration)
			ValueRefresh()
		End Sub

		''' <summary>Writes all bound properties again and returns the current progress (0 when unbound).</summary>
		Public Overridable Function RefreshProgress() As Double
			Dim pm As IProgressMonitorable = _monitorable
			If pm Is Nothing Then Return 0
			RefreshAll()
			Return pm.Progress
		End Function

		''' <summary>Stops following the monitorable and lets go of the bound object.</summary>
		Public Overridable Sub Detach()
			_monitorable = Nothing
			_boundObject = Nothing
		End Sub

		Private Sub _monitorable_MinChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _monitorable.MinChanged
			MinRefresh()
		End Sub

		Private Sub _monitorable_MaxChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _monitorable.MaxChanged
			MaxRefresh()
		End Sub

		Private Sub _monitorable_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles _monitorable.ProgressChanged
			ValueRefresh()
			WriteProperty(UserStateProperty, e.UserState)
		End Sub

		Public Sub New()
			ResetInvoker(Nothing)
		End Sub

		Public Sub New(ByVal pm As IProgressMonitorable, ByVal boundObject As Object, ByVal minProp As PropertyInfo,
					   ByVal maxProp As PropertyInfo, ByVal valueProp As PropertyInfo, ByVal userStateProp As PropertyInfo,
					   ByVal knownDurationProp As PropertyInfo, ByVal invoker As Invoker)
			ResetInvoker(invoker)
			MinProperty = minProp
			MaxProperty = maxProp
			ValueProperty = valueProp
			UserStateProperty = userStateProp
			KnownDurationProperty = knownDurationProp
			_boundObject = boundObject
			Me.ProgressMonitorable = pm
		End Sub
	End Class

End Namespace
