''' <summary>
''' A <see cref="BasicUniquelyIdentified"/> that also carries an integer <c>ID</c>.
''' </summary>
<Serializable()> _
Public Class BasicUniquelyAndIntegerIdentified
    Inherits BasicUniquelyIdentified
    Implements IIntegerIdentified

    Private _id As Integer

    Public ReadOnly Property ID() As Integer Implements IIntegerIdentified.ID
        Get
            Return _id
        End Get
    End Property

    ''' <summary>Sets the ID directly.</summary>
    Protected Sub ResetID(ByVal toID As Integer)
        _id = toID
    End Sub

    Public Sub New(ByVal id As Integer)
        _id = id
    End Sub

    ''' <summary>
    ''' Copies <paramref name="copy"/>'s GUID when <paramref name="copyUID"/> is True and its ID when
    ''' <paramref name="copyID"/> is True; otherwise a new GUID, and a new ID from
    ''' <see cref="IIntegerIdentified.Generator"/>.
    ''' </summary>
    Public Sub New(ByVal copy As BasicUniquelyAndIntegerIdentified, Optional ByVal copyUID As Boolean = False, _
     Optional ByVal copyID As Boolean = True)
        MyBase.New(copy, copyUID)
        _id = If(copyID, copy.ID, IIntegerIdentified.Generator.Next)
    End Sub

End Class
