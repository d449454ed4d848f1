Partial Public Class frmFailureModes

    ''' <summary>
    ''' After a distribution was written from the drop-down editor: the editor is pointed at the
    ''' value the row now holds (the failure mode may have kept a copy), and the row is redrawn.
    ''' </summary>
    Private Sub verifyPropertyModified(sender As Object, e As EventArgs)
        Dim r As Integer = gridModes.Row
        Dim dr As FailureMode = GetBoundRowItem(Of FailureMode)(gridModes, r)
        If dr Is Nothing Then Exit Sub
        If gridModes.Col = gridModes.Cols("MTTRCol").Index Then
            ucDistEdit.Distribution = dr.MTTR
        ElseIf gridModes.Col = gridModes.Cols("MTBFCol").Index Then
            ucDistEdit.Distribution = dr.MTBF
        End If
        gridModes.Invalidate()
    End Sub

End Class
