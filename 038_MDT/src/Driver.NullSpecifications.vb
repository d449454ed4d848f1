' Keeps the in-memory specification collections and their failure modes in step with the typed
' specification dataset held in sdbDataSet. It also makes sure each specification table loaded
' here gains a "null" row, with GUID equal to Guid.Empty, whenever that row is missing. Loading
' runs through LoadSpecsFromDB: HasNullSpec checks the table, the matching AddNull...ToDB builder
' adds the row if needed, LoadAllSpecs builds one spec object per row and DoInsert puts the null
' spec first, and ReadFailureModes then attaches failure-mode rows by owner GUID.
' SynchronizeFailureModes goes the other way, comparing each item's failure modes with the
' FailureModes rows, updating, adding and deleting, then pushing through fmTabAdapter. The removal
' event handlers cancel any attempt to remove a null spec, so it stays in memory.
Imports MDT.SpecificationDBDataSetTableAdapters
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Misc.ExcelConstants
Imports Common.MathML
Imports Common.Time
Imports Common.Units
Imports Common.DataManagement
Imports ZipLib = ICSharpCode.SharpZipLib.Zip

Partial Public NotInheritable Class Driver
	Inherits Entity

#Region "Member Variables"

#End Region

#Region "Private Methods"

	''' <summary>
	''' For each item, scans every FailureModes row owned by that item's GUID. Rows with no matching
	''' in-memory mode are queued for deletion, and matching rows are refreshed. Modes with no row
	''' are then added, queued rows are removed, and the table adapter is updated. A failure on one
	''' item is logged and the loop moves on to the next item, and errLog is returned after
	''' ValidateLog has been applied to it.
	''' </summary>
	Private Function SynchronizeFailureModes(forItems As IEnumerable(Of IUnreliable(Of FailureMode)), Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)

		For Each r In forItems
			' inDB records which in-memory modes already have a row, so the add loop below only
			' creates rows for the rest. The in-memory count is only a capacity hint.
			Dim inDB As New HashSet(Of Guid)(r.FailureModes.Count)
			Dim removeFromDB As New HashSet(Of Guid)(r.FailureModes.Count)
			Try

				' The whole FailureModes table is scanned once per item, so the cost grows with
				' items times rows.
				For Each dbFMRow As SpecificationDBDataSet.FailureModesRow In Me.sdbDataSet.FailureModes.Rows
					If dbFMRow.OwnerGUID = r.GUID Then
						Dim fm As FailureMode = Nothing
						If Not r.FailureModes.TryGetItem(dbFMRow.GUID, fm) Then
							'in DB but not in memory
							removeFromDB.Add(dbFMRow.GUID)
						Else
							'in DB and in memory
							inDB.Add(dbFMRow.GUID)

							AssignEntityProperties(fm, dbFMRow)

							Dim newDistStr As String = CreateDistributionDBString(fm.MTBF)
							' Assigning only when the text differs avoids marking an unchanged row
							' as modified, so Update sends nothing for it.
							If newDistStr <> dbFMRow.MTBFDistStr Then dbFMRow.MTBFDistStr = newDistStr
							newDistStr = CreateDistributionDBString(fm.MTTR)
							If newDistStr <> dbFMRow.MTTRDistStr Then dbFMRow.MTTRDistStr = newDistStr
						End If
					End If
				Next

				'in memory but not in DB
				For Each fm In r.FailureModes
					' Any mode not matched by GUID in the scan above gets a new row under this
					' item's GUID.
					If Not inDB.Contains(fm.GUID) Then AddFailureModeToDB(r.GUID, fm)
				Next

				'clean up old failure modes
				RemoveDBEntries(Of SpecificationDBDataSet.FailureModesRow)(removeFromDB, fmTabAdapter.Connection, "FailureModes")

				' Update pushes every pending change in the FailureModes table, not only this
				' item's rows.
				fmTabAdapter.Update(Me.sdbDataSet.FailureModes)

			Catch ex As Exception
				' The item's GUID and type, together with the full exception message, go into the
				' log, and synchronization continues with the next item.
				errLog.AddEntry(LogCategories.Error, $"Error encountered while synchronizing Failure Modes of {Common.Entities.UtilFuncs.GetTypeAndIDString(r)} with the database reading: ""{Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False)}"".", Nothing)
				' The item's unsaved rows are dropped, so the next item's Update does not fail on them.
				Me.sdbDataSet.FailureModes.RejectChanges()
			End Try

		Next

		Return errLog
	End Function

	''' <summary>
	''' Applies the single-item overload to each element in turn, so every spec in a typed
	''' collection gets its failure modes.
	''' </summary>
	Private Sub ReadFailureModes(Of UnrelT As IUnreliable(Of FailureMode))(forUnrels As IEnumerable(Of UnrelT))
		For Each u In forUnrels
			ReadFailureModes(u)
		Next
	End Sub

	''' <summary>
	''' Builds a FailureMode for each row owned by this item, taking the row's StringID, notes and
	''' both distribution strings. GUIDs already in the item's collection are skipped, so reading
	''' twice does not duplicate modes.
	''' </summary>
	Private Sub ReadFailureModes(forUnrel As IUnreliable(Of FailureMode))
		For Each fmRow As SpecificationDBDataSet.FailureModesRow In Me.sdbDataSet.FailureModes.Rows
			If fmRow.OwnerGUID = forUnrel.GUID AndAlso Not forUnrel.FailureModes.ContainsKey(fmRow.GUID) Then
				Dim newFM As New FailureMode(fmRow.StringID) With {
					.Notes = fmRow.Notes,
					.MTBF = ParseDistributionDBString(fmRow.MTBFDistStr, False),
					.MTTR = ParseDistributionDBString(fmRow.MTTRDistStr, False)
				   }
				' Gives the new mode the row's GUID, so a later SynchronizeFailureModes pairs it
				' with this row instead of deleting the row and adding a copy.
				newFM.ResetUID(fmRow.GUID)
				forUnrel.FailureModes.Add(newFM)
			End If
		Next
	End Sub

	''' <summary>
	''' Writes val only when the cell is DBNull or not Equal to it. For example, a new row's DBNull
	''' "UnitSystem" cell gets "SI", but a cell already holding "SI" is left alone. Because
	''' Object.Equals also compares types, a cell whose stored type differs from ValT is rewritten
	''' every time.
	''' </summary>
	Private Shared Sub ExecuteNullPropAssign(Of ValT)(colName As String, toRow As DataRow, val As ValT)
		Dim c As DataColumn = toRow.Table.Columns(colName)
		Dim v As Object = toRow(c)
		If v Is DBNull.Value OrElse Not v.Equals(val) Then toRow(c) = val
	End Sub
	''' <summary>
	''' Base defaults shared by every null spec: the given display name, empty notes, zero physical
	''' and cost values, SI units, and a GUID of Guid.Empty. HasNullSpec and CancelNullSpecRemoval
	''' look for that GUID.
	''' </summary>
	Private Shared Sub AssignNullSpecProperties(specName As String, toRow As DataRow)
		ExecuteNullPropAssign("StringID", toRow, specName)
		ExecuteNullPropAssign("Notes", toRow, String.Empty)
		ExecuteNullPropAssign("GUID", toRow, Guid.Empty)
		ExecuteNullPropAssign("Volume", toRow, 0.0)
		ExecuteNullPropAssign("Cost", toRow, 0D)
		ExecuteNullPropAssign("OpCost", toRow, 0D)
		ExecuteNullPropAssign("Weight", toRow, 0.0)
		ExecuteNullPropAssign("UnitSystem", toRow, "SI")
	End Sub
	''' <summary>
	''' Generator layer: base defaults plus zero capacity and voltages.
	''' </summary>
	Private Shared Sub AssignNullGenSpecProperties(specName As String, toRow As DataRow)
		AssignNullSpecProperties(specName, toRow)
		ExecuteNullPropAssign("Capacity", toRow, 0.0)
		ExecuteNullPropAssign("VoltageReal", toRow, 0.0)
		ExecuteNullPropAssign("VoltageReactive", toRow, 0.0)
	End Sub
	''' <summary>
	''' Fossil-generator layer on top of the generator layer. Most columns are zeroed, but the two
	''' string columns get fixed text values instead of zeros.
	''' </summary>
	Private Shared Sub AssignNullFossilGenSpecProperties(specName As String, toRow As DataRow)
		AssignNullGenSpecProperties(specName, toRow)
		ExecuteNullPropAssign("StartupTime", toRow, 0.0)
		ExecuteNullPropAssign("RecoverableHeatRate", toRow, 0.0)
		ExecuteNullPropAssign("StartProbabilities", toRow, "1.0")
		ExecuteNullPropAssign("StartFailMTTRDistStr", toRow, "2;E[0.25;0]")
		ExecuteNullPropAssign("Eff0", toRow, 0.0)
		ExecuteNullPropAssign("Eff25", toRow, 0.0)
		ExecuteNullPropAssign("Eff50", toRow, 0.0)
		ExecuteNullPropAssign("Eff75", toRow, 0.0)
		ExecuteNullPropAssign("Eff100", toRow, 0.0)
		ExecuteNullPropAssign("FUse0", toRow, 0.0)
		ExecuteNullPropAssign("FUse25", toRow, 0.0)
		ExecuteNullPropAssign("FUse50", toRow, 0.0)
		ExecuteNullPropAssign("FUse75", toRow, 0.0)
		ExecuteNullPropAssign("FUse100", toRow, 0.0)
	End Sub
	''' <summary>
	''' Battery layer: base defaults plus zeroed rates, efficiency points, energy capacity,
	''' state-of-charge limits and voltages. UPS null specs reuse this layer.
	''' </summary>
	Private Shared Sub AssignNullBatterySpecProperties(specName As String, toRow As DataRow)
		AssignNullSpecProperties(specName, toRow)
		ExecuteNullPropAssign("MaxChargeRate", toRow, 0.0)
		ExecuteNullPropAssign("MaxDischargeRate", toRow, 0.0)
		ExecuteNullPropAssign("ChargeEff0", toRow, 0.0)
		ExecuteNullPropAssign("ChargeEff25", toRow, 0.0)
		ExecuteNullPropAssign("ChargeEff50", toRow, 0.0)
		ExecuteNullPropAssign("ChargeEff75", toRow, 0.0)
		ExecuteNullPropAssign("ChargeEff100", toRow, 0.0)
		ExecuteNullPropAssign("DischargeEff0", toRow, 0.0)
		ExecuteNullPropAssign("DischargeEff25", toRow, 0.0)
		ExecuteNullPropAssign("DischargeEff50", toRow, 0.0)
		ExecuteNullPropAssign("DischargeEff75", toRow, 0.0)
		ExecuteNullPropAssign("DischargeEff100", toRow, 0.0)
		ExecuteNullPropAssign("MaxDischargeRate", toRow, 0.0)
		ExecuteNullPropAssign("EnergyCapacity", toRow, 0.0)
		ExecuteNullPropAssign("MinStateOfCharge", toRow, 0.0)
		ExecuteNullPropAssign("MaxStateOfCharge", toRow, 0.0)
		ExecuteNullPropAssign("DesiredStateOfCharge", toRow, 0.0)
		ExecuteNullPropAssign("VoltageReal", toRow, 0.0)
		ExecuteNullPropAssign("VoltageReactive", toRow, 0.0)
	End Sub

	''' <summary>
	''' Each AddNull...ToDB builder fills a new typed row between BeginEdit and EndEdit and adds it
	''' to its dataset table, where it stays as an Added row. Nothing here writes to the database.
	''' The constant True return fits the Func(Of Boolean) that LoadSpecsFromDB takes.
	''' </summary>
	Private Function AddNullLineSpecToDB() As Boolean
		Dim newLine = Me.sdbDataSet.LineSpecs.NewLineSpecsRow()
		newLine.BeginEdit()
		AssignNullSpecProperties("No Line", newLine)
		newLine.Resistance = 0
		newLine.Reactance = 0
		newLine.Capacity = 0
		newLine.EndEdit()
		Me.sdbDataSet.LineSpecs.Rows.Add(newLine)
		Return True
	End Function

	''' <summary>
	''' Same as the line builder, without a capacity column.
	''' </summary>
	Private Function AddNullSwitchSpecToDB() As Boolean
		Dim newLine = Me.sdbDataSet.SwitchSpecs.NewSwitchSpecsRow()
		newLine.BeginEdit()
		AssignNullSpecProperties("No Switch", newLine)
		newLine.Resistance = 0
		newLine.Reactance = 0
		newLine.EndEdit()
		Me.sdbDataSet.SwitchSpecs.Rows.Add(newLine)
		Return True
	End Function

	''' <summary>
	''' Diesel, natural gas and propane generator null rows use only the fossil-generator defaults.
	''' </summary>
	Private Function AddNullDieselGeneratorSpecToDB() As Boolean
		Dim newDGen = Me.sdbDataSet.DieselGeneratorSpecs.NewDieselGeneratorSpecsRow()
		newDGen.BeginEdit()
		AssignNullFossilGenSpecProperties("No Generator", newDGen)
		newDGen.EndEdit()
		Me.sdbDataSet.DieselGeneratorSpecs.Rows.Add(newDGen)
		Return True
	End Function

	''' <summary>
	''' Diesel and propane tank null rows are base defaults plus zero capacity.
	''' </summary>
	Private Function AddNullDieselTankSpecToDB() As Boolean
		Dim newDTank = Me.sdbDataSet.DieselTankSpecs.NewDieselTankSpecsRow()
		newDTank.BeginEdit()
		AssignNullSpecProperties("No Tank", newDTank)
		newDTank.Capacity = 0
		newDTank.EndEdit()
		Me.sdbDataSet.DieselTankSpecs.Rows.Add(newDTank)
		Return True
	End Function

	Private Function AddNullPropaneTankSpecToDB() As Boolean
		Dim newPTank = Me.sdbDataSet.PropaneTankSpecs.NewPropaneTankSpecsRow()
		newPTank.BeginEdit()
		AssignNullSpecProperties("No Tank", newPTank)
		newPTank.Capacity = 0
		newPTank.EndEdit()
		Me.sdbDataSet.PropaneTankSpecs.Rows.Add(newPTank)
		Return True
	End Function

	Private Function AddNullNaturalGasGeneratorSpecToDB() As Boolean
		Dim newNGGen = Me.sdbDataSet.NaturalGasGeneratorSpecs.NewNaturalGasGeneratorSpecsRow()
		newNGGen.BeginEdit()
		AssignNullFossilGenSpecProperties("No Generator", newNGGen)
		newNGGen.EndEdit()
		Me.sdbDataSet.NaturalGasGeneratorSpecs.Rows.Add(newNGGen)
		Return True
	End Function

	Private Function AddNullPropaneGeneratorSpecToDB() As Boolean
		Dim newPGen = Me.sdbDataSet.PropaneGeneratorSpecs.NewPropaneGeneratorSpecsRow()
		newPGen.BeginEdit()
		AssignNullFossilGenSpecProperties("No Generator", newPGen)
		newPGen.EndEdit()
		Me.sdbDataSet.PropaneGeneratorSpecs.Rows.Add(newPGen)
		Return True
	End Function

	''' <summary>
	''' Solar, wind and hydro null rows get the generator layer only, with no fossil columns.
	''' </summary>
	Private Function AddNullSolarGeneratorSpecToDB() As Boolean
		Dim newSGen = Me.sdbDataSet.SolarGeneratorSpecs.NewSolarGeneratorSpecsRow()
		newSGen.BeginEdit()
		AssignNullGenSpecProperties("No Generator", newSGen)
		newSGen.EndEdit()
		Me.sdbDataSet.SolarGeneratorSpecs.Rows.Add(newSGen)
		Return True
	End Function

	Private Function AddNullWindGeneratorSpecToDB() As Boolean
		Dim newWGen = Me.sdbDataSet.WindGeneratorSpecs.NewWindGeneratorSpecsRow()
		newWGen.BeginEdit()
		AssignNullGenSpecProperties("No Generator", newWGen)
		newWGen.EndEdit()
		Me.sdbDataSet.WindGeneratorSpecs.Rows.Add(newWGen)
		Return True
	End Function

	Private Function AddNullHydroGeneratorSpecToDB() As Boolean
		Dim newHGen = Me.sdbDataSet.HydroGeneratorSpecs.NewHydroGeneratorSpecsRow()
		newHGen.BeginEdit()
		AssignNullGenSpecProperties("No Generator", newHGen)
		newHGen.EndEdit()
		Me.sdbDataSet.HydroGeneratorSpecs.Rows.Add(newHGen)
		Return True
	End Function

	Private Function AddNullBatterySpecToDB() As Boolean
		Dim newBatt = Me.sdbDataSet.BatterySpecs.NewBatterySpecsRow()
		newBatt.BeginEdit()
		AssignNullBatterySpecProperties("No Battery", newBatt)
		newBatt.EndEdit()
		Me.sdbDataSet.BatterySpecs.Rows.Add(newBatt)
		Return True
	End Function

	Private Function AddNullInverterSpecToDB() As Boolean
		Dim newInv = Me.sdbDataSet.InverterSpecs.NewInverterSpecsRow()
		newInv.BeginEdit()
		AssignNullSpecProperties("No Inverter", newInv)
		newInv.VoltageReal = 0
		newInv.VoltageReactive = 0
		newInv.EndEdit()
		Me.sdbDataSet.InverterSpecs.Rows.Add(newInv)
		Return True
	End Function

	Private Function AddNullUPSSpecToDB() As Boolean
		Dim newUPS = Me.sdbDataSet.UPSSpecs.NewUPSSpecsRow()
		newUPS.BeginEdit()
		' UPS rows share the battery column set, so the battery defaults fill them.
		AssignNullBatterySpecProperties("No UPS", newUPS)
		newUPS.EndEdit()
		Me.sdbDataSet.UPSSpecs.Rows.Add(newUPS)
		Return True
	End Function

	Private Function AddNullTransformerSpecToDB() As Boolean
		Dim newTrans = Me.sdbDataSet.TransformerSpecs.NewTransformerSpecsRow()
		newTrans.BeginEdit()
		AssignNullSpecProperties("No Transformer", newTrans)
		' Type is stored as the enum member's name text, here Wye.
		newTrans.Type = Transformer.StyleEnum.Wye.ToString()
		newTrans.Capacity = 0
		newTrans.Resistance = 0
		newTrans.Reactance = 0
		newTrans.EndEdit()
		Me.sdbDataSet.TransformerSpecs.Rows.Add(newTrans)
		Return True
	End Function

	Private Function AddNullWaterPumpSpecToDB() As Boolean
		Dim newWPump = Me.sdbDataSet.WaterPumpSpecs.NewWaterPumpSpecsRow()
		newWPump.BeginEdit()
		AssignNullSpecProperties("No Water Pump", newWPump)
		newWPump.VoltageReal = 0
		newWPump.VoltageReactive = 0
		' Type holds a number here, unlike TransformerSpecs, which stores a name.
		newWPump.Type = 1
		newWPump.PowerSetting = 0
		newWPump.EndEdit()
		Me.sdbDataSet.WaterPumpSpecs.Rows.Add(newWPump)
		Return True
	End Function

	Private Function AddNullWaterPipeSpecToDB() As Boolean
		Dim newWPipe = Me.sdbDataSet.WaterPipeSpecs.NewWaterPipeSpecsRow()
		newWPipe.BeginEdit()
		AssignNullSpecProperties("No Water Pipe", newWPipe)
		newWPipe.Diameter = 0
		newWPipe.MinorLossCoeff = 0
		newWPipe.RoughnessCoeff = 0
		newWPipe.EndEdit()
		Me.sdbDataSet.WaterPipeSpecs.Rows.Add(newWPipe)
		Return True
	End Function

	Private Function AddNullWaterTankSpecToDB() As Boolean
		Dim newWTank = Me.sdbDataSet.WaterStorageTankSpecs.NewWaterStorageTankSpecsRow()
		newWTank.BeginEdit()
		AssignNullSpecProperties("No Water Tank", newWTank)
		newWTank.Diameter = 0
		newWTank.MinVolume = 0
		newWTank.MinWaterLevel = 0
		newWTank.MaxWaterLevel = 0
		' Overflow is a flag column, so its null value is True instead of zero.
		newWTank.Overflow = True
		newWTank.Shape = 0
		newWTank.EndEdit()
		Me.sdbDataSet.WaterStorageTankSpecs.Rows.Add(newWTank)
		Return True
	End Function

	Private Function AddNullWaterValveSpecToDB() As Boolean
		Dim newWValve = Me.sdbDataSet.WaterValveSpecs.NewWaterValveSpecsRow()
		newWValve.BeginEdit()
		AssignNullSpecProperties("No Water Valve", newWValve)
		newWValve.Diameter = 0
		newWValve.MinorLossCoeff = 0
		newWValve.TCVLossCoefficient = 0
		newWValve.Flow = 0
		newWValve.Pressure = 0
		newWValve.Type = 3
		newWValve.EndEdit()
		Me.sdbDataSet.WaterValveSpecs.Rows.Add(newWValve)
		Return True
	End Function

	''' <summary>
	''' One handler per specification type. Each one forwards to CancelNullSpecRemoval with a
	''' readable type name for the message.
	''' </summary>
	Private Sub me_RemovingLineSpecification(sender As Driver, args As ModifyingListEventArgs(Of LineSpec))
		CancelNullSpecRemoval(args, "line")
	End Sub
	Private Sub me_RemovingSwitchSpecification(sender As Driver, args As ModifyingListEventArgs(Of SwitchSpec))
		CancelNullSpecRemoval(args, "switch")
	End Sub
	Private Sub me_RemovingDieselGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
		CancelNullSpecRemoval(args, "diesel generator")
	End Sub
	Private Sub me_RemovingDieselTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of DieselTankSpec))
		CancelNullSpecRemoval(args, "diesel tank")
	End Sub
	Private Sub me_RemovingPropaneTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of PropaneTankSpec))
		CancelNullSpecRemoval(args, "propane tank")
	End Sub
	Private Sub me_RemovingNaturalGasGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
		CancelNullSpecRemoval(args, "natural gas generator")
	End Sub
	Private Sub me_RemovingPropaneGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
		CancelNullSpecRemoval(args, "propane generator")
	End Sub
	Private Sub me_RemovingSolarGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of SolarGeneratorSpec))
		CancelNullSpecRemoval(args, "solar generator")
	End Sub
	Private Sub me_RemovingWindGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of WindGeneratorSpec))
		CancelNullSpecRemoval(args, "wind generator")
	End Sub
	Private Sub me_RemovingHydroGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of HydroGeneratorSpec))
		CancelNullSpecRemoval(args, "hydro generator")
	End Sub
	Private Sub me_RemovingBatterySpecification(sender As Driver, args As ModifyingListEventArgs(Of BatterySpec))
		CancelNullSpecRemoval(args, "battery")
	End Sub
	Private Sub me_RemovingInverterSpecification(sender As Driver, args As ModifyingListEventArgs(Of InverterSpec))
		CancelNullSpecRemoval(args, "inverter")
	End Sub
	Private Sub me_RemovingUninterruptiblePowerSupplySpecification(sender As Driver, args As ModifyingListEventArgs(Of UPSSpec))
		CancelNullSpecRemoval(args, "uninterruptible power supply")
	End Sub
	Private Sub me_RemovingTransformerSpecification(sender As Driver, args As ModifyingListEventArgs(Of TransformerSpec))
		CancelNullSpecRemoval(args, "transformer")
	End Sub
	Private Sub me_RemovingWaterPumpSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterPumpSpec))
		CancelNullSpecRemoval(args, "water pump")
	End Sub
	Private Sub me_RemovingWaterPipeSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterPipeSpec))
		CancelNullSpecRemoval(args, "water pipe")
	End Sub
	Private Sub me_RemovingWaterValveSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterValveSpec))
		CancelNullSpecRemoval(args, "water valve")
	End Sub
	Private Sub me_RemovingWaterStorageTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterStorageTankSpec))
		CancelNullSpecRemoval(args, "water tank")
	End Sub
	''' <summary>
	''' Cancels the removal, with an Error-category reason, only when the item's GUID is Guid.Empty.
	''' Any other spec is removed normally. The message's claim that the row is re-added holds
	''' because LoadSpecsFromDB adds a null row whenever a table lacks one.
	''' </summary>
	Private Shared Sub CancelNullSpecRemoval(Of SpecT As IUniquelyIdentified)(args As ModifyingListEventArgs(Of SpecT), entityType As String)
		If args.Item.GUID = Guid.Empty Then _
		 args.CancelWithReason($"The null {entityType} specification is required by the application and thus cannot be removed.  " &
		  "If removed from the DB independently, it will be re-added by the application.", LogCategories.Error)
	End Sub

	''' <summary>
	''' Registers a fixed set of six log tags as taboo with LogEntryRegistry. Each call registers
	''' the same six again.
	''' </summary>
	Private Shared Sub LoadDefaultTaboos()
		LogEntryRegistry.AddTabooTag("W0014")
		LogEntryRegistry.AddTabooTag("W0016")
		LogEntryRegistry.AddTabooTag("W0030")
		LogEntryRegistry.AddTabooTag("W0017")
		LogEntryRegistry.AddTabooTag("W0019")
		LogEntryRegistry.AddTabooTag("I0027")
	End Sub

	''' <summary>
	''' Puts a spec whose GUID is Guid.Empty at index 0 and appends all others, so the null spec
	''' ends up first whatever the row order. For example, rows [A, null, B] give [A], then [null,
	''' A], then [null, A, B].
	''' </summary>
	Private Shared Sub DoInsert(Of SpecT As IUniquelyIdentified)(spec As SpecT, specCol As IList(Of SpecT))
		Dim insertIdx As Integer = If(spec.GUID = Guid.Empty, 0, specCol.Count)

		'Note, even though the insert logistics are all performed here, the event firing is still handled out up a level (in all cases)
		'  this optimization is left to the consumer, s.t. only a single firing can be performed after all inserts are completed (if needed)
		specCol.Insert(insertIdx, spec)
	End Sub
	''' <summary>
	''' Finds SpecT's public constructor that takes exactly a RowT and calls it once per row. If no
	''' such constructor exists, ctor is Nothing and the first Invoke fails. Specs are added to
	''' specCol without clearing it first, so existing entries remain.
	''' </summary>
	Private Shared Sub LoadAllSpecs(Of RowT As DataRow, SpecT As IUniquelyIdentified)(inCol As DataRowCollection, specCol As IList(Of SpecT))
		Dim ctor As System.Reflection.ConstructorInfo = GetType(SpecT).GetConstructor({GetType(RowT)})
		For Each dbSpecRow In inCol
			DoInsert(CType(ctor.Invoke({dbSpecRow}), SpecT), specCol)
		Next
	End Sub

	''' <summary>
	''' Reads the GUID property of the typed row class by reflection, ignoring case, and stops at
	''' the first row whose value is Guid.Empty. An empty table returns False, which leads the
	''' caller to add a null row.
	''' </summary>
	Private Shared Function HasNullSpec(Of RowT)(inCol As DataRowCollection) As Boolean
		Dim guidProp As System.Reflection.PropertyInfo = GetType(RowT).GetProperty("GUID", System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
		For Each dbSpecRow In inCol
			If CType(guidProp.GetValue(dbSpecRow), Guid) = Guid.Empty Then Return True
		Next

		Return False
	End Function
	''' <summary>
	''' The order matters. The null row is added before LoadAllSpecs walks drCol, so it is loaded
	''' like any other row. Failure modes are read only after every spec exists with its row GUID.
	''' The Boolean from addFunc is not used.
	''' </summary>
	Private Sub LoadSpecsFromDB(Of RowT As DataRow, SpecT As Specification)(drCol As DataRowCollection, specCol As IList(Of SpecT), addFunc As Func(Of Boolean))
		If Not HasNullSpec(Of RowT)(drCol) Then addFunc.Invoke

		LoadAllSpecs(Of RowT, SpecT)(drCol, specCol)
		ReadFailureModes(specCol)
	End Sub

	''' <summary>
	''' Each LoadXxxSpecsFromDB wrapper binds one dataset table, its in-memory collection and its
	''' null-row builder to LoadSpecsFromDB.
	''' </summary>
	Private Sub LoadLineSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.LineSpecsRow, LineSpec)(Me.sdbDataSet.LineSpecs.Rows, myLineSpecs, Function() AddNullLineSpecToDB())
	End Sub
	Private Sub LoadSwitchSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.SwitchSpecsRow, SwitchSpec)(Me.sdbDataSet.SwitchSpecs.Rows, mySwitchSpecs, Function() AddNullSwitchSpecToDB())
	End Sub
	Private Sub LoadDieselGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.DieselGeneratorSpecsRow, DieselGeneratorSpec)(Me.sdbDataSet.DieselGeneratorSpecs.Rows, myDGenSpecs, Function() AddNullDieselGeneratorSpecToDB())
	End Sub
	Private Sub LoadDieselTankGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.DieselTankSpecsRow, DieselTankSpec)(Me.sdbDataSet.DieselTankSpecs.Rows, myDTankSpecs, Function() AddNullDieselTankSpecToDB())
	End Sub
	Private Sub LoadPropaneTankGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.PropaneTankSpecsRow, PropaneTankSpec)(Me.sdbDataSet.PropaneTankSpecs.Rows, myPTankSpecs, Function() AddNullPropaneTankSpecToDB())
	End Sub
	Private Sub LoadNaturalGasGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.NaturalGasGeneratorSpecsRow, NaturalGasGeneratorSpec)(Me.sdbDataSet.NaturalGasGeneratorSpecs.Rows, myNGGenSpecs, Function() AddNullNaturalGasGeneratorSpecToDB())
	End Sub
	Private Sub LoadPropaneGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.PropaneGeneratorSpecsRow, PropaneGeneratorSpec)(Me.sdbDataSet.PropaneGeneratorSpecs.Rows, myPGenSpecs, Function() AddNullPropaneGeneratorSpecToDB())
	End Sub
	Private Sub LoadSolarGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.SolarGeneratorSpecsRow, SolarGeneratorSpec)(Me.sdbDataSet.SolarGeneratorSpecs.Rows, mySGenSpecs, Function() AddNullSolarGeneratorSpecToDB())
	End Sub
	Private Sub LoadWindGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.WindGeneratorSpecsRow, WindGeneratorSpec)(Me.sdbDataSet.WindGeneratorSpecs.Rows, myWGenSpecs, Function() AddNullWindGeneratorSpecToDB())
	End Sub
	Private Sub LoadHydroGeneratorSpecsFromDB()
		Me.LoadSpecsFromDB(Of SpecificationDBDataSet.HydroGeneratorSpecsRow, HydroGeneratorSpec)(Me.sdbDataSet.HydroGeneratorSpecs.Rows, myHGenSpecs, Function() AddNullHydroGeneratorSpecToDB())
	End Sub

#End Region

End Class
