Imports Common.Curves.GUI
Imports Common.Curves

Public Class frmEditParamCurve
    Inherits DRANONO.GUI.TMOForm

    Private WithEvents myTimefameProvider As ITimeframeProvider


    ''' <summary>
    ''' Protected parameterless constructor for the designer; myTimefameProvider stays Nothing, so
    ''' only the other constructor sets it.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal tfp As ITimeframeProvider, ByVal utils As Utilities)
        MyBase.New(Nothing, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myTimefameProvider = tfp
    End Sub

End Class
