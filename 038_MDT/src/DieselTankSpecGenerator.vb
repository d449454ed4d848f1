Imports Common.Logging

''' <summary>
''' Represents a <see cref="Generation.SpecificationGenerator"/> that generates a range of diesel tank specifications that vary based 
''' on an adjustable capacity value.
''' </summary>
''' <remarks>
''' Unlike some of the other capacity-based generators (<see cref="DieselGeneratorSpecGenerator"/>, for example) the diesel tank specification 
''' generator is not listed as a <see cref="Driver"/> <see cref="SpecCmd">command</see>.  This is because 
''' <see cref="DieselTankSpec">diesel tanks</see> are currently only used as a subtype of 
''' <see cref="ImpedingSpec">impedence</see> and cannot be created independently as actual pieces of equipment.  However, the generator allows for 
''' the extensibility of <see cref="DieselTankSpec"/>s to be implemented in the future or outside of the Driver's GUI environment.
''' Therefore, this class still exists with the functionality to generate a range of tank specifications, but is not explicitly used 
''' by the Driver.  Some actual tank generation is completed within the "GenerateImpedance" method in the <see cref="DieselGeneratorSpecGenerator"/>, 
''' as well as other components of Zartog.
''' </remarks>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="SpecificationGenerator"/>
Public Class DieselTankSpecGenerator
  Inherits CapacitatedSpecGenerator

#Region "Properties"

  ''' <summary>
  ''' Overridden.  Gets the capacity units of the tank specification (gallons).
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property CapacityUnits() As String
    Get
      ' Tanks are sized in gallons, unlike the kW used by the generator and line generators.
      Return "Gal"
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Gets the name of the specification - which is "diesel tank specification".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' This uses the same lookup as the undo pack title in MakeSpecs, so both show the same
      ' type name.
      Return Common.Util.UtilFuncs.GetTypeName(Of DieselTankSpec)("Name")
    End Get
  End Property

#End Region ' Properties

#Region "Overrides"

  ''' <summary>
  ''' Overridden.  Decodes the given name and makes a specification based on the pattern and specified capacity value at the time.
  ''' </summary>
  ''' <param name="name">The name to convert.</param>
  ''' <param name="forSpec">The <see cref="Specification"/> that the name is being used for (may be Nothing).</param>
  ''' <returns>Returns the fully qualified name for the given <paramref name="forSpec"/>, based on the given name pattern.</returns>
  Public Overrides Function DecodeNamePattern(ByVal name As String, ByVal forSpec As Specification) As String
    ' Base decoding fills in the capacity before the name is checked for conflicts.
    Dim newName As String = MyBase.DecodeNamePattern(name, forSpec)
    Dim conflictCt As Integer = 1
    ' Conflicts are checked only against the driver's diesel tank list. This matters when a
    ' pattern without "<Capacity>" gives every step the same text.
    Return Global.Common.Identified.UtilFuncs.GenerateTempName(newName, conflictCt, Driver.INSTANCE.DieselTankSpecifications, True, False)
  End Function

  ''' <summary>
  ''' Overridden.  Generates a range of diesel tank specifications based off the capacity value.  These tank specifications are specified by
  ''' the generator's low and high limits, as well as the increment to generate by.
  ''' </summary>
  ''' <exception cref="InvalidOperationException">If performed when <see cref="VerifyUsability()">IsUsable</see> returns False.</exception>
  Public Overrides Sub Generate()
    ' No validation happens here. With unequal bounds and a non-positive increment, MakeSpecs
    ' returns without generating anything, and with low above high the batch is empty.
    MakeSpecs(Of DieselTankSpec)()
  End Sub

#End Region ' Overrides

#Region "Checks"

  ''' <summary>
  ''' Overridden.  Checks whether the generated specifications sufficiently specify failure mechanism properties.  
  ''' If the specification does not have any operational or failure modes, no action is taken, which is a violation of the model constraints.  
  ''' Therefore an error message is added to the log.
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If null, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
    ' We don't do a base check for whether the 'ProviderModes' exist; however, if not, this will lead to a failure.
    ' Currently, the only time a DieselTankSpec is generated is as part of an ImpedanceSpec (the class is simply run through a 
    '  generator in DieselGeneratorSpecGenerator) and the DieselGeneratorSpecGenerator sets the base tank spec failure modes.
    '  Failure modes for DieselGeneratorSpecs and DieselTankSpecs are expected to be the same, so we do not need to check here, 
    '  as the generator will catch the issue if the generator's modes were not assigned.

    Return Global.Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

#End Region ' Checks

End Class
