Option Strict On
Option Explicit On
Option Infer Off

Imports MDT.SpecificationDBDataSetTableAdapters
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Numeric
Imports Common.Reflection
Imports Common.Time
Imports Common.Undoing
Imports Common.Util


Partial Public NotInheritable Class Driver
  Inherits Entity

#Region "FIELDS"

  ' Specification database and the table adapters used to push changes to it.

#End Region

#Region "SUBSIDIARY DRIVERS EQUIPMENT SPECS SYNCHRONIZATION - Battery Equipment"

  ''' <summary>
  ''' Synchronizes the data in <paramref name="myBatSpecs"/> with <paramref name="sdbDataSet"/>.
  ''' </summary>
  ''' <param name="errLog">Where to log errors.</param>
  ''' <returns>An error log containing information about failures in the method.</returns>
  ''' <remarks>This synchronization will remove any existing entries with GUIDs not included in
  ''' <paramref name="myBatSpecs"/>.</remarks>
  Private Function SynchronizeBatterySpecs(
    Optional errLog As Log = Nothing
  ) As Log

    ' Validate input
    Logging.UtilFuncs.ValidateLog(errLog)

    ' Build hash sets to track the GUIDs in sdbDataSet.BatterySpecs that are also in myBatSpecs.
    Dim specGUIDs As New HashSet(Of Guid)(Math.Max(myBatSpecs.Count, sdbDataSet.BatterySpecs.Count))
    ' Both sets hold at most one GUID per existing row, so the larger of the two counts is enough
    ' capacity. With 12 local specs and 30 rows, each set starts with room for 30.
    Dim guidsToDelete As New HashSet(Of Guid)(Math.Max(myBatSpecs.Count, sdbDataSet.BatterySpecs.Count))

    ' Iterate over each BatterySpecsRow to update SDB
    Dim specNeedsGUID As Boolean = False
    ' Every step up to the failure-mode sync sits in one Try. A throw at any point skips all later
    ' steps, so row edits already made in memory are not sent by Update and failure modes are left
    ' unsynced.
    Try
      ' Rows are only read and edited here, never removed. Stale GUIDs are collected and deleted
      ' after the loop, so the Rows collection is not changed while it is being enumerated.
      For Each specRow As SpecificationDBDataSet.BatterySpecsRow In sdbDataSet.BatterySpecs.Rows
        ' OrElse keeps the flag True once any row has an empty GUID. Such rows still go through
        ' the lookup below like any other row.
        specNeedsGUID = specNeedsGUID OrElse
                        specRow.GUID = Guid.Empty

        ' Get the BatterySpec from the driver with this GUID, if any.
        Dim driverSpec As BatterySpec = Nothing
        ' Rows and local specs are paired by GUID alone; no other column is used to match them.
        Dim hasItem As Boolean = myBatSpecs.TryGetItem(specRow.GUID, driverSpec)

        ' Check if we don't have the appropriate item locally and add GUID to remove if not.
        If Not hasItem Then
          TestAddGUIDToRemove(specRow.GUID,
                              "battery specification",
                              guidsToDelete,
                              errLog)
          ' A row queued for deletion is not added to specGUIDs and gets no property updates.
          Continue For
        End If

        ' We've found the appropriate equipment, synchronization SDB will occur later after.
        specGUIDs.Add(specRow.GUID)

        ' if necessary, update general Spec properties
        AssignSpecProperties(driverSpec, specRow)

        ' with Battery-specific properties pushed to the specRow as necessary.
        If driverSpec.MaxChargeRate <> specRow.MaxChargeRate Then _
          specRow.MaxChargeRate = driverSpec.MaxChargeRate

        ' Each column is written only when it differs, so an unchanged row is left untouched and
        ' Update has nothing to send for it.
        If driverSpec.MaxDischargeRate <> specRow.MaxDischargeRate Then _
          specRow.MaxDischargeRate = driverSpec.MaxDischargeRate

        If driverSpec.MaxStateOfCharge <> specRow.MaxStateOfCharge Then _
          specRow.MaxStateOfCharge = driverSpec.MaxStateOfCharge

        If driverSpec.MinStateOfCharge <> specRow.MinStateOfCharge Then _
          specRow.MinStateOfCharge = driverSpec.MinStateOfCharge

        If driverSpec.DesiredStateOfCharge <> specRow.DesiredStateOfCharge Then _
          specRow.DesiredStateOfCharge = driverSpec.DesiredStateOfCharge

        If driverSpec.EnergyCapacity <> specRow.EnergyCapacity Then _
          specRow.EnergyCapacity = driverSpec.EnergyCapacity

        ' Indices 0 to 4 map to the 0, 25, 50, 75 and 100 percent columns, so ChargeEfficiencies
        ' needs at least five entries. With fewer, the index throws into the Catch below.
        With driverSpec.ChargeEfficiencies
          If .Item(0) <> specRow.ChargeEff0 Then specRow.ChargeEff0 = .Item(0)
          If .Item(1) <> specRow.ChargeEff25 Then specRow.ChargeEff25 = .Item(1)
          If .Item(2) <> specRow.ChargeEff50 Then specRow.ChargeEff50 = .Item(2)
          If .Item(3) <> specRow.ChargeEff75 Then specRow.ChargeEff75 = .Item(3)
          If .Item(4) <> specRow.ChargeEff100 Then specRow.ChargeEff100 = .Item(4)
        End With

        ' This uses the same five-point layout as the charge efficiencies, so index 2 is written
        ' to DischargeEff50.
        With driverSpec.DischargeEfficiencies
          If .Item(0) <> specRow.DischargeEff0 Then specRow.DischargeEff0 = .Item(0)
          If .Item(1) <> specRow.DischargeEff25 Then specRow.DischargeEff25 = .Item(1)
          If .Item(2) <> specRow.DischargeEff50 Then specRow.DischargeEff50 = .Item(2)
          If .Item(3) <> specRow.DischargeEff75 Then specRow.DischargeEff75 = .Item(3)
          If .Item(4) <> specRow.DischargeEff100 Then specRow.DischargeEff100 = .Item(4)
        End With

        ' The complex voltage is split across two columns. For example, 230 + 4i is stored as
        ' VoltageReal 230 and VoltageReactive 4.
        With driverSpec.Voltage
          If .Real <> specRow.VoltageReal Then _
            specRow.VoltageReal = .Real
          If .Imaginary <> specRow.VoltageReactive Then _
            specRow.VoltageReactive = .Imaginary
        End With

      Next specRow

      ' Now iterate over any remaining myBatSpecs not included in sdbDataSet yet and add them.
      For Each driverSpec As BatterySpec In myBatSpecs
        ' Only specs that matched an existing row are skipped, so every other local spec gets a
        ' new row.
        If specGUIDs.Contains(driverSpec.GUID) Then Continue For

        ' Add the new specification to the database.
        Dim addedSpec As SpecificationDBDataSet.BatterySpecsRow = sdbDataSet.BatterySpecs.NewBatterySpecsRow()
        ' The new row stays detached until Rows.Add below. BeginEdit and EndEdit group the column
        ' writes before it joins the table.
        addedSpec.BeginEdit()
        AssignSpecProperties(driverSpec, addedSpec)
        addedSpec.MaxChargeRate = driverSpec.MaxChargeRate
        addedSpec.MaxDischargeRate = driverSpec.MaxDischargeRate
        addedSpec.MaxStateOfCharge = driverSpec.MaxStateOfCharge
        addedSpec.MinStateOfCharge = driverSpec.MinStateOfCharge
        addedSpec.DesiredStateOfCharge = driverSpec.DesiredStateOfCharge
        addedSpec.ChargeEff0 = driverSpec.ChargeEfficiencies(0)
        addedSpec.ChargeEff25 = driverSpec.ChargeEfficiencies(1)
        addedSpec.ChargeEff50 = driverSpec.ChargeEfficiencies(2)
        addedSpec.ChargeEff75 = driverSpec.ChargeEfficiencies(3)
        addedSpec.ChargeEff100 = driverSpec.ChargeEfficiencies(4)
        addedSpec.DischargeEff0 = driverSpec.DischargeEfficiencies(0)
        addedSpec.DischargeEff25 = driverSpec.DischargeEfficiencies(1)
        addedSpec.DischargeEff50 = driverSpec.DischargeEfficiencies(2)
        addedSpec.DischargeEff75 = driverSpec.DischargeEfficiencies(3)
        addedSpec.DischargeEff100 = driverSpec.DischargeEfficiencies(4)
        addedSpec.EnergyCapacity = driverSpec.EnergyCapacity
        addedSpec.VoltageReal = driverSpec.Voltage.Real
        addedSpec.VoltageReactive = driverSpec.Voltage.Imaginary
        addedSpec.EndEdit()
        ' Rows are added only after the row loop has finished, so that loop never sees them and
        ' they cannot be queued for deletion in this pass.
        sdbDataSet.BatterySpecs.Rows.Add(addedSpec)
      Next

      ' Check if a Spec with a null GUID was found and add a message to the log if one was
      CheckForNullSpecFound(errLog,
                            specNeedsGUID,
                            Sub() SyncEqpSpecificationsBat(),
                            "battery")

      ' Now remove any entries in sdbDataSet with the GUIDs in guidsToDelete
      RemoveDBEntries(Of SpecificationDBDataSet.BatterySpecsRow)(guidsToDelete,
                                                                 bsTabAdapter.Connection,
                                                                 NameOf(SpecificationDBDataSet.BatterySpecs))

      ' with everything updated/added/removed, update the DB to be safe
      bsTabAdapter.Update(sdbDataSet.BatterySpecs)

      ' Call the method for synchronizing Battery Failure Modes
      SynchronizeFailureModes(myBatSpecs,
                              errLog)

    Catch ex As Exception
      ' Exceptions are logged, not rethrown, so callers learn of a failure only through the
      ' returned log.
      errLog.AddEntry(LogCategories.Error,
                      "Error encountered while synchronizing Battery Specifications with the database reading: """ &
                      Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.",
                      Nothing)
    End Try

    Return errLog

  End Function

#End Region

#Region "SUBSIDIARY DRIVERS EQUIPMENT SPECS SYNCHRONIZATION - Inverter Equipment"

  ''' <summary>
  ''' Synchronizes the data in <paramref name="myInvSpecs"/> with <paramref name="sdbDataSet"/>.
  ''' </summary>
  ''' <param name="errLog">Where to log errors.</param>
  ''' <returns>An error log containing information about failures in the method.</returns>
  ''' <remarks>This synchronization will remove any existing entries with GUIDs not included in
  ''' <paramref name="myInvSpecs"/>.</remarks>
  Private Function SynchronizeInverterSpecs(
    Optional errLog As Log = Nothing
  ) As Log

    ' Validate input
    Logging.UtilFuncs.ValidateLog(errLog)

    ' Build hash sets to track the GUIDs in sdbDataSet.InverterSpecs that are also in myInvSpecs.
    Dim specGUIDs As New HashSet(Of Guid)(Math.Max(myInvSpecs.Count, sdbDataSet.InverterSpecs.Count))
    Dim guidsToDelete As New HashSet(Of Guid)(Math.Max(myInvSpecs.Count, sdbDataSet.InverterSpecs.Count))

    ' Iterate over each InverterSpecsRow to update SDB
    Dim specNeedsGUID As Boolean = False
    Try
      ' This is the same pass as for batteries: rows are edited in place and deletions are only
      ' collected.
      For Each specRow As SpecificationDBDataSet.InverterSpecsRow In sdbDataSet.InverterSpecs.Rows
        specNeedsGUID = specNeedsGUID OrElse
                        specRow.GUID = Guid.Empty

        ' Get the InverterSpec from the driver with this GUID, if any.
        Dim driverSpec As InverterSpec = Nothing
        Dim hasItem As Boolean = myInvSpecs.TryGetItem(specRow.GUID, driverSpec)

        ' Check if we don't have the appropriate item locally and add GUID to remove if not.
        If Not hasItem Then
          TestAddGUIDToRemove(specRow.GUID,
                              "inverter specification",
                              guidsToDelete,
                              errLog)
          Continue For
        End If

        ' We've found the appropriate equipment, synchronization SDB will occur later after.
        specGUIDs.Add(specRow.GUID)

        ' if necessary, update general Spec properties
        AssignSpecProperties(driverSpec, specRow)

        ' with Inverter-specific properties pushed to the specRow as necessary.
        With driverSpec.Voltage
          ' Only voltage is inverter-specific here; all other columns come from
          ' AssignSpecProperties.
          If .Real <> specRow.VoltageReal Then _
            specRow.VoltageReal = .Real
          If .Imaginary <> specRow.VoltageReactive Then _
            specRow.VoltageReactive = .Imaginary
        End With

      Next specRow

      ' Now iterate over any remaining myInvSpecs not included in sdbDataSet yet and add them.
      For Each driverSpec As InverterSpec In myInvSpecs
        If specGUIDs.Contains(driverSpec.GUID) Then Continue For

        ' Add the new specification to the database.
        Dim addedSpec As SpecificationDBDataSet.InverterSpecsRow = sdbDataSet.InverterSpecs.NewInverterSpecsRow()
        addedSpec.BeginEdit()
        AssignSpecProperties(driverSpec, addedSpec)
        addedSpec.VoltageReal = driverSpec.Voltage.Real
        addedSpec.VoltageReactive = driverSpec.Voltage.Imaginary
        addedSpec.EndEdit()
        sdbDataSet.InverterSpecs.Rows.Add(addedSpec)
      Next

      ' Check if a Spec with a null GUID was found and add a message to the log if one was
      CheckForNullSpecFound(errLog,
                            specNeedsGUID,
                            Sub() SyncEqpSpecificationsInv(),
                            "inverter")

      ' Now remove any entries in sdbDataSet with the GUIDs in guidsToDelete
      RemoveDBEntries(Of SpecificationDBDataSet.InverterSpecsRow)(guidsToDelete,
                                                                 isTabAdapter.Connection,
                                                                 NameOf(SpecificationDBDataSet.InverterSpecs))

      ' with everything updated/added/removed, update the DB to be safe
      isTabAdapter.Update(sdbDataSet.InverterSpecs)

      ' Call the method for synchronizing Inverter Failure Modes
      SynchronizeFailureModes(myInvSpecs,
                              errLog)

    Catch ex As Exception
      ' As with the battery sync, the error is logged and swallowed, and the failure-mode sync
      ' does not run after any throw.
      errLog.AddEntry(LogCategories.Error,
                      "Error encountered while synchronizing Inverter Specifications with the database reading: """ &
                      Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.",
                      Nothing)
    End Try

    Return errLog

  End Function

#End Region

#Region "SUBSIDIARY DRIVERS EQUIPMENT SPECS SYNCHRONIZATION - UPS Equipment"

  ''' <summary>
  ''' Synchronizes the data in <paramref name="myUPSSpecs"/> with <paramref name="sdbDataSet"/>.
  ''' </summary>
  ''' <param name="errLog">Where to log errors.</param>
  ''' <returns>An error log containing information about failures in the method.</returns>
  ''' <remarks>This synchronization will remove any existing entries with GUIDs not included in
  ''' <paramref name="myUPSSpecs"/>.</remarks>
  Private Function SynchronizeUPSSpecs(
    Optional errLog As Log = Nothing
  ) As Log

    ' Validate input
    Logging.UtilFuncs.ValidateLog(errLog)

    ' Build hash sets to track the GUIDs in sdbDataSet.UPSSpecs that are also in myUPSSpecs.
    Dim specGUIDs As New HashSet(Of Guid)(Math.Max(myUPSSpecs.Count, sdbDataSet.UPSSpecs.Count))
    Dim guidsToDelete As New HashSet(Of Guid)(Math.Max(myUPSSpecs.Count, sdbDataSet.UPSSpecs.Count))

    ' Iterate over each UPSSpecsRow to update SDB
    Dim specNeedsGUID As Boolean = False
    Try
      ' UPS rows carry the same charge, efficiency and voltage columns as battery rows and are
      ' synced the same way.
      For Each specRow As SpecificationDBDataSet.UPSSpecsRow In sdbDataSet.UPSSpecs.Rows
        specNeedsGUID = specNeedsGUID OrElse
                        specRow.GUID = Guid.Empty

        ' Get the UPSSpec from the driver with this GUID, if any.
        Dim driverSpec As UPSSpec = Nothing
        Dim hasItem As Boolean = myUPSSpecs.TryGetItem(specRow.GUID, driverSpec)

        ' Check if we don't have the appropriate item locally and add GUID to remove if not.
        If Not hasItem Then
          TestAddGUIDToRemove(specRow.GUID,
                              "UPS specification",
                              guidsToDelete,
                              errLog)
          Continue For
        End If

        ' We've found the appropriate equipment, synchronization SDB will occur later after.
        specGUIDs.Add(specRow.GUID)

        ' if necessary, update general Spec properties
        AssignSpecProperties(driverSpec, specRow)

        ' with UPS-specific properties pushed to the specRow as necessary.
        If driverSpec.MaxChargeRate <> specRow.MaxChargeRate Then _
          specRow.MaxChargeRate = driverSpec.MaxChargeRate

        If driverSpec.MaxDischargeRate <> specRow.MaxDischargeRate Then _
          specRow.MaxDischargeRate = driverSpec.MaxDischargeRate

        If driverSpec.MaxStateOfCharge <> specRow.MaxStateOfCharge Then _
          specRow.MaxStateOfCharge = driverSpec.MaxStateOfCharge

        If driverSpec.MinStateOfCharge <> specRow.MinStateOfCharge Then _
          specRow.MinStateOfCharge = driverSpec.MinStateOfCharge

        If driverSpec.DesiredStateOfCharge <> specRow.DesiredStateOfCharge Then _
          specRow.DesiredStateOfCharge = driverSpec.DesiredStateOfCharge

        If driverSpec.EnergyCapacity <> specRow.EnergyCapacity Then _
          specRow.EnergyCapacity = driverSpec.EnergyCapacity

        ' Indices 0 to 4 map to the 0 to 100 percent columns in steps of 25. Fewer than five
        ' entries throws into the Catch below.
        With driverSpec.ChargeEfficiencies
          If .Item(0) <> specRow.ChargeEff0 Then specRow.ChargeEff0 = .Item(0)
          If .Item(1) <> specRow.ChargeEff25 Then specRow.ChargeEff25 = .Item(1)
          If .Item(2) <> specRow.ChargeEff50 Then specRow.ChargeEff50 = .Item(2)
          If .Item(3) <> specRow.ChargeEff75 Then specRow.ChargeEff75 = .Item(3)
          If .Item(4) <> specRow.ChargeEff100 Then specRow.ChargeEff100 = .Item(4)
        End With

        With driverSpec.DischargeEfficiencies
          If .Item(0) <> specRow.DischargeEff0 Then specRow.DischargeEff0 = .Item(0)
          If .Item(1) <> specRow.DischargeEff25 Then specRow.DischargeEff25 = .Item(1)
          If .Item(2) <> specRow.DischargeEff50 Then specRow.DischargeEff50 = .Item(2)
          If .Item(3) <> specRow.DischargeEff75 Then specRow.DischargeEff75 = .Item(3)
          If .Item(4) <> specRow.DischargeEff100 Then specRow.DischargeEff100 = .Item(4)
        End With

        With driverSpec.Voltage
          If .Real <> specRow.VoltageReal Then _
            specRow.VoltageReal = .Real
          If .Imaginary <> specRow.VoltageReactive Then _
            specRow.VoltageReactive = .Imaginary
        End With

      Next specRow

      ' Now iterate over any remaining myUPSSpecs not included in sdbDataSet yet and add them.
      For Each driverSpec As UPSSpec In myUPSSpecs
        If specGUIDs.Contains(driverSpec.GUID) Then Continue For

        ' Add the new specification to the database.
        Dim addedSpec As SpecificationDBDataSet.UPSSpecsRow = sdbDataSet.UPSSpecs.NewUPSSpecsRow()
        addedSpec.BeginEdit()
        AssignSpecProperties(driverSpec, addedSpec)
        addedSpec.MaxChargeRate = driverSpec.MaxChargeRate
        addedSpec.MaxDischargeRate = driverSpec.MaxDischargeRate
        addedSpec.MaxStateOfCharge = driverSpec.MaxStateOfCharge
        addedSpec.MinStateOfCharge = driverSpec.MinStateOfCharge
        addedSpec.DesiredStateOfCharge = driverSpec.DesiredStateOfCharge
        addedSpec.ChargeEff0 = driverSpec.ChargeEfficiencies(0)
        addedSpec.ChargeEff25 = driverSpec.ChargeEfficiencies(1)
        addedSpec.ChargeEff50 = driverSpec.ChargeEfficiencies(2)
        addedSpec.ChargeEff75 = driverSpec.ChargeEfficiencies(3)
        addedSpec.ChargeEff100 = driverSpec.ChargeEfficiencies(4)
        addedSpec.DischargeEff0 = driverSpec.DischargeEfficiencies(0)
        addedSpec.DischargeEff25 = driverSpec.DischargeEfficiencies(1)
        addedSpec.DischargeEff50 = driverSpec.DischargeEfficiencies(2)
        addedSpec.DischargeEff75 = driverSpec.DischargeEfficiencies(3)
        addedSpec.DischargeEff100 = driverSpec.DischargeEfficiencies(4)
        addedSpec.EnergyCapacity = driverSpec.EnergyCapacity
        addedSpec.VoltageReal = driverSpec.Voltage.Real
        addedSpec.VoltageReactive = driverSpec.Voltage.Imaginary
        addedSpec.EndEdit()
        sdbDataSet.UPSSpecs.Rows.Add(addedSpec)
      Next

      ' Check if a Spec with a null GUID was found and add a message to the log if one was
      CheckForNullSpecFound(errLog,
                            specNeedsGUID,
                            Sub() SyncEqpSpecificationsUps(),
                            "UPS")

      ' Now remove any entries in sdbDataSet with the GUIDs in guidsToDelete
      RemoveDBEntries(Of SpecificationDBDataSet.UPSSpecsRow)(guidsToDelete,
                                                             upsTabAdapter.Connection,
                                                             NameOf(SpecificationDBDataSet.UPSSpecs))

      ' with everything updated/added/removed, update the DB to be safe
      upsTabAdapter.Update(sdbDataSet.UPSSpecs)

      ' Call the method for synchronizing UPS Failure Modes
      SynchronizeFailureModes(myUPSSpecs,
                              errLog)

    Catch ex As Exception
      errLog.AddEntry(LogCategories.Error,
                      "Error encountered while synchronizing Uninterruptible Power Supply Specifications with the database reading: """ &
                      Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.",
                      Nothing)
    End Try

    Return errLog

  End Function

#End Region

#Region "SUBSIDIARY DRIVERS EQUIPMENT SPECS SYNCHRONIZATION - Transformer Equipment"

  ''' <summary>
  ''' Synchronizes the data in <paramref name="myTransSpecs"/> with <paramref name="sdbDataSet"/>.
  ''' </summary>
  ''' <param name="errLog">Where to log errors.</param>
  ''' <returns>An error log containing information about failures in the method.</returns>
  ''' <remarks>This synchronization will remove any existing entries with GUIDs not included in
  ''' <paramref name="myTransSpecs"/>.</remarks>
  Private Function SynchronizeTransformerSpecs(
    Optional errLog As Log = Nothing
  ) As Log

    ' Validate input
    Logging.UtilFuncs.ValidateLog(errLog)

    ' Build hash sets to track the GUIDs in sdbDataSet.TransformerSpecs that are also in myTransSpecs.
    Dim specGUIDs As New HashSet(Of Guid)(Math.Max(myTransSpecs.Count, sdbDataSet.TransformerSpecs.Count))
    Dim guidsToDelete As New HashSet(Of Guid)(Math.Max(myTransSpecs.Count, sdbDataSet.TransformerSpecs.Count))

    ' Iterate over each TransformerSpecsRow to update SDB
    Dim specNeedsGUID As Boolean = False
    Try
      For Each specRow As SpecificationDBDataSet.TransformerSpecsRow In sdbDataSet.TransformerSpecs.Rows
        specNeedsGUID = specNeedsGUID OrElse
                        specRow.GUID = Guid.Empty

        ' Get the TransformerSpec from the driver with this GUID, if any.
        Dim driverSpec As TransformerSpec = Nothing
        Dim hasItem As Boolean = myTransSpecs.TryGetItem(specRow.GUID, driverSpec)

        ' Check if we don't have the appropriate item locally and add GUID to remove if not.
        If Not hasItem Then
          TestAddGUIDToRemove(specRow.GUID,
                              "transformer specification",
                              guidsToDelete,
                              errLog)
          Continue For
        End If

        ' We've found the appropriate equipment, synchronization SDB will occur later after.
        specGUIDs.Add(specRow.GUID)

        ' if necessary, update general Spec properties
        AssignSpecProperties(driverSpec, specRow)

        ' with Transformer-specific properties pushed to the specRow as necessary.
        If driverSpec.Capacity <> specRow.Capacity Then _
          specRow.Capacity = driverSpec.Capacity
        ' Impedance is split into its real and imaginary parts. For example, 0.02 + 0.08i is kept
        ' as Resistance 0.02 and Reactance 0.08.
        If driverSpec.Impedance.Real <> specRow.Resistance Then _
          specRow.Resistance = driverSpec.Impedance.Real
        If driverSpec.Impedance.Imaginary <> specRow.Reactance Then _
          specRow.Reactance = driverSpec.Impedance.Imaginary
        ' Type is stored and compared as its ToString text. If that text changes for the same
        ' value, every sync rewrites the column.
        Dim convType As String = driverSpec.Type.ToString()
        If specRow.Type <> convType Then _
          specRow.Type = convType
      Next specRow

      ' Now iterate over any remaining myTransSpecs not included in sdbDataSet yet and add them.
      For Each driverSpec As TransformerSpec In myTransSpecs
        If specGUIDs.Contains(driverSpec.GUID) Then Continue For

        ' Add the new specification to the database.
        Dim addedSpec As SpecificationDBDataSet.TransformerSpecsRow = sdbDataSet.TransformerSpecs.NewTransformerSpecsRow()
        addedSpec.BeginEdit()
        AssignSpecProperties(driverSpec, addedSpec)
        addedSpec.Capacity = driverSpec.Capacity
        ' This is stored in the same text form that the update path compares against.
        addedSpec.Type = driverSpec.Type.ToString()
        addedSpec.Resistance = driverSpec.Resistance
        addedSpec.Reactance = driverSpec.Reactance
        addedSpec.EndEdit()
        sdbDataSet.TransformerSpecs.Rows.Add(addedSpec)
      Next driverSpec

      ' Check if a Spec with a null GUID was found and add a message to the log if one was
      CheckForNullSpecFound(errLog,
                            specNeedsGUID,
                            Sub() SyncEqpSpecificationsTrans(),
                            "transformer")

      ' Now remove any entries in sdbDataSet with the GUIDs in guidsToDelete
      RemoveDBEntries(Of SpecificationDBDataSet.TransformerSpecsRow)(guidsToDelete,
                                                                     transTabAdapter.Connection,
                                                                     NameOf(SpecificationDBDataSet.TransformerSpecs))

      ' with everything updated/added/removed, update the DB to be safe
      transTabAdapter.Update(sdbDataSet.TransformerSpecs)

      ' Call the method for synchronizing Transformer Failure Modes
      SynchronizeFailureModes(myTransSpecs,
                              errLog)

    Catch ex As Exception
      ' A failure here also leaves transformer failure modes unsynced, because that call sits
      ' inside the same Try.
      errLog.AddEntry(LogCategories.Error,
                      "Error encountered while synchronizing Transformer Specifications with the database reading: """ &
                      Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.",
                      Nothing)
    End Try

    Return errLog

  End Function

#End Region

#Region "SUBSIDIARY DRIVERS EQUIPMENT SPECS SYNCHRONIZATION - Water Pipe Equipment"

  ''' <summary>
  ''' Synchronizes the data in <paramref name="myWtrPipeSpecs"/> with <paramref name="sdbDataSet"/>.
  ''' </summary>
  ''' <param name="errLog">Where to log errors.</param>
  ''' <returns>An error log containing information about failures in the method.</returns>
  ''' <remarks>This synchronization will remove any existing entries with GUIDs not included in
  ''' <paramref name="myWtrPipeSpecs"/>.</remarks>
  Private Function SynchronizeWaterPipeSpecs(
    Optional errLog As Log = Nothing
  ) As Log

    ' Validate input
    Logging.UtilFuncs.ValidateLog(errLog)

    ' Build hash sets to track the GUIDs in sdbDataSet.WaterPipeSpecs that are also in myWtrPipeSpecs.
    Dim specGUIDs As New HashSet(Of Guid)(Math.Max(myWtrPipeSpecs.Count, sdbDataSet.WaterPipeSpecs.Count))
    Dim guidsToDelete As New HashSet(Of Guid)(Math.Max(myWtrPipeSpecs.Count, sdbDataSet.WaterPipeSpecs.Count))

    ' Iterate over each WaterPipeSpecsRow to update SDB
    Dim specNeedsGUID As Boolean = False
    Try
      For Each specRow As SpecificationDBDataSet.WaterPipeSpecsRow In sdbDataSet.WaterPipeSpecs.Rows
        ' This table's column is named Guid rather than GUID. The empty-GUID rule is the same as
        ' for the other tables.
        specNeedsGUID = specNeedsGUID OrElse
                        specRow.Guid = Guid.Empty

        ' Get the WaterPipeSpec from the driver with this GUID, if any.
        Dim driverSpec As WaterPipeSpec = Nothing
        Dim hasItem As Boolean = myWtrPipeSpecs.TryGetItem(specRow.Guid, driverSpec)

        ' Check if we don't have the appropriate item locally and add GUID to remove if not.
        If Not hasItem Then
          TestAddGUIDToRemove(specRow.Guid,
                              "water pipe specification",
                              guidsToDelete,
                              errLog)
          Continue For
        End If

        ' We've found the appropriate Equipment, synchronization SDB will occur later after.
        specGUIDs.Add(specRow.Guid)

        ' if necessary, update general Spec properties
        AssignSpecProperties(driverSpec, specRow)

        ' with WaterPipes-specific properties pushed to the specRow as necessary.
        If driverSpec.Diameter <> specRow.Diameter Then _
          specRow.Diameter = driverSpec.Diameter
        ' MinorLossCoeff and RoughnessCoeff follow the same write-only-on-change rule as the
        ' diameter.
        If driverSpec.MinorLossCoefficient <> specRow.MinorLossCoeff Then
          specRow.MinorLossCoeff = driverSpec.MinorLossCoefficient
        End If
        If driverSpec.RoughnessCoefficient <> specRow.RoughnessCoeff Then
          specRow.RoughnessCoeff = driverSpec.RoughnessCoefficient
        End If

      Next specRow

      ' Now iterate over any remaining myWtrPipeSpecs not included in sdbDataSet yet and add them.
      For Each driverSpec As WaterPipeSpec In myWtrPipeSpecs
        If specGUIDs.Contains(driverSpec.GUID) Then Continue For
        ' The row is created before BeginEdit but stays detached until Rows.Add. If a column write
        ' throws, nothing reaches the table.
        Dim addedSpec As SpecificationDBDataSet.WaterPipeSpecsRow = sdbDataSet.WaterPipeSpecs.NewWaterPipeSpecsRow()

        ' Add the new specification to the database.
        addedSpec.BeginEdit()
        AssignSpecProperties(driverSpec, addedSpec)
        addedSpec.Diameter = driverSpec.Diameter
        addedSpec.MinorLossCoeff = driverSpec.MinorLossCoefficient
        addedSpec.RoughnessCoeff = driverSpec.RoughnessCoefficient
        addedSpec.EndEdit()
        sdbDataSet.WaterPipeSpecs.Rows.Add(addedSpec)

      Next driverSpec

      ' Check if a Spec with a null GUID was found and add a message to the log if one was
      CheckForNullSpecFound(errLog,
                            specNeedsGUID,
                            Sub() SyncEqpSpecificationsWtrPipe(),
                            "water pipe")

      ' Now remove any entries in sdbDataSet with the GUIDs in guidsToDelete
      RemoveDBEntries(Of SpecificationDBDataSet.WaterPipeSpecsRow)(guidsToDelete,
                                                                   wPipeTabAdapter.Connection,
                                                                   NameOf(SpecificationDBDataSet.WaterPipeSpecs))

      ' with everything updated/added/removed, update the DB to be safe
      wPipeTabAdapter.Update(sdbDataSet.WaterPipeSpecs)

      ' Call the method for synchronizing Water Pipe Failure Modes
      SynchronizeFailureModes(myWtrPipeSpecs,
                              errLog)

    Catch ex As Exception
      errLog.AddEntry(LogCategories.Error,
                      "Error encountered while synchronizing Water Pipe Specifications with the database reading: """ &
                      Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.",
                      Nothing)
    End Try

    Return errLog

  End Function

#End Region

End Class
