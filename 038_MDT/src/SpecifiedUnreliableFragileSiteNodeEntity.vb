' Adds a diagram position to an abstract, specification-typed site entity and carries that
' position through editing, comparison, display and persistence. Reads return the stored PointF.
' Writes go through the undo manager, which is handed the four location events, a direct setter
' and an undo pack. The position counts in every equality check here, is shown as X and Y
' sub-properties, is saved and loaded under one archive tag, and is kept by the copy constructors.
' New nodes start at (-1, -1), and Deserialize uses the same value when the archive has no
' position.
Option Strict On
Option Explicit On
Option Infer Off

Imports MDT
Imports System.Drawing
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing

Namespace Global.MDT

    ''' <summary>An <see cref="IFlowNode">IFlowNode</see> that additionally has a location on a diagram; conceptually, the node represents
    ''' a distinct geographical location in the real world, in which an <see cref="IResource">IResource</see> passes into or out of from some <see cref="IFlowAgent"/></summary>
    ''' <typeparam name="SpecT">The specification of the site</typeparam>
    Public MustInherit Class SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT As Specification) : Inherits SpecifiedUnreliableFragileSiteEntity(Of SpecT) : Implements ISiteNode

        ''' <summary>
        ''' Used as the archive key, the undo tag and the change-description label, so Serialize and
        ''' Deserialize always agree on the key.
        ''' </summary>
        Private Const LOC_TAG As String = "Location"
        ''' <summary>
        ''' (-1, -1) marks a node that has not been placed yet; Deserialize falls back to the same
        ''' value.
        ''' </summary>
        Private _loc As New PointF(-1, -1)

        Public MustOverride ReadOnly Property MinConnections As Integer Implements INode.MinConnections

        ''' <summary>
        ''' Reflection handle passed to the undo manager; Type.EmptyTypes selects the parameterless
        ''' Location rather than the overload that takes an undo pack.
        ''' </summary>
        Private Shared ReadOnly LOC_PROP As System.Reflection.PropertyInfo = GetType(SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)).GetProperty("Location", Type.EmptyTypes)

        Public Event ChangingLocation As Events.UtilFuncs.EventHandler(Of ILocated, Events.ModifyingValueEventArgs(Of PointF)) Implements ILocated.ChangingLocation
        Public Event AfterChangingLocation As Events.UtilFuncs.EventHandler(Of ILocated, Events.ModifyingValueEventArgs(Of PointF)) Implements ILocated.AfterChangingLocation
        Public Event ChangedLocation As Events.UtilFuncs.EventHandler(Of ILocated, Events.ModifiedValueWithUndoEventArgs(Of PointF)) Implements ILocated.ChangedLocation
        Public Event ChangeLocationCanceled As Events.UtilFuncs.EventHandler(Of ILocated, Events.ModifyValueCanceledEventArgs(Of PointF)) Implements ILocated.ChangeLocationCanceled


        Public Property Location As PointF Implements ISiteNode.Location
            Get
                Return _loc
            End Get
            Set(ByVal value As PointF)
                ' A plain assignment goes through the undo-pack overload with a fresh, unnamed
                ' pack, so it raises the same events as an explicit-pack change.
                Location(New UndoPack("")) = value
            End Set
        End Property
        Public WriteOnly Property Location(ByVal undos As IUndoPack) As PointF Implements ISiteNode.Location
            Set(ByVal value As PointF)
                ' Assigning the current value does nothing: no events and no undo entry. Otherwise
                ' the undo manager receives the old and new values, a setter that writes the field
                ' directly, the four event delegates, a property-changed callback, the reflection
                ' handle, a description and the caller's pack.
                If value <> Me.Location Then _
                UndoManager.ExecuteUndoablePropertyChange(Of ILocated, PointF)(
                    Me,
                    Me.StringID, _
                    LOC_TAG, _
                    _loc,
                    value,
                    Sub(v) ResetLocation(v),
                    ChangingLocationEvent, _
                    AfterChangingLocationEvent,
                    ChangedLocationEvent,
                    ChangeLocationCanceledEvent,
                    Sub(s) RaisePropertyChanged(s),
                    LOC_PROP,
                    "location change",
                    Common.Entities.UtilFuncs.BuildChangeDescription(Of PointF)(LOC_TAG, Me, Location, value),
                    undos,
                    Nothing,
                    True)
            End Set
        End Property

        Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
            MyBase.LoadPropertyEntries(pe, sr)

            ' Both coordinates are added after the base entries and grouped under the same Diagram
            ' Position heading.
            pe.AddSubProperty("X", Location.X, "Diagram Position", "", Nothing, Nothing, Nothing)
            pe.AddSubProperty("Y", Location.Y, "Diagram Position", "", Nothing, Nothing, Nothing)
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Me Then
                Return True
            ElseIf TypeOf obj Is SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT) Then
                ' Same-type objects go through the = operator below, so both the base fields and
                ' the position count; objects of any other type are unequal.
                Return Me = CType(obj, SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT))
            Else
                Return False
            End If
        End Function

        Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
            If other Is Me Then Return True
            ' The base comparison, which uses the GUID map, runs first. The position is checked
            ' only if that comparison passes, and a different type fails the cast.
            If Not MyBase.Equals(other, idMap) Then Return False

            Dim otherSND As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT))
            If otherSND Is Nothing Then Return False
            ' Coordinates are compared exactly, so (10, 20) and (10.0001, 20) are unequal.
            Return otherSND._loc = Me._loc
        End Function

        Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
            If other Is Me Then Return True
            ' Follows the same order as the GUID-mapped Equals, but starts from the base
            ' comparison that ignores GUIDs.
            If Not MyBase.NonGUIDEquals(other) Then Return False

            Dim otherSND As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT))
            If otherSND Is Nothing Then Return False
            Return otherSND._loc = Me._loc
        End Function

        Public Overloads Shared Operator =(ByVal o1 As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)) As Boolean
            If o1 Is o2 Then Return True 'this takes care of the nulls
            ' The casts pick the base type's = operator for the shared fields before the position
            ' is compared.
            If Not CType(o1, SpecifiedUnreliableFragileSiteEntity(Of SpecT)) = CType(o2, SpecifiedUnreliableFragileSiteEntity(Of SpecT)) Then Return False

            Return o1._loc = o2._loc
        End Operator
        Public Overloads Shared Operator <>(ByVal o1 As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)) As Boolean
            Return Not o1 = o2
        End Operator

        Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
            errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

            ' Base fields are written first and the position last under LOC_TAG; Deserialize reads
            ' them back in the same order.
            into.AddObject(LOC_TAG, _loc)

            Return errLog
        End Function

        Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
            errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

            ' The fallback (-1, -1) matches the field's initial value. The entity's StringID and
            ' the current log are passed to ExtractObject.
            _loc = ExtractObject(Of PointF)(from, LOC_TAG, New PointF(-1, -1), errLog, StringID, "Unspecified")

            Return errLog
        End Function

        ''' <summary>For internal use by workaround code for bug in value change event system;
        ''' forces <paramref name="toVal">toVal</paramref> value for Location BYPASSING CHECKS</summary>
        Protected Sub ResetLocation(ByVal toVal As PointF)
            ' Writes the field with no comparison, no events and no undo entry; the Location
            ' setter passes this method to the undo manager as its apply step.
            _loc = toVal
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal s As Site)
            ' A site given without a name gets String.Empty.
            Me.New(s, String.Empty)
        End Sub
        Public Sub New(ByVal s As Site, ByVal name As String)
            MyBase.New(s, name)
        End Sub
        Public Sub New(ByVal copy As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
            ' The copy stays on the original node's Site.
            Me.New(copy, copy.Site, copyUID)
        End Sub
        Public Sub New(ByVal copy As SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT), ByVal s As Site, Optional ByVal copyUID As Boolean = False)
            MyBase.New(copy, s, copyUID)
            ' The position is copied after the base copy; copyUID reaches only the base
            ' constructor.
            _loc = copy._loc
        End Sub

    End Class

End Namespace
