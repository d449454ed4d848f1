Namespace GUI.Util
''' <summary>
''' Provides a utility class for the declaration of Shared event
''' handlers which can be re-used across the application.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Handlers

    ' This type cannot be instantiated
    Private Sub New()

    End Sub

End Class
End Namespace
