Partial Public Class frmEditSOSTechnologyOptions

    ''' <summary>
    ''' Tracks the edits of one option and of its suboption list (the model form tracks the same).
    ''' </summary>
    Private Sub AddTecOptListeners(tecOpt As SOSTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            AddAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSingleUpdate", "IsSelected")
            AddAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub

    Private Sub RemoveTecOptListeners(tecOpt As SOSTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            RemoveAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSingleUpdate", "IsSelected")
            RemoveAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub

    ''' <summary>
    ''' Tracks the edits of one suboption and of its variant list (no moves).
    ''' </summary>
    Private Sub AddSuboptListeners(subOpt As SOSTechnologySuboption)
        If (Not subOpt Is Nothing) Then
            AddAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
            AddListChangeEvents(subOpt, "Variant", True, True, True, False, False, False, True, True, True)
        End If
    End Sub

    Private Sub RemoveSuboptListeners(subOpt As SOSTechnologySuboption)
        If (Not subOpt Is Nothing) Then
            RemoveAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
            RemoveListChangeEvents(subOpt, "Variant", True, True, True, False, False, False, True, True, True)
        End If
    End Sub

End Class
