Partial Public Class frmEditSOSFunctionPerfMeasures

    ''' <summary>
    ''' Tracks the edits of one performance measure shown in the grid (the model form tracks the
    ''' same properties).
    ''' </summary>
    Private Sub AddPerformanceMeasureListeners(ByVal perfMeas As SOSPerformanceMeasure)
        If perfMeas Is Nothing Then Return
        AddAllValueChangeEvents(perfMeas, NameOf(perfMeas.ImprovementType), NameOf(perfMeas.EvaluationMode), NameOf(perfMeas.Notes), NameOf(perfMeas.IsSelected), NameOf(perfMeas.StringID))
    End Sub

    Private Sub RemovePerformanceMeasureListeners(ByVal perfMeas As SOSPerformanceMeasure)
        If perfMeas Is Nothing Then Return
        RemoveAllValueChangeEvents(perfMeas, NameOf(perfMeas.ImprovementType), NameOf(perfMeas.EvaluationMode), NameOf(perfMeas.Notes), NameOf(perfMeas.IsSelected), NameOf(perfMeas.StringID))
    End Sub

End Class
