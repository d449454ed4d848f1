''' <summary>
''' Diagram indicator with the load icon whose tooltip text is the report of the mission statistics
''' object supplied at construction.
''' </summary>
Public Class MissionServiceIndicator
    Inherits DiagramIndicator
    Property MissionStatistics As MissionStatisticBase

    Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return Me.MissionStatistics.Report(realSite, inHtml)
    End Function

    Sub New(mStat As MissionStatisticBase, rect As Rectangle)
        MyBase.New(My.Resources.load_red, rect)
        Me.MissionStatistics = mStat
    End Sub

    Sub New(mStat As MissionStatisticBase, loc As Point)
        ' When placed at a point, the indicator gets a fixed 12 by 12 box with loc as its top-left
        ' corner.
        MyBase.New(My.Resources.load_red, New Rectangle(loc, New Size(12, 12)))
        Me.MissionStatistics = mStat
    End Sub

End Class
