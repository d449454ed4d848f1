' Returns the whole configuration as the response set when no response function is given;
' otherwise returns a set narrowed to that function through RespFuncSpecificResponseSetExtractor.
Imports Common.Collections
Imports Common

Public Class SOSResponseSetExtractor
  Implements IResponseSetExtractor


  Public ReadOnly Property ResponseSet(sosConfig As DRANONO.SOSUpgradeConfiguration, Optional forRespFunc As DRANONO.ResponseFunction = Nothing) As DRANONO.ResponseSet Implements DRANONO.IResponseSetExtractor.ResponseSet
    Get
      Return If(forRespFunc Is Nothing, CType(sosConfig, DRANONO.ResponseSet), RespFuncSpecificResponseSetExtractor.INSTANCE(sosConfig, forRespFunc))
    End Get
  End Property
End Class
