' An abstract site entity that stores a diagram position as a PointF and sends every change of it
' through the undo manager, so that edits raise the ChangingLocation family of events. The plain
' Location setter wraps the change in a fresh UndoPack and hands it to the indexed setter. That
' setter ignores assignments that change nothing and gives ResetLocation to the undo manager as
' the raw writer. The position also takes part in equality checks, in serialization under the
' "Location" tag and in copy construction. Subclasses must supply MinConnections, and the
' nullability members report that the node cannot be null.
Imports System.Drawing
Imports System.Reflection
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identified
Imports Common.Undoing
Imports Common.Util
Imports Common.Serialization
Imports Common.Serialization.UtilFuncs
Imports Common.Entities.UtilFuncs
Imports Common.Logging

Public MustInherit Class SiteNodeEntity : Inherits SiteEntity
    Implements ISiteNode

#Region "Events"

#Region "Location"

    Public Event ChangingLocation(sender As ILocated, args As ModifyingValueEventArgs(Of PointF)) _
        Implements ILocated.ChangingLocation

    Public Event AfterChangingLocation(sender As ILocated, args As ModifyingValueEventArgs(Of PointF)) _
        Implements ILocated.AfterChangingLocation

    Public Event ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) _
        Implements ILocated.ChangedLocation

    Public Event ChangeLocationCanceled(sender As ILocated, args As ModifyValueCanceledEventArgs(Of PointF)) _
        Implements ILocated.ChangeLocationCanceled

#End Region

#End Region

#Region "Properties"

#Region "Nodal"

    Public MustOverride ReadOnly Property MinConnections As Integer _
        Implements INode.MinConnections

#Region "Location"

    Private Const LOC_TAG As String = "Location"

    ''' <summary>
    ''' Type.EmptyTypes selects the non-indexed Location property. Location also has an overload
    ''' indexed by an undo pack, so looking up the name alone would be ambiguous.
    ''' </summary>
    Private Shared ReadOnly LOC_PROP As PropertyInfo = GetType(SiteNodeEntity).GetProperty("Location", Type.EmptyTypes)

    ''' <summary>
    ''' Starts at (-1,-1). Deserialize falls back to the same value when the archive has no entry.
    ''' </summary>
    Private _loc As New PointF(-1, -1)

    Public Property Location As PointF _
        Implements ILocated.Location

        Get
            Return _loc
        End Get

        Set(value As PointF)
            ' Each plain assignment records its change in its own new, unnamed undo pack.
            Me.Location(New UndoPack("")) = value
        End Set

    End Property

    Public WriteOnly Property Location(undos As IUndoPack) As PointF Implements ILocated.Location
        Set(value As PointF)
            ' Returning early means an unchanged value raises no events and adds no undo entry.
            If value = Location Then Return

            ' The current _loc is passed as the old value. The undo manager writes through
            ' ResetLocation, which sets the field directly without re-entering this setter.
            UndoManager.ExecuteUndoablePropertyChange(Of ILocated, PointF)(
                Me, StringID, LOC_TAG, _loc, value, Sub(v) ResetLocation(v),
                ChangingLocationEvent, AfterChangingLocationEvent, ChangedLocationEvent, ChangeLocationCanceledEvent,
                Sub(s) RaisePropertyChanged(s), LOC_PROP, "location change",
                BuildChangeDescription(Of PointF)(LOC_TAG, Me, Location, value), undos
            )
        End Set
    End Property

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' X and Y appear as two sub-properties grouped under "Diagram Position", after whatever
        ' the base class adds.
        pe.AddSubProperty("X", Location.X, "Diagram Position")
        pe.AddSubProperty("Y", Location.Y, "Diagram Position")
    End Sub

#End Region

    Public Overridable ReadOnly Property CanBeNull As Boolean Implements INullable.CanBeNull
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsNull As Boolean Implements INullable.IsNull
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property NullStatus As INullable.NullStatusEnum Implements INullable.NullStatus
        Get
            Return INullable.NullStatusEnum.CannotBeNull
        End Get
    End Property

#End Region

#End Region

#Region "Methods"

#Region "Equality"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        End If

        ' Only Node instances can match here; any other object, including another SiteNodeEntity
        ' subclass, compares unequal.
        Dim n As Node = TryCast(obj, Node)

        Return (Not n Is Nothing AndAlso Me = n)
    End Function

    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        ElseIf Not MyBase.Equals(other, idMap) Then
            Return False
        End If

        Dim s As SiteNodeEntity = TryCast(other, SiteNodeEntity)
        If s Is Nothing Then
            Return False
        Else
            ' Positions are compared with exact PointF equality, so a node moved by any amount is
            ' not equal.
            Return s._loc = _loc
        End If
    End Function

    Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        ElseIf Not MyBase.NonGUIDEquals(other) Then
            Return False
        End If

        Dim s As SiteNodeEntity = TryCast(other, SiteNodeEntity)
        If s Is Nothing Then
            Return False
        Else
            Return s._loc = _loc
        End If
    End Function

#Region "Operators"

    ''' <summary>
    ''' A shared reference, including both operands being Nothing, is equal at once. Otherwise the
    ''' base Entity comparison must pass before the positions are compared.
    ''' </summary>
    Public Shared Operator =(o1 As SiteNodeEntity, o2 As SiteNodeEntity) As Boolean
        If o1 Is o2 Then
            Return True
        ElseIf Not o1 = CType(o2, Entity) Then
            Return False
        End If

        Return o1._loc = o2._loc
    End Operator
    Public Shared Operator <>(o1 As SiteNodeEntity, o2 As SiteNodeEntity) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
        forAppVersion As Version, Optional errLog As Log = Nothing
    ) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The position is written after the base fields, under the same tag that Deserialize
        ' reads.
        into.AddObject(LOC_TAG, _loc)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
        forAppVersion As Version, Optional errLog As Log = Nothing
    ) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' If the entry cannot be read, the position becomes (-1,-1); errLog and StringID are
        ' passed along so the problem can be logged against this entity.
        _loc = ExtractObject(Of PointF)(from, LOC_TAG, New PointF(-1, -1), errLog, StringID, "Unspecified")

        Return errLog
    End Function

#End Region

#Region "Utils"

    ''' <summary>
    ''' Writes the field with no events, no undo entry and no property-changed notification. Callers
    ''' that need those must use the Location setters.
    ''' </summary>
    Protected Sub ResetLocation(toVal As PointF)
        _loc = toVal
    End Sub

#End Region

#End Region

#Region "Lifetime"

    Public Sub New()
        MyBase.New(True, True)
    End Sub
    Public Sub New(s As Site)
        Me.New(s, String.Empty)
    End Sub
    Public Sub New(s As Site, name As String)
        MyBase.New(s, name, True, True)
    End Sub
    ''' <summary>
    ''' This overload keeps the source's site; the next one lets the copy be placed on a different
    ''' site.
    ''' </summary>
    Public Sub New(copy As SiteNodeEntity, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Site, copyUID)
    End Sub
    Public Sub New(copy As SiteNodeEntity, s As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, s, copyUID)

        ' The position is copied after the base copy of the entity's other state.
        _loc = copy._loc
    End Sub

#End Region

End Class
