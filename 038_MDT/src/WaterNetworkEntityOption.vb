Imports Common
Imports Common.Exceptions
Imports DRANONO

''' <summary>
''' Defines generic technology option for Water Network entities (e.g. Pipes). 
''' </summary>
''' <typeparam name="EntityT">The type of the Water Network entity</typeparam>
''' <remarks></remarks>
<Util.TypeNameAttribute("water network entity option")>
Public MustInherit Class WaterNetworkEntityOption(Of EntityT As Common.Entities.IEntity)
  Inherits ModelEntityOption(Of EntityT)

  ''' <summary>
  ''' A verbose type for this option
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of WaterNetworkEntityOption(Of EntityT))(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Convenience property for the water network.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property WaterNetwork As WaterNetwork
    Get
      ' CType throws InvalidCastException when the option's model is not a WaterNetwork.
      Return CType(myModel, WaterNetwork)
    End Get
  End Property

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="forWN"></param>
  ''' <param name="forEnt"></param>
  ''' <remarks></remarks>
  Public Sub New(forWN As WaterNetwork, forEnt As EntityT, Optional sid As String = Nothing)
    ' sid is Nothing unless given, and is passed to the base as is.
    MyBase.New(forWN, forEnt, sid)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterNetworkEntityOption(Of EntityT), Optional copyUID As Boolean = True)
    ' The copy stays in the source's water network.
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forWN"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterNetworkEntityOption(Of EntityT), forWN As WaterNetwork, Optional copyUID As Boolean = True)
    MyBase.New(copy, forWN, copyUID)
  End Sub

End Class

''' <summary>
''' Option for a Water pipe to provide water flow along an edge between two nodes.
''' </summary>
''' <remarks></remarks>
Public Class WaterPipeOption
  Inherits WaterNetworkEntityOption(Of WaterPipe)

  Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As WaterNetworkRealization)
    ' The shared helper is given both how to remove the pipe from the design and how to set its
    ' specification.
    ModelEntityOptionBase.InstallWaterNetworkEntitySpec(Of WaterPipe, WaterPipeOption, WaterPipeSpec)(Entity, Me, subOpt, into, Sub(n, ent) n.RemovePipe(ent),
                                                           Sub(n, ent, spec) n.PipeSpecification(ent) = spec)
  End Sub
  Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
    ' Any SpecificationSuboption of WaterPipeSpec is accepted. Other suboption types raise
    ' ApplicationError instead of yielding a cost.
    Dim this_subOpt As SpecificationSuboption(Of WaterPipeSpec) = TryCast(subOpt, SpecificationSuboption(Of WaterPipeSpec))
    If this_subOpt Is Nothing Then Throw New ApplicationError("A WaterPipeOption was asked to compute purchase cost for a non SpecificationSuboption(Of WaterPipeSpec) (Type was " & subOpt.GetType.Name & ").")
    ' The cost combines the pipe being installed with the chosen specification.
    Return UtilFuncs.ComputeCapitalCost(Of WaterPipeSpec)(Entity, this_subOpt.Specification)
  End Function

  ''' <summary>
  ''' Overridden to clone this WaterPipeOption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterPipeOption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
    ' Pipe options may only be cloned into a WaterNetwork model. Any other model raises
    ' ApplicationError.
    Dim copyGrid = TryCast(forModel, WaterNetwork)
    If copyGrid Is Nothing Then
      Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & forModel.GetTypeAndIDString & " which is not a WaterNetwork")
    Else
      Return New WaterPipeOption(Me, copyGrid, copyUID)
    End If
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim pipe As WaterPipe = Nothing
      ' The pipe is found by entity ID in this option's own water network. On a miss _resDat is
      ' kept and the reference stays pending.
      If WaterNetwork.Pipes.TryGetItem(_resDat.EntityID, pipe) Then
        SetEntity(pipe)
        _resDat = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="forWN"></param>
  ''' <remarks></remarks>
  Public Sub New(forWN As WaterNetwork, forPipe As WaterPipe)
    ' The option's string ID is derived from the pipe by the shared helper.
    MyBase.New(forWN, forPipe, ModelEntityOptionBase.MakeWaterNetworkOptionStringID(forPipe))
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterPipeOption, Optional copyUID As Boolean = True)
    ' Keeps the source's water network for the copy.
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forWN"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterPipeOption, forWN As WaterNetwork, Optional copyUID As Boolean = True)
    MyBase.New(copy, forWN, copyUID)
  End Sub

End Class
