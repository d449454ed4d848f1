Partial Public Class frmEditSOSFunctionEquations

    ''' <summary>
    ''' Tracks an M-of-N cutset as a compound cutset plus its M (the model form does the same).
    ''' </summary>
    Private Sub AddMofNCutsetListeners(sc As MofNCutset)
        If sc Is Nothing Then Return
        AddCompoundCutsetListeners(sc)
        Me.AddAllValueChangeEvents(sc, "M")
    End Sub

    Private Sub RemoveMofNCutsetListeners(sc As MofNCutset)
        If sc Is Nothing Then Return
        RemoveCompoundCutsetListeners(sc)
        Me.RemoveAllValueChangeEvents(sc, "M")
    End Sub

End Class
