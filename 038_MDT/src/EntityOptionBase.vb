Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports DRANONO

''' <summary>
''' Base for technology options tied to a single Entity. It holds that entity and copies its notes
''' and string ID onto the option. It also supplies shared helpers that subclasses use to install a
''' chosen suboption into a MicrogridRealization. Volume and weight come from the specification
''' carried by a SpecificationSuboptionBase. Installing runs in one order: GetSuboption casts the
''' suboption, GetSpecification pulls its specification, and then a caller-supplied delegate either
''' removes the entity or applies the specification. Bus-attached entities use their bus's
''' BusRealization instead of the grid. The Get helpers throw on a failed cast or lookup, while
''' FindBusRealization returns Nothing instead.
''' </summary>
Public MustInherit Class EntityOptionBase : Inherits TechnologyOption

#Region "Member Variables"

    ''' <summary>
    ''' Declared WithEvents so that whichever entity a constructor or SetBaseEntity assigns has its
    ''' ChangedStringID event routed to the handler below, keeping the option's StringID in step
    ''' with later renames.
    ''' </summary>
    Private WithEvents myEntity As Entity

    Public ReadOnly Property BaseEntity As Entity
        Get
            Return myEntity
        End Get
    End Property

#End Region

#Region "Volume and Weight Computation"

    ''' <inheritdoc />
    Public Overrides Function ComputeVolume(subOpt As ModelTechnologySuboption) As Double
        ' The cast result is used only after the type check below, so a mismatched suboption
        ' raises an ApplicationError naming its actual type rather than failing on a Nothing
        ' reference.
        Dim specSubOpt = TryCast(subOpt, SpecificationSuboptionBase)

        If TypeOf subOpt IsNot SpecificationSuboptionBase Then
            Throw New ApplicationError("An EntityOption was asked to compute volume for a non SpecificationSuboptionBase (Type was " & subOpt.GetType().Name & ").")
        End If

        Return specSubOpt.Specification.Volume
    End Function

    ''' <inheritdoc />
    Public Overrides Function ComputeWeight(subOpt As ModelTechnologySuboption) As Double
        Dim specSubOpt = TryCast(subOpt, SpecificationSuboptionBase)

        If TypeOf subOpt IsNot SpecificationSuboptionBase Then
            Throw New ApplicationError("An EntityOption was asked to compute weight for a non SpecificationSuboptionBase (Type was " & subOpt.GetType().Name & ").")
        End If

        ' Same check as ComputeVolume; the weight is taken straight from the specification with no
        ' scaling.
        Return specSubOpt.Specification.Weight
    End Function

#End Region

#Region "Base Entity Helper Functions"

    ''' <summary>
    ''' Replaces the tracked entity and copies its notes, with Nothing giving empty notes. The
    ''' WithEvents field moves the rename subscription to the new entity, but the current StringID
    ''' is left as it is.
    ''' </summary>
    Protected Sub SetBaseEntity(ent As Entity)
        myEntity = ent
        Notes = If(myEntity Is Nothing, String.Empty, myEntity.Notes)
    End Sub

#End Region

#Region "Common Suboption and Realization Retrieval Functions"

    ''' <summary>
    ''' Casts the general suboption to SuboptT. On a mismatch it throws an ApplicationError naming
    ''' opt's TypeName, the expected suboption type and the actual one.
    ''' </summary>
    Protected Shared Function GetSuboption(Of OptionT As Entities.Entity, SuboptT As DRANONO.ModelTechnologySuboption)(opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption) As SuboptT
        Dim specOpt As SuboptT = TryCast(subOpt, SuboptT)

        If specOpt Is Nothing Then _
            Throw New ApplicationError("A " & opt.TypeName & " was asked to install a non " & GetType(SuboptT).Name & " (Type was " & subOpt.GetType().Name & ").")

        Return specOpt
    End Function

    ''' <summary>
    ''' Looks up the bus realization by the GUID of the entity's bus. The Boolean result of the
    ''' lookup is ignored, so callers detect a miss by testing the returned value for Nothing.
    ''' </summary>
    Protected Shared Function FindBusRealization(inGrid As MicrogridRealization, forEnt As IBusEntity) As BusRealization
        Dim realization As BusRealization = Nothing

        inGrid.BusRealizations.TryGetItem(forEnt.Bus.GUID, realization)

        Return realization
    End Function

    ''' <summary>
    ''' Throwing variant of FindBusRealization; the error names the bus's StringID.
    ''' </summary>
    Protected Shared Function GetBusRealization(inGrid As MicrogridRealization, forEnt As IBusEntity) As BusRealization
        Dim realization As BusRealization = FindBusRealization(inGrid, forEnt)

        If realization Is Nothing Then _
            Throw New ApplicationError("Unable to find bus corresponding to " & forEnt.Bus.StringID & " in microgrid.")

        Return realization
    End Function

    ''' <summary>
    ''' Throws a plain System.Exception, not an ApplicationError, when the suboption carries no
    ''' specification, and the message points at a database whose specification no longer exists.
    ''' </summary>
    Protected Shared Function GetSpecification(Of SuboptT As SpecificationSuboption(Of SpecT), SpecT As Specification)(subOpt As SuboptT) As SpecT
        Dim spec As SpecT = subOpt.Specification

        If spec Is Nothing Then _
            Throw New System.Exception("Unable to resolve specification for " & subOpt.ToString() & " during deserialization.  Was the specification removed from the database?")

        Return spec
    End Function

#End Region

#Region "Realization Install Common Functions"

    Protected Shared Sub InstallMicrogridEntitySpec(Of EntityT As {Entity, IMicrogridEntity},
                                                    OptionT As EntityOption(Of EntityT), SpecT As Specification)(entity As EntityT, opt As OptionT, subOpt As ModelTechnologySuboption, into As MicrogridRealization,
                                                                                                                 remFunc As Action(Of MicrogridRealization, EntityT),
                                                                                                                 specSetFunc As Action(Of MicrogridRealization, EntityT, SpecT))

        Dim specSub As SpecificationSuboption(Of SpecT) = GetSuboption(Of OptionT, SpecificationSuboption(Of SpecT))(opt, subOpt)
        Dim spec As SpecT = GetSpecification(Of SpecificationSuboption(Of SpecT), SpecT)(specSub)

        ' A specification reporting IsNull means no equipment is chosen, so the entity is removed
        ' from the realization instead of being configured.
        If spec.IsNull Then
            remFunc.Invoke(into, entity)
        Else
            specSetFunc.Invoke(into, entity, spec)
        End If

    End Sub

    Protected Shared Sub InstallBusEntitySpec(Of EntityT As {Entity, IBusEntity},
                                              OptionT As EntityOption(Of EntityT), SpecT As Specification)(entity As EntityT, opt As OptionT, subOpt As ModelTechnologySuboption, into As MicrogridRealization,
                                                                                                           remFunc As Action(Of BusRealization, EntityT),
                                                                                                           specSetFunc As Action(Of BusRealization, EntityT, SpecT))

        Dim specSub As SpecificationSuboption(Of SpecT) = GetSuboption(Of OptionT, SpecificationSuboption(Of SpecT))(opt, subOpt)
        ' The bus is resolved before the specification, so a missing bus raises its error first.
        ' Both delegates then act on that bus realization rather than on the whole grid.
        Dim realization = GetBusRealization(into, entity)
        Dim spec As SpecT = GetSpecification(Of SpecificationSuboption(Of SpecT), SpecT)(specSub)

        If spec.IsNull Then
            remFunc.Invoke(realization, entity)
        Else
            specSetFunc.Invoke(realization, entity, spec)
        End If

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The sender is ignored; the new ID comes from the event arguments.
    ''' </summary>
    Private Sub entity_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myEntity.ChangedStringID
        StringID = args.NewValue
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(forGrid As Microgrid, forEnt As Entity)
        ' The option takes the entity's StringID as its own, and a Nothing entity gives an empty
        ' ID and empty notes.
        MyBase.New(forGrid, If(forEnt Is Nothing, String.Empty, forEnt.StringID))
        myEntity = forEnt
        Notes = If(myEntity Is Nothing, String.Empty, myEntity.Notes)
        IsSingleUpdate = True
    End Sub

    Public Sub New(copy As EntityOptionBase, Optional copyUID As Boolean = True)
        ' Uses the source option's model as the grid; CType fails if that model is not a
        ' Microgrid.
        Me.New(copy, CType(copy.Model, Microgrid), copyUID)
    End Sub

    Public Sub New(copy As EntityOptionBase, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
        ' The copy refers to the same Entity object as the source, so through WithEvents both
        ' options follow its renames.
        myEntity = copy.myEntity
    End Sub

#End Region

End Class
