Partial Public Class ucAllScheduleEditor

    Public ReadOnly Property Site As Site
        Get
            ' Returns Nothing when there is no view manager; DirectCast throws if SystemOfSystems
            ' is not a Site.
            If myViewMgr IsNot Nothing Then Return DirectCast(myViewMgr.SystemOfSystems, Site)
            Return Nothing
        End Get
    End Property

    Public Overrides Sub EndUpgradeListEdit()
        ' Rebuilds the configuration from the edited upgrade list, sets RealizedSite, then
        ' replaces the current solution keeping its run info and iteration number.
        Dim config = BuildUpgradeConfiguration()
        config.RealizedSite = MDT.UtilFuncs.ApplyUpgrades(config, Me.Site)
        ResetCurrentSolution(New DRANONO.ResultViewManager.SolutionInfo(config,
                                                                    CurrentSolutionInfo.RunInfo,
                                                                    CurrentSolutionInfo.IterationNumber))
    End Sub
    Protected Function BuildUpgradeConfiguration() As SiteUpgradeConfiguration
        Dim config As New SiteUpgradeConfiguration(Me.Site)
        DRANONO.SOSConfigurationFormulator.LoadUpgradeConfiguration(config, CurrentUpgradeList, Me.Site, DesignSpace, Nothing)
        Return config
    End Function
    Public Sub New()
        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(viewMgr As ResultViewManager, origSol As DRANONO.ResultViewManager.SolutionInfo, dSpace As DRANONO.DesignSpace)
        MyBase.New(viewMgr, origSol, dSpace)

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
