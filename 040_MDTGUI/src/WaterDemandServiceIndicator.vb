''' <summary>
''' Diagram indicator with the water-demand icon that turns a junction's statistics into tooltip
''' text through the junction report, passing the site, unit system and HTML flag through unchanged.
''' </summary>
Public Class WaterDemandServiceIndicator
    Inherits DiagramIndicator
    Property WaterJunctionStatistics As WaterJunctionStatistics

    ''' <summary>
    ''' Because inHtml defaults to True, callers get HTML unless they pass False.
    ''' </summary>
    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return WaterJunctionStatistics.JunctionReport(realSite, unitSys, inHtml)
    End Function

    Sub New(wjStat As WaterJunctionStatistics, rect As Rectangle)
        MyBase.New(My.Resources.water_demand_blue, rect)
        WaterJunctionStatistics = wjStat
    End Sub

    Sub New(wjStat As WaterJunctionStatistics, loc As Point)
        MyBase.New(My.Resources.water_demand_blue, New Rectangle(loc, New Size(12, 12)))
        WaterJunctionStatistics = wjStat
    End Sub

End Class
