' Keeps five database tables of generator specifications in step with the driver's in-memory spec
' collections: natural gas, propane, wind, hydro and solar. Each Synchronize method runs the same
' pass. It walks the dataset rows and matches each one by GUID to an in-memory spec, updating
' columns that differ. Rows with no matching spec go to TestAddGUIDToRemove. Specs that had no row
' then get new rows, and the method checks for empty GUIDs, removes the collected GUIDs, pushes
' the table through its adapter and finally calls SynchronizeFailureModes. All five share
' sdbDataSet, the spec collections and the table adapters, and each returns the log that received
' its errors.
Option Strict On

Imports Common.Logging

Partial Public NotInheritable Class Driver
    Inherits Common.Entities.Entity


    ''' <summary>
    ''' Brings the natural gas generator table and myNGGenSpecs into agreement. Matched rows are
    ''' updated, unmatched rows are collected for removal, and unmatched specs are inserted before
    ''' the table is written back. Any exception stops the remaining steps and becomes a single
    ''' ERROR entry instead of propagating.
    ''' </summary>
    Private Function SynchronizeNaturalGasGeneratorSpecs(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The optional log goes through ValidateLog before anything is written, and every later
        ' AddEntry and helper call uses this same errLog variable.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Go through the data set and add/update as necessary
        Dim dbGUIDs As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myNGGenSpecs.Count, sdbDataSet.NaturalGasGeneratorSpecs.Count))
        ' Both sets are built with the larger of the spec count and the row count, so 3 specs and
        ' 5 rows give 5.
        Dim guidsToRemove As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myNGGenSpecs.Count, sdbDataSet.NaturalGasGeneratorSpecs.Count))
        ' This flag only ever goes from False to True, so one row with an empty GUID anywhere in
        ' the table is enough to trigger the later report.
        Dim foundNullGUIDs As Boolean = False
        Try

            ' This first pass treats the database rows as the driving side; every row is either
            ' matched to a spec and updated, or handed off as a removal candidate.
            For Each row As SpecificationDBDataSet.NaturalGasGeneratorSpecsRow In sdbDataSet.NaturalGasGeneratorSpecs.Rows

                ' OrElse short-circuits, so once the flag is True the GUID comparison is skipped
                ' for the remaining rows.
                foundNullGUIDs = foundNullGUIDs OrElse row.GUID = Guid.Empty

                Dim genSpec As NaturalGasGeneratorSpec = Nothing
                ' The row's GUID is the only key linking a database row to an in-memory spec;
                ' nothing else is compared to find a match.
                If Not myNGGenSpecs.TryGetItem(row.GUID, genSpec) Then

                    ' The row has no spec in memory, so its GUID and guidsToRemove go to
                    ' TestAddGUIDToRemove; this is the same set later given to RemoveDBEntries.
                    TestAddGUIDToRemove(row.GUID, "natural gas generator specification",
                                        guidsToRemove, errLog)

                    ' An unmatched row is never added to dbGUIDs and none of its columns are
                    ' touched.
                    Continue For

                End If

                ' Recording the matched GUID lets the insertion loop skip this spec, so each spec
                ' ends up updating one existing row or creating one new row, never both.
                dbGUIDs.Add(row.GUID)

                ' AssignGenSpecProperties is called on both matched rows and new rows before the
                ' type-specific columns are handled.
                AssignGenSpecProperties(genSpec, row)

                ' Columns are only written when the value differs, so a spec that already matches
                ' its row causes no assignments to that row.
                If genSpec.StartupTime <> row.StartupTime Then row.StartupTime = genSpec.StartupTime
                If genSpec.RecoverableHeatRate <> row.RecoverableHeatRate Then row.RecoverableHeatRate = genSpec.RecoverableHeatRate

                ' The start probabilities are stored as one semicolon-joined string, and the
                ' comparison is on that text. For example, values 0.9 and 0.95 become "0.9;0.95"
                ' under a culture that uses a dot for decimals.
                Dim probStr = String.Join(";", genSpec.StartProbabilities)
                If probStr <> row.StartProbabilities Then row.StartProbabilities = probStr

                ' The start-failure repair distribution is turned into its database string by
                ' CreateDistributionDBString, and only that string is compared with the stored
                ' one.
                Dim fMTTRDistStr = UtilFuncs.CreateDistributionDBString(genSpec.StartFailureMTTR)
                If fMTTRDistStr <> row.StartFailMTTRDistStr Then row.StartFailMTTRDistStr = fMTTRDistStr

                ' The five curve entries map by position: index 0 to Eff0, 1 to Eff25, 2 to Eff50,
                ' 3 to Eff75 and 4 to Eff100. A curve with fewer than five entries throws here and
                ' is caught below.
                With genSpec.EfficiencyValues
                    If .Item(0) <> row.Eff0 Then row.Eff0 = .Item(0)
                    If .Item(1) <> row.Eff25 Then row.Eff25 = .Item(1)
                    If .Item(2) <> row.Eff50 Then row.Eff50 = .Item(2)
                    If .Item(3) <> row.Eff75 Then row.Eff75 = .Item(3)
                    If .Item(4) <> row.Eff100 Then row.Eff100 = .Item(4)
                End With

                ' The fuel-use curve uses the same five-position mapping as efficiency, so index 3
                ' lands in FUse75.
                With genSpec.FuelUseValues
                    If .Item(0) <> row.FUse0 Then row.FUse0 = .Item(0)
                    If .Item(1) <> row.FUse25 Then row.FUse25 = .Item(1)
                    If .Item(2) <> row.FUse50 Then row.FUse50 = .Item(2)
                    If .Item(3) <> row.FUse75 Then row.FUse75 = .Item(3)
                    If .Item(4) <> row.FUse100 Then row.FUse100 = .Item(4)
                End With

                ' The voltage's real part goes to VoltageReal and its imaginary part to
                ' VoltageReactive.
                With genSpec.Voltage
                    If .Real <> row.VoltageReal Then row.VoltageReal = .Real
                    If .Imaginary <> row.VoltageReactive Then row.VoltageReactive = .Imaginary
                End With

            Next

            'Add entries that are missing
            For Each specifications In myNGGenSpecs

                'If we already dealt with this specification then skip it
                If dbGUIDs.Contains(specifications.GUID) Then Continue For

                'Create a new row
                Dim newRow = sdbDataSet.NaturalGasGeneratorSpecs.NewNaturalGasGeneratorSpecsRow()

                ' The new row comes from the table's row factory but is not in the table until
                ' Rows.Add. BeginEdit/EndEdit bracket all the column assignments as one edit.
                newRow.BeginEdit()
                AssignGenSpecProperties(specifications, newRow)
                newRow.StartupTime = specifications.StartupTime
                newRow.RecoverableHeatRate = specifications.RecoverableHeatRate
                ' Stored in the same semicolon-joined and distribution-string forms that the
                ' update loop compares against, so the next synchronization sees no difference for
                ' this row.
                newRow.StartProbabilities = String.Join(";", specifications.StartProbabilities)
                newRow.StartFailMTTRDistStr = _
                    UtilFuncs.CreateDistributionDBString(specifications.StartFailureMTTR)
                ' Same positional mapping as the update loop; EfficiencyValues and FuelUseValues
                ' each need at least five entries.
                newRow.Eff0 = specifications.EfficiencyValues(0)
                newRow.Eff25 = specifications.EfficiencyValues(1)
                newRow.Eff50 = specifications.EfficiencyValues(2)
                newRow.Eff75 = specifications.EfficiencyValues(3)
                newRow.Eff100 = specifications.EfficiencyValues(4)
                newRow.FUse0 = specifications.FuelUseValues(0)
                newRow.FUse25 = specifications.FuelUseValues(1)
                newRow.FUse50 = specifications.FuelUseValues(2)
                newRow.FUse75 = specifications.FuelUseValues(3)
                newRow.FUse100 = specifications.FuelUseValues(4)
                newRow.VoltageReal = specifications.Voltage.Real
                newRow.VoltageReactive = specifications.Voltage.Imaginary
                newRow.EndEdit()

                ' Adding the row to the table gives it the Added state, so the adapter's Update
                ' below inserts it into the database.
                sdbDataSet.NaturalGasGeneratorSpecs.Rows.Add(newRow)
            Next

            'Report if a generator is still not associated with a specification 
            'since the data has been synchronized
            CheckForNullSpecFound(errLog, foundNullGUIDs,
                                  Sub() errLog.AddEntry(LogCategories.ERROR,
                                                        "Found a natural gas generator with no generator " &
                                                        "specification associated with it."),
                                  "natural gas generator")


            ' Removal runs against the adapter's connection and the named table before Update. It
            ' only receives GUIDs of rows that had no matching spec.
            RemoveDBEntries(Of SpecificationDBDataSet.NaturalGasGeneratorSpecsRow) _
                (guidsToRemove, ngsTabAdapter.Connection, "NaturalGasGeneratorSpecs")

            'Send the data back out to the database
            ngsTabAdapter.Update(sdbDataSet.NaturalGasGeneratorSpecs)

            'Synchronize the data
            SynchronizeFailureModes(myNGGenSpecs, errLog)

        Catch ex As Exception
            ' The message wraps the text from ExtractFullMessage in quotes. Steps after the
            ' failing one, such as Update or SynchronizeFailureModes, are skipped.
            errLog.AddEntry(LogCategories.ERROR,
                            "Error encountered while synchronizing Natural Gas Generator " &
                            "Specifications with the database reading: """ &
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.", Nothing)
        End Try

        ' The same log is returned whether the pass succeeded or an error was caught, so callers
        ' inspect it rather than catching exceptions.
        Return errLog

    End Function

    ''' <summary>
    ''' Propane counterpart of the natural gas pass, using myPGenSpecs, the PropaneGeneratorSpecs
    ''' table and psTabAdapter. It writes the same set of columns.
    ''' </summary>
    Private Function SynchronizePropaneGeneratorSpecs(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Go through the data set and add/update as necessary
        Dim dbGUIDs As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myPGenSpecs.Count, sdbDataSet.PropaneGeneratorSpecs.Count))
        ' Removal candidates for the propane table; the set is filled only in the first loop and
        ' consumed by RemoveDBEntries.
        Dim guidsToRemove As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myPGenSpecs.Count, sdbDataSet.PropaneGeneratorSpecs.Count))
        Dim foundNullGUIDs As Boolean = False
        Try

            For Each row As SpecificationDBDataSet.PropaneGeneratorSpecsRow In sdbDataSet.PropaneGeneratorSpecs.Rows

                ' Empty-GUID rows are flagged whether or not they later match a spec.
                foundNullGUIDs = foundNullGUIDs OrElse row.GUID = Guid.Empty

                Dim genSpec As PropaneGeneratorSpec = Nothing
                ' A lookup miss sends the row down the removal path with the propane label used in
                ' any log text.
                If Not myPGenSpecs.TryGetItem(row.GUID, genSpec) Then

                    TestAddGUIDToRemove(row.GUID, "propane generator specification",
                                        guidsToRemove, errLog)

                    Continue For

                End If

                ' Propane GUIDs matched here are excluded from the insertion loop below.
                dbGUIDs.Add(row.GUID)

                AssignGenSpecProperties(genSpec, row)

                ' Startup time and recoverable heat rate are compared value by value and copied
                ' from the spec only on a difference.
                If genSpec.StartupTime <> row.StartupTime Then row.StartupTime = genSpec.StartupTime
                If genSpec.RecoverableHeatRate <> row.RecoverableHeatRate Then row.RecoverableHeatRate = genSpec.RecoverableHeatRate

                ' If the probabilities' text changes, only this one string column is rewritten;
                ' individual entries are not compared.
                Dim probStr = String.Join(";", genSpec.StartProbabilities)
                If probStr <> row.StartProbabilities Then row.StartProbabilities = probStr

                Dim fMTTRDistStr = UtilFuncs.CreateDistributionDBString(genSpec.StartFailureMTTR)
                If fMTTRDistStr <> row.StartFailMTTRDistStr Then row.StartFailMTTRDistStr = fMTTRDistStr

                ' Position 4 of the efficiency curve goes to Eff100, so the curve must hold at
                ' least five values.
                With genSpec.EfficiencyValues
                    If .Item(0) <> row.Eff0 Then row.Eff0 = .Item(0)
                    If .Item(1) <> row.Eff25 Then row.Eff25 = .Item(1)
                    If .Item(2) <> row.Eff50 Then row.Eff50 = .Item(2)
                    If .Item(3) <> row.Eff75 Then row.Eff75 = .Item(3)
                    If .Item(4) <> row.Eff100 Then row.Eff100 = .Item(4)
                End With

                With genSpec.FuelUseValues
                    If .Item(0) <> row.FUse0 Then row.FUse0 = .Item(0)
                    If .Item(1) <> row.FUse25 Then row.FUse25 = .Item(1)
                    If .Item(2) <> row.FUse50 Then row.FUse50 = .Item(2)
                    If .Item(3) <> row.FUse75 Then row.FUse75 = .Item(3)
                    If .Item(4) <> row.FUse100 Then row.FUse100 = .Item(4)
                End With

                With genSpec.Voltage
                    If .Real <> row.VoltageReal Then row.VoltageReal = .Real
                    If .Imaginary <> row.VoltageReactive Then row.VoltageReactive = .Imaginary
                End With

            Next

            'Add entries that are missing
            For Each specifications In myPGenSpecs

                'If we already dealt with this specification then skip it
                If dbGUIDs.Contains(specifications.GUID) Then Continue For

                'Create a new row
                Dim newRow = sdbDataSet.PropaneGeneratorSpecs.NewPropaneGeneratorSpecsRow()

                ' The new propane row is filled with exactly the columns the update loop compares,
                ' keeping the two loops consistent.
                newRow.BeginEdit()
                AssignGenSpecProperties(specifications, newRow)
                newRow.StartupTime = specifications.StartupTime
                newRow.RecoverableHeatRate = specifications.RecoverableHeatRate
                newRow.StartProbabilities = String.Join(";", specifications.StartProbabilities)
                newRow.StartFailMTTRDistStr =
                    UtilFuncs.CreateDistributionDBString(specifications.StartFailureMTTR)
                newRow.Eff0 = specifications.EfficiencyValues(0)
                newRow.Eff25 = specifications.EfficiencyValues(1)
                newRow.Eff50 = specifications.EfficiencyValues(2)
                newRow.Eff75 = specifications.EfficiencyValues(3)
                newRow.Eff100 = specifications.EfficiencyValues(4)
                newRow.FUse0 = specifications.FuelUseValues(0)
                newRow.FUse25 = specifications.FuelUseValues(1)
                newRow.FUse50 = specifications.FuelUseValues(2)
                newRow.FUse75 = specifications.FuelUseValues(3)
                newRow.FUse100 = specifications.FuelUseValues(4)
                newRow.VoltageReal = specifications.Voltage.Real
                newRow.VoltageReactive = specifications.Voltage.Imaginary
                newRow.EndEdit()

                ' The row joins the table as Added and is inserted by psTabAdapter.Update.
                sdbDataSet.PropaneGeneratorSpecs.Rows.Add(newRow)
            Next

            'Report if a generator is still not associated with a specification 
            'since the data has been synchronized
            CheckForNullSpecFound(errLog, foundNullGUIDs,
                                  Sub() errLog.AddEntry(LogCategories.ERROR,
                                                        "Found a propane generator with no generator " &
                                                        "specification associated with it."),
                                  "propane generator")

            ' Deletion of unmatched propane rows happens through psTabAdapter's connection before
            ' the adapter writes the remaining changes.
            RemoveDBEntries(Of SpecificationDBDataSet.PropaneGeneratorSpecsRow) _
                (guidsToRemove, psTabAdapter.Connection, "PropaneGeneratorSpecs")

            'Send the data back out to the database
            psTabAdapter.Update(sdbDataSet.PropaneGeneratorSpecs)

            'Synchronize the data
            SynchronizeFailureModes(myPGenSpecs, errLog)


        Catch ex As Exception
            ' Any failure in the propane pass ends here as one ERROR entry, and
            ' SynchronizeFailureModes is not reached.
            errLog.AddEntry(LogCategories.ERROR,
                            "Error encountered while synchronizing Propane Generator " &
                            "Specifications with the database reading: """ & _
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.", Nothing)
        End Try

        Return errLog

    End Function

    ''' <summary>
    ''' Wind pass, shorter than the fuel-burning ones: besides AssignGenSpecProperties, only the
    ''' voltage pair is synchronized. There are no startup, heat-rate, probability or curve columns.
    ''' </summary>
    Private Function SynchronizeWindGeneratorSpecs(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Go through the data set and add/update as necessary
        Dim dbGUIDs As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myWGenSpecs.Count, sdbDataSet.WindGeneratorSpecs.Count))
        ' Holds wind row GUIDs with no matching spec, for RemoveDBEntries later.
        Dim guidsToRemove As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myWGenSpecs.Count, sdbDataSet.WindGeneratorSpecs.Count))
        Dim foundNullGUIDs As Boolean = False
        Try

            For Each row As SpecificationDBDataSet.WindGeneratorSpecsRow In sdbDataSet.WindGeneratorSpecs.Rows

                ' The empty-GUID check runs before the lookup, so such rows are counted even when
                ' they take the removal path.
                foundNullGUIDs = foundNullGUIDs OrElse row.GUID = Guid.Empty

                Dim genSpec As WindGeneratorSpec = Nothing
                ' Wind specs are looked up in myWGenSpecs by the row's GUID.
                If Not myWGenSpecs.TryGetItem(row.GUID, genSpec) Then

                    TestAddGUIDToRemove(row.GUID, "wind generator specification",
                                        guidsToRemove, errLog)

                    Continue For

                End If

                ' Marks this wind spec as already having a row.
                dbGUIDs.Add(row.GUID)

                AssignGenSpecProperties(genSpec, row)

                ' Voltage is the only column compared directly in this loop; everything else is
                ' left to AssignGenSpecProperties.
                With genSpec.Voltage
                    If .Real <> row.VoltageReal Then row.VoltageReal = .Real
                    If .Imaginary <> row.VoltageReactive Then row.VoltageReactive = .Imaginary
                End With

            Next

            'Add entries that are missing
            For Each specifications In myWGenSpecs

                'If we already dealt with this specification then skip it
                If dbGUIDs.Contains(specifications.GUID) Then Continue For

                'Create a new row
                Dim newRow = sdbDataSet.WindGeneratorSpecs.NewWindGeneratorSpecsRow()

                ' A new wind row gets the shared properties and the voltage pair, which matches
                ' what the update loop maintains.
                newRow.BeginEdit()
                AssignGenSpecProperties(specifications, newRow)
                newRow.VoltageReal = specifications.Voltage.Real
                newRow.VoltageReactive = specifications.Voltage.Imaginary
                newRow.EndEdit()

                sdbDataSet.WindGeneratorSpecs.Rows.Add(newRow)
            Next

            'Report if a generator is still not associated with a specification 
            'since the data has been synchronized
            CheckForNullSpecFound(errLog, foundNullGUIDs,
                                  Sub() errLog.AddEntry(LogCategories.ERROR,
                                                        "Found a wind generator with no generator " &
                                                        "specification associated with it."),
                                  "wind generator")


            ' Unmatched wind rows are removed through wsTabAdapter's connection before Update
            ' sends the table's changes.
            RemoveDBEntries(Of SpecificationDBDataSet.WindGeneratorSpecsRow) _
                (guidsToRemove, wsTabAdapter.Connection, "WindGeneratorSpecs")

            'Send the data back out to the database
            wsTabAdapter.Update(sdbDataSet.WindGeneratorSpecs)

            'Synchronize the data
            SynchronizeFailureModes(myWGenSpecs, errLog)

        Catch ex As Exception
            ' Catches any failure in the wind pass and logs it instead of throwing.
            errLog.AddEntry(LogCategories.ERROR,
                            "Error encountered while synchronizing Wind Generator " &
                            "Specifications with the database reading: """ &
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.", Nothing)
        End Try

        Return errLog

    End Function

    ''' <summary>
    ''' Hydro pass with the same reduced column set as wind: shared properties plus voltage, written
    ''' through hsTabAdapter.
    ''' </summary>
    Private Function SynchronizeHydroGeneratorSpecs(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Go through the data set and add/update as necessary
        Dim dbGUIDs As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myHGenSpecs.Count, sdbDataSet.HydroGeneratorSpecs.Count))
        Dim guidsToRemove As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(myHGenSpecs.Count, sdbDataSet.HydroGeneratorSpecs.Count))
        Dim foundNullGUIDs As Boolean = False
        Try

            For Each row As SpecificationDBDataSet.HydroGeneratorSpecsRow In sdbDataSet.HydroGeneratorSpecs.Rows

                ' The hydro row exposes Guid in a different case. VB names are case-insensitive,
                ' so this binds to the same member as GUID in the other tables.
                foundNullGUIDs = foundNullGUIDs OrElse row.Guid = Guid.Empty

                Dim genSpec As HydroGeneratorSpec = Nothing
                ' A miss in myHGenSpecs sends the row to the removal check with the hydro label.
                If Not myHGenSpecs.TryGetItem(row.Guid, genSpec) Then

                    TestAddGUIDToRemove(row.Guid, "hydro generator specification",
                                        guidsToRemove, errLog)

                    Continue For

                End If

                ' Matched hydro GUIDs keep the insertion loop from adding a duplicate row for the
                ' same spec.
                dbGUIDs.Add(row.Guid)

                AssignGenSpecProperties(genSpec, row)

                ' Real and imaginary voltage parts are compared and copied separately, so only the
                ' changed part is written.
                With genSpec.Voltage
                    If .Real <> row.VoltageReal Then row.VoltageReal = .Real
                    If .Imaginary <> row.VoltageReactive Then row.VoltageReactive = .Imaginary
                End With

            Next

            'Add entries that are missing
            For Each specifications In myHGenSpecs

                'If we already dealt with this specification then skip it
                If dbGUIDs.Contains(specifications.GUID) Then Continue For

                'Create a new row
                Dim newRow = sdbDataSet.HydroGeneratorSpecs.NewHydroGeneratorSpecsRow()

                ' New hydro rows receive the shared properties and voltage inside one edit before
                ' being added.
                newRow.BeginEdit()
                AssignGenSpecProperties(specifications, newRow)
                newRow.VoltageReal = specifications.Voltage.Real
                newRow.VoltageReactive = specifications.Voltage.Imaginary
                newRow.EndEdit()

                ' Once added, the row is inserted by hsTabAdapter.Update.
                sdbDataSet.HydroGeneratorSpecs.Rows.Add(newRow)
            Next

            'Report if a generator is still not associated with a specification 
            'since the data has been synchronized
            CheckForNullSpecFound(errLog, foundNullGUIDs,
                                  Sub() errLog.AddEntry(LogCategories.ERROR,
                                                        "Found a hydro generator with no generator " &
                                                        "specification associated with it."),
                                  "hydro generator")


            ' Removal of unmatched hydro rows comes before the Update of the hydro table.
            RemoveDBEntries(Of SpecificationDBDataSet.HydroGeneratorSpecsRow) _
                (guidsToRemove, hsTabAdapter.Connection, "HydroGeneratorSpecs")

            'Send the data back out to the database
            hsTabAdapter.Update(sdbDataSet.HydroGeneratorSpecs)

            'Synchronize the data
            SynchronizeFailureModes(myHGenSpecs, errLog)

        Catch ex As Exception
            ' Logs the hydro error with the full extracted exception message.
            errLog.AddEntry(LogCategories.ERROR,
                            "Error encountered while synchronizing Hydro Generator " &
                            "Specifications with the database reading: """ &
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.", Nothing)
        End Try

        Return errLog

    End Function

    ''' <summary>
    ''' Solar pass, structured like wind and hydro. It uses mySGenSpecs, the SolarGeneratorSpecs
    ''' table and ssTabAdapter.
    ''' </summary>
    Private Function SynchronizeSolarGeneratorSpecs(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Go through the data set and add/update as necessary
        Dim dbGUIDs As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(mySGenSpecs.Count, sdbDataSet.SolarGeneratorSpecs.Count))
        Dim guidsToRemove As _
            New Common.Collections.HashSet(Of Guid)(Math.Max(mySGenSpecs.Count, sdbDataSet.SolarGeneratorSpecs.Count))
        Dim foundNullGUIDs As Boolean = False
        Try

            For Each row As SpecificationDBDataSet.SolarGeneratorSpecsRow In sdbDataSet.SolarGeneratorSpecs.Rows

                ' Sets the shared empty-GUID flag that CheckForNullSpecFound receives after both
                ' loops.
                foundNullGUIDs = foundNullGUIDs OrElse row.GUID = Guid.Empty

                Dim genSpec As SolarGeneratorSpec = Nothing
                ' Only a GUID match against mySGenSpecs keeps a solar row from being handed to the
                ' removal check.
                If Not mySGenSpecs.TryGetItem(row.GUID, genSpec) Then

                    TestAddGUIDToRemove(row.GUID, "solar generator specification",
                                        guidsToRemove, errLog)

                    Continue For

                End If

                ' Matched solar GUIDs are excluded from the insertion loop.
                dbGUIDs.Add(row.GUID)

                AssignGenSpecProperties(genSpec, row)

                ' Only differing voltage parts are written back into the solar row.
                With genSpec.Voltage
                    If .Real <> row.VoltageReal Then row.VoltageReal = .Real
                    If .Imaginary <> row.VoltageReactive Then row.VoltageReactive = .Imaginary
                End With

            Next

            'Add entries that are missing
            For Each specifications In mySGenSpecs

                'If we already dealt with this specification then skip it
                If dbGUIDs.Contains(specifications.GUID) Then Continue For

                'Create a new row
                Dim newRow = sdbDataSet.SolarGeneratorSpecs.NewSolarGeneratorSpecsRow()

                ' New solar rows carry the shared properties and voltage, the same columns the
                ' update loop maintains.
                newRow.BeginEdit()
                AssignGenSpecProperties(specifications, newRow)
                newRow.VoltageReal = specifications.Voltage.Real
                newRow.VoltageReactive = specifications.Voltage.Imaginary
                newRow.EndEdit()

                ' The added solar row is inserted when ssTabAdapter.Update runs.
                sdbDataSet.SolarGeneratorSpecs.Rows.Add(newRow)
            Next

            'Report if a generator is still not associated with a specification 
            'since the data has been synchronized
            CheckForNullSpecFound(errLog, foundNullGUIDs,
                                  Sub() errLog.AddEntry(LogCategories.ERROR,
                                                        "Found a solar generator with no generator " &
                                                        "specification associated with it."),
                                  "solar generator")


            ' Unmatched solar rows are removed through ssTabAdapter's connection before the table
            ' update.
            RemoveDBEntries(Of SpecificationDBDataSet.SolarGeneratorSpecsRow) _
                (guidsToRemove, ssTabAdapter.Connection, "SolarGeneratorSpecs")

            'Send the data back out to the database
            ssTabAdapter.Update(sdbDataSet.SolarGeneratorSpecs)

            'Synchronize the data
            SynchronizeFailureModes(mySGenSpecs, errLog)

        Catch ex As Exception
            ' A failure anywhere in the solar pass is logged here, and the rest of the pass is
            ' skipped.
            errLog.AddEntry(LogCategories.ERROR,
                            "Error encountered while synchronizing Solar Generator " &
                            "Specifications with the database reading: """ & _
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.", Nothing)
        End Try

        ' Returns the solar pass's log, holding any errors from this pass and its helpers.
        Return errLog

    End Function

End Class
