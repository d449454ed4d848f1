Imports Common.Logging
Imports Common.Math
Imports Common.DE.GUI
Imports Common.Collections
Imports Common.Wizard.GUI
Imports Common.Entities
Imports Common.Util
Imports MDT.GUI.UtilFuncs
Imports Common.Application.GUI
Imports Common.Logging.UtilFuncs


''' <summary>
''' Base for wizard page testers that build logs whose entries point back to the grid cell to
''' fix.
''' </summary>
Public MustInherit Class DataTester
    Implements IWizardGridEntryTester, IEntryTaskTester

#Region "Methods"

    Public MustOverride Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log Implements IWizardGridEntryTester.TestEntry

    Public MustOverride Function TestEntry(entry As WizardTreeEntry) As Log Implements IEntryTaskTester.TestEntry


#Region "Testing Functionality"

    ''' <summary>
    ''' Adds the given entry to the log, unless it is null, and assigns a <see cref="NavFormPathData"/> built from the wizard tree entry and pData to its UserData.
    ''' </summary>
    ''' <param name="into">The log to add the entry to.</param>
    ''' <param name="ent">The entry to update</param>
    ''' <param name="entry">The wizard tree entry from which the tested data is to be collected.</param>
    ''' <param name="pData">The navigation path data stored with the entry.</param>
    ''' <returns>The given log after the entry has been added.</returns>
    Protected Shared Function UpdateUserData(into As Log, ent As LogEntry, entry As WizardTreeEntry, pData As Object) As Log
        ' A null entry is neither added nor tagged, and the log comes back unchanged.
        If ent.IsNull Then Return into
        into.AddEntry(ent)
        UpdateUserData(ent, New NavFormPathData(entry, pData))
        Return into
    End Function

    ''' <summary>
    ''' Assigns the entry and pData to the <see cref="NavFormPathData"/> of each entry.UserData of the given log.
    ''' </summary>
    ''' <param name="into">The log to set the data of each of its entries to being data.</param>
    ''' <param name="entry">The wizard tree entry from which the tested data is to be collected.</param>
    ''' <param name="pData">The navigation path data stored with each entry.</param>
    ''' <returns>The given log after its entries have been updated.</returns>
    Protected Shared Function UpdateUserData(into As Log, entry As WizardTreeEntry, pData As Object) As Log
        If into.Count > 0 Then
            ' One path object is built only for a non-empty log and is shared by all of its
            ' entries.
            Dim iNavDat As New NavFormPathData(entry, pData)
            For Each itm In into
                UpdateUserData(itm, iNavDat)
            Next
        End If
        Return into
    End Function
    ''' <summary>
    ''' A UserData of another type is left as it is, so that entry gets no navigation path.
    ''' </summary>
    Protected Shared Sub UpdateUserData(ent As LogEntry, navDat As NavFormPathData)
        Dim iDat = ent.UserData
        If iDat Is Nothing Then
            Dim l As New LogEntryUserData With {.Tag = navDat}
            ent.UserData = l
            Return
        End If
        Dim led = TryCast(iDat, LogEntryUserData)
        If led IsNot Nothing Then led.Tag = navDat
    End Sub


    ''' <summary>
    ''' Collects to-do notes of each component and each of its failure modes, each tagged with
    ''' the grid path to fix it. An empty list adds nothing.
    ''' </summary>
    Protected Shared Function TaskTestUnreliables(Of T As {Entity, IUnreliable(Of FailureMode)})(wizEnt As WizardTreeEntry, unrels As IReadOnlyList(Of T), gridName As String, Optional taskLog As Log = Nothing, Optional fmColName As String = "FailModes") As Log
        ' taskLog is merged into below even when passed as Nothing, so this relies on
        ' ValidateLog supplying a log.
        ValidateLog(taskLog)
        For i = 0 To unrels.Count - 1
            Dim iLog = unrels(i).CheckEntityNotesForToDos
            ' The row index is the component's position in unrels, so the grid rows must
            ' follow the list order.
            Dim iGridNav As New C1FlexGridRowColNavigation(i, Nothing, 0)
            UpdateUserData(iLog, wizEnt, New Pair(Of String, BasicNavigation)(gridName, iGridNav))
            taskLog.Merge(iLog)
            For j = 0 To unrels(i).FailureModes.Count - 1
                ' Failure-mode findings carry a two-step path: the component's row in gridName
                ' at the failure-mode column, then row j in "gridModes", so the user can reach
                ' the mode inside the component.
                iGridNav = New C1FlexGridRowColNavigation(i, fmColName, 1)
                Dim iGridModeNav As New C1FlexGridRowColNavigation(j, Nothing, 0)
                iLog = unrels(i).FailureModes(j).CheckEntityNotesForToDos
                Dim iNavDat = New List(Of Pair(Of String, BasicNavigation))(2) From {
                    {New Pair(Of String, BasicNavigation)(gridName, iGridNav)},
                    {New Pair(Of String, BasicNavigation)("gridModes", iGridModeNav)}
                    }
                UpdateUserData(iLog, wizEnt, iNavDat)
                taskLog.Merge(iLog)
            Next
        Next
        Return taskLog
    End Function

    ''' <summary>
    ''' Same walk as TaskTestUnreliables, but collects errors: nonFMTestFunc checks the
    ''' component and VerifyUsability checks each failure mode.
    ''' </summary>
    Protected Shared Function ErrorTestUnreliables(Of T As {Entity, IUnreliable(Of FailureMode)})(wizEnt As WizardTreeEntry, unrels As IReadOnlyList(Of T), gridName As String, nonFMTestFunc As Func(Of T, Log), Optional errLog As Log = Nothing, Optional fmColName As String = "FailModes") As Log
        ValidateLog(errLog)
        For i = 0 To unrels.Count - 1
            Dim iLog As Log = nonFMTestFunc.Invoke(unrels(i))
            Dim iGridNav As New C1FlexGridRowColNavigation(i, Nothing, 0)
            UpdateUserData(iLog, wizEnt, New Pair(Of String, BasicNavigation)(gridName, iGridNav))
            errLog.Merge(iLog)
            For j = 0 To unrels(i).FailureModes.Count - 1
                iGridNav = New C1FlexGridRowColNavigation(i, fmColName, 1)
                Dim iGridModeNav As New C1FlexGridRowColNavigation(j, Nothing, 0)
                iLog = unrels(i).FailureModes(j).VerifyUsability
                Dim iNavDat = New List(Of Pair(Of String, BasicNavigation))(2) From {
                    {New Pair(Of String, BasicNavigation)(gridName, iGridNav)},
                    {New Pair(Of String, BasicNavigation)("gridModes", iGridModeNav)}
                    }
                UpdateUserData(iLog, wizEnt, iNavDat)
                errLog.Merge(iLog)
            Next
        Next
        Return errLog
    End Function


    Protected Shared Function ErrorTestSpecification(spec As Specification, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        errLog.AddEntry(spec.CheckNotes)
        errLog.AddEntry(spec.CheckStringID)
        ' These checks write into errLog themselves, while the notes and ID checks return an
        ' entry added here.
        spec.CheckCost(errLog)
        spec.CheckWeight(errLog)
        spec.CheckVolume(errLog)
        spec.CheckOperationalCost(errLog)
        Return errLog
    End Function



#End Region



#End Region

End Class
