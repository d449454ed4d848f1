#Region " Imports "

Imports System.ComponentModel.DataAnnotations
Imports System.Reflection

Imports System.Collections.Concurrent

Imports Common
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Tuples
Imports Common.Util

Imports DataManagement

Imports Numerics
Imports Random

Imports Serialization
Imports Time
Imports Time.DateAndTimeFunctions
Imports DRANONO

#End Region

''' <summary>Class that contains and controls all data used and utilized during processing computations.</summary>
Partial Public NotInheritable Class Driver : Inherits Entity


#Region " Event Handlers "

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added propane generator specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingPropaneGeneratorSpecification"/> event.</param>
    Private Sub me_AddingPropaneGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
        ' Runs before the new item joins myPGenSpecs, and only that collection is passed in,
        ' so the name is compared only with existing propane generator specifications. A
        ' rename made after the add is not seen here; pGenSpec_ChangingStringID, hooked up in
        ' the Added handler, covers that.
        If Not CheckIDUniqueness(args.Item.StringID, myPGenSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new propane generator specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedPropaneGeneratorSpecification"/> event.</param>
    Private Sub me_AddedPropaneGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf pGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a propane generator specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedPropaneGeneratorSpecification"/> event.</param>
    Private Sub me_RemovedPropaneGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf pGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added solar generator specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingSolarGeneratorSpecification"/> event.</param>
    Private Sub me_AddingSolarGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of SolarGeneratorSpec))
        ' A duplicate StringID cancels the add with a reason logged under
        ' LogCategories.Error. The message names the type through EachWordUpper(TypeName) and
        ' quotes the rejected name.
        If Not CheckIDUniqueness(args.Item.StringID, mySGenSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new solar generator specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedSolarGeneratorSpecification"/> event.</param>
    Private Sub me_AddedSolarGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf sGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a solar generator specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedSolarGeneratorSpecification"/> event.</param>
    Private Sub me_RemovedSolarGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf sGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added wind generator specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingWindGeneratorSpecification"/> event.</param>
    Private Sub me_AddingWindGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of WindGeneratorSpec))
        ' The comparison set is myWGenSpecs alone, so a wind generator specification may share
        ' its name with an entry in another equipment collection.
        If Not CheckIDUniqueness(args.Item.StringID, myWGenSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new wind generator specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedWindGeneratorSpecification"/> event.</param>
    Private Sub me_AddedWindGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf wGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a wind generator specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedWindGeneratorSpecification"/> event.</param>
    Private Sub me_RemovedWindGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf wGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added hydro generator specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingHydroGeneratorSpecification"/> event.</param>
    Private Sub me_AddingHydroGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of HydroGeneratorSpec))
        ' Only the name held at add time is checked. Renames afterwards go through
        ' hGenSpec_ChangingStringID, which is attached only once the add completes.
        If Not CheckIDUniqueness(args.Item.StringID, myHGenSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new hydro generator specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedHydroGeneratorSpecification"/> event.</param>
    Private Sub me_AddedHydroGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf hGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a hydro generator specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedHydroGeneratorSpecification"/> event.</param>
    Private Sub me_RemovedHydroGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf hGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added battery specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingBatterySpecification"/> event.</param>
    Private Sub me_AddingBatterySpecification(sender As Driver, args As ModifyingListEventArgs(Of BatterySpec))
        ' Checked against myBatSpecs before insertion. Cancelling here stops the add itself,
        ' so no rename handler is attached for a rejected battery specification.
        If Not CheckIDUniqueness(args.Item.StringID, myBatSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new battery specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedBatterySpecification"/> event.</param>
    Private Sub me_AddedBatterySpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of BatterySpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf batSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a batttery specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedBatterySpecification"/> event.</param>
    Private Sub me_RemovedBatterySpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of BatterySpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf batSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added inverter specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingInverterSpecification"/> event.</param>
    Private Sub me_AddingInverterSpecification(sender As Driver, args As ModifyingListEventArgs(Of InverterSpec))
        ' Compared only with the current myInvSpecs contents. The rename hook
        ' invSpec_ChangingStringID is added by the Added handler and removed by the Removed
        ' handler.
        If Not CheckIDUniqueness(args.Item.StringID, myInvSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new inverter specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedInverterSpecification"/> event.</param>
    Private Sub me_AddedInverterSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of InverterSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf invSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing an inverter specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedInverterSpecification"/> event.</param>
    Private Sub me_RemovedInverterSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of InverterSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf invSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added uninterruptible power supply specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingUninterruptiblePowerSupplySpecification"/> event.</param>
    Private Sub me_AddingUninterruptiblePowerSupplySpecification(sender As Driver, args As ModifyingListEventArgs(Of UPSSpec))
        ' UPS specifications are checked against myUPSSpecs only, using the same message and
        ' log category as the other equipment types.
        If Not CheckIDUniqueness(args.Item.StringID, myUPSSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new uninterruptible power supply specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedUninterruptiblePowerSupplySpecification"/> event.</param>
    Private Sub me_AddedUninterruptiblePowerSupplySpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of UPSSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf upsSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing an uninterruptible power supply specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedUninterruptiblePowerSupplySpecification"/> event.</param>
    Private Sub me_RemovedUninterruptiblePowerSupplySpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of UPSSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf upsSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added transformer specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingTransformerSpecification"/> event.</param>
    Private Sub me_AddingTransformerSpecification(sender As Driver, args As ModifyingListEventArgs(Of TransformerSpec))
        ' A transformer specification whose StringID is already in myTransSpecs is refused
        ' here rather than being added and then renamed.
        If Not CheckIDUniqueness(args.Item.StringID, myTransSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new transformer specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedTransformerSpecification"/> event.</param>
    Private Sub me_AddedTransformerSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of TransformerSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf transSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a transformer specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedTransformerSpecification"/> event.</param>
    Private Sub me_RemovedTransformerSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of TransformerSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf transSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added water pump specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingWaterPumpSpecification"/> event.</param>
    Private Sub me_AddingWaterPumpSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterPumpSpec))
        ' Compared only with existing water pump specifications. Later renames are handled by
        ' wtrPumpSpec_ChangingStringID, not by this check.
        If Not CheckIDUniqueness(args.Item.StringID, myWtrPumpSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new water pump specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedWaterPumpSpecification"/> event.</param>
    Private Sub me_AddedWaterPumpSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterPumpSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf wtrPumpSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a water pump specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedWaterPumpSpecification"/> event.</param>
    Private Sub me_RemovedWaterPumpSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterPumpSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf wtrPumpSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added water storage tank specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingWaterStorageTankSpecification"/> event.</param>
    Private Sub me_AddingWaterStorageTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterStorageTankSpec))
        ' Compared only with myWtrTankSpecs, so a tank specification may share a name with an
        ' entry in another collection.
        If Not CheckIDUniqueness(args.Item.StringID, myWtrTankSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new water storage tank specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedWaterStorageTankSpecification"/> event.</param>
    Private Sub me_AddedWaterStorageTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf wtrTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a water storage tank specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedWaterStorageTankSpecification"/> event.</param>
    Private Sub me_RemovedWaterStorageTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf wtrTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added water valve specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingWaterValveSpecification"/> event.</param>
    Private Sub me_AddingWaterValveSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterValveSpec))
        ' Cancels the add of a water valve specification whose name already appears in
        ' myWtrValveSpecs. The reason text is logged under LogCategories.Error.
        If Not CheckIDUniqueness(args.Item.StringID, myWtrValveSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new water valve specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedWaterValveSpecification"/> event.</param>
    Private Sub me_AddedWaterValveSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterValveSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf wtrValveSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a water valve specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedWaterValveSpecification"/> event.</param>
    Private Sub me_RemovedWaterValveSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterValveSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf wtrValveSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Adds any handlers necessary for events that need handled on newly added water pipe specifications.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddingWaterPipeSpecification"/> event.</param>
    Private Sub me_AddingWaterPipeSpecification(sender As Driver, args As ModifyingListEventArgs(Of WaterPipeSpec))
        ' Compared only with the current myWtrPipeSpecs. The rename hook
        ' wtrPipeSpec_ChangingStringID is attached only after a successful add.
        If Not CheckIDUniqueness(args.Item.StringID, myWtrPipeSpecs) Then _
            args.CancelWithReason($"{EachWordUpper(args.Item.TypeName)} names must be unique and one with the name ""{args.Item.StringID}"" already exists in the master database.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Reacts to a new water pipe specification being added.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.AddedWaterPipeSpecification"/> event.</param>
    Private Sub me_AddedWaterPipeSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterPipeSpec))
        'add event handler for when specification name is updated
        AddHandler args.Item.ChangingStringID, AddressOf wtrPipeSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Reacts to removing a water pipe specification.
    ''' </summary>
    ''' <param name="sender">The object raising the event that triggered this method.</param>
    ''' <param name="args">The arguments for the <seealso cref="Driver.RemovedWaterPipeSpecification"/> event.</param>
    Private Sub me_RemovedWaterPipeSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of WaterPipeSpec))
        'remove event handler for when specification name is updated
        RemoveHandler args.Item.ChangingStringID, AddressOf wtrPipeSpec_ChangingStringID
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads the seed through reflection instead of a SolverInterface member, so any solver
    ''' type with a property named RandomSeed supplies it, and every other type gives 0.
    ''' </summary>
    Private Shared Function ExtractRngSeed(fromSolver As SolverInterface) As UInteger
        ' A Nothing solver leaves the type Nothing, which falls through to the 0 return
        ' instead of throwing.
        Dim knownSolverType As Type = fromSolver?.GetType()
        ' Type.EmptyTypes limits the lookup to a property with no index parameters, and with
        ' no binding flags given only public properties, instance or shared, are found.
        Dim seedProperty As PropertyInfo = knownSolverType?.GetProperty("RandomSeed", Type.EmptyTypes)
        ' 0 means both that no seed property exists and that the seed really is 0, so callers
        ' cannot tell the two apart.
        If seedProperty Is Nothing Then Return 0UI
        ' CUInt converts whatever type the property returns: a Nothing value becomes 0, a
        ' negative or too-large value throws OverflowException, and a fractional value rounds
        ' half to even, so 2.5 becomes 2.
        Return CUInt(seedProperty.GetValue(fromSolver))
    End Function

    ''' <summary>
    ''' Turns a full path into the decimal text of its String.GetHashCode value for use in a
    ''' backup file name.
    ''' </summary>
    Private Shared Function MakeBackupFileNameHash(fromFullPath As String) As String
        ' Nothing maps to Nothing rather than to a hash, so callers that build a file name
        ' from the result must handle it.
        If fromFullPath Is Nothing Then Return Nothing
        ' The hash covers the exact characters, so paths that differ only in letter case or
        ' slash direction give different text. The value is a signed 32-bit Integer, so the
        ' text can begin with a minus sign, as in "-1234567890".
        Return fromFullPath.GetHashCode().ToString()
    End Function


    Private Shared Sub RemoveEmptyWaterNetworks(newSite As Site)

    End Sub

    ''' <summary>
    ''' Registers every specification collection, and the load tiers, with the shared undo-aware
    ''' collection wiring. Each entry is keyed by Guid and gets a factory that makes a new entry
    ''' with a default name.
    ''' </summary>
    Private Sub TieAllCollections()
        ' Each call passes the plural property name, the singular item name and the owner's
        ' description used in messages. The singular string has the same stem as the Adding,
        ' Added and Removed event names handled above, as in WaterPipeSpecification and
        ' AddingWaterPipeSpecification, so keep them in step when renaming.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, WaterPipeSpec)(Me, Me.myWtrPipeSpecs, "WaterPipeSpecifications", "WaterPipeSpecification", "the master database",
            Function() New WaterPipeSpec(GenerateTempName(Of WaterPipeSpec)("Water Pipe Specification", 1, Me.myWtrPipeSpecs, False, False)))
        ' The factory is a lambda, so GenerateTempName runs again for each new entry and sees
        ' this collection as it stands then, not as it stood during setup. Only this one
        ' collection is passed in to name against.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, WaterValveSpec)(Me, Me.myWtrValveSpecs, "WaterValveSpecifications", "WaterValveSpecification", "the master database",
            Function() New WaterValveSpec(GenerateTempName(Of WaterValveSpec)("Water Valve Specification", 1, Me.myWtrValveSpecs, False, False)))
        ' The default-name base is "Water Tank Specification", which is shorter than the
        ' WaterStorageTankSpecification strings beside it, so new tanks are not named after
        ' the full type name.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, WaterStorageTankSpec)(Me, Me.myWtrTankSpecs, "WaterStorageTankSpecifications", "WaterStorageTankSpecification", "the master database",
            Function() New WaterStorageTankSpec(GenerateTempName(Of WaterStorageTankSpec)("Water Tank Specification", 1, Me.myWtrTankSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, WaterPumpSpec)(Me, Me.myWtrPumpSpecs, "WaterPumpSpecifications", "WaterPumpSpecification", "the master database",
            Function() New WaterPumpSpec(GenerateTempName(Of WaterPumpSpec)("Water Pump Specification", 1, Me.myWtrPumpSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, TransformerSpec)(Me, Me.myTransSpecs, "TransformerSpecifications", "TransformerSpecification", "the master database",
            Function() New TransformerSpec(GenerateTempName(Of TransformerSpec)("Transformer Specification", 1, Me.myTransSpecs, False, False)))
        ' UPSSpec is registered under the spelled-out UninterruptiblePowerSupplySpecification
        ' strings, matching the me_...UninterruptiblePowerSupplySpecification handlers rather
        ' than the short type name.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, UPSSpec)(Me, Me.myUPSSpecs, "UninterruptiblePowerSupplySpecifications", "UninterruptiblePowerSupplySpecification", "the master database",
            Function() New UPSSpec(GenerateTempName(Of UPSSpec)("Uninterruptible Power Supply Specification", 1, Me.myUPSSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, InverterSpec)(Me, Me.myInvSpecs, "InverterSpecifications", "InverterSpecification", "the master database",
            Function() New InverterSpec(GenerateTempName(Of InverterSpec)("Inverter Specification", 1, Me.myInvSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, BatterySpec)(Me, Me.myBatSpecs, "BatterySpecifications", "BatterySpecification", "the master database",
            Function() New BatterySpec(GenerateTempName(Of BatterySpec)("Battery Specification", 1, Me.myBatSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, HydroGeneratorSpec)(Me, Me.myHGenSpecs, "HydroGeneratorSpecifications", "HydroGeneratorSpecification", "the master database",
            Function() New HydroGeneratorSpec(GenerateTempName(Of HydroGeneratorSpec)("Hydro Generator Specification", 1, Me.myHGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, WindGeneratorSpec)(Me, Me.myWGenSpecs, "WindGeneratorSpecifications", "WindGeneratorSpecification", "the master database",
            Function() New WindGeneratorSpec(GenerateTempName(Of WindGeneratorSpec)("Wind Generator Specification", 1, Me.myWGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, SolarGeneratorSpec)(Me, Me.mySGenSpecs, "SolarGeneratorSpecifications", "SolarGeneratorSpecification", "the master database",
            Function() New SolarGeneratorSpec(GenerateTempName(Of SolarGeneratorSpec)("Solar Generator Specification", 1, Me.mySGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, NaturalGasGeneratorSpec)(Me, Me.myNGGenSpecs, "NaturalGasGeneratorSpecifications", "NaturalGasGeneratorSpecification", "the master database",
            Function() New NaturalGasGeneratorSpec(GenerateTempName(Of NaturalGasGeneratorSpec)("Natural Gas Generator Specification", 1, Me.myNGGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, DieselTankSpec)(Me, Me.myDTankSpecs, "DieselTankSpecifications", "DieselTankSpecification", "the master database",
            Function() New DieselTankSpec(GenerateTempName(Of DieselTankSpec)("Diesel Tank Specification", 1, Me.myDTankSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, DieselGeneratorSpec)(Me, Me.myDGenSpecs, "DieselGeneratorSpecifications", "DieselGeneratorSpecification", "the master database",
            Function() New DieselGeneratorSpec(GenerateTempName(Of DieselGeneratorSpec)("Diesel Generator Specification", 1, Me.myDGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, PropaneTankSpec)(Me, Me.myPTankSpecs, "PropaneTankSpecifications", "PropaneTankSpecification", "the master database",
            Function() New PropaneTankSpec(GenerateTempName(Of PropaneTankSpec)("Propane Tank Specification", 1, Me.myPTankSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, PropaneGeneratorSpec)(Me, Me.myPGenSpecs, "PropaneGeneratorSpecifications", "PropaneGeneratorSpecification", "the master database",
            Function() New PropaneGeneratorSpec(GenerateTempName(Of PropaneGeneratorSpec)("Propane Generator Specification", 1, Me.myPGenSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, SwitchSpec)(Me, Me.mySwitchSpecs, "SwitchSpecifications", "SwitchSpecification", "the master database",
            Function() New SwitchSpec(GenerateTempName(Of SwitchSpec)("Switch Specification", 1, Me.mySwitchSpecs, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, LineSpec)(Me, Me.myLineSpecs, "LineSpecifications", "LineSpecification", "the master database",
            Function() New LineSpec(GenerateTempName(Of LineSpec)("Line Specification", 1, Me.myLineSpecs, False, False)))
        ' Load tiers use the same wiring, but neither the property strings nor the
        ' default-name base carry a "Specification" suffix.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Driver, LoadTier)(Me, Me.myLoadTiers, "LoadTiers", "LoadTier", "the master database",
            Function() New LoadTier(GenerateTempName(Of LoadTier)("Load Tier", 1, Me.myLoadTiers, False, False)))
    End Sub

#End Region

End Class
