''' <summary>
''' A base class that implements <see cref="IUniquelyIdentified"/> by holding a GUID. Equals
''' requires both GUIDEquals and NonGUIDEquals, and GetHashCode is the GUIDHashCode.
''' </summary>
<Serializable()> _
Public Class BasicUniquelyIdentified
    Implements IUniquelyIdentified

    Private _guid As Guid

    Public ReadOnly Property [GUID]() As Guid Implements IUniquelyIdentified.GUID
        Get
            Return _guid
        End Get
    End Property

    Public Overridable Function GUIDHashCode() As Integer Implements IUniquelyIdentified.GUIDHashCode
        Return _guid.GetHashCode()
    End Function

    Public Overridable Function GUIDEquals(ByVal other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.GUIDEquals
        Return other IsNot Nothing AndAlso _guid = other.GUID
    End Function

    ''' <summary>
    ''' This class holds nothing but the GUID, so here two objects are equal when they are of the
    ''' same type. Derived classes compare their own data.
    ''' </summary>
    Public Overridable Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.NonGUIDEquals
        Return other IsNot Nothing AndAlso other.GetType() Is Me.GetType()
    End Function

    Public Function ResetUID(ByVal g As String) As Guid Implements IUniquelyIdentified.ResetUID
        Return ResetUID(New Guid(g))
    End Function

    Public Function ResetUID(ByVal toOther As Guid) As Guid Implements IUniquelyIdentified.ResetUID
        Dim old As Guid = _guid
        _guid = toOther
        Return old
    End Function

    Public Function ResetUID() As Guid Implements IUniquelyIdentified.ResetUID
        Return ResetUID(Guid.NewGuid())
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As IUniquelyIdentified = TryCast(obj, IUniquelyIdentified)
        Return other IsNot Nothing AndAlso GUIDEquals(other) AndAlso NonGUIDEquals(other)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return GUIDHashCode()
    End Function

    ''' <summary>Creates an object with a new GUID.</summary>
    Public Sub New()
        _guid = Guid.NewGuid()
    End Sub

    ''' <summary>
    ''' Creates an object that takes <paramref name="copy"/>'s GUID when <paramref name="copyUID"/>
    ''' is True, and a new GUID otherwise.
    ''' </summary>
    Public Sub New(ByVal copy As IUniquelyIdentified, Optional ByVal copyUID As Boolean = False)
        _guid = If(copyUID AndAlso copy IsNot Nothing, copy.GUID, Guid.NewGuid())
    End Sub

End Class
