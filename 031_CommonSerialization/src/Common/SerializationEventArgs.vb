' Carries the type tag, application version and log for a serialization event. All three are set
' once in the constructor and exposed only through read-only properties.
Imports Common.Serialization
Imports Common.Logging
Imports Common.Util

Namespace Global.Common
	Public Class SerializationEventArgs
		Inherits EventArgs

		Private _appVersion As Version
		Private _typeTag As Object
		Private _errLog As Log

		Public ReadOnly Property ApplicationVersion As Version
			Get
				Return _appVersion
			End Get
		End Property

		Public ReadOnly Property TypeTag As Object
			Get
				Return _typeTag
			End Get
		End Property

		Public ReadOnly Property Log As Log
			Get
				Return _errLog
			End Get
		End Property

		''' <summary>
		''' Each argument is stored as given, with no check for Nothing.
		''' </summary>
		Public Sub New(typeTag As Object, forVersion As Version, errLog As Log)
			_appVersion = forVersion
			_typeTag = typeTag
			_errLog = errLog
		End Sub

	End Class

End Namespace
