''' <summary>
''' Represents a <see cref="Generation.CapacitatedSpecGenerator"/> that generates a range of <see cref="HydroGeneratorSpec">hydro generator specifications</see> 
''' that vary based on an adjustable capacity value.
''' </summary>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="GeneratorSpecGenerator"/>
''' <seealso cref="LineSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
Public Class HydroGeneratorSpecGenerator
  Inherits GeneratorSpecGenerator

#Region "Properties"

  ''' <summary>
  ''' Gets the name of the specification - which is "hydro generator specification".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' This is the same lookup MakeSpecs uses for the undo pack title, so the two names agree.
      Return Global.Common.Util.UtilFuncs.GetTypeName(Of HydroGeneratorSpec)("Name")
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
    ' Names are checked against the driver's hydro generator list, not the lists of other
    ' generator types.
    Return Global.Common.Identified.UtilFuncs.GenerateTempName(newName, conflictCt, Driver.INSTANCE.HydroGeneratorSpecifications, True, False)
  End Function

  ''' <summary>
  ''' Overridden.  Generates a range of hydro generator specifications based off the capacity value.  These generator specifications are specified by
  ''' the generator's low and high limits, as well as the increment to generate by.
  ''' </summary>
  ''' <exception cref="InvalidOperationException">If performed when <see cref="VerifyUsability()">IsUsable</see> returns False.</exception>
  Public Overrides Sub Generate()
    ' HydroGeneratorSpec needs a public parameterless constructor to meet the New constraint of
    ' MakeSpecs. Bad settings produce an empty batch rather than an error.
    MakeSpecs(Of HydroGeneratorSpec)()
  End Sub

#End Region ' Overrides

End Class ' HydroGeneratorSpecGenerator
