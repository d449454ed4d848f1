Imports Common.Util
Imports Common.Entities
Imports Common.Serialization
Imports Common.Identified
Imports Common.Logging

''' <summary>Encapsulates the strategy for Generating components representing 
''' solar generators.</summary>
''' <remarks></remarks>
Public Class SolarGeneratorSpecGenerator
  Inherits GeneratorSpecGenerator

#Region "Public Interface"

  Public Sub New()
    MyBase.New()
  End Sub 'New

  ''' <summary>Makes the decoded name unique amongst the existing solar generator specs.</summary>
  Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String
    ' The decoded name is made unique against the solar generator specifications passed in here.
    Return GenerateTempName(Of SolarGeneratorSpec)(MyBase.DecodeNamePattern(name, forSpec), 1,
      Driver.INSTANCE.SolarGeneratorSpecifications, True, False)
  End Function 'DecodeNamePattern

  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      ' Uses the spec's display type name, not the generator's.
      Return GetTypeName(Of SolarGeneratorSpec)("Name")
    End Get
  End Property

  Public Overrides Sub Generate()
    ' Creates SolarGeneratorSpec instances using the base generator settings.
    MakeSpecs(Of SolarGeneratorSpec)()
  End Sub

#End Region 'Public Interface

End Class 'SolarGeneratorSpecGenerator
