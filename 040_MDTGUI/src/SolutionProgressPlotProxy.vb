Imports DRANONO, DRANONO.GUI, DRANONO.GUI.Controls

''' <summary>
''' Opens a Global.MELVARIA.GUI.frmSimulationProgress bound to this proxy's view manager. No response set extractor is
''' used, so the base class receives Nothing.
''' </summary>
Public Class SolutionProgressPlotProxy
   Inherits BasicProgressChartProxyImpl

   Public Sub New(ByVal title As String, ByVal vs As ResultViewManager, Optional ByVal initVisible As Boolean = False)
      MyBase.New(title, vs, Nothing, initVisible)
   End Sub

   Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form
      Dim f As New Global.MELVARIA.GUI.frmSimulationProgress(mdiParent, MyBase.ViewManager)     ' Create a new empty Form
      MyBase.SetChartForm(f)                                              ' Assign the form to the proxy
      f.Show()                                         ' Show the form.
      Return f
   End Function

End Class
