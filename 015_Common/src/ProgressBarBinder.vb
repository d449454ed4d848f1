Namespace Progress.GUI
Partial Class ProgressBarBinder

	Inherits ProgressBinder

	#Region " Windows Form Designer generated code "

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal container As System.ComponentModel.IContainer)
		' MyClass.New runs this class's own parameterless constructor, so InitializeComponent
		' has finished before the component joins the container.
		MyClass.New()

		'Required for Windows.Forms Class Composition Designer support
		If (Not (container) Is Nothing) Then
			container.Add(Me)
		End If

	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

	End Sub

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			' The component list is disposed only on an explicit Dispose, never from a
			' finalizer.
			If (disposing) Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
		Finally
			' Runs even if disposing the component list throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

	#End Region

End Class
End Namespace
