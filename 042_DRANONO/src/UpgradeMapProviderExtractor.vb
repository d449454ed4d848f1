''' <summary>
'''   Extracts the <see cref="SystemOfSystems">SOS</see> UpgradeMapProvider from the provided 
'''   <see cref="SOSUpgradeConfiguration">SOS upgrade configuration</see>.
''' </summary>
''' <remarks>
'''   Note that <see cref="SystemOfSystems">SystemOfSystems</see> implement 
'''   <see cref="IUpgradeMapProvider">IUpgradeMapProvider</see> and so return themselves.  Similarly, 
'''   <see cref="SOSUpgradeConfiguration">SOSUpgradeConfigurations</see> also implement 
'''   <see cref="IUpgradeMapProvider" /> and so they return an <see cref="SystemOfSystems">SOS</see> UpgradeMapProvider.
''' </remarks>
Public Interface IUpgradeMapProviderExtractor

   ''' <summary>
   '''   Extracts the <see cref="SystemOfSystems">SOS</see> UpgradeMapProvider from the provided 
   '''   <see cref="SOSUpgradeConfiguration">SOS upgrade configuration</see>.
   ''' </summary>
   ''' <param name="sosConfig">The SOS <see cref="IUpgradeMapProvider">IUpgradeMapProvider</see>.</param>
   Default ReadOnly Property UpgradeMapProvider(sosConfig As SOSUpgradeConfiguration) As IUpgradeMapProvider

End Interface 'IUpgradeMapProviderExtractor

''' <summary>
'''   Same <see cref="SystemOfSystems">SystemOfSystems</see> specific extractor of the UpgradeMapProvider based on the
'''   provided <see cref="SystemOfSystems">SOS</see>
'''   (<see cref="MultiSameSOSUpgradeMapProviderExtractor" />).
'''   Both share in common the outer <see cref="SystemOfSystems">SOS</see>.
''' </summary>
''' <remarks>
'''   It will only return the corresponding <see cref="IUpgradeMapProvider">UpgradeMapProvider</see> if it is found.
'''   Note that <see cref="SystemOfSystems">SystemOfSystems</see> implement 
'''   <see cref="IUpgradeMapProvider">IUpgradeMapProvider</see> and so return themselves.  Similarly, 
'''   <see cref="SOSUpgradeConfiguration">SOSUpgradeConfigurations</see> also implement 
'''   <see cref="IUpgradeMapProvider" /> and so they return an <see cref="SystemOfSystems">SOS</see> UpgradeMapProvider.
''' </remarks>
Public Class MultiSameSOSUpgradeMapProviderExtractor : Inherits MultiSameSOSExtractor : Implements _
   IUpgradeMapProviderExtractor

   ''' <inheritdoc />
   Public ReadOnly Property UpgradeMapProvider(sosConfig As SOSUpgradeConfiguration) As IUpgradeMapProvider Implements _
      IUpgradeMapProviderExtractor.UpgradeMapProvider
      Get

         ' The found system of systems only decides whether a result is returned at all.
         Dim SOS = FindSOS(sosConfig.SystemOfSystems)
         If SOS Is Nothing Then Return Nothing

         ' The configuration itself serves as the upgrade map provider for its system of systems.
         Return sosConfig
      End Get
   End Property

   ''' <summary>
   '''   Sets up the <see cref="SystemOfSystems" /> combination to extract the UpgradeMapProvider.
   ''' </summary>
   ''' <param name="mainSOS">The main SOS.</param>
   Public Sub New(mainSOS As SystemOfSystems)
      MyBase.New(mainSOS)
   End Sub

End Class
