' Extends the base usage-histogram proxy: when the base ShowChart returns a frmSuboptFreqPlot, its
' SuboptFreqControl is given a new ucSuboptFreqCharts built on ViewManager.
Option Strict On
Option Explicit On
Option Infer Off

Imports DRANONO
Imports DRANONO.GUI

Public Class UsageHistogramPlotProxy
    Inherits DRANONO.GUI.UsageHistogramPlotProxy

    Public Overrides Function ShowChart(mdiParent As Form) As Form

        Dim frmNew As Form = MyBase.ShowChart(mdiParent)

        ' Any other form, or Nothing, is returned unchanged.
        Dim frmPlot As frmSuboptFreqPlot = TryCast(frmNew, frmSuboptFreqPlot)
        If Not frmPlot Is Nothing Then

            Dim ctlCharts As New ucSuboptFreqCharts(ViewManager)
            frmPlot.SuboptFreqControl = ctlCharts
        End If
        Return frmNew
    End Function

    Public Sub New(title As String, vs As ResultViewManager, Optional initVisible As Boolean = False)
        MyBase.New(title, vs, initVisible)
    End Sub

End Class
