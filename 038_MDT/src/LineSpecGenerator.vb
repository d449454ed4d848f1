''' <summary>
''' Represents a <see cref="Generation.SpecificationGenerator"/> that generates a range of <see cref="LineSpec">line specifications</see> that vary based 
''' on an adjustable capacity value.
''' </summary>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="GeneratorSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
Public Class LineSpecGenerator
  Inherits CapacitatedImpedingSpecGenerator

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
    ' Conflicts are checked against the driver's line list. A pattern without "<Capacity>" would
    ' give every step the same decoded text.
    Return Global.Common.Identified.UtilFuncs.GenerateTempName(newName, conflictCt, Driver.INSTANCE.LineSpecifications, True, False)
  End Function

  ''' <summary>
  ''' Overridden.  Gets the capacity units of the line specification (kilowatts).
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property CapacityUnits() As String
    Get
      ' Line capacity uses kW, the same unit the generator specs use.
      Return "kW"
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Gets the name of the specification - which is "line specification".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' The name comes from the spec class, matching the undo pack title MakeSpecs builds for
      ' this batch.
      Return Global.Common.Util.UtilFuncs.GetTypeName(Of LineSpec)("Name")
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Generates a range of line specifications based off the capacity value.  These line specifications are specified by
  ''' the generator's low and high limits, as well as the increment to generate by.
  ''' </summary>
  ''' <exception cref="InvalidOperationException">If performed when <see cref="VerifyUsability()">IsUsable</see> returns False.</exception>
  Public Overrides Sub Generate()
    ' Invalid settings are not checked here. MakeSpecs returns early on a non-positive increment
    ' with unequal bounds and loops zero times when low is above high.
    MakeSpecs(Of LineSpec)()
  End Sub

#End Region ' Overrides

End Class
