' Binds a WinForms ProgressBar to a progress source through the ProgressBinder base, which is
' given the bar's Minimum, Maximum and Value properties by reflection. Marshalled updates go
' through the bar's BeginInvoke, wrapped by CastingInvoker, which first turns the value argument
' into an Integer. Detach, which also runs when the bar is disposed, drops both the bar and the
' invoker, after which CastingInvoker returns Nothing.
Imports System.Windows.Forms


Namespace Progress.GUI
	Partial Public Class ProgressBarBinder

		Inherits ProgressBinder

		Protected Delegate Function NoReturnInvoker(ByVal toInvoke As System.Delegate, ByVal args() As Object) As System.IAsyncResult
		Private _trueInvoker As NoReturnInvoker

		'events where setting 'myProgressBar' to null removes all event handlers from
		' 'myProgressBar'
		Private WithEvents myProgressBar As ProgressBar

		<System.ComponentModel.Browsable(False)> _
		Public Overloads Property ProgressBar() As ProgressBar
			Get
				ProgressBar = myProgressBar
			End Get
			Set(ByVal pb As ProgressBar)
				myProgressBar = pb
				MyBase.BoundObject = myProgressBar
			End Set
		End Property

		Public Overrides Sub Detach()
			MyBase.Detach()
			' Clearing the WithEvents field also unhooks the Disposed handler from the old bar.
			myProgressBar = Nothing
			_trueInvoker = Nothing
		End Sub

		Public Overrides Function RefreshProgress() As Double
			RefreshProgress = MyBase.RefreshProgress()
			' DoEvents lets pending messages, such as updates queued by BeginInvoke, run so the
			' bar repaints while work runs on the UI thread.
			System.Windows.Forms.Application.DoEvents()
		End Function

		Private Function CastingInvoker(ByVal toInvoke As System.Delegate, ByVal args() As Object) As Object
			'Note: this function must return type Object(the type of BeginInvoke),
			'  otherwise there is a cast error when getting the function address

			Try

				If _trueInvoker Is Nothing Then
					Return Nothing
				Else
					' CInt rounds to even, so 2.5 becomes 2 and 3.5 becomes 4, giving the Integer
					' the bar's properties take.
					args(1) = CInt(args(1))
					Return _trueInvoker(toInvoke, args)
				End If


			Catch
				' Any failure, such as a non-numeric args(1), yields Nothing instead of an
				' exception.
				Return Nothing
			End Try

		End Function


		Private Sub myProgressBar_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles myProgressBar.Disposed
			Me.Detach()
		End Sub


		Public Sub New(ByVal pm As IProgressMonitorable, ByVal pb As ProgressBar)
			MyBase.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			myProgressBar = Nothing
			_trueInvoker = AddressOf pb.BeginInvoke
			' Every call marshalled by the base now goes through the Nothing check and the Integer
			' conversion.
			MyBase.ResetInvoker(AddressOf CastingInvoker)

			Dim t As Type = GetType(ProgressBar)
			MyBase.MinProperty = t.GetProperty("Minimum")
			MinRefresh()
			MyBase.MaxProperty = t.GetProperty("Maximum")
			MaxRefresh()
			MyBase.ValueProperty = t.GetProperty("Value")
			ValueRefresh()
			t = Nothing

			' The setter also hands the bar to the base as BoundObject.
			Me.ProgressBar = pb
			Me.ProgressMonitorable = pm
		End Sub
	End Class
End Namespace
