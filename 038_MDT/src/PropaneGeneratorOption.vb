Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Option for one propane generator on a bus of a microgrid.
''' </summary>
<TypeNameAttribute("propane generator design option")>
Public Class PropaneGeneratorOption : Inherits MicrogridEntityOption(Of PropaneGenerator)

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of PropaneGeneratorOption)(Me, "Name")
    End Get
  End Property

  ' Installs the given propane generator option to the microgrid realization
  Public Overrides Sub Install(subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization)
    ' A specification that reports IsNull removes the generator from its bus; any other
    ' specification replaces the bus's spec for this generator.
    InstallBusEntitySpec(Of PropaneGenerator, PropaneGeneratorOption, PropaneGeneratorSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemovePropaneGenerator(ent), Sub(b, ent, spec) b.PropaneGeneratorSpecification(ent) = spec)
  End Sub

#Region "Technology Option"

  ' Computes the purchase cost of this technology option.
  Public Overrides Function ComputePurchaseCost(subOpt As DRANONO.ModelTechnologySuboption) As Decimal
    ' Cost needs the typed SpecificationSuboption(Of PropaneGeneratorSpec), whereas volume and
    ' weight accept any SpecificationSuboptionBase.
    Dim tmoSub As SpecificationSuboption(Of PropaneGeneratorSpec) = TryCast(subOpt, SpecificationSuboption(Of PropaneGeneratorSpec))
    If tmoSub Is Nothing Then Throw New ApplicationError("A PropaneGeneratorOption was asked to compute purchase cost for a non SpecificationSuboption(Of PropaneGeneratorSpec) (Type was " & subOpt.GetType().Name & ").")
    ' Cost depends on both the generator and the chosen specification, not on the specification
    ' alone.
    Return ComputeCapitalCost(Entity, tmoSub.Specification)
  End Function

#End Region 'Technology Option

#End Region 'Instance Properties and Methods

#Region "Constructors and Generators"

  ''' <summary>
  ''' A constructor for a propane generator option.
  ''' </summary>
  ''' <param name="forGrid">Microgrid into which this option is being installed.</param>
  Public Sub New(forGrid As Microgrid)
    ' With no generator, MakeDefaultName(Nothing) yields an empty StringID; Deserialize and
    ' ResolveAllReferences supply the generator later.
    MyBase.New(forGrid, Nothing)
  End Sub

  ''' <summary>
  ''' A constructor for a propane generator option.
  ''' </summary>
  ''' <param name="forGrid">Microgrid into which this option is being installed.</param>
  ''' <param name="forGen">The propane generator corresponding to this option.</param>
  Public Sub New(forGrid As Microgrid, forGen As PropaneGenerator)
    MyBase.New(forGrid, forGen)
  End Sub

  ''' <summary>
  ''' A copy constructor for a propane generator option.  This constructor provides the capability to copy this object into another Microgrid.
  ''' </summary>
  ''' <param name="copy">The propane generator option to be copied.</param>
  ''' <param name="forGrid">The microgrid into which this option is being cloned.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As PropaneGeneratorOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forGrid, copyUID)
  End Sub

  ''' <summary>
  ''' A copy constructor for a propane generator option.
  ''' </summary>
  ''' <param name="copy">The propane generator option to be copied.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As PropaneGeneratorOption, Optional copyUID As Boolean = True)
    Me.New(copy, copy.Model, copyUID)
  End Sub

#End Region ' Constructors and Generators

#Region "Methods To Support General Implementations"

  ' Clones this option.
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New PropaneGeneratorOption(Me, copyUID)
  End Function

  ' Clones this option for a microgrid.
  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As DRANONO.IModelEntity
    Dim mg As Microgrid = TryCast(forModel, Microgrid)
    If mg Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
    ' Only a Microgrid target is accepted, since the generator lookup walks that microgrid's
    ' busses.
    Return New PropaneGeneratorOption(Me, mg, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' The archive holds only the generator's GUID and not its bus, so every bus is searched and
    ' the first match wins. If none matches, _resDat stays set and Entity is unchanged.
    If _resDat IsNot Nothing Then
      Dim p As PropaneGenerator = Nothing
      For Each b In Microgrid.Busses
        If b.PropaneGenerators.TryGetItem(_resDat.EntityID, p) Then
          ' Rebuilds StringID and Notes from the found generator, replacing the deserialized
          ' values.
          SetEntity(p)
          _resDat = Nothing
          Return
        End If
      Next
    End If
  End Sub

#End Region 'Methods To Support General Implementations

End Class 'PropaneGeneratorOption
