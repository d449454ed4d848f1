''' <summary>
''' Diagram indicator with the water-tank icon whose tooltip text is the tank report of the
''' statistics object given to either constructor.
''' </summary>
Public Class WaterTankIndicator
    Inherits DiagramIndicator
    Property WaterTankStatistics As WaterTankStatistics

    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return WaterTankStatistics.TankReport(realSite, unitSys, inHtml)
    End Function

    Sub New(wtStat As WaterTankStatistics, rect As Rectangle)
        MyBase.New(My.Resources.water_tank_blue, rect)
        WaterTankStatistics = wtStat
    End Sub

    Sub New(wtStat As WaterTankStatistics, loc As Point)
        ' This point overload anchors a 12 by 12 rectangle at loc, the same size the other
        ' indicators use for their point constructors.
        MyBase.New(My.Resources.water_tank_blue, New Rectangle(loc, New Size(12, 12)))
        WaterTankStatistics = wtStat
    End Sub

End Class
