Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Abstract base for every technology option. Subclasses must supply purchase cost, volume and
''' weight for a suboption. Each install target needs its own override; the ones left unoverridden
''' throw.
''' </summary>
<TypeNameAttribute("technology option")>
Public MustInherit Class ModelTechnologyOption : Inherits DRANONO.ModelTechnologyOption

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of ModelTechnologyOption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Computes the total purchase cost of this technology option.  The behaviour of this method is overridden for relevant Technologies
  ''' </summary>
  ''' <param name="subOpt">A technology suboption to the given technology option.</param>
  ''' <returns>The purchase cost of the given technology suboption under this option.</returns>
  Public MustOverride Function ComputePurchaseCost(subOpt As DRANONO.ModelTechnologySuboption) As Decimal

  ''' <summary>
  ''' Computes the total volume of this technology option.  The behaviour of this method is overridden for relevant Technologies
  ''' </summary>
  ''' <param name="subOpt">A technology suboption to the given technology option.</param>
  ''' <returns>The total volume of the given technology suboption under this option.</returns>
  Public MustOverride Function ComputeVolume(subOpt As DRANONO.ModelTechnologySuboption) As Double

  ''' <summary>
  ''' Computes the total weight of this technology option.  The behaviour of this method is overridden for relevant Technologies
  ''' </summary>
  ''' <param name="subOpt">A technology suboption to the given technology option.</param>
  ''' <returns>The total weight of the given technology suboption under this option.</returns>
  Public MustOverride Function ComputeWeight(subOpt As DRANONO.ModelTechnologySuboption) As Double

  ''' <summary>
  ''' Installs the technology associated with this option and the given subOpt into the given realization.
  ''' </summary>
  ''' <param name="subOpt">The suboption used to determine which parameters to install</param>
  ''' <param name="into">The realization into which to install these parameters.</param>
  Public Overridable Sub Install(subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization)
    ' GetType is not overridable, so MyBase.GetType() still returns the runtime type and the
    ' message names the concrete subclass that lacks this override.
    Throw New ApplicationError("Install into microgrid realization has not been implemented by type " & MyBase.GetType().Name & ".")
  End Sub

  ''' <summary>
  ''' Installs the technology associated with this option and the given subOpt into the given realization.
  ''' </summary>
  ''' <param name="subOpt">The suboption used to determine which parameters to install</param>
  ''' <param name="into">The realization into which to install these parameters.</param>
  Public Overridable Sub Install(subOpt As DRANONO.ModelTechnologySuboption, into As WaterNetworkRealization)
    ' An option that only targets microgrids can leave this unoverridden; asking it to install
    ' into a water network then throws instead of doing nothing.
    Throw New ApplicationError("Install into water network realization has not been implemented by type " & MyBase.GetType().Name & ".")
  End Sub

#End Region 'Instance Properties and Methods

#Region "Constructors"

  ''' <summary>
  ''' The name defaults to an empty string when none is given.
  ''' </summary>
  Public Sub New(forMod As DRANONO.Model, Optional name As String = "")
    MyBase.New(forMod, name)
  End Sub
  ''' <summary>
  ''' A copy constructor for a model technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="forMod">The model into which this option is being copied.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As ModelTechnologyOption, forMod As DRANONO.Model, Optional copyUID As Boolean = True)
    ' copyUID defaults to True here, so a copy keeps the source's identity unless the caller
    ' asks otherwise.
    MyBase.New(copy, forMod, copyUID)
  End Sub

  ''' <summary>
  ''' A copy constructor for a model technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies the UID from copy as well.</param>
  Public Sub New(copy As ModelTechnologyOption, Optional copyUID As Boolean = True)
    ' Copies into the same model as the source.
    Me.New(copy, copy.Model, copyUID)
  End Sub

#End Region 'Constructors

End Class 'ModelTechnologyOption
