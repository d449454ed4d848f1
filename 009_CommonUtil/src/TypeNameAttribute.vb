''' <summary>
''' <c>TypeNameAttribute</c> names a class's type so it can be manipulated.  This
''' is usefull for binary serialization.
''' We use it to implement a version control mechanism for binary deserialization.
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Struct Or AttributeTargets.Interface)>
Public Class TypeNameAttribute : Inherits Attribute
    Private _Name As String = ""
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' Stores typeName unchanged. AllowMultiple defaults to False, so a type carries at most one name.
    ''' </summary>
    Public Sub New(ByVal typeName As String)
        _Name = typeName
    End Sub
End Class
