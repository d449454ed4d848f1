Imports DRANONO

Partial Class frmSolver

    ''' <summary>
    ''' Lists one response function among the unused ones when none of the solver's response
    ''' function groups holds it and it is not listed yet.
    ''' </summary>
    Protected Sub LoadUnusedRespFunc(Of RespFuncT As ResponseFunction)(ByVal rf As RespFuncT)
        If rf Is Nothing OrElse Me.mySolver Is Nothing Then Exit Sub
        For Each rfGp As ResponseFunctionGroup In Me.mySolver.ResponseFunctionGroups
            If rfGp.ResponseFunctions.Contains(rf) Then Exit Sub
        Next rfGp
        If Not Me._unusedSource.Contains(rf) Then Me._unusedSource.Add(rf)
    End Sub

End Class
