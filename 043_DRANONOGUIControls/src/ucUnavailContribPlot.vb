''' <summary>
''' Unavailability variant of the contribution plot; only the contribution key, title and axis
''' label come from this class.
''' </summary>
Public Class ucUnavailContribPlot
    Inherits DRANONO.GUI.Controls.ucFctnContribPlot

    Protected Overrides ReadOnly Property ContributionType As String
        Get
            Return "unavailability"
        End Get
    End Property

    Protected Overrides ReadOnly Property Title As String
        Get
            Return "% Contribution to Unavailability"
        End Get
    End Property

    Protected Overrides ReadOnly Property YLabel As String
        Get
            Return "Contribution to Unavailability (lower is better)"
        End Get
    End Property

    Sub New()
        MyBase.New()
        Me.Name = "ucUnavailContribPlot"
    End Sub
End Class
