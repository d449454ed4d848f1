Partial Public Class frmEditSOSFunctionRelMeasures

    ''' <summary>
    ''' Tracks the edits of one reliability measure shown in the grid (the model form tracks the
    ''' same properties).
    ''' </summary>
    Private Sub AddReliabilityMeasureListeners(ByVal relMeas As SOSReliabilityMeasure)
        If relMeas IsNot Nothing Then Me.AddAllValueChangeEvents(relMeas, "StringID", "Notes", "ImprovementType", "EvaluationMode", "IsSelected")
    End Sub

    Private Sub RemoveReliabilityMeasureListeners(ByVal relMeas As SOSReliabilityMeasure)
        If relMeas IsNot Nothing Then Me.RemoveAllValueChangeEvents(relMeas, "StringID", "Notes", "ImprovementType", "EvaluationMode", "IsSelected")
    End Sub

End Class
