' Is a design option for one switch in a microgrid. Install hands the chosen switch specification
' to a shared helper, along with callbacks that remove the switch or assign its specification.
' Purchase cost accepts only a switch specification suboption. After deserialization,
' ResolveAllReferences finds the switch again by ID in the microgrid's switches.
Option Explicit On

Imports DRANONO
Imports Common.Entities
Imports MDT.UtilFuncs

<Common.Util.TypeName("switch design option")>
Public Class SwitchOption
  Inherits MicrogridEntityOption(Of Switch)

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SwitchOption)(Me, "Name")
    End Get
  End Property

  Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
    ' The first lambda removes the switch from the realization, and the second sets the switch's
    ' specification.
    InstallMicrogridEntitySpec(Of Switch, SwitchOption, SwitchSpec)(Entity, Me, subOpt, into,
                                                                     Sub(b, ent) b.RemoveSwitch(ent),
                                                                     Sub(b, ent, spec) b.SwitchSpecification(ent) = spec)
  End Sub

  Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
    Dim spSubOpt = TryCast(subOpt, SpecificationSuboption(Of SwitchSpec))
    ' Any other suboption type causes an error instead of a cost of zero.
    If spSubOpt Is Nothing Then Throw New Common.Exceptions.ApplicationError(
      "A SwitchOption was asked to compute purchase cost for a non SpecificationSuboption(Of SwitchSpec) (Type was " & subOpt.GetType().Name & ").")
    Return ComputeCapitalCost(Entity, spSubOpt.Specification)
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' If the lookup fails, _resDat stays non-null and the switch remains unset.
    If _resDat IsNot Nothing Then
      Dim sw As Switch = Nothing
      If Me.Microgrid.Switches.TryGetItem(_resDat.EntityID, sw) Then
        SetEntity(sw)
        _resDat = Nothing
      End If
    End If
  End Sub

#Region " Constructors "

  Public Sub New(forGrid As Microgrid)
    MyBase.New(forGrid, Nothing)
  End Sub

  Public Sub New(forGrid As Microgrid, forSwitch As Switch)
    MyBase.New(forGrid, forSwitch)
  End Sub

  'Copy constructor
  Public Sub New(copy As SwitchOption, Optional copyUID As Boolean = True)
    Me.New(copy, copy.Model, copyUID)
  End Sub

  Public Sub New(copy As SwitchOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forGrid, copyUID)
  End Sub

#End Region 'Constructors

#Region " IEntity Implementation "

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New SwitchOption(Me, copyUID)
  End Function

  ''' <summary>
  ''' Rejects any model that is not a Microgrid before building the copy for it.
  ''' </summary>
  Public Overloads Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
    Dim forGrid = TryCast(forModel, Microgrid)
    If forGrid Is Nothing Then Throw New Common.Exceptions.ApplicationError(
      "Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
    Return New SwitchOption(Me, forGrid, copyUID)
  End Function

#End Region 'IEntity Implementation

End Class
