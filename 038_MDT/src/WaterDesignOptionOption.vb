Imports Common
Imports Common.Exceptions
Imports DRANONO

''' <summary>
''' Defines an Option for installing a Design Option in the form of a Realization (as a WaterNetworkDesignOptionRealizationSuboption)
''' created from an WaterNetworkDesignOption within this
''' Water Design Option Option.
''' </summary>
''' <remarks></remarks>
<Util.TypeNameAttribute("water network design option technology option")>
Public Class WaterDesignOptionOption
  Inherits ModelTechnologyOption

  ''' <summary>
  ''' An xml tag for the design option id
  ''' </summary>
  ''' <remarks></remarks>
  Private Const DES_OPT_ID_TAG As String = "DesignOptionID"

  ''' <summary>
  ''' The design option that this Option wraps
  ''' </summary>
  ''' <remarks></remarks>
  Private _desOpt As WaterNetworkDesignOption

  ''' <summary>
  ''' Resolve data class for deserializing this entity.
  ''' </summary>
  ''' <remarks></remarks>
  Protected _resDat As WaterDesignOptionOption.ResolveData

  ''' <summary>
  ''' Holds the design option ID read during deserialization until references are resolved.
  ''' </summary>
  Protected Class ResolveData
    Property DesOptID As Guid
  End Class

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of WaterDesignOptionOption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Convenience property for the WaterNetwork being designed
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property WaterNetwork As WaterNetwork
    Get
      ' CType throws InvalidCastException when the model is not a WaterNetwork.
      Return CType(myModel, WaterNetwork)
    End Get
  End Property

  ''' <summary>
  ''' The WaterNetworkDesignOption this wraps
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property DesignOption As WaterNetworkDesignOption
    Get
      Return _desOpt
    End Get
  End Property

  Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As WaterNetworkRealization)
    ' Installation is delegated to the suboption's realization. GetSuboption rejects other
    ' suboption types with ApplicationError, and the suboption must hold a realization.
    Me.GetSuboption(Of WaterDesignOptionOption, WaterDesignOptionRealizationSuboption)(Me, subOpt).Realization.Install(into)
  End Sub

  Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
    Dim this_subOpt As WaterDesignOptionRealizationSuboption = TryCast(subOpt, WaterDesignOptionRealizationSuboption)
    ' Only a WaterDesignOptionRealizationSuboption carries a realization to price, so other
    ' types are rejected. ComputeVolume and ComputeWeight below follow the same rule.
    If TypeOf subOpt IsNot WaterDesignOptionRealizationSuboption Then Throw New ApplicationError("A WaterDesignOptionOption was asked to compute purchase cost for a non WaterDesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")
    Return this_subOpt.Realization.ComputePurchaseCost()
  End Function

  Public Overrides Function ComputeVolume(subOpt As ModelTechnologySuboption) As Double
    Dim this_subOpt As WaterDesignOptionRealizationSuboption = TryCast(subOpt, WaterDesignOptionRealizationSuboption)
    If TypeOf subOpt IsNot WaterDesignOptionRealizationSuboption Then Throw New ApplicationError("A WaterDesignOptionOption was asked to compute volume for a non WaterDesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")
    Return this_subOpt.Realization.ComputeVolume()
  End Function

  Public Overrides Function ComputeWeight(subOpt As ModelTechnologySuboption) As Double
    Dim this_subOpt As WaterDesignOptionRealizationSuboption = TryCast(subOpt, WaterDesignOptionRealizationSuboption)
    If TypeOf subOpt IsNot WaterDesignOptionRealizationSuboption Then Throw New ApplicationError("A WaterDesignOptionOption was asked to compute weight for a non WaterDesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")
    Return this_subOpt.Realization.ComputeWeight()
  End Function

  ''' <summary>
  ''' Overridden to clone this WaterDesignOptionOption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterDesignOptionOption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
    ' Cloning is allowed only into a WaterNetwork model. Any other model raises
    ' ApplicationError.
    Dim copyGrid = TryCast(forModel, WaterNetwork)
    If copyGrid Is Nothing Then
      Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & forModel.GetTypeAndIDString & " which is not a Water")
    Else
      Return New WaterDesignOptionOption(Me, copyGrid, copyUID)
    End If
  End Function

  ''' <summary>
  ''' Convenience function for getting a suboption of a given type consistently.
  ''' </summary>
  ''' <typeparam name="SuboptT"></typeparam>
  ''' <param name="subOpt"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Protected Function GetSuboption(Of OptionT As Common.Entities.IEntity, SuboptT As ModelTechnologySuboption)(opt As OptionT, subOpt As ModelTechnologySuboption) As SuboptT
    ' SuboptT is constrained to ModelTechnologySuboption, a reference type, as TryCast requires.
    ' A failed cast throws, so callers never receive Nothing.
    Dim mySubOpt As SuboptT = TryCast(subOpt, SuboptT)
    If mySubOpt Is Nothing Then Throw New ApplicationError("A " & opt.TypeName & " was asked to install a non " & GetType(SuboptT).Name & " (Type was " & subOpt.GetType.Name & ").")
    Return mySubOpt
  End Function

  ''' <summary>
  ''' Constructor.
  ''' NOTE: Does not set the design option which must be done in derived class or later.
  ''' </summary>
  ''' <param name="forGrid"></param>
  ''' <remarks></remarks>
  Public Sub New(forGrid As WaterNetwork)
    ' An empty string ID is used because no design option is known yet.
    MyBase.New(forGrid, "")
    ' Set in both non-copy constructors.
    Me.IsSingleUpdate = True
  End Sub

  ''' <summary>
  ''' Constructor.
  ''' </summary>
  ''' <param name="forGrid"></param>
  ''' <param name="forDesOpt"></param>
  ''' <remarks></remarks>
  Public Sub New(forGrid As WaterNetwork, forDesOpt As WaterNetworkDesignOption)
    ' forDesOpt must not be Nothing, because its StringID becomes this option's ID.
    MyBase.New(forGrid, forDesOpt.StringID)
    _desOpt = forDesOpt
    Me.IsSingleUpdate = True
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forGrid"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterDesignOptionOption, forGrid As WaterNetwork, Optional copyUID As Boolean = True)
    MyBase.New(copy, forGrid, copyUID)
    ' The design option reference is shared with the source, not duplicated.
    _desOpt = copy._desOpt
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterDesignOptionOption, Optional copyUID As Boolean = True)
    ' Uses the source's model, so the copy belongs to the same water network.
    Me.New(copy, CType(copy.Model, WaterNetwork), copyUID)
  End Sub

End Class
