''' <summary>
'''   Extracts the ResponseSet with the given <see cref="ResponseFunction" /> specified from the provided 
'''   <see cref="SOSUpgradeConfiguration" />.
''' </summary>
Public Interface IResponseSetExtractor
   ''' <summary>
   '''   Extracts the ResponseSet with the given <see cref="ResponseFunction" /> specified from the provided 
   '''   <see cref="SOSUpgradeConfiguration" />.
   ''' </summary>
   ''' <param name="sosConfig">The SOSUpgradeConfiguration in which to seek the corresponding ResponseSet.</param>
   ''' <param name="forRespFunc">The corresponding ResponseFunction (optional).</param>
   Default ReadOnly Property ResponseSet(sosConfig As SOSUpgradeConfiguration,
                                 Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet

End Interface

''' <summary>
'''   Same ResponseFunction-specific SOS response-set extractor, with search for SOS and upgrade map provider within 
'''   another SOS.
''' </summary>
Public Class MultiSameSOSResponseSetExtractor : Inherits MultiSameSOSExtractor : Implements IResponseSetExtractor

   ''' <inheritdoc />
   Public ReadOnly Property ResponseSet(sosConfig As SOSUpgradeConfiguration,
                                        Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements _
                                                                                               IResponseSetExtractor.
                                                                                               ResponseSet
      Get

         ' The found system of systems only decides whether a result is returned at all. The
         ' result itself always comes from sosConfig.
         Dim SOS = FindSOS(sosConfig.SystemOfSystems)
         If SOS Is Nothing Then Return Nothing

         ' if there is no Response Function then just return the SOS Upgrade Map Provider ... a bit questionable, but
         ' it gets it done
         If forRespFunc Is Nothing Then Return sosConfig

         ' Delegates to an extractor that is created once per instance and reused for every call.
         Return _rsExtractor(sosConfig, forRespFunc)
      End Get
   End Property

   ''' <summary>
   '''   Sets the parameters for the extraction of the ResponseSet from the provided
   '''   <see cref="SOSUpgradeConfiguration" />
   ''' </summary>
   ''' <param name="mainSOS">The main <see cref="SystemOfSystems" /></param>
   Public Sub New(mainSOS As SystemOfSystems)
      MyBase.New(mainSOS)

   End Sub

   ''' <summary>
   ''' The extractor is created once per instance and reused for every call.
   ''' </summary>
   Private ReadOnly _rsExtractor As New MultiSameRespFuncSpecificResponseSetExtractor()

End Class
