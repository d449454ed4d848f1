Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Option tied to one entity. Volume and weight come from the suboption's specification. While an
''' entity is held, the option's StringID follows that entity's StringID changes.
''' </summary>
Public MustInherit Class ModelEntityOptionBase : Inherits ModelTechnologyOption

#Region "Instance Properties and Methods"

  ''' <summary>
  ''' Gets the entity to which this option corresponds.  Note that if several microgrids can run off the same source data, this option will return the
  ''' corresponding entity in the same microgrid position within the sole microgrid model into which this option can be installed.
  ''' </summary>
  Public ReadOnly Property BaseEntity As IEntity
    Get
      Return myEntity
    End Get
  End Property

#Region "ModelTechnologyOption"

  ''' <inheritdoc/>
  Public Overrides Function ComputeVolume(subOpt As DRANONO.ModelTechnologySuboption) As Double
    ' A Nothing subOpt fails the TypeOf test and then throws from subOpt.GetType() while the
    ' message is built. Any other wrong type throws ApplicationError, so tmoSub is never Nothing
    ' when it is read below.
    Dim tmoSub As SpecificationSuboptionBase = TryCast(subOpt, SpecificationSuboptionBase)
    If TypeOf (subOpt) IsNot SpecificationSuboptionBase Then Throw New ApplicationError("An EntityOption was asked to compute volume for a non SpecificationSuboptionBase (Type was " & subOpt.GetType().Name & ").")
    Return tmoSub.Specification.Volume
  End Function

  ''' <inheritdoc/>
  Public Overrides Function ComputeWeight(subOpt As DRANONO.ModelTechnologySuboption) As Double
    ' Same type rule as ComputeVolume; weight comes from the specification, not the entity.
    Dim tmoSub As SpecificationSuboptionBase = TryCast(subOpt, SpecificationSuboptionBase)
    If TypeOf (subOpt) IsNot SpecificationSuboptionBase Then Throw New ApplicationError("An EntityOption was asked to compute weight for a non SpecificationSuboptionBase (Type was " & subOpt.GetType().Name & ").")
    Return tmoSub.Specification.Weight
  End Function

#End Region 'ModelTechnologyOption

#Region "ModelEntityOptionBase"

  ''' <summary>
  ''' Sets the entity to which this option corresponds and adjusts notes and string ID accordingly.
  ''' </summary>
  Protected Sub SetBaseEntity(ent As IEntity)
    ' The field is assigned before the name is built because MakeDefaultName reads myEntity.
    ' Assigning a WithEvents field also moves the ChangedStringID handler from the old entity to
    ' the new one.
    myEntity = ent
    Notes = If(myEntity Is Nothing, String.Empty, myEntity.Notes)
    ' Replaces whatever StringID the option had, including one passed to the constructor.
    StringID = MakeDefaultName()
  End Sub

#End Region 'ModelEntityOptionBase

#Region "Helper Methods"

  ''' <summary>
  ''' Makes a default name for the option regarding the given entity.  Takes into account which entity type and whether the site requires full option names.
  ''' </summary>
  Protected Shared Function MakeDefaultName(forEnt As IEntity) As String
    ' Only a site entity whose site sets NeedFullOptionNames gets a qualified path. Every other
    ' entity gets its own StringID, and Nothing gets an empty string.
    Dim site As ISiteEntity = TryCast(forEnt, ISiteEntity)
    Dim useFull As Boolean = If(site Is Nothing, False, site.Site.NeedFullOptionNames)
    If Not useFull Then Return If(forEnt Is Nothing, String.Empty, forEnt.StringID)
    'Have to do a type checking dance here
    Dim bEnt As IBusEntity = TryCast(forEnt, IBusEntity)
    Dim mEnt As IMicrogridEntity = TryCast(forEnt, IMicrogridEntity)
    Dim wEnt As IWaterEntity = TryCast(forEnt, IWaterEntity)
    If bEnt IsNot Nothing Then Return MakeBusOptionStringID(bEnt)
    If mEnt IsNot Nothing Then Return MakeMicrogridOptionStringID(mEnt)
    If wEnt IsNot Nothing Then Return MakeWaterNetworkOptionStringID(wEnt)
    ' A site entity that is none of the three kinds gets an empty name.
    Return String.Empty
  End Function

  ''' <summary>
  ''' Makes a default name for this option.
  ''' </summary>
  Protected Function MakeDefaultName() As String
    Return MakeDefaultName(myEntity)
  End Function

  ''' <summary>
  ''' Get the suboption from the given generic suboption, throwing an exception if it cannot be cast
  ''' </summary>
  Protected Shared Function GetSuboption(Of OptionT As IEntity, SuboptT As DRANONO.ModelTechnologySuboption)(opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption) As SuboptT
    ' TryCast gives Nothing both for a wrong type and for a Nothing subOpt. For Nothing,
    ' subOpt.GetType() throws while the message is built.
    Dim tmoSub As SuboptT = TryCast(subOpt, SuboptT)
    If tmoSub Is Nothing Then Throw New ApplicationError("A " & opt.TypeName & " was asked to install a non " & GetType(SuboptT).Name & " (Type was " & subOpt.GetType().Name & ").")
    Return tmoSub
  End Function

  ''' <summary>
  ''' Finds the required bus realization in the given microgrid realization.
  ''' </summary>
  ''' <param name="inGrid">The microgrid realization in which to search for a bus realization.</param>
  ''' <param name="forEnt">The bus entity for which to find a corresponding bus realization.</param>
  ''' <returns>forEnt's corresponding bus realization from inGrid if successful, or Nothing otherwise.</returns>
  Protected Shared Function FindBusRealization(inGrid As MicrogridRealization, forEnt As IBusEntity) As BusRealization
    ' Lookup is keyed by the entity's bus, not by the entity; it returns Nothing when the
    ' realization has no such bus.
    Return inGrid.BusRealization(forEnt.Bus)
  End Function

  ''' <summary>
  ''' Gets the required bus realization in the given microgrid realization.
  ''' </summary>
  ''' <param name="inGrid">The microgrid realization in which to search for a bus realization.</param>
  ''' <param name="forEnt">The bus entity for which to find a corresponding bus realization.</param>
  ''' <returns>forEnt's corresponding bus realization from inGrid.</returns>
  ''' <exception cref="ApplicationError">If unable to find forEnt's corresponding bus realization in inGrid.</exception>
  Protected Shared Function GetBusRealization(inGrid As MicrogridRealization, forEnt As IBusEntity) As BusRealization
    Dim res As BusRealization = FindBusRealization(inGrid, forEnt)
    ' Throws here so a Nothing bus realization never reaches the remove or set callbacks.
    If res Is Nothing Then Throw New ApplicationError("Unable to find bus corresponding to " & forEnt.Bus.StringID & " in microgrid.")
    Return res
  End Function

  ''' <summary>
  ''' Gets the specification from the given suboption looking it up again in the model if necessary
  ''' </summary>
  Protected Shared Function GetSpecification(Of SuboptT As SpecificationSuboption(Of SpecT), SpecT As Specification)(subOpt As SuboptT) As SpecT
    ' A Nothing specification is an error. A specification that reports IsNull is a valid "none"
    ' value and is handled by the install helpers instead.
    Dim res As SpecT = subOpt.Specification
    If res Is Nothing Then Throw New Exception("Unable to resolve specification for " & subOpt.StringID & " during deserialization.  Was the specification removed from the database?")
    Return res
  End Function

  ''' <summary>
  ''' Generates a description of a technology option installed for a specific bus in a microgrid
  ''' from a technology and the suboption.  Sets the specification of the GetEntity on the relevant bus as appropriate based on remFunc and specSetFunc
  ''' </summary>
  ''' <param name="entity">The entity being installed.</param>
  ''' <param name="opt">The option providing the technology.</param>
  ''' <param name="subOpt">The suboption providing the specification.</param>
  ''' <param name="into">The microgrid realization into which the technology is to be installed.</param>
  ''' <param name="remFunc">Function which removes THIS entity type from this microgrid realization.  Typically a lambda specializing a generic statement.</param>
  ''' <param name="specSetFunc">Function which sets the specification on this microgrid realization's entity.  Typically a lambda
  ''' specializing a generic statement.</param>
  Protected Shared Sub InstallMicrogridEntitySpec(Of EntityT As {Entity, IMicrogridEntity}, OptionT As {ModelEntityOption(Of EntityT)}, SpecT As {Specification})(
        entity As EntityT, opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization, remFunc As Action(Of MicrogridRealization, EntityT),
        specSetFunc As Action(Of MicrogridRealization, EntityT, SpecT))
    ' A spec that reports IsNull means "install nothing": the entity is removed from the
    ' realization rather than given a spec.
    Dim spec As SpecT = GetSpecification(Of SpecificationSuboption(Of SpecT), SpecT)(GetSuboption(Of OptionT, SpecificationSuboption(Of SpecT))(opt, subOpt))
    If spec.IsNull Then
      remFunc(into, entity)
    Else
      specSetFunc(into, entity, spec)
    End If
  End Sub

  ''' <summary>
  ''' Generates a description of a technology option installed for a specific bus in a microgrid
  ''' from a technology and the suboption.  Sets the specification of the GetEntity on the relevant bus as appropriate based on remFunc and specSetFunc
  ''' </summary>
  ''' <param name="entity">The entity being installed.</param>
  ''' <param name="opt">The option providing the technology.</param>
  ''' <param name="subOpt">The suboption providing the specification.</param>
  ''' <param name="into">The microgrid realization into which the technology is to be installed.</param>
  ''' <param name="remFunc">Function which removes THIS entity type from this bus realization.  Typically a lambda specializing a generic statement.</param>
  ''' <param name="specSetFunc">Function which sets the specification on this bus realization's entity.  Typically a lambda specializing a generic statement.</param>
  Protected Shared Sub InstallBusEntitySpec(Of EntityT As {Entity, IBusEntity}, OptionT As {ModelEntityOption(Of EntityT)}, SpecT As {Specification})(
        entity As EntityT, opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization, remFunc As Action(Of BusRealization, EntityT),
        specSetFunc As Action(Of BusRealization, EntityT, SpecT))
    Dim tmoSub As SpecificationSuboption(Of SpecT) = GetSuboption(Of OptionT, SpecificationSuboption(Of SpecT))(opt, subOpt)
    ' The bus is looked up before the specification is read, so a missing bus is reported ahead
    ' of a missing specification.
    Dim into_b As BusRealization = GetBusRealization(into, entity)
    Dim spec As SpecT = GetSpecification(Of SpecificationSuboption(Of SpecT), SpecT)(tmoSub)
    ' Same rule as the microgrid form: an IsNull spec removes the entity from its bus; otherwise
    ' the bus's spec for it is set.
    If spec.IsNull Then
      remFunc(into_b, entity)
    Else
      specSetFunc(into_b, entity, spec)
    End If
  End Sub

  ''' <summary>
  ''' Generates a description of a technology option installed for a water network from a technology and the technology's suboption.
  ''' </summary>
  ''' <param name="entity">The entity being installed.</param>
  ''' <param name="opt">The option providing the technology.</param>
  ''' <param name="subOpt">The suboption providing the specification.</param>
  ''' <param name="into">The water realization into which the technology is to be installed.</param>
  ''' <param name="remFunc">Function which removes THIS entity type from this water realization.  Typically a lambda specializing a generic statement.</param>
  ''' <param name="specSetFunc">Function which sets the specification on this water network's entity.  Typically a lambda specializing a generic statement.</param>
  Protected Shared Sub InstallWaterNetworkEntitySpec(Of EntityT As {Entity, IWaterEntity}, OptionT As {ModelEntityOption(Of EntityT)}, SpecT As {Specification})(
                                                    entity As EntityT, opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption, into As WaterNetworkRealization, remFunc As Action(Of WaterNetworkRealization, EntityT),
                                                    specSetFunc As Action(Of WaterNetworkRealization, EntityT, SpecT))
    Dim tmoSub As SpecificationSuboption(Of SpecT) = GetSuboption(Of OptionT, SpecificationSuboption(Of SpecT))(opt, subOpt)
    Dim spec As SpecT = GetSpecification(Of SpecificationSuboption(Of SpecT), SpecT)(tmoSub)
    ' Water entities have no bus, so the callbacks act on the network realization directly.
    If spec.IsNull Then
      remFunc(into, entity)
    Else
      specSetFunc(into, entity, spec)
    End If
  End Sub

  ''' <summary>
  ''' Creates an options StringID unique from the given bus entity
  ''' </summary>
  ''' <param name="forEnt">The entity for which to create the modified StringID.</param>
  ''' <returns>An options StringID unique from the given bus entity</returns>
  Protected Shared Function MakeBusOptionStringID(forEnt As IBusEntity) As String
    ' Example: microgrid "G1", bus "B2" gives "G1/B2/" followed by the entity's type-and-ID
    ' string. The microgrid and bus parts keep names of same-named entities on different buses
    ' distinct.
    Return forEnt.Microgrid.StringID & "/" & forEnt.Bus.StringID & "/" & forEnt.GetTypeAndIDString()
  End Function

  ''' <summary>
  ''' Creates an options StringID unique from the given microgrid entity
  ''' </summary>
  ''' <param name="forEnt">The entity for which to create the modified StringID.</param>
  ''' <returns>An options StringID unique from the given microgrid entity</returns>
  Protected Shared Function MakeMicrogridOptionStringID(forEnt As IMicrogridEntity) As String
    ' Example: microgrid "G1" gives "G1/" followed by the entity's type-and-ID string.
    Return forEnt.Microgrid.StringID & "/" & forEnt.GetTypeAndIDString()
  End Function

  ''' <summary>
  ''' Creates an options StringID unique from the given water entity
  ''' </summary>
  ''' <param name="forEnt">The entity for which to create the modified StringID.</param>
  ''' <returns>An options StringID unique from the given water entity</returns>
  Protected Shared Function MakeWaterNetworkOptionStringID(forEnt As IWaterEntity) As String
    Return forEnt.WaterNetwork.StringID & "/" & forEnt.GetTypeAndIDString()
  End Function

#End Region 'Helper Methods

#Region "Event Handlers"

  ''' <summary>
  ''' Keeps this option's StringID in step with its entity's StringID.
  ''' </summary>
  Private Sub entity_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myEntity.ChangedStringID
    ' Rebuilds the StringID by the default naming rule, so a full path is kept when the site
    ' requires one. It fires only for the entity currently held in myEntity.
    StringID = MakeDefaultName()
  End Sub

#End Region 'Event Handlers

#End Region 'Instance Properties and Methods

#Region "Instance Variables and Data"

  ''' <summary>The entity corresponding to this option.</summary>
  Private WithEvents myEntity As IEntity

#End Region 'Instance Variables and Data

#Region "Constructors and Generators"

  ''' <summary>
  ''' Constructor for a model entity technology option with optional parameters.
  ''' </summary>
  ''' <param name="forModel">The model into which the new option should be installed.</param>
  ''' <param name="forEnt">The base entity corresponding to this option.</param>
  ''' <param name="sid">StringID of new option if given.  If not given, constructs sid based on Entitiy.BusType and Bus.StringID</param>
  Public Sub New(forModel As DRANONO.Model, forEnt As IEntity, Optional sid As String = Nothing)
    ' The base gets an empty name; the real StringID is set below once myEntity exists, since
    ' MakeDefaultName reads it.
    MyBase.New(forModel, String.Empty)
    myEntity = forEnt
    ' Only a Nothing sid falls back to the default name; an empty string sid is kept as given.
    StringID = If(sid, MakeDefaultName())
    Notes = If(myEntity Is Nothing, String.Empty, myEntity.Notes)
    IsSingleUpdate = True
  End Sub

  ''' <summary>
  ''' Copy constructor for this model entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  Public Sub New(copy As ModelEntityOptionBase, Optional copyUID As Boolean = True)
    Me.New(copy, copy.Model, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor for this model entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  ''' <param name="forModel">The model into which this option is being installed.</param>
  Public Sub New(copy As ModelEntityOptionBase, forModel As DRANONO.Model, Optional copyUID As Boolean = True)
    MyBase.New(copy, forModel, copyUID)
    ' The copy shares the same entity object and it is not cloned. SetBaseEntity is not called,
    ' so name and notes are not rebuilt from the entity.
    myEntity = copy.myEntity
  End Sub

#End Region ' Constructors and Generators

End Class
