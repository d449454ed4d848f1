Namespace Misc
''' <summary>
''' A bunch of common static functions which do not correlate to a certain type
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' A private constructor keeps this Shared-only type from being instantiated.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
End Namespace
