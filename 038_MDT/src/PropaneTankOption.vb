' Offers one of a microgrid's propane tanks as a design choice. Install passes the tank and the
' chosen specification suboption to a shared microgrid installer, and ComputePurchaseCost prices
' the tank under that suboption's specification. The Clone overloads and copy constructors rebuild
' the option for the same Microgrid or for another one. After deserialization,
' ResolveAllReferences has to run before the tank is usable, because the entity is only matched by
' its ID against the grid's PropaneTanks.
Imports Common
Imports Common.Exceptions
Imports DRANONO

''' <summary>
''' Option for installing a propane storage device.
''' </summary>
''' <remarks></remarks>
<Util.TypeNameAttribute("propane tank design option")>
Public Class PropaneTankOption
  Inherits MicrogridEntityOption(Of PropaneTank)

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of PropaneTankOption)(Me, "Name")
    End Get
  End Property

  Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
    ' Passes the shared helper the two tank-specific actions it needs on a MicrogridRealization:
    ' removing this tank, and assigning a specification to it.
    ModelEntityOptionBase.InstallMicrogridEntitySpec(Of PropaneTank, PropaneTankOption, PropaneTankSpec)(Entity, Me, subOpt, into, Sub(n, ent) n.RemovePropaneTank(ent),
                                                           Sub(n, ent, spec) n.PropaneTankSpecification(ent) = spec)
  End Sub
  Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
    ' Any SpecificationSuboption(Of PropaneTankSpec) is accepted, PropaneTankSpecSuboption
    ' included. Anything else raises an ApplicationError that names its runtime type.
    Dim this_subOpt As SpecificationSuboption(Of PropaneTankSpec) = TryCast(subOpt, SpecificationSuboption(Of PropaneTankSpec))
    If this_subOpt Is Nothing Then Throw New ApplicationError("A PropaneTankOption was asked to compute purchase cost for a non SpecificationSuboption(Of PropaneTankSpec) (Type was " & subOpt.GetType.Name & ").")
    Return UtilFuncs.ComputeCapitalCost(Of PropaneTankSpec)(Entity, this_subOpt.Specification)
  End Function

  ''' <summary>
  ''' Overridden to clone this PropaneTankOption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New PropaneTankOption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
    ' Only a Microgrid can host the copy. Any other model raises an ApplicationError rather than
    ' returning Nothing.
    Dim copyGrid = TryCast(forModel, Microgrid)
    If copyGrid Is Nothing Then
      Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & forModel.GetTypeAndIDString & " which is not a Microgrid")
    Else
      Return New PropaneTankOption(Me, copyGrid, copyUID)
    End If
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim tank As PropaneTank = Nothing
      ' If the ID is not found, _resDat stays set and the entity reference remains pending.
      If Microgrid.PropaneTanks.TryGetItem(_resDat.EntityID, tank) Then
        SetEntity(tank)
        _resDat = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="forGrid"></param>
  ''' <remarks></remarks>
  Public Sub New(forGrid As Microgrid)
    ' Entity is left as Nothing here, to be set later, for instance by SetEntity in
    ' ResolveAllReferences.
    MyBase.New(forGrid, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="forGrid"></param>
  ''' <param name="forTrans"></param>
  ''' <remarks></remarks>
  Public Sub New(forGrid As Microgrid, forTrans As PropaneTank)
    MyBase.New(forGrid, forTrans, Nothing)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forGrid"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As PropaneTankOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forGrid, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As PropaneTankOption, Optional copyUID As Boolean = True)
    ' Clone defaults copyUID to False, but these copy constructors default to copying the UID.
    ' CType throws if the source's model is not a Microgrid.
    Me.New(copy, CType(copy.Model, Microgrid), copyUID)
  End Sub

End Class
