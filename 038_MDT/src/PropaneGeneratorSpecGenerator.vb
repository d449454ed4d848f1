''' <summary>
''' Represents a <see cref="Generation.SpecificationGenerator"/> that generates a range of <see cref="PropaneGeneratorSpec">propane generator specifications</see> 
''' that vary based on an adjustable capacity value.
''' </summary>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="GeneratorSpecGenerator"/>
''' <seealso cref="LineSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
Public Class PropaneGeneratorSpecGenerator
  Inherits GeneratorSpecGenerator

#Region "Properties"

  ''' <summary>
  ''' Overridden.  Gets the name of the specification - which is "propane generator specification".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' This is the same type name lookup that MakeSpecs uses for the undo pack title.
      Return Global.Common.Util.UtilFuncs.GetTypeName(Of PropaneGeneratorSpec)("Name")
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
    ' Names are compared with the driver's propane generator list only.
    Return Global.Common.Identified.UtilFuncs.GenerateTempName(newName, conflictCt, Driver.INSTANCE.PropaneGeneratorSpecifications, True, False)
  End Function

  ''' <summary>
  ''' Overridden.  Generates a range of propane generator specifications based off the capacity value.  These generator specifications are specified by
  ''' the generator's low and high limits, as well as the increment to generate by.
  ''' </summary>
  ''' <exception cref="InvalidOperationException">If performed when <see cref="VerifyUsability()">IsUsable</see> returns False.</exception>
  Public Overrides Sub Generate()
    ' PropaneGeneratorSpec has a public parameterless constructor, which the New constraint of
    ' MakeSpecs requires. Each spec starts unnamed.
    MakeSpecs(Of PropaneGeneratorSpec)()
  End Sub

#End Region ' Overrides

End Class
