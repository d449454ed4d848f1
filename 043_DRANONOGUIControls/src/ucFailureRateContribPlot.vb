' Specializes ucFctnContribPlot for failure-rate contributions by overriding its labeling
' properties with fixed text for the contribution type, the chart title and the Y-axis label.
Imports DRANONO.Contributors
Imports Common.Logging

Partial Public Class ucFailureRateContribPlot
    Inherits ucFctnContribPlot

    ''' <summary>
    ''' Builds the designer-defined child controls; the implicit base constructor call runs before
    ''' this.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Declarations "

#End Region
#Region " Constructor "

#End Region
#Region " Properties "

#Region " Labeling "

    ''' <summary>
    ''' A constant value, so every instance reports the same contribution type.
    ''' </summary>
    Protected Overrides ReadOnly Property ContributionType As String
        Get
            Return "failure rate"
        End Get
    End Property

    Protected Overrides ReadOnly Property Title As String
        Get
            Return "% Contribution to Failure Rate"
        End Get
    End Property

    Protected Overrides ReadOnly Property YLabel As String
        Get
            ' The parenthetical tells readers that a smaller contribution is the preferred
            ' outcome.
            Return "Contribution to Failure Rate (lower is better)"
        End Get
    End Property

#End Region

#End Region
#Region " Methods "

    Protected Overrides Function GetContributions(atDate As Date, Optional errLog As Log = Nothing) As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)
        Dim upd As SOSUpgradeConfiguration = Me.UpgradeConfiguration

        Return Nothing
    End Function

    Protected Overrides Function GetContribution(forTerm As IEquationTerm, atDate As Date, Optional errLog As Log = Nothing) As Double
        Dim upd As SOSUpgradeConfiguration = Me.UpgradeConfiguration

        Return 0.0
    End Function

#End Region
End Class
