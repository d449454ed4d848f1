Imports Common
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports DRANONO

''' <summary>
''' Represents an option to use a technology entity
''' </summary>
''' <remarks></remarks>
Public MustInherit Class EntityOption(Of EntityT As Entity)
    Inherits EntityOptionBase

    '''<summary>The name of this type</summary>
    Private Const TYPE_NAME As String = "entity technology option"

    '''<summary>Tag indicating the entity for this option</summary>
    Private Const ENT_ID_TAG As String = "EntityID"

    ''Custom data members

    ''' <summary>Resolve data for this entity option</summary>
    Protected _resDat As ResolveData

    ''Properties
    ''' <summary>The name of this class</summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

    ''' <summary>The entity this option represents</summary>
    Public ReadOnly Property Entity As EntityT
        Get
            ' Throws InvalidCastException if the stored base entity is not an EntityT. A
            ' missing entity gives Nothing.
            Return DirectCast(BaseEntity, EntityT)
        End Get
    End Property
    ''Methods

#Region "Serialization/Deserialization"

    '''<inheritdoc/>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the entity's ID is written, never the entity itself. The tag is written even
        ' when there is no entity.
        into.AddGuid(ENT_ID_TAG, If(BaseEntity Is Nothing, Guid.Empty, BaseEntity.GUID))

        Return errLog
    End Function

    '''<inheritdoc/>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The entity is not restored here. Its ID waits in _resDat until references are
        ' resolved.
        _resDat = New ResolveData With {.EntityID = from.ExtractGuid(ENT_ID_TAG, Me.StringID)}
        MyBase.IsSingleUpdate = True

        Return errLog
    End Function

#End Region

    '''<summary>Clone the given item if the given microgrid is different than the item's microgrid</summary>
    Protected Shared Function CloneIf(Of T As {IMicrogridEntity, Entity})(ByVal item As T, ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = True) As T
        ' This is a reference comparison: an item already in forMG is returned as is,
        ' uncloned.
        If forMG Is item.Microgrid Then Return item

        Dim [new] = DirectCast(item.Clone(forMG, copyUID), T)
        ' The clone's references are resolved before it is returned, so callers need not
        ' resolve it.
        [new].ResolveAllReferences()

        Return [new]
    End Function

    '''<summary>Clone the given item if the given bus is different than the item's bus</summary>
    Protected Shared Function CloneIf(Of T As {IBusEntity, Entity})(ByVal item As T, ByVal forBus As Bus, Optional ByVal copyUID As Boolean = True) As T
        ' Same rule as above, keyed on the item's bus instead of its microgrid.
        If forBus Is item.Bus Then Return item

        Dim [new] = DirectCast(item.Clone(forBus, copyUID), T)
        [new].ResolveAllReferences()

        Return [new]
    End Function

    ''' <summary>Store the entity</summary>
    Protected Sub SetEntity(ByVal ent As EntityT)
        MyBase.SetBaseEntity(ent)
    End Sub

    '''<summary>Create a new entity option for the given entity</summary>
    Public Sub New(ByVal forGrid As Microgrid, ByVal forEnt As EntityT)
        MyBase.New(forGrid, forEnt)
    End Sub

    ''' <summary>Public copy constructor</summary>
    Public Sub New(ByVal copy As EntityOption(Of EntityT), Optional ByVal copyUID As Boolean = True)
        ' The copy stays in the source's microgrid.
        Me.New(copy, DirectCast(copy.Model, Microgrid), copyUID)
    End Sub

    ''' <summary>Clone constructor</summary>
    Public Sub New(ByVal copy As EntityOption(Of EntityT), ByVal forGrid As Microgrid, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    ''' <summary>Resolve data for this tech option for EntityT</summary>
    Protected Class ResolveData
        Public Property EntityID As Guid
    End Class
End Class
