''' <summary>
''' Represents a <see cref="Generation.SpecificationGenerator"/> that generates a range of <see cref="NaturalGasGeneratorSpec">natural gas generator specifications</see> 
''' that vary based on an adjustable capacity value.
''' </summary>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="GeneratorSpecGenerator"/>
''' <seealso cref="LineSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
Public Class NaturalGasGeneratorSpecGenerator
  Inherits GeneratorSpecGenerator

#Region "Properties"

  ''' <summary>
  ''' Overridden.  Gets the name of the specification - which is "natural gas generator specification".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' This matches the type name used in the undo pack title built by MakeSpecs.
      Return Global.Common.Util.UtilFuncs.GetTypeName(Of NaturalGasGeneratorSpec)("Name")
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
    Dim newName As String = MyBase.DecodeNamePattern(name, forSpec)
    Dim conflictCt As Integer = 1
    ' Names are checked against the driver's natural gas generator list, so a name used by
    ' another generator type does not count as a conflict here.
    Return Global.Common.Identified.UtilFuncs.GenerateTempName(newName, conflictCt, Driver.INSTANCE.NaturalGasGeneratorSpecifications, True, False)
  End Function

  ''' <summary>
  ''' Overridden.  Generates a range of natural gas generator specifications based off the capacity value.  These generator specifications are specified by
  ''' the generator's low and high limits, as well as the increment to generate by.
  ''' </summary>
  ''' <exception cref="InvalidOperationException">If performed when <see cref="VerifyUsability()">IsUsable</see> returns False.</exception>
  Public Overrides Sub Generate()
    ' Bad settings are not rejected here. A non-positive increment with unequal bounds, or low
    ' above high, simply yields no specs.
    MakeSpecs(Of NaturalGasGeneratorSpec)()
  End Sub

#End Region ' Overrides

End Class ' NaturalGasGeneratorSpecGenerator
