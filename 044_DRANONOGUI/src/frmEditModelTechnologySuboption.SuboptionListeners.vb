Partial Public Class frmEditModelTechnologySuboption

    ''' <summary>
    ''' Tracks the edits of the suboption's own values made on this form (name, notes and
    ''' selection); its constraint effects are followed through the form's Handles clauses.
    ''' </summary>
    Private Sub AddSuboptionListeners(ByVal subOpt As ModelTechnologySuboption)
        If subOpt Is Nothing Then Exit Sub
        AddAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
    End Sub

    Private Sub RemoveSuboptionListeners(ByVal subOpt As ModelTechnologySuboption)
        If subOpt Is Nothing Then Exit Sub
        RemoveAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
    End Sub

End Class
