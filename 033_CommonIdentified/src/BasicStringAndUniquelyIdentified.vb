Imports System.Runtime.Serialization

''' <summary>
''' A <see cref="BasicStringIdentified"/> that also holds a GUID, implementing
''' <see cref="IStringAndUniquelyIdentified"/>. Equals requires both GUIDEquals and
''' NonGUIDEquals, and GetHashCode is the GUIDHashCode.
''' </summary>
<Serializable()> _
Public Class BasicStringAndUniquelyIdentified
    Inherits BasicStringIdentified
    Implements IStringAndUniquelyIdentified, IDeserializationCallback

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
    ''' Equal when of the same type with the same StringID; derived classes compare their own data.
    ''' </summary>
    Public Overridable Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.NonGUIDEquals
        Dim o As IStringIdentified = TryCast(other, IStringIdentified)
        Return o IsNot Nothing AndAlso other.GetType() Is Me.GetType() AndAlso String.Equals(StringID, o.StringID)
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

    ''' <summary>
    ''' Runs once the whole object graph is deserialized; derived classes rebuild their
    ''' non-serialized state here.
    ''' </summary>
    Public Overridable Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As IUniquelyIdentified = TryCast(obj, IUniquelyIdentified)
        Return other IsNot Nothing AndAlso GUIDEquals(other) AndAlso NonGUIDEquals(other)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return GUIDHashCode()
    End Function

    ''' <summary>Creates an object with the given StringID and a new GUID.</summary>
    Public Sub New(Optional ByVal name As String = "")
        MyBase.New(name)
        _guid = Guid.NewGuid()
    End Sub

    ''' <summary>
    ''' Creates an object with <paramref name="copy"/>'s StringID, taking its GUID when
    ''' <paramref name="copyUID"/> is True and a new GUID otherwise.
    ''' </summary>
    Public Sub New(ByVal copy As IStringAndUniquelyIdentified, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy.StringID)
        _guid = If(copyUID, copy.GUID, Guid.NewGuid())
    End Sub

End Class
