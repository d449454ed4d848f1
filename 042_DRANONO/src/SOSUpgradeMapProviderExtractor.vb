''' <summary>
''' Hands back the given SOS configuration object itself as its upgrade map provider, with no lookup
''' or copying.
''' </summary>
Public Class SOSUpgradeMapProviderExtractor
    Implements IUpgradeMapProviderExtractor

    Public ReadOnly Property UpgradeMapProvider(sosConfig As SOSUpgradeConfiguration) As IUpgradeMapProvider Implements IUpgradeMapProviderExtractor.UpgradeMapProvider
        Get
            Return sosConfig
        End Get
    End Property
End Class
