Imports Common
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Option standing for a whole saved design variant. Cost, volume, weight and install are all
''' delegated to the realization held by the suboption.
''' </summary>
<TypeNameAttribute("microgrid design option")>
Public Class MicrogridDesignOptionOption : Inherits ModelTechnologyOption

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridDesignOptionOption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' The microgrid to which this option can be installed
  ''' </summary>
  Public ReadOnly Property Microgrid As Microgrid
    Get
      Return myModel
    End Get
  End Property

  ''' <summary>
  ''' The design option into which this option can be associated with correspondant design option realizations
  ''' </summary>
  Public ReadOnly Property DesignOption As MicrogridDesignOption
    Get
      Return _desOpt
    End Get
  End Property

  ''' <inheritdoc/>
  Public Overrides Sub Install(subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization)
    ' A suboption of another type throws ApplicationError; the whole realization, not a single
    ' spec, is installed into the target.
    GetSuboption(Of MicrogridDesignOptionOption, MicrogridDesignOptionRealizationSuboption)(Me, subOpt).Realization.Install(into)
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function ComputePurchaseCost(subOpt As DRANONO.ModelTechnologySuboption) As Decimal
    Dim desSub As MicrogridDesignOptionRealizationSuboption = TryCast(subOpt, MicrogridDesignOptionRealizationSuboption)
    ' A Nothing subOpt fails the TypeOf test and then throws from subOpt.GetType() while the
    ' message is built.
    If TypeOf (subOpt) IsNot MicrogridDesignOptionRealizationSuboption Then Throw New ApplicationError("A MicrogridDesignOptionOption was asked to compute purchase cost for a non MicrogridDesignOptionRealizationSuboption (Type  was " & subOpt.GetType().Name & ").")
    Return desSub.Realization.ComputePurchaseCost
  End Function

  ''' <inheritdoc/>
  Public Overrides Function ComputeVolume(subOpt As DRANONO.ModelTechnologySuboption) As Double
    Dim desSub As MicrogridDesignOptionRealizationSuboption = TryCast(subOpt, MicrogridDesignOptionRealizationSuboption)
    ' Same type rule as ComputePurchaseCost.
    If TypeOf (subOpt) IsNot MicrogridDesignOptionRealizationSuboption Then Throw New ApplicationError("A MicrogridDesignOptionOption was asked to compute volume for a non MicrogridDesignOptionRealizationSuboption (Type was " & subOpt.GetType().Name & ").")
    Return desSub.Realization.ComputeVolume
  End Function

  ''' <inheritdoc/>
  Public Overrides Function ComputeWeight(subOpt As DRANONO.ModelTechnologySuboption) As Double
    Dim desSub As MicrogridDesignOptionRealizationSuboption = TryCast(subOpt, MicrogridDesignOptionRealizationSuboption)
    ' Same type rule as ComputePurchaseCost.
    If TypeOf (subOpt) IsNot MicrogridDesignOptionRealizationSuboption Then Throw New ApplicationError("A MicrogridDesignOptionOption was asked to compute weight for a non MicrogridDesignOptionRealizationSuboption (Type was " & subOpt.GetType().Name & ").")
    Return desSub.Realization.ComputeWeight
  End Function

#End Region 'Instance Properties and Methods

#Region "Instance Variables and Data"

  ''' <summary>The design option into which this option can be associated with correspondant realizations</summary>
  Private _desOpt As MicrogridDesignOption

#End Region 'Instance Variables and Data

#Region "Constructors and Generators"

  ''' <summary>
  ''' A constructor for a microgrid design option option.
  ''' </summary>
  ''' <param name="forGrid">The microgrid to which this option belongs.</param>
  Public Sub New(forGrid As Microgrid)
    ' Used when no design option is known yet, as before Deserialize; _desOpt stays Nothing
    ' until ResolveAllReferences finds it.
    MyBase.New(forGrid, Nothing)
    IsSingleUpdate = True
  End Sub

  ''' <summary>
  ''' A constructor for a microgrid design option option.
  ''' </summary>
  ''' <param name="forGrid">The microgrid to which this option belongs.</param>
  ''' <param name="forDesOpt">The design option into which this option is being installed.</param>
  Public Sub New(forGrid As Microgrid, forDesOpt As MicrogridDesignOption)
    ' The option takes the design option's StringID as its name.
    MyBase.New(forGrid, forDesOpt.StringID)
    _desOpt = forDesOpt
    IsSingleUpdate = True
  End Sub

  ''' <summary>
  ''' A copy constructor for a microgrid design option option.  This constructor provides the capability to copy this object into another microgrid.
  ''' </summary>
  ''' <param name="copy">The microgrid design option option to be copied.</param>
  ''' <param name="forGrid">The microgrid into which this option is being copied.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As MicrogridDesignOptionOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forGrid, copyUID)
    ' The design option object is shared with the copy, not cloned for forGrid.
    _desOpt = copy._desOpt
  End Sub

  ''' <summary>
  ''' A copy constructor for a microgrid design option option.
  ''' </summary>
  ''' <param name="copy">The microgrid design option option to be copied.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As MicrogridDesignOptionOption, Optional copyUID As Boolean = True)
    Me.New(copy, copy.Model, copyUID)
  End Sub

#End Region ' Constructors and Generators

#Region "Methods To Support General Implementations"

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New MicrogridDesignOptionOption(Me, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As DRANONO.IModelEntity
    Dim mg As Microgrid = TryCast(forModel, Microgrid)
    ' Only a Microgrid target is accepted, since DesignOption lookup and the Microgrid property
    ' depend on it.
    If mg Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
    Return New MicrogridDesignOptionOption(Me, mg, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Only the design option's GUID is saved, with Guid.Empty standing for none.
    into.AddGuid(DES_OPT_ID_TAG, If(_desOpt Is Nothing, Guid.Empty, _desOpt.GUID))
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The design option is looked up later in ResolveAllReferences; only its GUID is kept here.
    _resDat = New ResolveData() With {
      .DesOptID = from.ExtractGuid(DES_OPT_ID_TAG, StringID)
      }
    IsSingleUpdate = True
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' The lookup is in this option's own microgrid. When it fails, _resDat is kept so a later
    ' call can try again.
    If _resDat IsNot Nothing AndAlso Microgrid.DesignOptions.TryGetItem(_resDat.DesOptID, _desOpt) Then
      _resDat = Nothing
    End If
  End Sub

#End Region 'Methods To Support General Implementations

#Region "Helper Methods"

  ''' <summary>
  ''' Get the suboption from the given generic suboption, throwing an exception if it cannot be cast
  ''' </summary>
  Protected Function GetSuboption(Of OptionT As IEntity, SuboptT As DRANONO.ModelTechnologySuboption)(opt As OptionT, subOpt As DRANONO.ModelTechnologySuboption) As SuboptT
    ' Instance copy of the shared helper in ModelEntityOptionBase, which this class does not
    ' inherit from.
    Dim tmoSub As SuboptT = TryCast(subOpt, SuboptT)
    If tmoSub Is Nothing Then Throw New ApplicationError("A " & opt.TypeName & " was asked to install a non " & GetType(SuboptT).Name & " (Type was " & subOpt.GetType().Name & ").")
    Return tmoSub
  End Function

#End Region 'Helper Methods

#Region "ResolveData"
  ''' <summary>
  ''' Archive key for the design option GUID; changing it stops saved links from being read back.
  ''' </summary>
  Private Const DES_OPT_ID_TAG As String = "DesignOptionID"

  Protected Class ResolveData
    Public Property DesOptID As Guid
  End Class

  Protected _resDat As ResolveData
#End Region 'ResolveData

End Class 'MicrogridDesignOptionOption
