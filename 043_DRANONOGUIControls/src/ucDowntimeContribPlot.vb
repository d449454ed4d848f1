''' <summary>
''' Specializes the inherited function contribution plot for downtime by overriding only the
''' contribution type key, the chart title and the Y-axis label; the constructor just runs the
''' designer initialization.
''' </summary>
Public Class ucDowntimeContribPlot
    Inherits DRANONO.GUI.Controls.ucFctnContribPlot

    Protected Overrides ReadOnly Property ContributionType As String
        Get
            Return "downtime"
        End Get
    End Property

    Protected Overrides ReadOnly Property Title As String
        Get
            Return "% Contribution to Downtime"
        End Get
    End Property

    Protected Overrides ReadOnly Property YLabel As String
        Get
            Return "Contribution to Downtime (lower is better)"
        End Get
    End Property

    Sub New()
        InitializeComponent()
    End Sub
End Class
