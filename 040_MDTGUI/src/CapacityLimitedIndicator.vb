''' <summary>
''' Marks a diagram spot with the capacity-limited icon and builds its tooltip by handing the site
''' and HTML flag to the stored statistics object's overload report.
''' </summary>
Public Class CapacityLimitedIndicator
    Inherits DiagramIndicator
    Property CapacityLimitedStatistics As ICapacityLimitedStatistics

    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' The unit system argument is not forwarded, and if the statistics property is Nothing
        ' this call raises a NullReferenceException.
        Return CapacityLimitedStatistics.OverloadReport(realSite, inHtml)
    End Function

    Sub New(capLimStats As ICapacityLimitedStatistics, rect As Rectangle)
        MyBase.New(My.Resources.cap_limited_red, rect)
        CapacityLimitedStatistics = capLimStats
    End Sub

    Sub New(capLimStats As ICapacityLimitedStatistics, loc As Point)
        MyBase.New(My.Resources.cap_limited_red, New Rectangle(loc, New Size(12, 12)))
        CapacityLimitedStatistics = capLimStats
    End Sub

End Class
