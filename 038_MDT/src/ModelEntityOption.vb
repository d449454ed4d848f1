Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' A generic class for a modelTechnologyOption the entity of which is defined by a specific type argument
''' </summary>
<TypeNameAttribute("model entity technology option")>
Public MustInherit Class ModelEntityOption(Of EntityT As IEntity) : Inherits ModelEntityOptionBase

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of ModelEntityOption(Of EntityT))(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Gets the entity to which this option corresponds.  Note that if several microgrids can run off the same source data, this option will return the
  ''' corresponding entity in the same microgrid position within the sole microgrid model into which this option can be installed.
  ''' </summary>
  Public ReadOnly Property Entity As EntityT
    Get
      ' Returns Nothing when no entity is set; the conversion to EntityT holds because only
      ' EntityT values reach SetBaseEntity or the constructor here.
      Return BaseEntity
    End Get
  End Property

#End Region 'Instance Properties and Methods

#Region "Methods To Support General Implementations"

  ''' <inheritdoc/>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Only the entity's GUID is saved, with Guid.Empty standing for no entity; the entity itself
    ' is looked up again on load.
    into.AddGuid(ENT_ID_TAG, If(BaseEntity Is Nothing, Guid.Empty, BaseEntity.GUID))
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The entity cannot be found during Deserialize, so its GUID is parked in _resDat until a
    ' subclass's ResolveAllReferences searches the model.
    _resDat = New ResolveData() With {
      .EntityID = from.ExtractGuid(ENT_ID_TAG, StringID)
      }
    IsSingleUpdate = True
    Return errLog
  End Function

#End Region 'Methods To Support General Implementations

#Region "Helper Methods"

  ''' <summary>
  ''' Checks if <paramref name="item"/> can be cloned for <paramref name="forMG"/> then:
  ''' If it can, returns a clone of item
  ''' If it cannot, returns item
  ''' </summary>
  Protected Shared Function CloneIf(Of T As {IMicrogridEntity, Entity})(item As T, forMG As Microgrid, Optional copyUID As Boolean = True) As T
    ' For the item's own microgrid the same object is returned, shared and not copied.
    If forMG Is item.Microgrid Then Return item
    Dim newItem As T = CType(CType(item, IMicrogridEntity).Clone(forMG, copyUID), T)
    ' References are resolved before returning so the clone is usable in its new microgrid.
    newItem.ResolveAllReferences()
    Return newItem
  End Function

  ''' <summary>
  ''' Checks if <paramref name="item"/> can be cloned for <paramref name="forBus"/> then:
  ''' If it can, returns a clone of item
  ''' If it cannot, returns item
  ''' </summary>
  Protected Shared Function CloneIf(Of T As {IBusEntity, Entity})(item As T, forBus As Bus, Optional copyUID As Boolean = True) As T
    ' For the item's own bus the same object is returned, shared and not copied.
    If forBus Is item.Bus Then Return item
    Dim newItem As T = CType(CType(item, IBusEntity).Clone(forBus, copyUID), T)
    newItem.ResolveAllReferences()
    Return newItem
  End Function

  ''' <summary>
  ''' Sets this options entity.
  ''' </summary>
  Protected Sub SetEntity(ent As EntityT)
    ' Goes through SetBaseEntity so StringID and Notes are rebuilt from the new entity.
    SetBaseEntity(ent)
  End Sub

#End Region 'Helper Methods

#Region "Constructors and Generators"

  ''' <summary>
  ''' Constructor for a model entity technology option with optional parameters.
  ''' </summary>
  ''' <param name="forModel">The model into which the new option should be installed.</param>
  ''' <param name="forEnt">The base entity corresponding to this option.</param>
  ''' <param name="sid">StringID of new option if given.  If not given, constructs sid based on Entitiy.BusType and Bus.StringID</param>
  Public Sub New(forModel As DRANONO.Model, forEnt As EntityT, Optional sid As String = Nothing)
    MyBase.New(forModel, forEnt, sid)
  End Sub

  ''' <summary>
  ''' Copy constructor for this model entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  Public Sub New(copy As ModelEntityOption(Of EntityT), Optional copyUID As Boolean = True)
    Me.New(copy, copy.Model, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor for this model entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  ''' <param name="forModel">The model into which this option is being installed.</param>
  Public Sub New(copy As ModelEntityOption(Of EntityT), forModel As DRANONO.Model, Optional copyUID As Boolean = True)
    MyBase.New(copy, forModel, copyUID)
  End Sub

#End Region ' Constructors and Generators

#Region "ResolveData"
  ''' <summary>
  ''' Archive key for the entity GUID; changing it stops saved entity links from being read back.
  ''' </summary>
  Private Const ENT_ID_TAG As String = "EntityID"

  Protected Class ResolveData
    Public Property EntityID As Guid
  End Class

  ''' <summary>
  ''' Non-Nothing means the entity link read from the archive has not yet been resolved.
  ''' </summary>
  Protected _resDat As ResolveData
#End Region 'ResolveData


End Class 'ModelEntityOption
