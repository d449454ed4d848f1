' Sets up the capacitated spec generator for propane tanks. Generated names are made unique among
' the driver's propane tank specs, capacities are labelled in gallons, and Generate builds
' PropaneTankSpec instances through MakeSpecs.
Imports Common.DataBinding
Imports Common.Logging
Imports Common.Numerics
Imports Common.Util
Imports Common.Entities
Imports Common.Identified

''' <summary> A generator specifically for propane tank specs. </summary>
Public Class PropaneTankSpecGenerator
  Inherits CapacitatedSpecGenerator

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>Makes the decoded name unique amongst the existing propane tank specs.</summary>
  Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String
    ' The base class decodes the name first. The result then goes to GenerateTempName, checked
    ' against the existing propane tank specifications.
    Return GenerateTempName(Of PropaneTankSpec)(MyBase.DecodeNamePattern(name, forSpec), 1,
      Driver.INSTANCE.PropaneTankSpecifications, True, False)
  End Function

  Public Overrides ReadOnly Property CapacityUnits As String
    Get
      Return "Gal"
    End Get
  End Property

  Public Overrides ReadOnly Property SpecificationTypeName() As String
    Get
      Return GetTypeName(Of PropaneTankSpec)("Name")
    End Get
  End Property

  Public Overrides Sub Generate()
    MakeSpecs(Of PropaneTankSpec)()
  End Sub

#Region "IStringAndIDCheckable Interface Implementation"

  Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
    ' Adds no entries of its own and returns whatever ValidateLog yields for the given log.
    Return ValidateLog(errLog)
  End Function

#End Region 'IStringAndIDCheckable Interface Implementation

End Class 'PropaneTankSpecGenerator
