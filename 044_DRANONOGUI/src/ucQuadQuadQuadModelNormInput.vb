Public Class ucQuadQuadQuadModelNormInput
    Inherits ucQuadQuadQuadNormInput

    Public Sub New(ByVal qqqNorm As QuadQuadQuadNormalizer, ByVal m As Model)
        MyBase.New(qqqNorm)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.myModel = m
    End Sub

    ''' <summary>
    ''' Used without a model, myModel stays Nothing and both rebuild overrides pass Nothing on.
    ''' </summary>
    Protected Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected WithEvents myModel As Model
    Protected Overrides Sub RebuildByTypeRows()
        RebuildByTypeRows(myModel)
    End Sub
    Protected Overrides Sub RebuildByInstanceRows()
        RebuildByInstanceRows(myModel)
    End Sub
    Protected Overrides Sub OnDisposed(ByVal e As EventArgs)
        MyBase.OnDisposed(e)
        ' Clears the model reference only after base disposal has run.
        Me.myModel = Nothing
    End Sub
End Class
