Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Tuples
Imports Common.Tuples.UtilFuncs
Imports Common.Util
Imports Common.Exceptions.UtilFuncs

Partial Public NotInheritable Class Driver
    Inherits Entity

    ''' <summary>
    ''' Deletes curve rows whose pump is missing from the model or whose pair the pump no longer
    ''' has, then inserts every model pair with no matching row. Existing rows are never
    ''' modified.
    ''' </summary>
    Private Function SynchronizeHeadVsFlowrateValues(Optional errLog As Log = Nothing) As Log

        ' Called before the Try, so a failure here is not caught and logged by this method.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' The capacity is only preset to the table's row count. Model pairs already in the
        ' database never enter this set.
        Dim newValues As New HashSet(Of Tuple(Of Guid, Double, Double))(
            sdbDataSet.HeadVsFlowValues.Count
        )

        ' Row Ids queued here stay in the DataSet table while the insert scan below runs. None
        ' of them can match a model pair, because each belongs to a pump missing from the
        ' model or holds a pair its pump no longer has. They therefore never block a needed
        ' insert.
        Dim valuesToDelete As New HashSet(Of Integer)(sdbDataSet.HeadVsFlowValues.Count)

        Try

            '*** Determine which values need to be deleted from the database
            For Each hvfV As SpecificationDBDataSet.HeadVsFlowValuesRow In sdbDataSet.HeadVsFlowValues.Rows

                '* Try to find water pump for head vs. flowrate value being checked
                Dim wtrPumpSpec As WaterPumpSpec = Nothing
                ' A curve row whose PumpID is not in the model is orphaned and is queued for
                ' deletion without checking its values.
                If Not myWtrPumpSpecs.TryGetItem(hvfV.PumpID, wtrPumpSpec) Then
                    '* Did not find water pump spec for value --> remove it from the database
                    valuesToDelete.Add(hvfV.Id)
                    Continue For
                End If

                '* Initialize assumption that water pump spec's head vs. flowrate value is
                '* no longer part of the spec
                Dim hvFlowID As Integer = -1

                '* Try to find the ID of the head vs. flowrate value in the water pump spec's
                '* flowrate vs. head value list
                For Each hvFlowPair As Pair(Of Double, Double) In wtrPumpSpec.FlowrateVsHeadValues
                    ' Pairs match only on exact Double equality, with First checked against
                    ' Flowrate and Second against Head. A point whose flow or head changes by
                    ' any amount is deleted here and inserted below as a new row. It is never
                    ' updated in place.
                    If hvFlowPair.First = hvfV.Flowrate AndAlso
                       hvFlowPair.Second = hvfV.Head Then
                        hvFlowID = hvfV.Id
                        Exit For
                    End If
                Next

                '* Check if flowrate vs. head value was found in the water pump spec's
                '* flowrate vs. head values list
                If hvFlowID = -1 Then
                    '* Head vs. flowrate value was part of the database spec
                    '* but is no longer part of the pump spec -->
                    '* Actively remove the head vs. flowrate value from the database table
                    valuesToDelete.Add(hvfV.Id)
                Else
                    Continue For
                End If

            Next

            '* Remove the unneeded head vs. flowrate values from the database table
            RemoveDBEntries(Of SpecificationDBDataSet.WaterPumpSpecsRow)(
                valuesToDelete,
                wHeadVsFlowAdapter.Connection,
                "HeadVsFlowValues"
            )

            '*** Determine new values that need to be added to the database
            For Each wtrPumpSpec As WaterPumpSpec In myWtrPumpSpecs
                '* Iterate through each flowrate vs. head value of the
                '* water spec and verify that it exists in the database
                '* and, if not, add it
                For Each flowVsHead As Pair(Of Double, Double) In wtrPumpSpec.FlowrateVsHeadValues
                    '* Initialize flag to indicate that current head
                    '* vs. flow rate value wasn't found to false
                    Dim hvfFound As Boolean = False
                    '* Iterate through water pump head vs. flowrate values DB table
                    For Each hvfV As SpecificationDBDataSet.HeadVsFlowValuesRow In sdbDataSet.HeadVsFlowValues.Rows

                        '* Check if current head vs. flow rate value matches the
                        '* current water pump spec's head vs. flowrate value
                        If hvfV.PumpID = wtrPumpSpec.GUID AndAlso
                           hvfV.Head = flowVsHead.Second AndAlso
                           hvfV.Flowrate = flowVsHead.First Then
                            '* Found head vs. flow rate value --> Set flag to inidicate that the
                            '* current water pump spec head vs. flowrate value is already in the database
                            hvfFound = True
                            '* Exit the loop for head vs. flow rate values in database
                            Exit For
                        End If
                    Next

                    '* Check if head vs. flow rate value was found in the database.
                    If Not hvfFound Then
                        '* Head vs. flow rate value was not found --> Add it to the DB table
                        newValues.Add(MakeTuple(wtrPumpSpec.GUID, flowVsHead.First, flowVsHead.Second))
                    End If

                Next

            Next

            '*** Add new values to the database
            For Each nv As Tuple(Of Guid, Double, Double) In newValues
                Dim newRow As SpecificationDBDataSet.HeadVsFlowValuesRow = sdbDataSet.HeadVsFlowValues.NewHeadVsFlowValuesRow()

                ' The row stays detached while its columns are filled. It gains the Added
                ' state only at Rows.Add below.
                newRow.BeginEdit()
                newRow.PumpID = nv.First
                newRow.Flowrate = nv.Second
                newRow.Head = nv.Third
                newRow.EndEdit()

                ' The adapter Update after this loop inserts every row added here.
                sdbDataSet.HeadVsFlowValues.Rows.Add(newRow)
            Next

            '*** Write new/updated values into the database
            wHeadVsFlowAdapter.Update(sdbDataSet.HeadVsFlowValues)

        Catch ex As Exception
            ' Every failure is logged and swallowed. An exception in the delete step skips
            ' both the inserts and the Update, and the caller learns of it only through the
            ' returned log.
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Pump Specification " &
                            "Flow Rate vs. Head values with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        ' errLog is returned, so a caller can pass one log through several synchronizations
        ' and read all their entries afterwards.
        Return errLog

    End Function
    ''' <summary>
    ''' Same delete-then-insert scheme as the head vs. flowrate method, keyed by ValveID.
    ''' Existing rows are never modified.
    ''' </summary>
    Private Function SynchronizeHeadLossValues(Optional errLog As Log = Nothing) As Log

        '* 0) Initialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim newValues As New HashSet(Of Tuple(Of Guid, Double, Double))(
            sdbDataSet.HeadLossValues.Count
        )

        ' Row Ids queued here stay in the table during the insert scan below. Each one either
        ' has no valve in the model or holds a pair its valve no longer has, so none can stand
        ' in for a missing head loss point.
        Dim valuesToDelete As New HashSet(Of Integer)(sdbDataSet.HeadLossValues.Count)

        Try
            '*** 1) Determine which values need to be deleted from the database
            '*     (i.e. the values which have a value ID that either does not
            '*      exist in the specification or the value is not part of the
            '*      error model's head loss values for the corresponding valve)
            For Each hLoss As SpecificationDBDataSet.HeadLossValuesRow In sdbDataSet.HeadLossValues.Rows

                '* Try to find water valve for head loss value being checked
                Dim wtrValveSpec As WaterValveSpec = Nothing
                ' A head loss row whose ValveID is not in the model is queued for deletion
                ' without checking its values.
                If Not myWtrValveSpecs.TryGetItem(hLoss.ValveID, wtrValveSpec) Then
                    '* Did not find water valve spec for value --> remove it from the database
                    valuesToDelete.Add(hLoss.Id)
                    Continue For
                End If

                '* Initialize assumption that water valve spec's head loss value is
                '* no longer part of the spec
                Dim hLossID As Integer = -1

                '* Try to find the ID of the head loss value in the water valve spec's
                '* head loss values list
                For Each hLossPair As Pair(Of Double, Double) In wtrValveSpec.HeadLossValues
                    ' Pairs match only on exact Double equality, with First checked against
                    ' Flowrate and Second against HeadLoss. A head loss point that changes by
                    ' any amount is deleted here and inserted below as a new row.
                    If hLossPair.First = hLoss.Flowrate AndAlso
                       hLossPair.Second = hLoss.HeadLoss Then
                        hLossID = hLoss.Id
                        Exit For
                    End If
                Next

                '* Check if head loss value was found in the valve spec's head loss values
                '* list
                If hLossID = -1 Then
                    '* Head loss value was part of the database spec but is no longer part of
                    '* the water valve spec
                    '* --> Actively remove the head loss vs. flowrate value from the database table
                    valuesToDelete.Add(hLoss.Id)
                Else
                    Continue For
                End If

            Next

            '* 2) Remove the unneeded head loss values from the database table
            RemoveDBEntries(Of SpecificationDBDataSet.WaterPumpSpecsRow)(
                valuesToDelete,
                wHeadLossAdapter.Connection,
                "HeadLossValues"
            )

            '*** Determine New Values to add to the database
            For Each wtrValveSpec As WaterValveSpec In myWtrValveSpecs
                '* Iterate through each head loss value of the
                '* water spec and verify that it exists in the database
                '* and, if not, add it
                For Each hLoss As Pair(Of Double, Double) In wtrValveSpec.HeadLossValues
                    '* Initialize flag to indicate that current head loss
                    '* value wasn't found to false
                    Dim hLossFound As Boolean = False
                    '* Iterate through water valve head loss values DB table
                    For Each newVDBRow As SpecificationDBDataSet.HeadLossValuesRow In sdbDataSet.HeadLossValues.Rows

                        '* Check if current head loss value matches the
                        '* current water valve spec's head loss value
                        If newVDBRow.ValveID = wtrValveSpec.GUID AndAlso
                           newVDBRow.Flowrate = hLoss.First AndAlso
                           newVDBRow.HeadLoss = hLoss.Second Then
                            '* Found head loss value --> Indicate that it is already in the database
                            hLossFound = True
                            '* Exit the loop for head loss values in database
                            Exit For
                        End If
                    Next

                    '* Check if head loss value was found in the database.
                    If Not hLossFound Then
                        '* Head loss value was not found --> Add it to the DB table
                        newValues.Add(MakeTuple(wtrValveSpec.GUID,
                                                hLoss.First,
                                                hLoss.Second))
                    End If

                Next
            Next

            '*** Add new values to the database
            For Each nv As Tuple(Of Guid, Double, Double) In newValues
                Dim newRow As SpecificationDBDataSet.HeadLossValuesRow = sdbDataSet.HeadLossValues.NewHeadLossValuesRow()

                newRow.BeginEdit()
                newRow.ValveID = nv.First
                newRow.Flowrate = nv.Second
                newRow.HeadLoss = nv.Third
                newRow.EndEdit()

                ' The adapter Update after this loop inserts every row added here.
                sdbDataSet.HeadLossValues.Rows.Add(newRow)
            Next

            '*** Write new/updated values into the database
            wHeadLossAdapter.Update(sdbDataSet.HeadLossValues)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Valve Specification " &
                            "Head Loss values with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        Return errLog

    End Function
    ''' <summary>
    ''' Brings the WaterPumpSpecs table in line with the model list. It updates rows whose GUID
    ''' is in the model, adds model specs with no row, warns once about Guid.Empty rows, and
    ''' deletes rows whose pump is gone. It then writes the table and only afterwards
    ''' synchronizes failure modes and the head vs. flowrate curve.
    ''' </summary>
    Private Function SynchronizeWaterPumpSpecs(Optional errLog As Log = Nothing) As Log

        '* 0) Initialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        '*** 1) Synchronize Water Pump Specifications
        Dim wpIDsAlreadyIncluded As New HashSet(Of Guid)(Math.Max(myWtrPumpSpecs.Count,
                                                                  sdbDataSet.WaterPumpSpecs.Count))
        ' GUIDs queued here belong to rows the update loop leaves untouched in the DataSet, so
        ' the Update in step 4 sends nothing for them. They leave the database only through
        ' RemoveDBEntries.
        Dim wpIDsToDelete As New HashSet(Of Guid)(Math.Max(myWtrPumpSpecs.Count,
                                                           sdbDataSet.WaterPumpSpecs.Count))
        ' The flag accumulates across all rows, so only one warning is raised however many
        ' rows carry Guid.Empty.
        Dim nullSpecFound As Boolean = False

        ' A single Try covers every step. A failure in the spec Update therefore also skips
        ' failure mode and head vs. flowrate synchronization, and the method still returns
        ' normally with the error logged.
        Try

            '* a) Update database values
            For Each wpRow As SpecificationDBDataSet.WaterPumpSpecsRow In sdbDataSet.WaterPumpSpecs.Rows
                '* Determine if a null spec was found
                nullSpecFound = nullSpecFound OrElse wpRow.Guid = Guid.Empty

                '* Retrieve water pump specification from the model
                Dim wtrPumpSpec As WaterPumpSpec = Nothing

                '* Verify that a water pump specification with the GUID of the row is part of the model
                If Not myWtrPumpSpecs.TryGetItem(wpRow.Guid, wtrPumpSpec) Then
                    '* The water pump with GUID in the row is no longer in the model --> Delete the row from the database
                    TestAddGUIDToRemove(wpRow.Guid, "water pump specification", wpIDsToDelete, errLog)
                Else

                    '* Keep track of the fact that we have seen the current water pump GUID
                    '* so that we do not add more than a single version of the spec to the database
                    wpIDsAlreadyIncluded.Add(wpRow.Guid)

                    '* Check if spec values changed
                    AssignSpecProperties(wtrPumpSpec, wpRow)

                    ' The real part of Voltage goes to VoltageReal and the imaginary part to
                    ' VoltageReactive, both on update and on insert.
                    With wtrPumpSpec.Voltage
                        '* Check voltage real part
                        If .Real <> wpRow.VoltageReal Then
                            ' Columns are written only when they differ, so a pump whose
                            ' voltage is unchanged keeps its stored values as they are.
                            wpRow.VoltageReal = .Real
                        End If
                        '* Check voltage imaginary part
                        If .Imaginary <> wpRow.VoltageReactive Then
                            wpRow.VoltageReactive = .Imaginary
                        End If
                    End With

                    '* Check pump type
                    If wtrPumpSpec.PumpType <> CType(wpRow.Type, WaterPumpSpec.Types) Then
                        ' The stored Type is cast to WaterPumpSpec.Types before comparing, so the
                        ' model's enum value is the one kept.
                        wpRow.Type = wtrPumpSpec.PumpType
                    End If

                    '* Check power setting
                    If wtrPumpSpec.PowerSetting <> wpRow.PowerSetting Then
                        wpRow.PowerSetting = wtrPumpSpec.PowerSetting
                    End If

                End If

            Next

            '* b) Add new values to the database
            For Each pumpSpec As WaterPumpSpec In myWtrPumpSpecs
                '* Check if veriosn of water pump specification is already in database
                If Not wpIDsAlreadyIncluded.Contains(pumpSpec.GUID) Then
                    '* Water Pump specification is not in database yet --> Add it
                    Dim newPumpSpecRow As SpecificationDBDataSet.WaterPumpSpecsRow = sdbDataSet.WaterPumpSpecs.NewWaterPumpSpecsRow()

                    ' The new row is detached until Rows.Add. Only rows added to the table are
                    ' sent as inserts by the adapter Update in step 4.
                    newPumpSpecRow.BeginEdit()
                    '* Assign specification values to row
                    AssignSpecProperties(pumpSpec, newPumpSpecRow)
                    '* Voltage
                    newPumpSpecRow.VoltageReal = pumpSpec.Voltage.Real
                    newPumpSpecRow.VoltageReactive = pumpSpec.Voltage.Imaginary
                    '* Power setting
                    newPumpSpecRow.PowerSetting = pumpSpec.PowerSetting
                    '* Pump type
                    newPumpSpecRow.Type = pumpSpec.PumpType
                    newPumpSpecRow.EndEdit()

                    ' Adding the row gives it the Added state, so step 4 inserts it. The
                    ' earlier GUID check means each model spec is added at most once per call.
                    sdbDataSet.WaterPumpSpecs.Rows.Add(newPumpSpecRow)
                End If
            Next

            '* 2) See if we need to warn the user of encountered Water Pump Null spec
            '* while synchronizing with database
            CheckForNullSpecFound(
                errLog,
                nullSpecFound,
                AddressOf MyClass.WarningWriteNullWaterPumpSpecIDToDB,
                "water pump"
            )

            '* 3) Remove water pump specification data from database whose water pump 
            '*    is not included in the model anymore
            RemoveDBEntries(Of SpecificationDBDataSet.WaterPumpSpecsRow)(
                wpIDsToDelete,
                wPumpTabAdapter.Connection,
                "WaterPumpSpecs"
            )

            '* 4) Write data to database
            wPumpTabAdapter.Update(sdbDataSet.WaterPumpSpecs)

            '* 5) Synchronize failure modes for water pump specifications
            SynchronizeFailureModes(myWtrPumpSpecs, errLog)

            '* 6) Synchronize head vs. flowrate values
            SynchronizeHeadVsFlowrateValues(errLog)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Pump Specifications " &
                            "with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        ' The pump spec entries and those from the curve and failure mode steps all end up in
        ' this returned log.
        Return errLog

    End Function
    ''' <summary>
    ''' Same delete-then-insert scheme as the head vs. flowrate method, keyed by TankID.
    ''' Existing rows are never modified.
    ''' </summary>
    Private Function SynchronizeVolumeVsLevelValues(Optional errLog As Log = Nothing) As Log

        '* 0) Initialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim newValues As New HashSet(Of Tuple(Of Guid, Double, Double))(
            sdbDataSet.VolumeVsLevelValues.Count
        )

        ' Row Ids queued here stay in the table during the insert scan below. Each one either
        ' has no tank in the model or holds a pair its tank no longer has, so none can stand
        ' in for a missing volume vs. level point.
        Dim valuesToDelete As New HashSet(Of Integer)(sdbDataSet.VolumeVsLevelValues.Count)

        Try
            '*** 1) Determine which values need to be deleted from the database
            '*    (i.e. the values which have a value ID that either does not exist in
            '*     the specification or the value is not part of the error model's
            '*     volume vs. level values for the corresponding tank)
            For Each volVsLev As SpecificationDBDataSet.VolumeVsLevelValuesRow In sdbDataSet.VolumeVsLevelValues.Rows

                '* Try to find water tank for volume vs level value being checked
                Dim wtrTankSpec As WaterStorageTankSpec = Nothing
                ' A volume vs. level row whose TankID is not in the model is queued for
                ' deletion without checking its values.
                If Not myWtrTankSpecs.TryGetItem(volVsLev.TankID, wtrTankSpec) Then
                    '* Did not find water tank spec for value --> remove it from the database
                    valuesToDelete.Add(volVsLev.Id)
                    Continue For
                End If

                '* Initialize assumption that water tank spec's volume vs. level value is
                '* no longer part of the spec
                Dim volVsLevID As Integer = -1

                '* Try to find ID of the volume vs. level value within the water tank 
                '* spec's level vs. volume value list
                For Each volVsLevPair As Pair(Of Double, Double) In wtrTankSpec.LevelVsVolumeValues
                    ' First is matched to Volume and Second to Level, and the insert below
                    ' also stores First in Volume and Second in Level. LevelVsVolumeValues
                    ' pairs are therefore read in the same order in both directions. Matching
                    ' is exact Double equality, so a changed point is deleted and added again.
                    If volVsLevPair.First = volVsLev.Volume AndAlso
                       volVsLevPair.Second = volVsLev.Level Then
                        volVsLevID = volVsLev.Id
                        Exit For
                    End If
                Next

                '* Check if volume vs. level value was found in the water tank spec's
                '* level vs. volume values list
                If volVsLevID = -1 Then
                    '* Volume vs. level value was part of the database spec
                    '* but is no longer part of the tank spec -->
                    '* Actively remove the volume vs. level value from the database table
                    valuesToDelete.Add(volVsLev.Id)
                Else
                    Continue For
                End If

            Next

            '* Remove the unneeded volume vs. level values from the database table
            RemoveDBEntries(Of SpecificationDBDataSet.WaterStorageTankSpecsRow)(
                valuesToDelete,
                wVolVsLevAdapter.Connection,
                "VolumeVsLevelValues"
            )

            '*** Determine new values that need to be added to the database
            For Each wtrTankSpec As WaterStorageTankSpec In myWtrTankSpecs
                '* Iterate through each level vs. volume value of the
                '* water spec and verify that it exists in the database
                '* and, if not, add it
                For Each levVvol As Pair(Of Double, Double) In wtrTankSpec.LevelVsVolumeValues
                    '* Initialize flag to indicate that current volume vs. level
                    '* value wasn't found to false
                    Dim volVsLevFound As Boolean = False
                    '* Iterate through water tank volume vs. level values DB table
                    For Each volVsLev As SpecificationDBDataSet.VolumeVsLevelValuesRow In sdbDataSet.VolumeVsLevelValues.Rows

                        '* Check if current volume vs. level value matches the
                        '* current water tank spec's volume vs. level value
                        If volVsLev.TankID = wtrTankSpec.GUID AndAlso
                           volVsLev.Volume = levVvol.First AndAlso
                           volVsLev.Level = levVvol.Second Then
                            '* Found volume vs. level value --> Set flag to inidicate that the
                            '* current water tank spec volume vs. level value is already in the database
                            volVsLevFound = True
                            '* Exit the loop for volume vs. level values in database
                            Exit For
                        End If
                    Next

                    '* Check if volume vs. level value was found in the database.
                    If Not volVsLevFound Then
                        '* Volume vs. level value was not found --> Add it to the DB table
                        newValues.Add(MakeTuple(wtrTankSpec.GUID, levVvol.First, levVvol.Second))
                    End If

                Next
            Next

            '*** Add new values to the database
            For Each nv As Tuple(Of Guid, Double, Double) In newValues
                Dim newRow As SpecificationDBDataSet.VolumeVsLevelValuesRow = sdbDataSet.VolumeVsLevelValues.NewVolumeVsLevelValuesRow()

                newRow.BeginEdit()
                newRow.TankID = nv.First
                newRow.Volume = nv.Second
                newRow.Level = nv.Third
                newRow.EndEdit()

                ' The adapter Update after this loop inserts every row added here.
                sdbDataSet.VolumeVsLevelValues.Rows.Add(newRow)
            Next

            '*** Write new/updated values into the database
            wVolVsLevAdapter.Update(sdbDataSet.VolumeVsLevelValues)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Tank Specification " &
                            "Volume vs. Level values with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        Return errLog

    End Function
    ''' <summary>
    ''' Same sequence as the pump method, for WaterStorageTankSpecs and the volume vs. level
    ''' curve. Curve values are synchronized only after the tank table has been written.
    ''' </summary>
    Private Function SynchronizeWaterTankSpecs(Optional errLog As Log = Nothing) As Log

        '* 0) Initialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        '*** 1) Synchronize Water Tank Specifications
        Dim wtIDsAlreadyIncluded As New HashSet(Of Guid)(Math.Max(myWtrTankSpecs.Count,
                                                                  sdbDataSet.WaterStorageTankSpecs.Count))
        ' GUIDs queued here belong to rows the update loop leaves untouched, so step 4 sends
        ' nothing for them. Only RemoveDBEntries removes them from the database.
        Dim wtIDsToDelete As New HashSet(Of Guid)(Math.Max(myWtrTankSpecs.Count,
                                                           sdbDataSet.WaterStorageTankSpecs.Count))
        ' Accumulates across rows, so only one warning is raised however many rows carry
        ' Guid.Empty.
        Dim nullSpecFound As Boolean = False

        ' A single Try covers every step. A failure writing tank specs skips failure modes and
        ' volume vs. level values, and the error is only logged.
        Try

            '* a) Update database values
            For Each wtRow As SpecificationDBDataSet.WaterStorageTankSpecsRow In sdbDataSet.WaterStorageTankSpecs.Rows

                '* Determine if a null spec was found
                nullSpecFound = nullSpecFound OrElse wtRow.Guid = Guid.Empty

                '* Retrieve water tank specification from the model
                Dim wtrTankSpec As WaterStorageTankSpec = Nothing
                '* Verify that a water tank specification with the GUID of the row is part of the model
                If Not myWtrTankSpecs.TryGetItem(wtRow.Guid, wtrTankSpec) Then
                    '* The water tank with GUID in the row is no longer in the model --> Delete the row from the database
                    TestAddGUIDToRemove(wtRow.Guid, "water tank specification", wtIDsToDelete, errLog)
                Else

                    '* Keep track of the fact that we have seen the current water tank GUID
                    '* so that we do not add more than a single version of the spec to the database
                    wtIDsAlreadyIncluded.Add(wtRow.Guid)

                    '* Check if spec values changed
                    AssignSpecProperties(wtrTankSpec, wtRow)

                    '* Check diameter
                    If wtrTankSpec.Diameter <> wtRow.Diameter Then
                        ' Each tank column is written only when it differs from the model, so
                        ' unchanged values are left as they are.
                        wtRow.Diameter = wtrTankSpec.Diameter
                    End If

                    '* Check minimum volume
                    If wtrTankSpec.MinimumVolume <> wtRow.MinVolume Then
                        wtRow.MinVolume = wtrTankSpec.MinimumVolume
                    End If

                    '* Check minimum water level
                    If wtrTankSpec.MinimumWaterLevel <> wtRow.MinWaterLevel Then
                        wtRow.MinWaterLevel = wtrTankSpec.MinimumWaterLevel
                    End If

                    '* Check maximum water level
                    If wtrTankSpec.MaximumWaterLevel <> wtRow.MaxWaterLevel Then
                        wtRow.MaxWaterLevel = wtrTankSpec.MaximumWaterLevel
                    End If

                    '* Check overflow
                    If wtrTankSpec.Overflow <> wtRow.Overflow Then
                        wtRow.Overflow = wtrTankSpec.Overflow
                    End If

                    '* Check if shape changed
                    If wtrTankSpec.Shape <> CType(wtRow.Shape, WaterStorageTankSpec.Shapes) Then
                        wtRow.Shape = wtrTankSpec.Shape
                    End If

                End If

            Next

            '* b) Add new values to the database
            For Each tankSpec As WaterStorageTankSpec In myWtrTankSpecs
                '* Check if veriosn of water tank specification is already in database
                If Not wtIDsAlreadyIncluded.Contains(tankSpec.GUID) Then
                    '* Water tank specification is not in database yet --> Add it
                    Dim newTankSpecRow As SpecificationDBDataSet.WaterStorageTankSpecsRow = sdbDataSet.WaterStorageTankSpecs.NewWaterStorageTankSpecsRow()

                    newTankSpecRow.BeginEdit()
                    '* Assign specification values to row
                    AssignSpecProperties(tankSpec, newTankSpecRow)
                    newTankSpecRow.Diameter = tankSpec.Diameter
                    newTankSpecRow.MinVolume = tankSpec.MinimumVolume
                    newTankSpecRow.MinWaterLevel = tankSpec.MinimumWaterLevel
                    newTankSpecRow.MaxWaterLevel = tankSpec.MaximumWaterLevel
                    newTankSpecRow.Overflow = tankSpec.Overflow
                    newTankSpecRow.Shape = tankSpec.Shape
                    newTankSpecRow.EndEdit()

                    ' Adding the row gives it the Added state, so step 4 inserts it. At most
                    ' one row is added per model tank.
                    sdbDataSet.WaterStorageTankSpecs.Rows.Add(newTankSpecRow)
                End If
            Next

            '* 2) See if we need to warn the user of encountered Water Tank Null spec
            '* while synchronizing with database
            CheckForNullSpecFound(
                errLog,
                nullSpecFound,
                AddressOf MyClass.WarningWriteNullWaterTankSpecIDToDB,
                "water tank"
            )

            '* 3) Remove water tank specification data from database whose water tank 
            '*    is not included in the model anymore
            RemoveDBEntries(Of SpecificationDBDataSet.WaterStorageTankSpecsRow)(
                wtIDsToDelete,
                wTankTabAdapter.Connection,
                "WaterStorageTankSpecs"
            )

            '* 4) Write data to database
            wTankTabAdapter.Update(sdbDataSet.WaterStorageTankSpecs)

            '* 5) Synchronize failure modes for water tank specifications
            SynchronizeFailureModes(myWtrTankSpecs, errLog)

            '* 6) Synchronize volume vs. level values
            SynchronizeVolumeVsLevelValues(errLog)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Tank " &
                            "Specifications with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        Return errLog

    End Function
    ''' <summary>
    ''' Same sequence as the pump method, for WaterValveSpecs and the head loss curve. Curve
    ''' values are synchronized only after the valve table has been written.
    ''' </summary>
    Private Function SynchronizeWaterValveSpecs(Optional errLog As Log = Nothing) As Log

        '* 0) Initialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        '*** 1) Synchronize Water Valve Specifications
        Dim wvIDsAlreadyIncluded As New HashSet(Of Guid)(Math.Max(myWtrValveSpecs.Count,
                                                                  sdbDataSet.WaterValveSpecs.Count))
        ' GUIDs queued here belong to rows the update loop leaves untouched, so step 4 sends
        ' nothing for them. Only RemoveDBEntries removes them from the database.
        Dim wvIDsToDelete As New HashSet(Of Guid)(Math.Max(myWtrValveSpecs.Count,
                                                           sdbDataSet.WaterValveSpecs.Count))
        ' Accumulates across rows, so only one warning is raised however many rows carry
        ' Guid.Empty.
        Dim nullSpecFound As Boolean = False

        ' A single Try covers every step. A failure writing valve specs skips failure modes
        ' and head loss values, and the error is only logged.
        Try

            '* a) Update database values
            For Each wvRow As SpecificationDBDataSet.WaterValveSpecsRow In sdbDataSet.WaterValveSpecs.Rows
                '* Determine if a null spec was found
                nullSpecFound = nullSpecFound OrElse wvRow.Guid = Guid.Empty

                '* Retrieve water valve specification from the model
                Dim wtrValveSpec As WaterValveSpec = Nothing
                '* Verify that a water valved specification with the GUID of the row is part of the model
                If Not myWtrValveSpecs.TryGetItem(wvRow.Guid, wtrValveSpec) Then
                    '* The water valve with GUID in the row is no longer in the model --> Delete the row from the database
                    TestAddGUIDToRemove(wvRow.Guid, "water valve specification", wvIDsToDelete, errLog)
                Else
                    '* Keep track of the fact that we have seen the current water valve GUID
                    '* so that we do not add more than a single version of the spec to the database
                    wvIDsAlreadyIncluded.Add(wvRow.Guid)
                    '* Check if spec values changed
                    AssignSpecProperties(wtrValveSpec, wvRow)

                    '* Check diameter
                    If wtrValveSpec.Diameter <> wvRow.Diameter Then
                        ' Each valve column is written only when it differs from the model, so
                        ' unchanged values are left as they are.
                        wvRow.Diameter = wtrValveSpec.Diameter
                    End If

                    '* Check type
                    If wtrValveSpec.ValveType <> CType(wvRow.Type, WaterValveSpec.Types) Then
                        wvRow.Type = wtrValveSpec.ValveType
                    End If

                    '* Check minor loss coefficient
                    If wtrValveSpec.MinorLossCoefficient <> wvRow.MinorLossCoeff Then
                        wvRow.MinorLossCoeff = wtrValveSpec.MinorLossCoefficient
                    End If

                    '* Check TCV loss coefficient
                    If wtrValveSpec.TCVLossCoefficient <> wvRow.TCVLossCoefficient Then
                        wvRow.TCVLossCoefficient = wtrValveSpec.TCVLossCoefficient
                    End If

                    '* Check wtrValveSpec flow
                    If wtrValveSpec.Flow <> wvRow.Flow Then
                        wvRow.Flow = wtrValveSpec.Flow
                    End If

                    '* Check wtrValveSpec pressure
                    If wtrValveSpec.Pressure <> wvRow.Pressure Then
                        wvRow.Pressure = wtrValveSpec.Pressure
                    End If

                End If

            Next

            '* b) Add new values to the database
            For Each valveSpec As WaterValveSpec In myWtrValveSpecs
                '* Check if veriosn of water valve specification is already in database
                If Not wvIDsAlreadyIncluded.Contains(valveSpec.GUID) Then
                    '* Water valve specification is not in database yet --> Add it
                    Dim newValveSpecRow As SpecificationDBDataSet.WaterValveSpecsRow = sdbDataSet.WaterValveSpecs.NewWaterValveSpecsRow()

                    newValveSpecRow.BeginEdit()
                    '* Assign specification values to row
                    AssignSpecProperties(valveSpec, newValveSpecRow)
                    newValveSpecRow.Diameter = valveSpec.Diameter
                    newValveSpecRow.MinorLossCoeff = valveSpec.MinorLossCoefficient
                    newValveSpecRow.Type = valveSpec.ValveType
                    newValveSpecRow.Pressure = valveSpec.Pressure
                    newValveSpecRow.Flow = valveSpec.Flow
                    newValveSpecRow.TCVLossCoefficient = valveSpec.TCVLossCoefficient
                    newValveSpecRow.EndEdit()

                    ' Adding the row gives it the Added state, so step 4 inserts it. At most
                    ' one row is added per model valve.
                    sdbDataSet.WaterValveSpecs.Rows.Add(newValveSpecRow)
                End If
            Next

            '* 2) See if we need to warn the user of encountered Water Valve Null 
            '* spec while synchronizing with database
            CheckForNullSpecFound(
                errLog,
                nullSpecFound,
                AddressOf MyClass.WarningWriteNullWaterValveSpecIDToDB,
                "water valve"
            )

            '* 3) Remove water valve specification data from database
            '*    whose water valve is not included in the model anymore
            RemoveDBEntries(Of SpecificationDBDataSet.WaterValveSpecsRow)(
                wvIDsToDelete,
                wValveTabAdapter.Connection,
                "WaterValveSpecs"
            )

            '* 4) Write data to database
            wValveTabAdapter.Update(sdbDataSet.WaterValveSpecs)

            '* 5) Synchronize failure modes for water valve specifications
            SynchronizeFailureModes(myWtrValveSpecs, errLog)

            '* 6) Synchronize head loss values
            SynchronizeHeadLossValues(errLog)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "Error encountered while synchronizing Water Valve " &
                            "Specifications with the database reading: """ &
                            ExtractFullMessage(ex, True) & """.")
        End Try

        Return errLog

    End Function

End Class
