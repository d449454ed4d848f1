Imports Common.Util

''' <summary>
''' Two formats are equal when both name and extension match. The hash uses the same two fields.
''' </summary>
<Serializable()> Public Class FileFormat
    Implements IEquatable(Of FileFormat)

    ''' <summary>Provides the friendly name of the serialization group this format belongs to, which is used when displaying a dialog to the user.</summary>
    Private ReadOnly _name As String
    ''' <summary>
    ''' Provides the extensions that are associated with this file type.
    ''' </summary>
    Private _extension As String

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property Extension As String
        Get
            Return _extension
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _name & " (*" & _extension & ")"
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return HashCombine(_name.GetHashCode(), _extension.GetHashCode())
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        'Works for nulls
        Return Me.Equals(TryCast(obj, FileFormat))
    End Function

    Public Overloads Function Equals(other As FileFormat) As Boolean Implements IEquatable(Of FileFormat).Equals
        If other Is Nothing Then Exit Function
        If other Is Me Then Return True

        Return _name = other._name AndAlso _extension = other._extension
    End Function

    Private Function SetExtension(ext As String) As String
        ' Every lookup also passes its argument through PrepareExtension, so stored and
        ' searched extensions compare in the same form.
        _extension = PrepareExtension(ext)
        Return _extension
    End Function

    ''' <summary>
    ''' The extension field is set only here, so a format never changes after construction.
    ''' </summary>
    Public Sub New(name As String, ext As String)
        _name = name
        SetExtension(ext)
    End Sub
End Class
