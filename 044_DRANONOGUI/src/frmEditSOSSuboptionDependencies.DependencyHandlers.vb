Partial Public Class frmEditSOSSuboptionDependencies

    ''' <summary>
    ''' Tracks the edits of one suboption dependency, its term list and each of its terms; the
    ''' names here and in RemoveSuboptDepHandlers must match.
    ''' </summary>
    Private Sub AddSuboptDepHandlers(ByVal sod As SOSSuboptionDependency)
        ' A dependency that is Nothing is skipped without error, so callers can pass an empty
        ' selection.
        If (sod IsNot Nothing) Then
            ' Term handlers go on before the term list is watched. RemoveSuboptDepHandlers undoes
            ' the same three steps in the same order.
            AddAllDependencyTermHandlers(sod)
            AddAllListChangeEvents(sod, {"DependencyTerm"})
            AddAllValueChangeEvents(sod, {"TargetSuboption", "StringID", "Notes", "IsSelected", "PeriodResponseData"})
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddSuboptDepHandlers step by step with the same property names.
    ''' </summary>
    Private Sub RemoveSuboptDepHandlers(ByVal sod As SOSSuboptionDependency)
        If (sod IsNot Nothing) Then
            RemoveAllDependencyTermHandlers(sod)
            RemoveAllListChangeEvents(sod, {"DependencyTerm"})
            RemoveAllValueChangeEvents(sod, {"TargetSuboption", "StringID", "Notes", "IsSelected", "PeriodResponseData"})
        End If
    End Sub

    ''' <summary>
    ''' Watches one term's name and notes, plus changes to its Suboption list. A term that is
    ''' Nothing is ignored.
    ''' </summary>
    Private Sub AddDependencyTermHandlers(ByVal dt As SuboptionDependencyTerm)
        If (dt IsNot Nothing) Then
            AddAllValueChangeEvents(dt, {"StringID", "Notes"})
            ' These nine flags must match the call in RemoveDependencyTermHandlers, so that the
            ' two calls cover the same list events.
            AddListChangeEvents(dt, "Suboption", True, True, True, True, True, True, True, True, True)
        End If
    End Sub

    Private Sub RemoveDependencyTermHandlers(ByVal dt As SuboptionDependencyTerm)
        If (dt IsNot Nothing) Then
            RemoveAllValueChangeEvents(dt, {"StringID", "Notes"})
            RemoveListChangeEvents(dt, "Suboption", True, True, True, True, True, True, True, True, True)
        End If
    End Sub

End Class
