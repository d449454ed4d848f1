' Customizes the chart window built by the base data-extractor proxy. If the base returns a
' solution-data extraction form, its extraction control is replaced by a ucExtractSolutionData
' bound to this proxy's view manager, with per-period and cumulative response hidden. Other forms
' are returned unchanged.
Imports Common
Imports System.Windows.Forms
Imports DRANONO.GUI
Imports Common.Controls.Charting.Bundling
Imports DRANONO.GUI.Controls
Imports Common.Exceptions
Imports Common.Controls.Charting
Imports Common.Controls.Charting.Series
Imports Common.Entities
Imports Common.Collections
Imports Common.Threading
Imports Common.Logging

Public Class DataExtractorPlotProxy
    Inherits DRANONO.GUI.DataExtractorPlotProxy

    Public Sub New(title As String, vs As DRANONO.ResultViewManager, Optional initVisible As Boolean = False)
        MyBase.New(title, vs, initVisible)
    End Sub

    Public Overrides Function ShowChart(mdiParent As Form) As Form
        Dim frm As Form = MyBase.ShowChart(mdiParent)

        'Make sure MDT Back End notices changes on the solution data in the VpsFile in the grid in the form
        Dim solDataForm As DRANONO.GUI.frmExtractSolData = TryCast(frm, DRANONO.GUI.frmExtractSolData)
        If solDataForm IsNot Nothing Then
            ' The replacement copies the view type of the control it displaces, so only the
            ' control class changes, not the view shown.
            Dim uc As New ucExtractSolutionData(Me.ViewManager, solDataForm.ExtractSolDataControl.ViewType)
            solDataForm.ExtractSolDataControl = uc
            uc.ShowPerPeriodResponse = False
            uc.ShowCumulativeResponse = False
        End If

        Return frm

    End Function
End Class
