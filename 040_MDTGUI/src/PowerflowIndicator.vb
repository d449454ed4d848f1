''' <summary>
''' Diagram indicator with the power-flow icon whose tooltip comes from the statistics object's
''' power-flow report, with a stored flag choosing whether losses are included.
''' </summary>
Public Class PowerflowIndicator
    Inherits DiagramIndicator
    Property PowerflowStatistics As IPowerflowStatistics
    ''' <summary>
    ''' Both constructors set this, defaulting to True, and it can be changed later because each
    ''' tooltip request reads its current value.
    ''' </summary>
    Property IncludeLosses As Boolean

    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return PowerflowStatistics.PowerflowReport(realSite, inHtml, IncludeLosses)
    End Function

    Sub New(pFlowStats As IPowerflowStatistics, rect As Rectangle, Optional incLosses As Boolean = True)
        MyBase.New(My.Resources.powerflow_green, rect)
        PowerflowStatistics = pFlowStats
        IncludeLosses = incLosses
    End Sub

    Sub New(pFlowStats As IPowerflowStatistics, loc As Point, Optional incLosses As Boolean = True)
        MyBase.New(My.Resources.powerflow_green, New Rectangle(loc, New Size(12, 12)))
        PowerflowStatistics = pFlowStats
        IncludeLosses = incLosses
    End Sub

End Class
