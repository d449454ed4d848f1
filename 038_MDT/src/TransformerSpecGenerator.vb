Imports Common.Util
Imports Common.Entities
Imports Common.Serialization
Imports Common.Identified
Imports Common.Logging

''' <summary>Encapsulates the strategy for Generating components representing
''' transformers.</summary>
''' <remarks></remarks>
Public Class TransformerSpecGenerator
  Inherits CapacitatedImpedingSpecGenerator

#Region "Public Interface"

  Public Sub New()
    MyBase.New()
  End Sub 'New

  ''' <summary>Makes the decoded name unique amongst the existing transformer specs.</summary>
  Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String
    ' The decoded name is made unique against the transformer specifications passed in here.
    Return GenerateTempName(Of TransformerSpec)(MyBase.DecodeNamePattern(name, forSpec), 1,
      Driver.INSTANCE.TransformerSpecifications, True, False)
  End Function

  Public Overrides ReadOnly Property CapacityUnits As String
    Get
      ' Unit label for transformer capacity, in kVA rather than the tank generator's gallons.
      Return "kVA"
    End Get
  End Property

  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      Return GetTypeName(Of TransformerSpec)("Name")
    End Get
  End Property

  Public Overrides Sub Generate()
    ' Creates TransformerSpec instances using the base generator settings.
    MakeSpecs(Of TransformerSpec)()
  End Sub

#End Region 'Public Interface

End Class 'TransformerSpecGenerator
