' Abstract base for site node entities that adds a 2D location to the unreliable-site entity it
' inherits from. Location changes go through UndoManager.ExecuteUndoablePropertyChange, which
' receives ResetLocation as the setter, the four location events and RaisePropertyChanged.
' Equality, NonGUIDEquals, serialization and the copy constructors each run the base version first
' and then add the location. The point (-1, -1) is the default both for a new node and when
' deserialization finds no stored location.
Imports System.Drawing
Imports Common.Serialization
Imports Common.Entities
Imports Common.Logging
Imports Common.Util
Imports Common.Events
Imports Common.Undoing
Imports Common.Identified
Imports Common.Data
Imports Common.Tuples
Imports Common.Random

''' <summary>
''' Represents a located node of an unreliable site in the model
''' </summary>
Public MustInherit Class SpecifiedUnreliableSiteNodeEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableSiteEntity(Of SpecT)
    Implements ISiteNode

#Region "Events"

    Public Event ChangingLocation(ByVal sender As ILocated, ByVal e As Common.Events.ModifyingValueEventArgs(Of PointF)) Implements ILocated.ChangingLocation
    Public Event AfterChangingLocation(ByVal sender As ILocated, ByVal e As ModifyingValueEventArgs(Of PointF)) Implements ILocated.AfterChangingLocation
    Public Event ChangedLocation(ByVal sender As ILocated, ByVal e As ModifiedValueWithUndoEventArgs(Of PointF)) Implements ILocated.ChangedLocation
    Public Event ChangeLocationCanceled(ByVal sender As ILocated, ByVal e As ModifyValueCanceledEventArgs(Of PointF)) Implements ILocated.ChangeLocationCanceled

#End Region

#Region "Connections"

    ''' <summary>
    ''' Gets the minimum number of connections of this node
    ''' </summary>
    Public MustOverride ReadOnly Property MinConnections() As Integer Implements ISiteNode.MinConnections

#End Region

#Region "Location"

    Private Const LOC_TAG As String = "Location"

    ''' <summary>
    ''' (-1, -1) is the starting value for a node whose location has not been set, and Deserialize
    ''' falls back to the same point.
    ''' </summary>
    Private _loc As PointF = New PointF(-1, -1)
    ''' <summary>
    ''' Gets or sets the Location of this entity
    ''' </summary>
    Public Property Location() As PointF Implements ILocated.Location
        Get
            Return _loc
        End Get
        Set(ByVal v As PointF)
            ' A plain assignment wraps the change in a fresh UndoPack with an empty description,
            ' so each such assignment is recorded as its own undoable step.
            Location(New UndoPack("")) = v
        End Set
    End Property

    Public WriteOnly Property Location(ByVal undos As IUndoPack) As PointF Implements ILocated.Location
        Set(ByVal value As PointF)
            ' An unchanged value returns early, so no event is raised, no undo entry is made and
            ' no PropertyChanged is sent. The field is written only through the ResetLocation
            ' callback handed to the undo manager, never here directly.
            If value <> Location Then
                UndoManager.ExecuteUndoablePropertyChange(Of ILocated, PointF)(Me, StringID, LOC_TAG, _loc, value,
                                                          Sub(ByVal v As PointF) ResetLocation(v),
                                                          ChangingLocationEvent, AfterChangingLocationEvent, ChangedLocationEvent, ChangeLocationCanceledEvent,
                                                          Sub(ByVal s As String) RaisePropertyChanged(s),
                                                          LOC_PROP, "location change", Common.Entities.UtilFuncs.BuildChangeDescription(Of PointF)(LOC_TAG, Me, Location, value), undos)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless Location overload. The indexed write-only overload
    ''' has the same name, so looking up by name alone would be ambiguous.
    ''' </summary>
    Private Shared ReadOnly LOC_PROP As System.Reflection.PropertyInfo =
        GetType(SpecifiedUnreliableSiteNodeEntity(Of SpecT)).GetProperty("Location", Type.EmptyTypes)

#End Region

#Region "Equality"

    ''' <summary>
    ''' Delegates to operator =, so two distinct instances with equal base state and equal location
    ''' compare as equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim casted As SpecifiedUnreliableSiteNodeEntity(Of SpecT) = TryCast(obj, SpecifiedUnreliableSiteNodeEntity(Of SpecT))
        Return casted IsNot Nothing AndAlso Me = casted
    End Function

    ''' <summary>
    ''' The base comparison with the GUID map runs first. The location is checked only after it
    ''' passes.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim casted As SpecifiedUnreliableSiteNodeEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableSiteNodeEntity(Of SpecT))
        If casted Is Nothing Then Return False
        Return casted._loc = _loc
    End Function

    ''' <summary>
    ''' Same order as the identity-mapped Equals, but built on the base NonGUIDEquals.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim casted As SpecifiedUnreliableSiteNodeEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableSiteNodeEntity(Of SpecT))
        If casted Is Nothing Then Return False
        Return casted._loc = _loc
    End Function

    Public Shared Operator =(ByVal o1 As SpecifiedUnreliableSiteNodeEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableSiteNodeEntity(Of SpecT)) As Boolean
        If o1 Is o2 Then Return True
        ' Casting both sides to the base type calls the base class operator rather than this one,
        ' which would otherwise recurse forever.
        If Not CType(o1, SpecifiedUnreliableSiteEntity(Of SpecT)) = CType(o2, SpecifiedUnreliableSiteEntity(Of SpecT)) Then Return False
        Return o1._loc = o2._loc
    End Operator

    Public Shared Operator <>(ByVal o1 As SpecifiedUnreliableSiteNodeEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableSiteNodeEntity(Of SpecT)) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Common.Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Written under the same "Location" tag that Deserialize reads back, after all base
        ' fields.
        into.AddObject(LOC_TAG, _loc)

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' When no value can be extracted, the node ends up at (-1, -1). StringID and "Unspecified"
        ' are passed to ExtractObject along with errLog.
        _loc = ExtractObject(from, LOC_TAG, New PointF(-1, -1), errLog, StringID, "Unspecified")

        Return errLog
    End Function

#End Region

#Region "Internal Functions"

    ''' <summary>
    ''' Stores the value with no events and no undo record. The undo manager calls it both to apply
    ''' a change and to revert one.
    ''' </summary>
    Protected Sub ResetLocation(ByVal toVal As PointF)
        _loc = toVal
    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal s As Site)
        Me.New(s, String.Empty)
    End Sub

    Public Sub New(ByVal s As Site, ByVal name As String)
        MyBase.New(s, name)
    End Sub

    Public Sub New(ByVal copy As SpecifiedUnreliableSiteNodeEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
        ' Copies the node into the same site as the source.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As SpecifiedUnreliableSiteNodeEntity(Of SpecT), ByVal s As Site,
                   Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, s, copyUID)
        ' The location is copied after the base copy constructor has set up the inherited state
        ' and site.
        _loc = copy._loc
    End Sub

#End Region

End Class
