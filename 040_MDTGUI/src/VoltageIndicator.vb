''' <summary>
''' Diagram indicator with the voltage icon whose tooltip is the voltage report of the stored
''' statistics, which also receives the caller's unit system, unlike the capacity and power-flow
''' indicators.
''' </summary>
Public Class VoltageIndicator
    Inherits DiagramIndicator
    Property VoltageStatistics As IVoltageStatistics

    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return VoltageStatistics.VoltageReport(realSite, unitSys, inHtml)
    End Function

    Sub New(voltStats As IVoltageStatistics, rect As Rectangle)
        MyBase.New(My.Resources.voltage_blue, rect)
        VoltageStatistics = voltStats
    End Sub

    Sub New(voltStats As IVoltageStatistics, loc As Point)
        ' Works like the rectangle constructor but uses a fixed 12 by 12 box at loc.
        MyBase.New(My.Resources.voltage_blue, New Rectangle(loc, New Size(12, 12)))
        VoltageStatistics = voltStats
    End Sub

End Class
