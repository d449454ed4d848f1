Imports Common.Logging

Partial Public Class frmMDT

    ''' <summary>
    ''' Runs on the UI thread when a file has been read in, before the worker reports completion:
    ''' specifications the file names but the database lacks (or holds in another form) are
    ''' offered to the user, and the reference check is added to the load's log.
    ''' </summary>
    Private Sub Driver_SerializationCompleted(result As Pair(Of FileOperationData, Log))
        If result.First Is Nothing Then Exit Sub
        If result.First.Operation <> Common.Serialization.FileOperation.Load AndAlso result.First.Operation <> Common.Serialization.FileOperation.Import Then Exit Sub
        If result.Second Is Nothing Then result.Second = New Log()
        ManageUnresolvedSpecifications(result.Second)
    End Sub

    ''' <summary>An importer asks for the unresolved specifications to be dealt with now.</summary>
    Private Sub ProcessUnResolvedSpecs()
        ManageUnresolvedSpecifications(Nothing)
    End Sub

    ''' <summary>
    ''' Before a run: the memory the earlier runs and closed windows left behind is given back
    ''' so that the solver starts with as much as possible.
    ''' </summary>
    Private Sub RecommendStoreDiscards()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

End Class
