Imports System.ComponentModel
Imports DRANONO.SystemOfSystems
Partial Public Class ucQuadQuadQuadSOSNormInput
    Inherits DRANONO.GUI.ucQuadQuadQuadNormInput

    Protected WithEvents mySOS As SystemOfSystems


    ''' <summary>
    ''' Grid rows are built from the system of systems held in mySOS.
    ''' </summary>
    Protected Overrides Sub RebuildByTypeRows()

        RebuildByTypeRows(mySOS)

    End Sub

    Protected Overrides Sub RebuildByInstanceRows()

        RebuildByInstanceRows(mySOS)

    End Sub

    Protected Overrides Sub OnDisposed(ByVal e As System.EventArgs)

        MyBase.OnDisposed(e)
        ' Clearing the WithEvents field releases the selected system of systems once the panel
        ' is disposed.
        mySOS = Nothing

    End Sub


#Region "Constructor"

    ''' <summary>
    ''' Designer constructor; mySOS stays Nothing here.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal qqqNorm As QuadQuadQuadNormalizer, ByVal sos As SystemOfSystems)

        MyBase.New(qqqNorm)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mySOS = sos

    End Sub

#End Region

End Class
